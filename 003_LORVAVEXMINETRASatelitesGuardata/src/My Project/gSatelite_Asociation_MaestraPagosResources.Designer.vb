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
    Friend Module gSatelite_Asociation_MaestraPagosResources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("LORVAVEX.MINETRA.Satelites.Guardata.Core.Resources.gSatelite_Asociation_MaestraPagosResources", GetType(gSatelite_Asociation_MaestraPagosResources).Assembly)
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
        '''  Looks up the localized string TipoCambioPagado_IField_Numeric.
        '''</summary>
        Friend ReadOnly Property TipoCambioPagado_IField_Numeric() As String
            Get
                Return ResourceManager.GetString("TipoCambioPagado_IField_Numeric", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string TipoDeCambio_IField_Text.
        '''</summary>
        Friend ReadOnly Property TipoDeCambio_IField_Text() As String
            Get
                Return ResourceManager.GetString("TipoDeCambio_IField_Text", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string FechaTipoCambio_IField_date.
        '''</summary>
        Friend ReadOnly Property FechaTipoCambio_IField_date() As String
            Get
                Return ResourceManager.GetString("FechaTipoCambio_IField_date", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
