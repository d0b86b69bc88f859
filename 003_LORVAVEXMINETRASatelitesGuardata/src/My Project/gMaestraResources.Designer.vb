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
    Friend Module gMaestraResources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("LORVAVEX.MINETRA.Satelites.Guardata.Core.Resources.gMaestraResources", GetType(gMaestraResources).Assembly)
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
        '''  Looks up the localized string MaestraHeader_Alias.
        '''</summary>
        Friend ReadOnly Property MaestraHeader_Alias() As String
            Get
                Return ResourceManager.GetString("MaestraHeader_Alias", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string Campo_Before_Header.
        '''</summary>
        Friend ReadOnly Property Campo_Before_Header() As String
            Get
                Return ResourceManager.GetString("Campo_Before_Header", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string ResumenAnualSQL.
        '''</summary>
        Friend ReadOnly Property ResumenAnualSQL() As String
            Get
                Return ResourceManager.GetString("ResumenAnualSQL", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string ResumenMensualCancelados.
        '''</summary>
        Friend ReadOnly Property ResumenMensualCancelados() As String
            Get
                Return ResourceManager.GetString("ResumenMensualCancelados", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string ReporteResumenAnualPagosSQL_Tree.
        '''</summary>
        Friend ReadOnly Property ReporteResumenAnualPagosSQL_Tree() As String
            Get
                Return ResourceManager.GetString("ReporteResumenAnualPagosSQL_Tree", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sp_GetDataResumenAnual.
        '''</summary>
        Friend ReadOnly Property sp_GetDataResumenAnual() As String
            Get
                Return ResourceManager.GetString("sp_GetDataResumenAnual", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sp_GetDataResumenMensual.
        '''</summary>
        Friend ReadOnly Property sp_GetDataResumenMensual() As String
            Get
                Return ResourceManager.GetString("sp_GetDataResumenMensual", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string ResumenMensualCancelados_sp.
        '''</summary>
        Friend ReadOnly Property ResumenMensualCancelados_sp() As String
            Get
                Return ResourceManager.GetString("ResumenMensualCancelados_sp", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string ResumenAnual_NombreReporte.
        '''</summary>
        Friend ReadOnly Property ResumenAnual_NombreReporte() As String
            Get
                Return ResourceManager.GetString("ResumenAnual_NombreReporte", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string Resumen_Description.
        '''</summary>
        Friend ReadOnly Property Resumen_Description() As String
            Get
                Return ResourceManager.GetString("Resumen_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string ResumenMensualCanceladoReportName.
        '''</summary>
        Friend ReadOnly Property ResumenMensualCanceladoReportName() As String
            Get
                Return ResourceManager.GetString("ResumenMensualCanceladoReportName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string ReporteResumenAnualPagosGuardata_Name.
        '''</summary>
        Friend ReadOnly Property ReporteResumenAnualPagosGuardata_Name() As String
            Get
                Return ResourceManager.GetString("ReporteResumenAnualPagosGuardata_Name", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string ReporteResumenAnualPagosGuardata_ReportDescrio.
        '''</summary>
        Friend ReadOnly Property ReporteResumenAnualPagosGuardata_ReportDescrio() As String
            Get
                Return ResourceManager.GetString("ReporteResumenAnualPagosGuardata_ReportDescrio", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DRsNoPagadosClientes_Name.
        '''</summary>
        Friend ReadOnly Property DRsNoPagadosClientes_Name() As String
            Get
                Return ResourceManager.GetString("DRsNoPagadosClientes_Name", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DRsNoPagadosProveedores_Name.
        '''</summary>
        Friend ReadOnly Property DRsNoPagadosProveedores_Name() As String
            Get
                Return ResourceManager.GetString("DRsNoPagadosProveedores_Name", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string RecibosDuplicadosClientes_Name.
        '''</summary>
        Friend ReadOnly Property RecibosDuplicadosClientes_Name() As String
            Get
                Return ResourceManager.GetString("RecibosDuplicadosClientes_Name", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string RecibosDuplicadosProveedores_Name.
        '''</summary>
        Friend ReadOnly Property RecibosDuplicadosProveedores_Name() As String
            Get
                Return ResourceManager.GetString("RecibosDuplicadosProveedores_Name", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string NominaTrabajadoresClientes_Name.
        '''</summary>
        Friend ReadOnly Property NominaTrabajadoresClientes_Name() As String
            Get
                Return ResourceManager.GetString("NominaTrabajadoresClientes_Name", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string NominaTrabajadoresProveedores_Name.
        '''</summary>
        Friend ReadOnly Property NominaTrabajadoresProveedores_Name() As String
            Get
                Return ResourceManager.GetString("NominaTrabajadoresProveedores_Name", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string ListaPagosCliente_Name.
        '''</summary>
        Friend ReadOnly Property ListaPagosCliente_Name() As String
            Get
                Return ResourceManager.GetString("ListaPagosCliente_Name", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string ListaPagosClienteComplementoPago_Name.
        '''</summary>
        Friend ReadOnly Property ListaPagosClienteComplementoPago_Name() As String
            Get
                Return ResourceManager.GetString("ListaPagosClienteComplementoPago_Name", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string ListaPagosProveedo_Name.
        '''</summary>
        Friend ReadOnly Property ListaPagosProveedo_Name() As String
            Get
                Return ResourceManager.GetString("ListaPagosProveedo_Name", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string ListaPagosProvedoresComplementoPago_Name.
        '''</summary>
        Friend ReadOnly Property ListaPagosProvedoresComplementoPago_Name() As String
            Get
                Return ResourceManager.GetString("ListaPagosProvedoresComplementoPago_Name", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string ReportComprobantesFiscalesCliente_ReportName.
        '''</summary>
        Friend ReadOnly Property ReportComprobantesFiscalesCliente_ReportName() As String
            Get
                Return ResourceManager.GetString("ReportComprobantesFiscalesCliente_ReportName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string ReportComprobantesFiscalesProveedo_ReportName.
        '''</summary>
        Friend ReadOnly Property ReportComprobantesFiscalesProveedo_ReportName() As String
            Get
                Return ResourceManager.GetString("ReportComprobantesFiscalesProveedo_ReportName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string ListaRecibosDuplicados.
        '''</summary>
        Friend ReadOnly Property ListaRecibosDuplicados() As String
            Get
                Return ResourceManager.GetString("ListaRecibosDuplicados", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string ListaNominaExcel.
        '''</summary>
        Friend ReadOnly Property ListaNominaExcel() As String
            Get
                Return ResourceManager.GetString("ListaNominaExcel", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string ComprobantesRecibidosImportacion.
        '''</summary>
        Friend ReadOnly Property ComprobantesRecibidosImportacion() As String
            Get
                Return ResourceManager.GetString("ComprobantesRecibidosImportacion", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string Anio_IField_Date.
        '''</summary>
        Friend ReadOnly Property Anio_IField_Date() As String
            Get
                Return ResourceManager.GetString("Anio_IField_Date", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string Usuario_IField_Text.
        '''</summary>
        Friend ReadOnly Property Usuario_IField_Text() As String
            Get
                Return ResourceManager.GetString("Usuario_IField_Text", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string AnioPago_IField_Numeric.
        '''</summary>
        Friend ReadOnly Property AnioPago_IField_Numeric() As String
            Get
                Return ResourceManager.GetString("AnioPago_IField_Numeric", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string AccountantYear_IField_Numberic.
        '''</summary>
        Friend ReadOnly Property AccountantYear_IField_Numberic() As String
            Get
                Return ResourceManager.GetString("AccountantYear_IField_Numberic", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string AccountedMonth_IField_Numeric.
        '''</summary>
        Friend ReadOnly Property AccountedMonth_IField_Numeric() As String
            Get
                Return ResourceManager.GetString("AccountedMonth_IField_Numeric", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string RFCReceptor_IField_Text.
        '''</summary>
        Friend ReadOnly Property RFCReceptor_IField_Text() As String
            Get
                Return ResourceManager.GetString("RFCReceptor_IField_Text", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string Serie_IField_Text.
        '''</summary>
        Friend ReadOnly Property Serie_IField_Text() As String
            Get
                Return ResourceManager.GetString("Serie_IField_Text", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string Folio_IField_Text.
        '''</summary>
        Friend ReadOnly Property Folio_IField_Text() As String
            Get
                Return ResourceManager.GetString("Folio_IField_Text", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string Fecha_IField_Date.
        '''</summary>
        Friend ReadOnly Property Fecha_IField_Date() As String
            Get
                Return ResourceManager.GetString("Fecha_IField_Date", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string Total_IField_Numeric.
        '''</summary>
        Friend ReadOnly Property Total_IField_Numeric() As String
            Get
                Return ResourceManager.GetString("Total_IField_Numeric", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string UUID_IField_Text.
        '''</summary>
        Friend ReadOnly Property UUID_IField_Text() As String
            Get
                Return ResourceManager.GetString("UUID_IField_Text", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string PromptSeleccionarAnio.
        '''</summary>
        Friend ReadOnly Property PromptSeleccionarAnio() As String
            Get
                Return ResourceManager.GetString("PromptSeleccionarAnio", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string PromptUsuario.
        '''</summary>
        Friend ReadOnly Property PromptUsuario() As String
            Get
                Return ResourceManager.GetString("PromptUsuario", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string FechaAceptadoInicial.
        '''</summary>
        Friend ReadOnly Property FechaAceptadoInicial() As String
            Get
                Return ResourceManager.GetString("FechaAceptadoInicial", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string FechaAceptadoFinal.
        '''</summary>
        Friend ReadOnly Property FechaAceptadoFinal() As String
            Get
                Return ResourceManager.GetString("FechaAceptadoFinal", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string ReportOriginPrompt.
        '''</summary>
        Friend ReadOnly Property ReportOriginPrompt() As String
            Get
                Return ResourceManager.GetString("ReportOriginPrompt", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
