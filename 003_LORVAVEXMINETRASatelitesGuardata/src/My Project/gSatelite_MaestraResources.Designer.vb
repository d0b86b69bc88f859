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
    Friend Module gSatelite_MaestraResources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("LORVAVEX.MINETRA.Satelites.Guardata.Core.Resources.gSatelite_MaestraResources", GetType(gSatelite_MaestraResources).Assembly)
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
        '''  Looks up the localized string Origen_IField_Text.
        '''</summary>
        Friend ReadOnly Property Origen_IField_Text() As String
            Get
                Return ResourceManager.GetString("Origen_IField_Text", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string Origen_Prompt.
        '''</summary>
        Friend ReadOnly Property Origen_Prompt() As String
            Get
                Return ResourceManager.GetString("Origen_Prompt", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string Origen_Value_Importacion.
        '''</summary>
        Friend ReadOnly Property Origen_Value_Importacion() As String
            Get
                Return ResourceManager.GetString("Origen_Value_Importacion", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string Origen_Value_Exportacion.
        '''</summary>
        Friend ReadOnly Property Origen_Value_Exportacion() As String
            Get
                Return ResourceManager.GetString("Origen_Value_Exportacion", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string Mes_IField_Date.
        '''</summary>
        Friend ReadOnly Property Mes_IField_Date() As String
            Get
                Return ResourceManager.GetString("Mes_IField_Date", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string Mes_Question_Prompt.
        '''</summary>
        Friend ReadOnly Property Mes_Question_Prompt() As String
            Get
                Return ResourceManager.GetString("Mes_Question_Prompt", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string MostrarCancelados_formParam.
        '''</summary>
        Friend ReadOnly Property MostrarCancelados_formParam() As String
            Get
                Return ResourceManager.GetString("MostrarCancelados_formParam", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string RFCEmisor_IField_Text.
        '''</summary>
        Friend ReadOnly Property RFCEmisor_IField_Text() As String
            Get
                Return ResourceManager.GetString("RFCEmisor_IField_Text", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string FechaPagoComplemento_IField_Date.
        '''</summary>
        Friend ReadOnly Property FechaPagoComplemento_IField_Date() As String
            Get
                Return ResourceManager.GetString("FechaPagoComplemento_IField_Date", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string Satellite_Param.
        '''</summary>
        Friend ReadOnly Property Satellite_Param() As String
            Get
                Return ResourceManager.GetString("Satellite_Param", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string Satellite_Prompt.
        '''</summary>
        Friend ReadOnly Property Satellite_Prompt() As String
            Get
                Return ResourceManager.GetString("Satellite_Prompt", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
