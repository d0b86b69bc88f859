Option Strict On
Option Explicit On

Namespace Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class Resources

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("LORVAVEX.MINETRA.Satelites.Guardata.Core.Resources.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up the localized string ConstFieldTypeNumber.
        '''</summary>
        Friend Shared ReadOnly Property ConstFieldTypeNumber() As String
            Get
                Return ResourceManager.GetString("ConstFieldTypeNumber", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string ConstFieldTypeText.
        '''</summary>
        Friend Shared ReadOnly Property ConstFieldTypeText() As String
            Get
                Return ResourceManager.GetString("ConstFieldTypeText", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string ExceptionStrucure.
        '''</summary>
        Friend Shared ReadOnly Property ExceptionStrucure() As String
            Get
                Return ResourceManager.GetString("ExceptionStrucure", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gGruposNombresID25Field.
        '''</summary>
        Friend Shared ReadOnly Property gGruposNombresID25Field() As String
            Get
                Return ResourceManager.GetString("gGruposNombresID25Field", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_ExitosoGrupoGuardado.
        '''</summary>
        Friend Shared ReadOnly Property m_ExitosoGrupoGuardado() As String
            Get
                Return ResourceManager.GetString("m_ExitosoGrupoGuardado", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string M_GeBookGroupID.
        '''</summary>
        Friend Shared ReadOnly Property M_GeBookGroupID() As String
            Get
                Return ResourceManager.GetString("M_GeBookGroupID", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_gGruposComprobante.
        '''</summary>
        Friend Shared ReadOnly Property m_gGruposComprobante() As String
            Get
                Return ResourceManager.GetString("m_gGruposComprobante", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_gMaestraFileName.
        '''</summary>
        Friend Shared ReadOnly Property m_gMaestraFileName() As String
            Get
                Return ResourceManager.GetString("m_gMaestraFileName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_GMaestraFileNameReference.
        '''</summary>
        Friend Shared ReadOnly Property m_GMaestraFileNameReference() As String
            Get
                Return ResourceManager.GetString("m_GMaestraFileNameReference", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_GMaestraIDReference.
        '''</summary>
        Friend Shared ReadOnly Property m_GMaestraIDReference() As String
            Get
                Return ResourceManager.GetString("m_GMaestraIDReference", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_GNumeroMesAbril.
        '''</summary>
        Friend Shared ReadOnly Property m_GNumeroMesAbril() As String
            Get
                Return ResourceManager.GetString("m_GNumeroMesAbril", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_GNumeroMesAgosto.
        '''</summary>
        Friend Shared ReadOnly Property m_GNumeroMesAgosto() As String
            Get
                Return ResourceManager.GetString("m_GNumeroMesAgosto", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_GNumeroMesDiciembre.
        '''</summary>
        Friend Shared ReadOnly Property m_GNumeroMesDiciembre() As String
            Get
                Return ResourceManager.GetString("m_GNumeroMesDiciembre", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_GNumeroMesEnero.
        '''</summary>
        Friend Shared ReadOnly Property m_GNumeroMesEnero() As String
            Get
                Return ResourceManager.GetString("m_GNumeroMesEnero", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_GNumeroMesFebrero.
        '''</summary>
        Friend Shared ReadOnly Property m_GNumeroMesFebrero() As String
            Get
                Return ResourceManager.GetString("m_GNumeroMesFebrero", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_GNumeroMesJulio.
        '''</summary>
        Friend Shared ReadOnly Property m_GNumeroMesJulio() As String
            Get
                Return ResourceManager.GetString("m_GNumeroMesJulio", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_GNumeroMesJunio.
        '''</summary>
        Friend Shared ReadOnly Property m_GNumeroMesJunio() As String
            Get
                Return ResourceManager.GetString("m_GNumeroMesJunio", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_GNumeroMesMarzo.
        '''</summary>
        Friend Shared ReadOnly Property m_GNumeroMesMarzo() As String
            Get
                Return ResourceManager.GetString("m_GNumeroMesMarzo", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_GNumeroMesMayo.
        '''</summary>
        Friend Shared ReadOnly Property m_GNumeroMesMayo() As String
            Get
                Return ResourceManager.GetString("m_GNumeroMesMayo", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_GNumeroMesNoviembre.
        '''</summary>
        Friend Shared ReadOnly Property m_GNumeroMesNoviembre() As String
            Get
                Return ResourceManager.GetString("m_GNumeroMesNoviembre", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_GNumeroMesOctubre.
        '''</summary>
        Friend Shared ReadOnly Property m_GNumeroMesOctubre() As String
            Get
                Return ResourceManager.GetString("m_GNumeroMesOctubre", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_GNumeroMesSeptiembre.
        '''</summary>
        Friend Shared ReadOnly Property m_GNumeroMesSeptiembre() As String
            Get
                Return ResourceManager.GetString("m_GNumeroMesSeptiembre", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_GrupoNoEncontrado.
        '''</summary>
        Friend Shared ReadOnly Property m_GrupoNoEncontrado() As String
            Get
                Return ResourceManager.GetString("m_GrupoNoEncontrado", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_GruposComprobante.
        '''</summary>
        Friend Shared ReadOnly Property m_GruposComprobante() As String
            Get
                Return ResourceManager.GetString("m_GruposComprobante", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_GrupoSinComprobantes.
        '''</summary>
        Friend Shared ReadOnly Property m_GrupoSinComprobantes() As String
            Get
                Return ResourceManager.GetString("m_GrupoSinComprobantes", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_GruposNombreID.
        '''</summary>
        Friend Shared ReadOnly Property m_GruposNombreID() As String
            Get
                Return ResourceManager.GetString("m_GruposNombreID", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_GrupoUuidByUUID.
        '''</summary>
        Friend Shared ReadOnly Property m_GrupoUuidByUUID() As String
            Get
                Return ResourceManager.GetString("m_GrupoUuidByUUID", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_Guardatarecorduuid.
        '''</summary>
        Friend Shared ReadOnly Property m_Guardatarecorduuid() As String
            Get
                Return ResourceManager.GetString("m_Guardatarecorduuid", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_MesAbril.
        '''</summary>
        Friend Shared ReadOnly Property m_MesAbril() As String
            Get
                Return ResourceManager.GetString("m_MesAbril", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_MesAgosto.
        '''</summary>
        Friend Shared ReadOnly Property m_MesAgosto() As String
            Get
                Return ResourceManager.GetString("m_MesAgosto", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_MesDiciembre.
        '''</summary>
        Friend Shared ReadOnly Property m_MesDiciembre() As String
            Get
                Return ResourceManager.GetString("m_MesDiciembre", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_MesEnero.
        '''</summary>
        Friend Shared ReadOnly Property m_MesEnero() As String
            Get
                Return ResourceManager.GetString("m_MesEnero", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_MesFebrero.
        '''</summary>
        Friend Shared ReadOnly Property m_MesFebrero() As String
            Get
                Return ResourceManager.GetString("m_MesFebrero", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_MesJulio.
        '''</summary>
        Friend Shared ReadOnly Property m_MesJulio() As String
            Get
                Return ResourceManager.GetString("m_MesJulio", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_MesJunio.
        '''</summary>
        Friend Shared ReadOnly Property m_MesJunio() As String
            Get
                Return ResourceManager.GetString("m_MesJunio", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_MesMarzo.
        '''</summary>
        Friend Shared ReadOnly Property m_MesMarzo() As String
            Get
                Return ResourceManager.GetString("m_MesMarzo", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_MesMayo.
        '''</summary>
        Friend Shared ReadOnly Property m_MesMayo() As String
            Get
                Return ResourceManager.GetString("m_MesMayo", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_MesNoviembre.
        '''</summary>
        Friend Shared ReadOnly Property m_MesNoviembre() As String
            Get
                Return ResourceManager.GetString("m_MesNoviembre", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_MesOctubre.
        '''</summary>
        Friend Shared ReadOnly Property m_MesOctubre() As String
            Get
                Return ResourceManager.GetString("m_MesOctubre", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_MesSeptiembre.
        '''</summary>
        Friend Shared ReadOnly Property m_MesSeptiembre() As String
            Get
                Return ResourceManager.GetString("m_MesSeptiembre", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_NombreMesDiciembre.
        '''</summary>
        Friend Shared ReadOnly Property m_NombreMesDiciembre() As String
            Get
                Return ResourceManager.GetString("m_NombreMesDiciembre", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_ProyectoNExistente.
        '''</summary>
        Friend Shared ReadOnly Property m_ProyectoNExistente() As String
            Get
                Return ResourceManager.GetString("m_ProyectoNExistente", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_ProyectoNoEncontrado.
        '''</summary>
        Friend Shared ReadOnly Property m_ProyectoNoEncontrado() As String
            Get
                Return ResourceManager.GetString("m_ProyectoNoEncontrado", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_ProyectoNoEncontradoSufijo.
        '''</summary>
        Friend Shared ReadOnly Property m_ProyectoNoEncontradoSufijo() As String
            Get
                Return ResourceManager.GetString("m_ProyectoNoEncontradoSufijo", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string m_VersionTemplate.
        '''</summary>
        Friend Shared ReadOnly Property m_VersionTemplate() As String
            Get
                Return ResourceManager.GetString("m_VersionTemplate", resourceCulture)
            End Get
        End Property

    End Class
End Namespace
