' Builds or refreshes stored report definitions for the GuarData and CFDVE variants of purchase,
' sales, 80/20, annual product, client/supplier and income-versus-expense reports, and forwards
' one import call. Most report methods follow the same sequence. They obtain the SQL, usually from
' a gMaestraDAL script generator, look up the report by a fixed name through CLS_ReportBAL, and
' overwrite its name, description, type and SQL. They then build its filter questions, save when
' ActualizarPorChk is set, and store the matching embedded .rdlx layout as a file attachment keyed
' by the resolved report id. In every such choice Satellite 0 selects the GuarData names and
' resources, and any other value selects the CFDVE names and the .ODD.rdlx files. The attachment
' step depends on the id worked out after the save, so that order has to be kept.
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation


Namespace BusinessLayer
Partial Public Class CLS_gMaestraBAL

#Region "Declaraciones"
#End Region

#Region "Reporteador"
#Region "Creacion de Reportes"
    ''' <summary>
    ''' Creates or updates the quarterly annual purchases report and returns its id. The result is
    ''' the report's Id when it is positive, otherwise the value Save returned, or 0 when Save did
    ''' not run.
    ''' </summary>
    Public Function GetOrCreateGetReporteComprasAnualGeneric(ByVal Satellite As Int32, ByVal FieldMaestra As EntityObjects.CLS_gMaestraInfo.FieldNames, ByVal FieldComprobante As EntityObjects.CLS_gComprobanteInfo.FieldNames) As Int32
        Dim retVal As Int32 = 0
        Dim mBAL As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
        Dim mSQl As String

        'Busco el reporte dinamico.
        mSQl = gMaestraDAL.GerReporteComprasAnualScript(Satellite, FieldMaestra, FieldComprobante)

        Dim ReportBal As New eBook.BusinessLayer.CLS_ReportBAL
        Dim ReportName As String
        ' Satellite 0 gives the plain name, and any other value, for example 1 or 2, appends
        ' .CFDVE. The two variants are therefore separate stored reports.
        ReportName = If(Satellite = 0, "REPORTE.COMPRAS.ANUAL.PRODUCTOS.POR.TRIMESTRE", "REPORTE.COMPRAS.ANUAL.PRODUCTOS.POR.TRIMESTRE.CFDVE")
        Dim eReport As eBook.EntityObjects.CLS_ReportInfo = ReportBal.GetReport(ReportName)
        ' A missing report, or one with a non-positive Id, is replaced by a fresh object. The
        ' assignments below never touch Nothing, and saving creates a new definition instead of a
        ' duplicate lookup miss.
        If eReport Is Nothing OrElse eReport.Id <= 0 Then
            eReport = New eBook.EntityObjects.CLS_ReportInfo
        End If
        ' Name, description, type and SQL are overwritten on every call. Any changes made
        ' elsewhere to these fields of a stored report are replaced the next time it is saved
        ' here.
        eReport.Name = ReportName
        eReport.Description = String.Format("Reporte automático de compras anuales. {0}.", If(Satellite = 0, "GuarData", "CFDVE"))
        ' Every report method in this file stores its report as a cross-tab.
        eReport.ReportType = eBOOK.EntityObjects.CLS_ReportInfo.eReportType.CrossTab
        eReport.SQLStatement = mSQl

        'Se buscan las preguntas.
        Dim qList As New List(Of eBook.EntityObjects.CLS_ReportQuestionInfo)
        Dim QST As eBook.EntityObjects.CLS_ReportQuestionInfo

        ' A single numeric year filter compared with equality, whose HelpId links the prompt to
        ' the year help list from CLS_AniosBAL. Obligatorio is left at its default here, while the
        ' other methods mark their questions as required.
        QST = New eBook.EntityObjects.CLS_ReportQuestionInfo
        QST.FilterName = "Anio"
        QST.FilterPrompt = "Año"
        QST.FieldType = "Number"
        QST.CompareOperator = "="
        QST.HelpId = eBook.BusinessLayer.InternalBooks.CLS_AniosBAL.GetHelp_Anios()
        qList.Add(QST)
        ' Save runs only when the report's ActualizarPorChk flag is set, and it receives the
        ' question list built above. When the flag is clear, nothing changed on eReport in this
        ' method is persisted.
        If eReport.ActualizarPorChk Then
            retVal = ReportBal.Save(eReport, qList)
        End If
        ' A positive Id takes precedence over Save's return value. For example, an existing report
        ' with Id 15 returns 15 whatever Save returned, while a new report whose Id stays 0
        ' returns Save's result, or 0 if Save was skipped.
        If eReport.Id > 0 Then
            retVal = eReport.Id
        Else
            retVal = retVal
        End If

        ' The layout attachment is refreshed under the same flag as the definition, so a report
        ' that is not updated keeps its existing layout file as well.
        If eReport.ActualizarPorChk Then
            Dim RI As Byte()
            ' The embedded layout bytes are chosen by Satellite in the same way as the report
            ' name, so each variant gets its own layout.
            RI = If(Satellite = 0, My.Resources.GuarDataReportComprasAnualProductos, My.Resources.GC_GuarDataReportComprasAnualProductos)
            Dim FABAL As New eBook.BusinessLayer.CLS_FileAttach
            ' The attachment is found by the reports program code and the id resolved above, which
            ' is why this step must come after the id resolution. If retVal is 0, both the lookup
            ' and any new attachment use id 0.
            Dim FA As eBook.EntityObjects.CLS_FileAttachInfo = FABAL.GetFileAttach(eBook.CLS_CtrlProgramsEnum.ADM_Reports, retVal, False)
            If FA Is Nothing OrElse FA.Id <= 0 Then
                ' When no attachment exists yet, a new one is bound to the report through
                ' ProgramSec and IdSec. An existing one keeps its own Id and has its contents
                ' replaced.
                FA = New eBook.EntityObjects.CLS_FileAttachInfo() With {.ProgramSec = eBook.CLS_CtrlProgramsEnum.ADM_Reports, .IdSec = retVal}
            End If
            ' Date, file name and data are reset on each refresh. Satellite 0 gets the plain .rdlx
            ' name, and other values get the .ODD.rdlx name.
            FA.AttachDate = Now
            FA.FileName = If(Satellite = 0, "REPORTE.COMPRAS.ANUAL.PRODUCTOS.POR.TRIMESTRE.rdlx", "REPORTE.COMPRAS.ANUAL.PRODUCTOS.POR.TRIMESTRE.ODD.rdlx")
            FA.FileData = RI
            FABAL.Save(FA)
        End If

        Return retVal

    End Function
    ''' <summary>
    ''' Applies the same create-or-update flow to the customer sales 80/20 report. Its script is
    ''' built from master fields only, and it asks for a required date range instead of a year.
    ''' </summary>
    Public Function GetOrCreateReportVentasCliente8020Generic(ByVal Satellite As Int32, ByVal FieldMaestra As EntityObjects.CLS_gMaestraInfo.FieldNames) As Int32
        Dim retVal As Int32 = 0
        Dim mBAL As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
        Dim mSQl As String

        'Busco el reporte dinamico.
        mSQl = gMaestraDAL.GerReporteVentasClientes8020GenericScript(Satellite, FieldMaestra)

        Dim ReportBal As New eBook.BusinessLayer.CLS_ReportBAL
        Dim ReportName As String
        ReportName = If(Satellite = 0, "REPORTE.VENTAS.CLIENTE.80.20", "REPORTE.VENTAS.CLIENTE.80.20.CFDVE")
        ' Looking up by the fixed name keeps one stored definition per variant. A missing or
        ' non-positive result starts a new one, as in the annual purchases method.
        Dim eReport As eBook.EntityObjects.CLS_ReportInfo = ReportBal.GetReport(ReportName)
        If eReport Is Nothing OrElse eReport.Id <= 0 Then
            eReport = New eBook.EntityObjects.CLS_ReportInfo
        End If
        eReport.Name = ReportName
        eReport.Description = String.Format("Reporte automático de compras anuales. {0}.", If(Satellite = 0, "GuarData", "CFDVE"))
        eReport.ReportType = eBOOK.EntityObjects.CLS_ReportInfo.eReportType.CrossTab
        eReport.SQLStatement = mSQl

        'Se buscan las preguntas.
        Dim qList As New List(Of eBook.EntityObjects.CLS_ReportQuestionInfo)
        Dim QST As eBook.EntityObjects.CLS_ReportQuestionInfo

        ' FHAINI with >= and FHAFIN with <= form an inclusive date range. Both are marked
        ' Obligatorio, so the report needs both bounds before it can run.
        QST = New eBook.EntityObjects.CLS_ReportQuestionInfo
        QST.FilterName = "FHAINI"
        QST.FilterPrompt = "Fecha inicial"
        QST.FieldType = "Date"
        QST.CompareOperator = ">="
        QST.Obligatorio = True
        qList.Add(QST)
        QST = New eBook.EntityObjects.CLS_ReportQuestionInfo
        QST.FilterName = "FHAFIN"
        QST.FilterPrompt = "Fecha final"
        QST.FieldType = "Date"
        QST.CompareOperator = "<="
        QST.Obligatorio = True
        qList.Add(QST)

        ' Saving and id resolution follow the same rules as the annual purchases method: a
        ' positive Id overrides Save's result, and 0 is returned when nothing applies.
        If eReport.ActualizarPorChk Then
            retVal = ReportBal.Save(eReport, qList)
        End If
        If eReport.Id > 0 Then
            retVal = eReport.Id
        Else
            retVal = retVal
        End If

        If eReport.ActualizarPorChk Then
            Dim RI As Byte()
            ' Satellite 0 takes the Generic2p GuarData layout, and other values take the GC_
            ' resource of the same name.
            RI = If(Satellite = 0, My.Resources.GuarDataReporteComprasProductosGeneric2p, My.Resources.GC_GuarDataReporteComprasProductosGeneric2p)
            Dim FABAL As New eBook.BusinessLayer.CLS_FileAttach
            ' The lookup is keyed on the id resolved just above, so the layout always attaches to
            ' whatever id this call will return.
            Dim FA As eBook.EntityObjects.CLS_FileAttachInfo = FABAL.GetFileAttach(eBook.CLS_CtrlProgramsEnum.ADM_Reports, retVal, False)
            If FA Is Nothing OrElse FA.Id <= 0 Then
                FA = New eBook.EntityObjects.CLS_FileAttachInfo() With {.ProgramSec = eBook.CLS_CtrlProgramsEnum.ADM_Reports, .IdSec = retVal}
            End If
            ' The attachment date, name and bytes are rewritten whenever the flag is set, even if
            ' the stored file is already identical.
            FA.AttachDate = Now
            FA.FileName = If(Satellite = 0, "REPORTE.COMPRAS.CLIENTE.80.20.rdlx", "REPORTE.COMPRAS.CLIENTE.80.20.ODD.rdlx")
            FA.FileData = RI
            FABAL.Save(FA)
        End If

        Return retVal

    End Function
    ''' <summary>
    ''' Applies the flow to the supplier purchases 80/20 report. The script comes from master and
    ''' voucher fields, it uses the same required inclusive date range, and its layout comes from
    ''' the Generic resource pair.
    ''' </summary>
    Public Function GetOrCreateReportComprasProveedores8020Generic(ByVal Satellite As Int32, ByVal FieldMaestra As EntityObjects.CLS_gMaestraInfo.FieldNames, ByVal FieldComprobante As EntityObjects.CLS_gComprobanteInfo.FieldNames) As Int32
        Dim retVal As Int32 = 0
        Dim mBAL As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
        Dim mSQl As String

        'Busco el reporte dinamico.
        mSQl = gMaestraDAL.GerReporteComprasProveedores8020GenericScript(Satellite, FieldMaestra, FieldComprobante)

        Dim ReportBal As New eBook.BusinessLayer.CLS_ReportBAL
        Dim ReportName As String
        ' Satellite 0 stores REPORTE.COMPRAS.PROVEEDOR.80.20, and any other value stores the
        ' .CFDVE form.
        ReportName = If(Satellite = 0, "REPORTE.COMPRAS.PROVEEDOR.80.20", "REPORTE.COMPRAS.PROVEEDOR.80.20.CFDVE")
        Dim eReport As eBook.EntityObjects.CLS_ReportInfo = ReportBal.GetReport(ReportName)
        If eReport Is Nothing OrElse eReport.Id <= 0 Then
            eReport = New eBook.EntityObjects.CLS_ReportInfo
        End If
        eReport.Name = ReportName
        eReport.Description = String.Format("Reporte automático de compras anuales. {0}.", If(Satellite = 0, "GuarData", "CFDVE"))
        eReport.ReportType = eBOOK.EntityObjects.CLS_ReportInfo.eReportType.CrossTab
        eReport.SQLStatement = mSQl

        'Se buscan las preguntas.
        Dim qList As New List(Of eBook.EntityObjects.CLS_ReportQuestionInfo)
        Dim QST As eBook.EntityObjects.CLS_ReportQuestionInfo

        QST = New eBook.EntityObjects.CLS_ReportQuestionInfo
        QST.FilterName = "FHAINI"
        QST.FilterPrompt = "Fecha inicial"
        QST.FieldType = "Date"
        QST.CompareOperator = ">="
        QST.Obligatorio = True
        qList.Add(QST)
        QST = New eBook.EntityObjects.CLS_ReportQuestionInfo
        QST.FilterName = "FHAFIN"
        QST.FilterPrompt = "Fecha final"
        QST.FieldType = "Date"
        QST.CompareOperator = "<="
        QST.Obligatorio = True
        qList.Add(QST)

        ' The definition, with both date questions, is saved only when ActualizarPorChk is set on
        ' the report object.
        If eReport.ActualizarPorChk Then
            retVal = ReportBal.Save(eReport, qList)
        End If
        If eReport.Id > 0 Then
            retVal = eReport.Id
        Else
            retVal = retVal
        End If

        If eReport.ActualizarPorChk Then
            Dim RI As Byte()
            ' The layout bytes and the file name below switch together on Satellite, so a CFDVE
            ' report always carries the CFDVE layout.
            RI = If(Satellite = 0, My.Resources.GuarDataReporteComprasProductosGeneric, My.Resources.GC_GuarDataReporteComprasProductosGeneric)
            Dim FABAL As New eBook.BusinessLayer.CLS_FileAttach
            Dim FA As eBook.EntityObjects.CLS_FileAttachInfo = FABAL.GetFileAttach(eBook.CLS_CtrlProgramsEnum.ADM_Reports, retVal, False)
            If FA Is Nothing OrElse FA.Id <= 0 Then
                FA = New eBook.EntityObjects.CLS_FileAttachInfo() With {.ProgramSec = eBook.CLS_CtrlProgramsEnum.ADM_Reports, .IdSec = retVal}
            End If
            FA.AttachDate = Now
            FA.FileName = If(Satellite = 0, "REPORTE.COMPRAS.PROVEEDOR.80.20.rdlx", "REPORTE.COMPRAS.PROVEEDOR.80.20.ODD.rdlx")
            FA.FileData = RI
            FABAL.Save(FA)
        End If

        Return retVal

    End Function
    ''' <summary>
    ''' Forwards all nineteen arguments unchanged and in the same order to
    ''' fp.ImportarFenreVikGuardata, and returns its string result as is. Nothing is validated or
    ''' converted at this level. Here FHAINI and FHAFIN are Int32 values, not the Date filters used
    ''' by the report questions.
    ''' </summary>
    Public Function ImportarFenreVikGuardata(ByVal FHAINI As Int32, ByVal FHAFIN As Int32, ByVal m_Servidor As String, ByVal m_protocolo As String, ByVal m_puerto As String, ByVal m_Service_Name As String, ByVal m_database As String, ByVal m_usuario As String, ByVal m_password As String, ByVal Origen As String, ByVal PaqueteOracle As String, ByVal FuncionProveedores As String, ByVal Procedimiento As String, ByVal MultiEmpresa As Integer, ByVal LicenciaM As String, ByVal Id_proyecto As Integer, ByVal ConexionStringNuevo As String, TablaActiva As String, ByVal RFC_Empresa As String) As String

        Return Me.fp.ImportarFenreVikGuardata(FHAINI, FHAFIN, m_Servidor, m_protocolo, m_puerto, m_Service_Name, m_database, m_usuario, m_password, Origen, PaqueteOracle, FuncionProveedores, Procedimiento, MultiEmpresa, LicenciaM, Id_proyecto, ConexionStringNuevo, TablaActiva, RFC_Empresa)

    End Function
    ''' <summary>
    ''' Applies the flow to the product purchases 80/20 report. Its script takes master, voucher and
    ''' voucher-detail fields, and the rest of the flow matches the supplier report.
    ''' </summary>
    Public Function GetOrCreateReportComprasProductos8020Generic(ByVal Satellite As Int32, ByVal FieldMaestra As EntityObjects.CLS_gMaestraInfo.FieldNames, ByVal FieldComprobante As EntityObjects.CLS_gComprobanteInfo.FieldNames, ByVal FieldsComprobanteDet As EntityObjects.CLS_gComprobanteDetalleInfo.FieldNames) As Int32
        Dim retVal As Int32 = 0
        Dim mBAL As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
        Dim mSQl As String

        'Busco el reporte dinamico.
        mSQl = gMaestraDAL.GerReporteComprasProductos8020GenericScript(Satellite, FieldMaestra, FieldComprobante, FieldsComprobanteDet)

        Dim ReportBal As New eBook.BusinessLayer.CLS_ReportBAL
        Dim ReportName As String
        ' Satellite 0 stores REPORTE.COMPRAS.PRODUCTOS.80.20, and other values store the .CFDVE
        ' variant.
        ReportName = If(Satellite = 0, "REPORTE.COMPRAS.PRODUCTOS.80.20", "REPORTE.COMPRAS.PRODUCTOS.80.20.CFDVE")
        Dim eReport As eBook.EntityObjects.CLS_ReportInfo = ReportBal.GetReport(ReportName)
        If eReport Is Nothing OrElse eReport.Id <= 0 Then
            eReport = New eBook.EntityObjects.CLS_ReportInfo
        End If
        eReport.Name = ReportName
        eReport.Description = String.Format("Reporte automático de compras anuales. {0}.", If(Satellite = 0, "GuarData", "CFDVE"))
        eReport.ReportType = eBOOK.EntityObjects.CLS_ReportInfo.eReportType.CrossTab
        eReport.SQLStatement = mSQl

        'Se buscan las preguntas.
        Dim qList As New List(Of eBook.EntityObjects.CLS_ReportQuestionInfo)
        Dim QST As eBook.EntityObjects.CLS_ReportQuestionInfo

        QST = New eBook.EntityObjects.CLS_ReportQuestionInfo
        QST.FilterName = "FHAINI"
        QST.FilterPrompt = "Fecha inicial"
        QST.FieldType = "Date"
        QST.CompareOperator = ">="
        QST.Obligatorio = True
        qList.Add(QST)
        QST = New eBook.EntityObjects.CLS_ReportQuestionInfo
        QST.FilterName = "FHAFIN"
        QST.FilterPrompt = "Fecha final"
        QST.FieldType = "Date"
        QST.CompareOperator = "<="
        QST.Obligatorio = True
        qList.Add(QST)

        ' When the flag is clear, retVal can still become the stored Id through the check below,
        ' so callers can get an id without any save.
        If eReport.ActualizarPorChk Then
            retVal = ReportBal.Save(eReport, qList)
        End If
        If eReport.Id > 0 Then
            retVal = eReport.Id
        Else
            retVal = retVal
        End If

        If eReport.ActualizarPorChk Then
            Dim RI As Byte()
            ' The GuarDataReportComprasProductos pair is used for this layout, chosen by Satellite
            ' as usual.
            RI = If(Satellite = 0, My.Resources.GuarDataReportComprasProductos, My.Resources.GC_GuarDataReportComprasProductos)
            Dim FABAL As New eBook.BusinessLayer.CLS_FileAttach
            Dim FA As eBook.EntityObjects.CLS_FileAttachInfo = FABAL.GetFileAttach(eBook.CLS_CtrlProgramsEnum.ADM_Reports, retVal, False)
            If FA Is Nothing OrElse FA.Id <= 0 Then
                FA = New eBook.EntityObjects.CLS_FileAttachInfo() With {.ProgramSec = eBook.CLS_CtrlProgramsEnum.ADM_Reports, .IdSec = retVal}
            End If
            FA.AttachDate = Now
            FA.FileName = If(Satellite = 0, "REPORTE.COMPRAS.PRODUCTOS.80.20.rdlx", "REPORTE.COMPRAS.PRODUCTOS.80.20.ODD.rdlx")
            FA.FileData = RI
            FABAL.Save(FA)
        End If

        Return retVal

    End Function
    ''' <summary>
    ''' Builds the income-versus-expense report. Unlike the other report methods, it takes no field
    ''' selections and does not call gMaestraDAL, so the stored SQL statement is a fixed bracketed
    ''' name.
    ''' </summary>
    Public Function GetOrCreateReportIngresosVsEgresosGeneric(ByVal Satellite As Int32) As Int32
        Dim retVal As Int32 = 0
        Dim mBAL As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
        Dim mSQl As String

        'Busco el reporte dinamico.
        mSQl = If(Satellite = 0, "[SQL_INGRESOS_VS_EGRESOS]", "[SQL_INGRESOS_VS_EGRESOS_CFDVE]")

        Dim ReportBal As New eBook.BusinessLayer.CLS_ReportBAL
        Dim ReportName As String
        ReportName = If(Satellite = 0, "REPORTE.INGRESOS.VS.EGRESOS", "REPORTE.INGRESOS.VS.EGRESOS.CFDVE")
        Dim eReport As eBook.EntityObjects.CLS_ReportInfo = ReportBal.GetReport(ReportName)
        If eReport Is Nothing OrElse eReport.Id <= 0 Then
            eReport = New eBook.EntityObjects.CLS_ReportInfo
        End If
        eReport.Name = ReportName
        eReport.Description = String.Format("Reporte automático de compras anuales. {0}.", If(Satellite = 0, "GuarData", "CFDVE"))
        eReport.ReportType = eBOOK.EntityObjects.CLS_ReportInfo.eReportType.CrossTab
        eReport.SQLStatement = mSQl

        'Se buscan las preguntas.
        Dim qList As New List(Of eBook.EntityObjects.CLS_ReportQuestionInfo)
        Dim QST As eBook.EntityObjects.CLS_ReportQuestionInfo

        ' A required numeric year with equality and no help list, unlike the optional year
        ' question with a help list in the annual purchases method.
        QST = New eBook.EntityObjects.CLS_ReportQuestionInfo
        QST.FilterName = "Anio"
        QST.FilterPrompt = "Año"
        QST.FieldType = "Number"
        QST.CompareOperator = "="
        QST.Obligatorio = True
        qList.Add(QST)

        If eReport.ActualizarPorChk Then
            retVal = ReportBal.Save(eReport, qList)
        End If
        If eReport.Id > 0 Then
            retVal = eReport.Id
        Else
            retVal = retVal
        End If

        ' The income/expense layout pair is refreshed under the same flag as the definition.
        If eReport.ActualizarPorChk Then
            Dim RI As Byte()
            RI = If(Satellite = 0, My.Resources.GuarDataReportIngresosEgresos, My.Resources.GC_GuarDataReportIngresosEgresos)
            Dim FABAL As New eBook.BusinessLayer.CLS_FileAttach
            ' The attachment is located by the id resolved above. A new report that is neither
            ' saved nor given an Id therefore looks up id 0.
            Dim FA As eBook.EntityObjects.CLS_FileAttachInfo = FABAL.GetFileAttach(eBook.CLS_CtrlProgramsEnum.ADM_Reports, retVal, False)
            If FA Is Nothing OrElse FA.Id <= 0 Then
                FA = New eBook.EntityObjects.CLS_FileAttachInfo() With {.ProgramSec = eBook.CLS_CtrlProgramsEnum.ADM_Reports, .IdSec = retVal}
            End If
            FA.AttachDate = Now
            FA.FileName = If(Satellite = 0, "REPORTE.INGRESOS.VS.EGRESOS.rdlx", "REPORTE.INGRESOS.VS.EGRESOS.ODD.rdlx")
            FA.FileData = RI
            FABAL.Save(FA)
        End If

        Return retVal

    End Function
    ''' <summary>
    ''' Applies the flow to the product sales 80/20 report. The script uses master and
    ''' voucher-detail fields but no voucher-header fields, and it has the same required date range.
    ''' </summary>
    Public Function GetOrCreateReportVentasProducto8020Generic(ByVal Satellite As Int32, ByVal FieldMaestra As EntityObjects.CLS_gMaestraInfo.FieldNames, ByVal FieldsComprobanteDet As EntityObjects.CLS_gComprobanteDetalleInfo.FieldNames) As Int32
        Dim retVal As Int32 = 0
        Dim mBAL As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
        Dim mSQl As String

        'Busco el reporte dinamico.
        mSQl = gMaestraDAL.GerReporteVentasProductos8020GenericScript(Satellite, FieldMaestra, FieldsComprobanteDet)

        Dim ReportBal As New eBook.BusinessLayer.CLS_ReportBAL
        Dim ReportName As String
        ' Satellite 0 stores REPORTE.VENTAS.PRODUCTO.80.20, and other values store the .CFDVE
        ' form.
        ReportName = If(Satellite = 0, "REPORTE.VENTAS.PRODUCTO.80.20", "REPORTE.VENTAS.PRODUCTO.80.20.CFDVE")
        Dim eReport As eBook.EntityObjects.CLS_ReportInfo = ReportBal.GetReport(ReportName)
        If eReport Is Nothing OrElse eReport.Id <= 0 Then
            eReport = New eBook.EntityObjects.CLS_ReportInfo
        End If
        eReport.Name = ReportName
        eReport.Description = String.Format("Reporte automático de compras anuales. {0}.", If(Satellite = 0, "GuarData", "CFDVE"))
        eReport.ReportType = eBOOK.EntityObjects.CLS_ReportInfo.eReportType.CrossTab
        eReport.SQLStatement = mSQl

        'Se buscan las preguntas.
        Dim qList As New List(Of eBook.EntityObjects.CLS_ReportQuestionInfo)
        Dim QST As eBook.EntityObjects.CLS_ReportQuestionInfo

        QST = New eBook.EntityObjects.CLS_ReportQuestionInfo
        QST.FilterName = "FHAINI"
        QST.FilterPrompt = "Fecha inicial"
        QST.FieldType = "Date"
        QST.CompareOperator = ">="
        QST.Obligatorio = True
        qList.Add(QST)
        QST = New eBook.EntityObjects.CLS_ReportQuestionInfo
        QST.FilterName = "FHAFIN"
        QST.FilterPrompt = "Fecha final"
        QST.FieldType = "Date"
        QST.CompareOperator = "<="
        QST.Obligatorio = True
        qList.Add(QST)

        If eReport.ActualizarPorChk Then
            retVal = ReportBal.Save(eReport, qList)
        End If
        If eReport.Id > 0 Then
            retVal = eReport.Id
        Else
            retVal = retVal
        End If

        If eReport.ActualizarPorChk Then
            Dim RI As Byte()
            ' Satellite picks between the GuarData and GC_ versions of the Generic sales layout.
            RI = If(Satellite = 0, My.Resources.GuarDataReporteVentasProductosGeneric, My.Resources.GC_GuarDataReporteVentasProductosGeneric)
            Dim FABAL As New eBook.BusinessLayer.CLS_FileAttach
            Dim FA As eBook.EntityObjects.CLS_FileAttachInfo = FABAL.GetFileAttach(eBook.CLS_CtrlProgramsEnum.ADM_Reports, retVal, False)
            If FA Is Nothing OrElse FA.Id <= 0 Then
                FA = New eBook.EntityObjects.CLS_FileAttachInfo() With {.ProgramSec = eBook.CLS_CtrlProgramsEnum.ADM_Reports, .IdSec = retVal}
            End If
            FA.AttachDate = Now
            FA.FileName = If(Satellite = 0, "REPORTE.VENTAS.PRODUCTO.80.20.rdlx", "REPORTE.VENTAS.PRODUCTO.80.20.ODD.rdlx")
            FA.FileData = RI
            FABAL.Save(FA)
        End If

        Return retVal

    End Function
    ''' <summary>
    ''' Creates the second annual products report. Its script uses master, voucher and
    ''' voucher-detail fields, it asks two required year questions, and it has its own layout
    ''' resource pair.
    ''' </summary>
    Public Function GetOrCreateReportProductsAnual2Generic(ByVal Satellite As Int32, ByVal FieldMaestra As EntityObjects.CLS_gMaestraInfo.FieldNames, ByVal FieldComprobante As EntityObjects.CLS_gComprobanteInfo.FieldNames, FieldsComprobanteDet As EntityObjects.CLS_gComprobanteDetalleInfo.FieldNames) As Int32
        Dim retVal As Int32 = 0
        Dim mBAL As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
        Dim mSQl As String

        'Busco el reporte dinamico.
        mSQl = gMaestraDAL.GerReporteProductsAnual2GenericScript(Satellite, FieldMaestra, FieldComprobante, FieldsComprobanteDet)

        Dim ReportBal As New eBook.BusinessLayer.CLS_ReportBAL
        Dim ReportName As String
        ReportName = If(Satellite = 0, "REPORTE.ANUAL.PRODUCTOS.2", "REPORTE.ANUAL.PRODUCTOS.2.CFDVE")
        Dim eReport As eBook.EntityObjects.CLS_ReportInfo = ReportBal.GetReport(ReportName)
        If eReport Is Nothing OrElse eReport.Id <= 0 Then
            eReport = New eBook.EntityObjects.CLS_ReportInfo
        End If
        eReport.Name = ReportName
        eReport.Description = String.Format("Reporte automático de compras anuales. {0}.", If(Satellite = 0, "GuarData", "CFDVE"))
        eReport.ReportType = eBOOK.EntityObjects.CLS_ReportInfo.eReportType.CrossTab
        eReport.SQLStatement = mSQl

        'Se buscan las preguntas.
        Dim qList As New List(Of eBook.EntityObjects.CLS_ReportQuestionInfo)
        Dim QST As eBook.EntityObjects.CLS_ReportQuestionInfo

        ' ID_HELP_ANIO offers year choices through the help list returned by GetHelp_Anios, while
        ' Anio below takes a typed number. Both compare with equality.
        QST = New eBook.EntityObjects.CLS_ReportQuestionInfo
        QST.FilterName = "ID_HELP_ANIO"
        QST.FilterPrompt = "Año(s)"
        QST.FieldType = "Enum"
        QST.CompareOperator = "="
        QST.Obligatorio = True
        QST.HelpId = GetHelp_Anios()
        qList.Add(QST)

        QST = New eBook.EntityObjects.CLS_ReportQuestionInfo
        QST.FilterName = "Anio"
        QST.FilterPrompt = "Año"
        QST.FieldType = "Number"
        QST.CompareOperator = "="
        QST.Obligatorio = True
        qList.Add(QST)

        ' Both year questions are passed to Save together, and only when the ActualizarPorChk flag
        ' is set.
        If eReport.ActualizarPorChk Then
            retVal = ReportBal.Save(eReport, qList)
        End If
        If eReport.Id > 0 Then
            retVal = eReport.Id
        Else
            retVal = retVal
        End If

        If eReport.ActualizarPorChk Then
            Dim RI As Byte()
            ' This layout comes from the AnualComprasProductosGeneric2 resource pair, and the file
            ' name follows the report name.
            RI = If(Satellite = 0, My.Resources.GuarDataReportAnualComprasProductosGeneric2, My.Resources.GC_GuarDataReportAnualComprasProductosGeneric2)
            Dim FABAL As New eBook.BusinessLayer.CLS_FileAttach
            Dim FA As eBook.EntityObjects.CLS_FileAttachInfo = FABAL.GetFileAttach(eBook.CLS_CtrlProgramsEnum.ADM_Reports, retVal, False)
            If FA Is Nothing OrElse FA.Id <= 0 Then
                FA = New eBook.EntityObjects.CLS_FileAttachInfo() With {.ProgramSec = eBook.CLS_CtrlProgramsEnum.ADM_Reports, .IdSec = retVal}
            End If
            FA.AttachDate = Now
            FA.FileName = If(Satellite = 0, "REPORTE.ANUAL.PRODUCTOS.2.rdlx", "REPORTE.ANUAL.PRODUCTOS.2.ODD.rdlx")
            FA.FileData = RI
            FABAL.Save(FA)
        End If

        Return retVal

    End Function
    ''' <summary>
    ''' Creates the client/supplier report. It differs from the other report methods: it never
    ''' checks ActualizarPorChk and writes no layout attachment, so only the definition and its
    ''' questions are saved.
    ''' </summary>
    Public Function GetOrCreateReportClientSuplierGeneric(ByVal Satellite As Int32, ByVal FieldMaestra As EntityObjects.CLS_gMaestraInfo.FieldNames) As Int32
        Dim retVal As Int32 = 0
        Dim mBAL As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
        Dim mSQl As String

        'Busco el reporte dinamico.
        mSQl = gMaestraDAL.GerReporteClientSuplierGenericScript(Satellite, FieldMaestra)

        Dim ReportBal As New eBook.BusinessLayer.CLS_ReportBAL
        Dim ReportName As String
        ' Satellite 0 stores REPORTE.CLIENTE.PROVEEDOR, and other values store the .CFDVE form.
        ReportName = If(Satellite = 0, "REPORTE.CLIENTE.PROVEEDOR", "REPORTE.CLIENTE.PROVEEDOR.CFDVE")
        Dim eReport As eBook.EntityObjects.CLS_ReportInfo = ReportBal.GetReport(ReportName)
        If eReport Is Nothing OrElse eReport.Id <= 0 Then
            eReport = New eBook.EntityObjects.CLS_ReportInfo
        End If
        eReport.Name = ReportName
        eReport.Description = String.Format("Reporte automático de ventas y compras por cliente.proveedor. {0}.", If(Satellite = 0, "GuarData", "CFDVE"))
        eReport.ReportType = eBOOK.EntityObjects.CLS_ReportInfo.eReportType.CrossTab
        eReport.SQLStatement = mSQl

        'Se buscan las preguntas.
        Dim qList As New List(Of eBook.EntityObjects.CLS_ReportQuestionInfo)
        Dim QST As eBook.EntityObjects.CLS_ReportQuestionInfo

        ' eReport cannot be Nothing here because of the replacement above, so this branch is taken
        ' on every call. The questions are rebuilt and Save runs each time, and retVal is Save's
        ' return value rather than the report's Id.
        If eReport IsNot Nothing Or eReport.Id <= 0 Then
            QST = New eBook.EntityObjects.CLS_ReportQuestionInfo
            QST.FilterName = "Anio"
            QST.FilterPrompt = "Año"
            QST.FieldType = "Number"
            QST.CompareOperator = "="
            QST.Obligatorio = True
            qList.Add(QST)

            ' The questions are added as Anio first and then ID_HELP_ANIO, the reverse of the
            ' order in the second annual products method.
            QST = New eBook.EntityObjects.CLS_ReportQuestionInfo
            QST.FilterName = "ID_HELP_ANIO"
            QST.FilterPrompt = "Año(s)"
            QST.FieldType = "Enum"
            QST.CompareOperator = "="
            QST.Obligatorio = True
            QST.HelpId = GetHelp_Anios()
            qList.Add(QST)

            retVal = ReportBal.Save(eReport, qList)
        Else
            retVal = eReport.Id
        End If

        Return retVal

    End Function
#End Region
#End Region

End Class
End Namespace
