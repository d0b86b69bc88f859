Option Strict On
Option Explicit On

Namespace My.Resources.Queries

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module queries

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("LORVAVEX.MINETRA.Satelites.Guardata.Core.Queries.queries", GetType(queries).Assembly)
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
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraCondicionesAnio.
        '''</summary>
        Friend ReadOnly Property gMaestraCondicionesAnio() As String
            Get
                Return ResourceManager.GetString("gMaestraCondicionesAnio", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraCondicionesMes.
        '''</summary>
        Friend ReadOnly Property gMaestraCondicionesMes() As String
            Get
                Return ResourceManager.GetString("gMaestraCondicionesMes", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraCondicionesOrigen.
        '''</summary>
        Friend ReadOnly Property gMaestraCondicionesOrigen() As String
            Get
                Return ResourceManager.GetString("gMaestraCondicionesOrigen", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraCondicionesRFC.
        '''</summary>
        Friend ReadOnly Property gMaestraCondicionesRFC() As String
            Get
                Return ResourceManager.GetString("gMaestraCondicionesRFC", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraCondicionesSpecificDay.
        '''</summary>
        Friend ReadOnly Property gMaestraCondicionesSpecificDay() As String
            Get
                Return ResourceManager.GetString("gMaestraCondicionesSpecificDay", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraDAL_getFacturasAndImpuestosbyMesAño, handed out as a StringBuilder as its callers take it.
        '''</summary>
        Friend ReadOnly Property gMaestraDAL_getFacturasAndImpuestosbyMesAño() As Global.System.Text.StringBuilder
            Get
                Return New Global.System.Text.StringBuilder(ResourceManager.GetString("gMaestraDAL_getFacturasAndImpuestosbyMesAño", resourceCulture))
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraDAL_getFacturasAndImpuestosbyMesAño_3_3, handed out as a StringBuilder as its callers take it.
        '''</summary>
        Friend ReadOnly Property gMaestraDAL_getFacturasAndImpuestosbyMesAño_3_3() As Global.System.Text.StringBuilder
            Get
                Return New Global.System.Text.StringBuilder(ResourceManager.GetString("gMaestraDAL_getFacturasAndImpuestosbyMesAño_3_3", resourceCulture))
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraDAL_GetImpuestosbyMesAño, handed out as a StringBuilder as its callers take it.
        '''</summary>
        Friend ReadOnly Property gMaestraDAL_GetImpuestosbyMesAño() As Global.System.Text.StringBuilder
            Get
                Return New Global.System.Text.StringBuilder(ResourceManager.GetString("gMaestraDAL_GetImpuestosbyMesAño", resourceCulture))
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraDAL_GetImpuestosbyMesAño_3_3, handed out as a StringBuilder as its callers take it.
        '''</summary>
        Friend ReadOnly Property gMaestraDAL_GetImpuestosbyMesAño_3_3() As Global.System.Text.StringBuilder
            Get
                Return New Global.System.Text.StringBuilder(ResourceManager.GetString("gMaestraDAL_GetImpuestosbyMesAño_3_3", resourceCulture))
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string GMaestraDAL_GetImpuestosbyMesAñoSum, handed out as a StringBuilder as its callers take it.
        '''</summary>
        Friend ReadOnly Property GMaestraDAL_GetImpuestosbyMesAñoSum() As Global.System.Text.StringBuilder
            Get
                Return New Global.System.Text.StringBuilder(ResourceManager.GetString("GMaestraDAL_GetImpuestosbyMesAñoSum", resourceCulture))
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraHeaderTableName.
        '''</summary>
        Friend ReadOnly Property gMaestraHeaderTableName() As String
            Get
                Return ResourceManager.GetString("gMaestraHeaderTableName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraIepsHeaderTableName.
        '''</summary>
        Friend ReadOnly Property gMaestraIepsHeaderTableName() As String
            Get
                Return ResourceManager.GetString("gMaestraIepsHeaderTableName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraImpuestosIngresosCondiciones.
        '''</summary>
        Friend ReadOnly Property gMaestraImpuestosIngresosCondiciones() As String
            Get
                Return ResourceManager.GetString("gMaestraImpuestosIngresosCondiciones", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraIvaHeaderTableName.
        '''</summary>
        Friend ReadOnly Property gMaestraIvaHeaderTableName() As String
            Get
                Return ResourceManager.GetString("gMaestraIvaHeaderTableName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainCamposCalculadosEncValidas.
        '''</summary>
        Friend ReadOnly Property gMaestraMainCamposCalculadosEncValidas() As String
            Get
                Return ResourceManager.GetString("gMaestraMainCamposCalculadosEncValidas", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainCamposCalculadosEncValidas_2.
        '''</summary>
        Friend ReadOnly Property gMaestraMainCamposCalculadosEncValidas_2() As String
            Get
                Return ResourceManager.GetString("gMaestraMainCamposCalculadosEncValidas_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainCFDIDocRelacionadoValidas.
        '''</summary>
        Friend ReadOnly Property gMaestraMainCFDIDocRelacionadoValidas() As String
            Get
                Return ResourceManager.GetString("gMaestraMainCFDIDocRelacionadoValidas", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainCFDINominaValidas.
        '''</summary>
        Friend ReadOnly Property gMaestraMainCFDINominaValidas() As String
            Get
                Return ResourceManager.GetString("gMaestraMainCFDINominaValidas", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainCFDITimbreFiscalValidasEnc.
        '''</summary>
        Friend ReadOnly Property gMaestraMainCFDITimbreFiscalValidasEnc() As String
            Get
                Return ResourceManager.GetString("gMaestraMainCFDITimbreFiscalValidasEnc", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainColumnsEncCanceladas_A.
        '''</summary>
        Friend ReadOnly Property gMaestraMainColumnsEncCanceladas_A() As String
            Get
                Return ResourceManager.GetString("gMaestraMainColumnsEncCanceladas_A", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainColumnsEncCanceladas_B.
        '''</summary>
        Friend ReadOnly Property gMaestraMainColumnsEncCanceladas_B() As String
            Get
                Return ResourceManager.GetString("gMaestraMainColumnsEncCanceladas_B", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainColumnsEncCanceladas_C.
        '''</summary>
        Friend ReadOnly Property gMaestraMainColumnsEncCanceladas_C() As String
            Get
                Return ResourceManager.GetString("gMaestraMainColumnsEncCanceladas_C", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainColumnsEncCanceladas_E.
        '''</summary>
        Friend ReadOnly Property gMaestraMainColumnsEncCanceladas_E() As String
            Get
                Return ResourceManager.GetString("gMaestraMainColumnsEncCanceladas_E", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainColumnsEncCanceladas_F.
        '''</summary>
        Friend ReadOnly Property gMaestraMainColumnsEncCanceladas_F() As String
            Get
                Return ResourceManager.GetString("gMaestraMainColumnsEncCanceladas_F", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainColumnsEncCanceladas_FF.
        '''</summary>
        Friend ReadOnly Property gMaestraMainColumnsEncCanceladas_FF() As String
            Get
                Return ResourceManager.GetString("gMaestraMainColumnsEncCanceladas_FF", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainColumnsEncCanceladas_FM.
        '''</summary>
        Friend ReadOnly Property gMaestraMainColumnsEncCanceladas_FM() As String
            Get
                Return ResourceManager.GetString("gMaestraMainColumnsEncCanceladas_FM", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainColumnsEncCanceladas_L.
        '''</summary>
        Friend ReadOnly Property gMaestraMainColumnsEncCanceladas_L() As String
            Get
                Return ResourceManager.GetString("gMaestraMainColumnsEncCanceladas_L", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainColumnsEncValidas_A.
        '''</summary>
        Friend ReadOnly Property gMaestraMainColumnsEncValidas_A() As String
            Get
                Return ResourceManager.GetString("gMaestraMainColumnsEncValidas_A", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainColumnsEncValidas_B.
        '''</summary>
        Friend ReadOnly Property gMaestraMainColumnsEncValidas_B() As String
            Get
                Return ResourceManager.GetString("gMaestraMainColumnsEncValidas_B", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainColumnsEncValidas_C.
        '''</summary>
        Friend ReadOnly Property gMaestraMainColumnsEncValidas_C() As String
            Get
                Return ResourceManager.GetString("gMaestraMainColumnsEncValidas_C", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainColumnsEncValidas_D.
        '''</summary>
        Friend ReadOnly Property gMaestraMainColumnsEncValidas_D() As String
            Get
                Return ResourceManager.GetString("gMaestraMainColumnsEncValidas_D", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainColumnsEncValidas_E.
        '''</summary>
        Friend ReadOnly Property gMaestraMainColumnsEncValidas_E() As String
            Get
                Return ResourceManager.GetString("gMaestraMainColumnsEncValidas_E", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainColumnsEncValidas_F.
        '''</summary>
        Friend ReadOnly Property gMaestraMainColumnsEncValidas_F() As String
            Get
                Return ResourceManager.GetString("gMaestraMainColumnsEncValidas_F", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainColumnsEncValidas_FF.
        '''</summary>
        Friend ReadOnly Property gMaestraMainColumnsEncValidas_FF() As String
            Get
                Return ResourceManager.GetString("gMaestraMainColumnsEncValidas_FF", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainColumnsEncValidas_FM.
        '''</summary>
        Friend ReadOnly Property gMaestraMainColumnsEncValidas_FM() As String
            Get
                Return ResourceManager.GetString("gMaestraMainColumnsEncValidas_FM", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainColumnsEncValidas_L.
        '''</summary>
        Friend ReadOnly Property gMaestraMainColumnsEncValidas_L() As String
            Get
                Return ResourceManager.GetString("gMaestraMainColumnsEncValidas_L", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainColumnsEncValidasDetalle.
        '''</summary>
        Friend ReadOnly Property gMaestraMainColumnsEncValidasDetalle() As String
            Get
                Return ResourceManager.GetString("gMaestraMainColumnsEncValidasDetalle", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainColumnsEncValidasXML.
        '''</summary>
        Friend ReadOnly Property gMaestraMainColumnsEncValidasXML() As String
            Get
                Return ResourceManager.GetString("gMaestraMainColumnsEncValidasXML", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainJoinsEnc.
        '''</summary>
        Friend ReadOnly Property gMaestraMainJoinsEnc() As String
            Get
                Return ResourceManager.GetString("gMaestraMainJoinsEnc", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainUnionTablasCanceladas.
        '''</summary>
        Friend ReadOnly Property gMaestraMainUnionTablasCanceladas() As String
            Get
                Return ResourceManager.GetString("gMaestraMainUnionTablasCanceladas", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainUnionTablasValidas.
        '''</summary>
        Friend ReadOnly Property gMaestraMainUnionTablasValidas() As String
            Get
                Return ResourceManager.GetString("gMaestraMainUnionTablasValidas", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraMainUnionTablasValidasDetalle.
        '''</summary>
        Friend ReadOnly Property gMaestraMainUnionTablasValidasDetalle() As String
            Get
                Return ResourceManager.GetString("gMaestraMainUnionTablasValidasDetalle", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraSpecificDayFormat.
        '''</summary>
        Friend ReadOnly Property gMaestraSpecificDayFormat() As String
            Get
                Return ResourceManager.GetString("gMaestraSpecificDayFormat", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraUseFolio.
        '''</summary>
        Friend ReadOnly Property gMaestraUseFolio() As String
            Get
                Return ResourceManager.GetString("gMaestraUseFolio", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
