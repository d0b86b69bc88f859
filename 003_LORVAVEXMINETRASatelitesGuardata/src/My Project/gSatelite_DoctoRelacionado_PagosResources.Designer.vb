Option Strict On
Option Explicit On

Namespace Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module gSatelite_DoctoRelacionado_PagosResources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("LORVAVEX.MINETRA.Satelites.Guardata.Core.Resources.gSatelite_DoctoRelacionado_PagosResources", GetType(gSatelite_DoctoRelacionado_PagosResources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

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
        '''  Looks up the localized string FechaPago_IField_Date.
        '''</summary>
        Friend ReadOnly Property FechaPago_IField_Date() As String
            Get
                Return ResourceManager.GetString("FechaPago_IField_Date", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string FechaInicio_Pago_Prompt.
        '''</summary>
        Friend ReadOnly Property FechaInicio_Pago_Prompt() As String
            Get
                Return ResourceManager.GetString("FechaInicio_Pago_Prompt", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string FechaFinal_Pago_Prompt.
        '''</summary>
        Friend ReadOnly Property FechaFinal_Pago_Prompt() As String
            Get
                Return ResourceManager.GetString("FechaFinal_Pago_Prompt", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
