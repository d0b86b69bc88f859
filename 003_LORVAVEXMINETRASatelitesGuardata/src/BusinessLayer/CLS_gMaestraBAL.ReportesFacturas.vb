' Registers or refreshes query-based report definitions for stored CFDI data, and forwards some
' index and cancellation work to lower layers. Each report method follows the same path. It builds
' or loads SQL text, looks up an existing report by name through CLS_ReportBAL, and overwrites
' that report's name, description, type and SQL. It then attaches a list of filter questions,
' saves through CLS_ReportBAL, and returns an integer report id. The Satellite argument picks
' between two resource sets throughout: the value 0 takes the first branch of every If, and any
' other value takes the second. The annual generic report also stores a report-layout byte
' resource as a file attachment keyed by the report id, so it must run after the report has been
' saved.
Option Infer Off
Imports System
Imports System.Collections.Generic
Imports System.Xml.Serialization
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks

Namespace BusinessLayer

    Partial Public Class CLS_gMaestraBAL

#Region " Methods "

        ''' <summary>
        ''' Método utilizado para actualizar y limpiar los campos seleccionados de un comprobante CFDI en el lado del Satélite.
        ''' </summary>
        ''' <param name="MaestraInfo"></param>
        ''' <param name="FieldName"></param>
        Public Overridable Function CancelOnSatellite(ByVal MaestraInfo As CLS_gMaestraInfo,
                                                      ByVal FieldName As CLS_gMaestraInfo.FieldNames) As Boolean
            ' Returns the gMaestraDAL result unchanged, so both the field clearing and the Boolean
            ' outcome come from the data layer.
            Return Me.gMaestraDAL.CancelOnSatellite(MaestraInfo, FieldName)
        End Function

        Public Overridable Function CreateAnioMesOrigenIndex() As Boolean
            Return Me.fp.CreateAnioMesOrigenIndex()
        End Function

        Public Overridable Function BuidQueryAnioMesOrigenIndex() As String
            Return Me.fp.BuidQueryAnioMesOrigenIndex()
        End Function

        Public Overridable Function CreateResumenAnualIndex() As Boolean
            Return Me.fp.CreateResumenAnualIndex()
        End Function

        Public Overridable Function BuildQueryResumenAnualIndex() As String
            Return Me.fp.BuildQueryResumenAnualIndex()
        End Function

        Public Overridable Function CreateComprobantesImportadosIndex() As Boolean
            Return Me.fp.CreateComprobantesImportadosIndex()
        End Function

        Public Overridable Function BuildQueryComprobantesImportadosIndex() As String
            Return Me.fp.BuildQueryComprobantesImportadosIndex()
        End Function

        Public Overridable Function CreateComprobantesConPagoIndex() As Boolean
            Return Me.fp.CreateComprobantesConPagoIndex()
        End Function

        Public Overridable Function BuildQueryComprobantesConPagoIndex() As String
            Return Me.fp.BuildQueryComprobantesConPagoIndex()
        End Function

        ''' <summary>
        ''' Reporte que extrae los cfdi creados para ver con mayor detalle la información.
        ''' </summary>
        ''' <param name="Satellite"></param>
        ''' <returns></returns>
        Public Function GerCreateGenericReporteFacturasDetallado(ByVal Satellite As Integer) As Object
            ' Stays 0 unless Save or an existing report id supplies a value, so 0 is what callers
            ' see when neither happens.
            Dim IdRepo As Integer = 0
            Dim mMaestraDAL As New CLS_MAESTRA
            ' The query comes straight from a resource, not from gMaestraDAL, and Satellite 0
            ' takes the _310 script while every other value takes _330.
            Dim query As String = If(Satellite = 0, My.Resources.sReporteFacturasCreadasDetallado_310, My.Resources.sReporteFacturasCreadasDetallado1_330)
            Dim reportbll As New CLS_ReportBAL
            Dim reportName As String = String.Empty
            ' Only 0 and 1 map to a name. Any other Satellite leaves reportName empty even though
            ' the query above has already taken the _330 branch.
            If Satellite = 0 Then reportName = My.Resources.sReporteFacturasCreadasDetallado_410
            If Satellite = 1 Then reportName = My.Resources.sReporteFacturasCreadasDetallado_411
            ' The lookup by name is what makes this get-or-create. A missing result or a
            ' non-positive Id both fall back to a fresh CLS_ReportInfo, so Save then sees an
            ' object without a stored id.
            Dim reportInfo As CLS_ReportInfo = reportbll.GetReport(reportName)
            If reportInfo Is Nothing OrElse reportInfo.Id <= 0 Then
                reportInfo = New CLS_ReportInfo
            End If
            ' Name, description, type and SQL are reassigned even on an existing report, so each
            ' call overwrites the stored definition with the current resource text.
            reportInfo.Name = reportName
            ' The description format always receives the _410 name as its first argument, even
            ' when Satellite 1 chose _411 as the report name. The second argument is the _00 or
            ' _01 label chosen by Satellite.
            reportInfo.Description = String.Format(My.Resources.sReporteFacturasCreadasDetallado_510, My.Resources.sReporteFacturasCreadasDetallado_410, If(Satellite = 0, My.Resources.sReporteFacturasCreadasDetallado_00, My.Resources.sReporteFacturasCreadasDetallado_01))
            reportInfo.ReportType = CLS_ReportInfo.eReportType.Query
            reportInfo.SQLStatement = query
            ' Forcing this flag True means the Save step below always runs for this report, unlike
            ' the other methods, which leave the flag as loaded or as a new object has it.
            reportInfo.ActualizarPorChk = True

            ' The question list is rebuilt from scratch on every call and handed to Save together
            ' with the report, so its order and contents are what get saved each time.
            Dim ListQuestions As New List(Of CLS_ReportQuestionInfo)
            Dim ReportQuestion As CLS_ReportQuestionInfo
            'PREGUNTAS
            ReportQuestion = New CLS_ReportQuestionInfo
            ' The first two questions share field type _18 and compare operator _10 and differ
            ' only in filter name and prompt.
            ReportQuestion.FilterName = My.Resources.sReporteFacturasCreadasDetallado_03
            ReportQuestion.FilterPrompt = My.Resources.sReporteFacturasCreadasDetallado_02
            ReportQuestion.FieldType = My.Resources.sReporteFacturasCreadasDetallado_18
            ReportQuestion.CompareOperator = My.Resources.sReporteFacturasCreadasDetallado_10
            ListQuestions.Add(ReportQuestion)
            ReportQuestion = New CLS_ReportQuestionInfo
            ReportQuestion.FilterName = My.Resources.sReporteFacturasCreadasDetallado_04
            ReportQuestion.FilterPrompt = My.Resources.sReporteFacturasCreadasDetallado_05
            ReportQuestion.FieldType = My.Resources.sReporteFacturasCreadasDetallado_18
            ReportQuestion.CompareOperator = My.Resources.sReporteFacturasCreadasDetallado_10
            ListQuestions.Add(ReportQuestion)
            ' The third question uses a different field type (_20), carries a default value, and
            ' is the only mandatory one, so the report cannot run without it.
            ReportQuestion = New CLS_ReportQuestionInfo
            ReportQuestion.FilterName = My.Resources.sReporteFacturasCreadasDetallado_31
            ReportQuestion.FilterPrompt = My.Resources.sReporteFacturasCreadasDetallado_30
            ReportQuestion.FieldType = My.Resources.sReporteFacturasCreadasDetallado_20
            ReportQuestion.CompareOperator = My.Resources.sReporteFacturasCreadasDetallado_10
            ReportQuestion.DefaultValue = My.Resources.sReporteFacturasCreadasDetallado_11
            ReportQuestion.Obligatorio = True
            ListQuestions.Add(ReportQuestion)

            ' Save's return becomes the candidate id only when ActualizarPorChk is set. With the
            ' flag cleared, nothing is written and IdRepo stays 0 unless the loaded report already
            ' has an id.
            If reportInfo.ActualizarPorChk Then IdRepo = reportbll.Save(reportInfo, ListQuestions)
            ' An Id already on reportInfo replaces whatever Save returned. For a newly created
            ' definition, Save's return stays in IdRepo unless Save itself has set reportInfo.Id.
            If reportInfo.Id > 0 Then IdRepo = reportInfo.Id
            Return IdRepo
        End Function

        ''' <summary>
        ''' Reporte para ver con mayor detalles los datos del comprobante
        ''' </summary>
        ''' <param name="Satellite"></param>
        ''' <param name="FieldsMaestra"></param>
        ''' <param name="FieldsComprobante"></param>
        ''' <param name="FieldsComprobanteDet"></param>
        ''' <returns></returns>
        Public Function GetOrCreateGetReporteFacturasDetallado(ByVal Satellite As Integer,
                                                               ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames,
                                                               ByVal FieldsComprobante As CLS_gComprobanteInfo.FieldNames,
                                                               ByVal FieldsComprobanteDet As CLS_gComprobanteDetalleInfo.FieldNames) As Integer
            ' Same get-or-create flow as above, but the SQL is built by gMaestraDAL from the three
            ' field-name arguments instead of being read from a resource.
            Dim IdRepo As Integer = 0
            Dim mMaestraDAL As New CLS_MAESTRA
            Dim obj As New CLS_gOrigen
            ' GetOrCreateHelp is called before anything else, so its help id exists before the
            ' questions are built; only the third question receives it.
            Dim HelpId As Integer = obj.GetOrCreateHelp
            ' The data layer receives Satellite and the three field sets, so any difference in
            ' columns or tables between the two branches is decided there, not here.
            Dim query As String = Me.gMaestraDAL.GetFacturasDetallado(Satellite, FieldsMaestra, FieldsComprobante, FieldsComprobanteDet)
            Dim reportbll As New CLS_ReportBAL
            ' The report name comes from the rStrEnviosPorProveedor resources, _310 for Satellite
            ' 0 and _330 otherwise. The name is the lookup key, so changing these resources
            ' creates a new report instead of updating the old one.
            Dim reportName As String = If(Satellite = 0, My.Resources.rStrEnviosPorProveedor_310, My.Resources.rStrEnviosPorProveedor_330)
            Dim reportInfo As CLS_ReportInfo = reportbll.GetReport(reportName)
            If reportInfo Is Nothing OrElse reportInfo.Id <= 0 Then
                reportInfo = New CLS_ReportInfo
            End If
            reportInfo.Name = reportName
            ' The description takes one format argument, the _00 or _01 label, unlike the first
            ' report, which passes two.
            reportInfo.Description = String.Format(My.Resources.rStrEnviosPorProveedor_510, If(Satellite = 0, My.Resources.sReporteFacturasCreadasDetallado_00, My.Resources.sReporteFacturasCreadasDetallado_01))
            reportInfo.ReportType = CLS_ReportInfo.eReportType.Query
            reportInfo.SQLStatement = query

            Dim ListQuestions As New List(Of CLS_ReportQuestionInfo)
            Dim ReportQuestion As CLS_ReportQuestionInfo
            'PREGUNTAS
            ReportQuestion = New CLS_ReportQuestionInfo
            ReportQuestion.FilterName = My.Resources.sReporteFacturasCreadasDetallado_03
            ReportQuestion.FilterPrompt = My.Resources.sReporteFacturasCreadasDetallado_02
            ReportQuestion.FieldType = My.Resources.sReporteFacturasCreadasDetallado_18
            ' These questions reuse the filter names and prompts of the first report but use
            ' compare operator _36 instead of _10.
            ReportQuestion.CompareOperator = My.Resources.rStrEnviosPorProveedor_36
            ListQuestions.Add(ReportQuestion)
            ReportQuestion = New CLS_ReportQuestionInfo
            ReportQuestion.FilterName = My.Resources.sReporteFacturasCreadasDetallado_04
            ReportQuestion.FilterPrompt = My.Resources.sReporteFacturasCreadasDetallado_05
            ReportQuestion.FieldType = My.Resources.sReporteFacturasCreadasDetallado_18
            ReportQuestion.CompareOperator = My.Resources.rStrEnviosPorProveedor_36
            ListQuestions.Add(ReportQuestion)
            ReportQuestion = New CLS_ReportQuestionInfo
            ReportQuestion.FilterName = My.Resources.sReporteFacturasCreadasDetallado_31
            ReportQuestion.FilterPrompt = My.Resources.rStrEnviosPorProveedor_88
            ReportQuestion.FieldType = My.Resources.sReporteFacturasCreadasDetallado_20
            ReportQuestion.CompareOperator = My.Resources.rStrEnviosPorProveedor_36
            ReportQuestion.DefaultValue = My.Resources.sReporteFacturasCreadasDetallado_11
            ' Linking the help id lets the mandatory third filter offer a lookup list built by
            ' CLS_gOrigen.
            ReportQuestion.HelpId = HelpId
            ReportQuestion.Obligatorio = True
            ListQuestions.Add(ReportQuestion)

            ' ActualizarPorChk is not set in this method, so saving depends on the value loaded
            ' with an existing report or on CLS_ReportInfo's own default for a new one.
            If reportInfo.ActualizarPorChk Then IdRepo = reportbll.Save(reportInfo, ListQuestions)
            ' As in the other methods, a positive Id on the loaded report overrides the value Save
            ' returned.
            If reportInfo.Id > 0 Then IdRepo = reportInfo.Id
            Return IdRepo
        End Function

        ''' <summary>
        ''' Same three-question pattern and help link as the detailed report, with the query from
        ''' GetReporteFacturasResumen and no detail-field argument.
        ''' </summary>
        Public Function GetOrCreateGetReporteFacturasResumen(ByVal Satellite As Integer,
                                                             ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames,
                                                             ByVal FieldsComprobante As CLS_gComprobanteInfo.FieldNames) As Integer
            Dim IdRepo As Integer = 0
            Dim mMaestraDAL As New CLS_MAESTRA
            Dim obj As New CLS_gOrigen
            Dim HelpId As Integer = obj.GetOrCreateHelp
            ' Only the master and voucher field sets go to the data layer here, so this query can
            ' draw on fewer sources than the detailed one.
            Dim query As String = Me.gMaestraDAL.GetReporteFacturasResumen(Satellite, FieldsMaestra, FieldsComprobante)
            Dim reportbll As New CLS_ReportBAL
            ' Satellite 0 names the report with rStrListaCfdisPorAnio_310, and any other value
            ' uses rIngresosAnuales as the lookup name.
            Dim reportName As String = If(Satellite = 0, My.Resources.rStrListaCfdisPorAnio_310, My.Resources.rIngresosAnuales)
            Dim reportInfo As CLS_ReportInfo = reportbll.GetReport(reportName)
            If reportInfo Is Nothing OrElse reportInfo.Id <= 0 Then
                reportInfo = New CLS_ReportInfo
            End If
            reportInfo.Name = reportName
            reportInfo.Description = String.Format(My.Resources.rStrListaCfdisPorAnio_510, If(Satellite = 0, My.Resources.sReporteFacturasCreadasDetallado_00, My.Resources.sReporteFacturasCreadasDetallado_01))
            reportInfo.ReportType = CLS_ReportInfo.eReportType.Query
            reportInfo.SQLStatement = query

            Dim ListQuestions As New List(Of CLS_ReportQuestionInfo)
            Dim ReportQuestion As CLS_ReportQuestionInfo
            'PREGUNTAS
            ReportQuestion = New CLS_ReportQuestionInfo
            ReportQuestion.FilterName = My.Resources.sReporteFacturasCreadasDetallado_03
            ReportQuestion.FilterPrompt = My.Resources.sReporteFacturasCreadasDetallado_02
            ReportQuestion.FieldType = My.Resources.sReporteFacturasCreadasDetallado_18
            ReportQuestion.CompareOperator = My.Resources.rStrEnviosPorProveedor_36
            ListQuestions.Add(ReportQuestion)
            ReportQuestion = New CLS_ReportQuestionInfo
            ReportQuestion.FilterName = My.Resources.sReporteFacturasCreadasDetallado_04
            ReportQuestion.FilterPrompt = My.Resources.sReporteFacturasCreadasDetallado_05
            ReportQuestion.FieldType = My.Resources.sReporteFacturasCreadasDetallado_18
            ReportQuestion.CompareOperator = My.Resources.rStrEnviosPorProveedor_36
            ListQuestions.Add(ReportQuestion)
            ReportQuestion = New CLS_ReportQuestionInfo
            ReportQuestion.FilterName = My.Resources.sReporteFacturasCreadasDetallado_31
            ReportQuestion.FilterPrompt = My.Resources.rStrEnviosPorProveedor_88
            ReportQuestion.FieldType = My.Resources.sReporteFacturasCreadasDetallado_20
            ReportQuestion.CompareOperator = My.Resources.rStrEnviosPorProveedor_36
            ReportQuestion.DefaultValue = My.Resources.sReporteFacturasCreadasDetallado_11
            ReportQuestion.HelpId = HelpId
            ReportQuestion.Obligatorio = True
            ListQuestions.Add(ReportQuestion)

            If reportInfo.ActualizarPorChk Then IdRepo = reportbll.Save(reportInfo, ListQuestions)
            If reportInfo.Id > 0 Then IdRepo = reportInfo.Id
            Return IdRepo
        End Function

        ''' <summary>
        ''' Two-question variant: it has no third mandatory filter and no help id, and its first
        ''' filter name differs from the invoice reports.
        ''' </summary>
        Public Function GetOrCreateGetReporteGetVentasCliente_100(ByVal Satellite As Integer,
                                                          ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames,
                                                          ByVal FieldsComprobante As CLS_gComprobanteInfo.FieldNames) As Integer
            Dim IdRepo As Integer = 0
            Dim mMaestraDAL As New CLS_MAESTRA
            ' The query is built by GetReporteGetVentasCliente_100 from the master and voucher
            ' field sets.
            Dim query As String = Me.gMaestraDAL.GetReporteGetVentasCliente_100(Satellite, FieldsMaestra, FieldsComprobante)
            Dim reportbll As New CLS_ReportBAL
            ' Satellite selects between two distinct resource names, so each branch is stored and
            ' updated as a separate report.
            Dim reportName As String = If(Satellite = 0, My.Resources.rStrVentasPorCliente_310, My.Resources.gMaestraBAL_GetOrCreateGetReporteGetVentasCliente_100)
            Dim reportInfo As CLS_ReportInfo = reportbll.GetReport(reportName)
            If reportInfo Is Nothing OrElse reportInfo.Id <= 0 Then
                reportInfo = New CLS_ReportInfo
            End If
            reportInfo.Name = reportName
            reportInfo.Description = String.Format(My.Resources.rStrVentasPorCliente_510, If(Satellite = 0, My.Resources.sReporteFacturasCreadasDetallado_00, My.Resources.sReporteFacturasCreadasDetallado_01))
            reportInfo.ReportType = CLS_ReportInfo.eReportType.Query
            reportInfo.SQLStatement = query

            Dim ListQuestions As New List(Of CLS_ReportQuestionInfo)
            Dim ReportQuestion As CLS_ReportQuestionInfo
            'PREGUNTAS
            ReportQuestion = New CLS_ReportQuestionInfo
            ' This filter name resource is shared with the supplier and product reports below,
            ' while the prompt and field type match the invoice reports.
            ReportQuestion.FilterName = My.Resources.gMaestraBAL_GetOrCreateGetReporteGetVentasCliente_100_01
            ReportQuestion.FilterPrompt = My.Resources.sReporteFacturasCreadasDetallado_02
            ReportQuestion.FieldType = My.Resources.sReporteFacturasCreadasDetallado_18
            ReportQuestion.CompareOperator = My.Resources.rStrEnviosPorProveedor_36
            ListQuestions.Add(ReportQuestion)
            ReportQuestion = New CLS_ReportQuestionInfo
            ReportQuestion.FilterName = My.Resources.rStrEnviosPorProveedor_20
            ReportQuestion.FilterPrompt = My.Resources.sReporteFacturasCreadasDetallado_05
            ReportQuestion.FieldType = My.Resources.sReporteFacturasCreadasDetallado_18
            ReportQuestion.CompareOperator = My.Resources.rStrEnviosPorProveedor_36
            ListQuestions.Add(ReportQuestion)

            ' Saves both questions with the report when ActualizarPorChk is set. The id rule that
            ' follows is the same as in the other methods.
            If reportInfo.ActualizarPorChk Then IdRepo = reportbll.Save(reportInfo, ListQuestions)
            If reportInfo.Id > 0 Then IdRepo = reportInfo.Id
            Return IdRepo
        End Function

        ''' <summary>
        ''' Structured like the customer report above, with the query from
        ''' GetReporteGetComprasProveedor_100. Unlike most methods here, it does not assign a
        ''' Description.
        ''' </summary>
        Public Function GetOrCreateGetReporteGetComprasProveedor_100(ByVal Satellite As Integer,
                                                                     ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames,
                                                                     ByVal FieldsComprobante As CLS_gComprobanteInfo.FieldNames) As Integer
            Dim IdRepo As Integer = 0
            Dim mMaestraDAL As New CLS_MAESTRA
            ' Satellite and both field sets pass through unchanged, so the data layer alone
            ' decides the query shape for each branch.
            Dim query As String = Me.gMaestraDAL.GetReporteGetComprasProveedor_100(Satellite, FieldsMaestra, FieldsComprobante)
            Dim reportbll As New CLS_ReportBAL
            Dim reportName As String = If(Satellite = 0, My.Resources.GetReporteGetComprasProveedor_Name_310, My.Resources.gMaestraBAL_GetOrCreateGetReporteGetComprasProveedor_100)
            Dim reportInfo As CLS_ReportInfo = reportbll.GetReport(reportName)
            If reportInfo Is Nothing OrElse reportInfo.Id <= 0 Then
                reportInfo = New CLS_ReportInfo
            End If
            ' With no Description assignment, an existing report keeps its stored description, and
            ' a new one keeps whatever CLS_ReportInfo starts with.
            reportInfo.Name = reportName
            reportInfo.ReportType = CLS_ReportInfo.eReportType.Query
            reportInfo.SQLStatement = query

            Dim ListQuestions As New List(Of CLS_ReportQuestionInfo)
            Dim ReportQuestion As CLS_ReportQuestionInfo
            'PREGUNTAS
            ReportQuestion = New CLS_ReportQuestionInfo
            ReportQuestion.FilterName = My.Resources.gMaestraBAL_GetOrCreateGetReporteGetVentasCliente_100_01
            ReportQuestion.FilterPrompt = My.Resources.sReporteFacturasCreadasDetallado_02
            ReportQuestion.FieldType = My.Resources.sReporteFacturasCreadasDetallado_18
            ReportQuestion.CompareOperator = My.Resources.rStrEnviosPorProveedor_36
            ListQuestions.Add(ReportQuestion)
            ReportQuestion = New CLS_ReportQuestionInfo
            ReportQuestion.FilterName = My.Resources.rStrEnviosPorProveedor_20
            ReportQuestion.FilterPrompt = My.Resources.sReporteFacturasCreadasDetallado_05
            ReportQuestion.FieldType = My.Resources.sReporteFacturasCreadasDetallado_18
            ReportQuestion.CompareOperator = My.Resources.rStrEnviosPorProveedor_36
            ListQuestions.Add(ReportQuestion)

            If reportInfo.ActualizarPorChk Then IdRepo = reportbll.Save(reportInfo, ListQuestions)
            If reportInfo.Id > 0 Then IdRepo = reportInfo.Id
            Return IdRepo
        End Function

        ''' <summary>
        ''' Same two-question layout as the supplier report, with the query from
        ''' GetReporteGetComprasProducto_100, which also receives the detail field set.
        ''' </summary>
        Public Function GetOrCreateGetReporteGetComprasProducto_100(ByVal Satellite As Integer,
                                                   ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames,
                                                   ByVal FieldsComprobante As CLS_gComprobanteInfo.FieldNames,
                                                   ByVal FieldsComprobanteDet As CLS_gComprobanteDetalleInfo.FieldNames) As Integer
            Dim IdRepo As Integer = 0
            Dim mMaestraDAL As New CLS_MAESTRA
            ' This is the only _100 report that passes the detail field names, so its query can
            ' reach detail-level columns.
            Dim query As String = Me.gMaestraDAL.GetReporteGetComprasProducto_100(Satellite, FieldsMaestra, FieldsComprobante, FieldsComprobanteDet)
            Dim reportbll As New CLS_ReportBAL
            ' For Satellite 0 the name is the GetReporteGetVentasProducto_310 resource, the same
            ' resource the next method uses for non-zero Satellite. The two methods can therefore
            ' resolve to the same stored report and overwrite each other's SQL.
            Dim reportName As String = If(Satellite = 0, My.Resources.GetReporteGetVentasProducto_310, My.Resources.GetReporteGetComprasProducto_310)
            Dim reportInfo As CLS_ReportInfo = reportbll.GetReport(reportName)
            If reportInfo Is Nothing OrElse reportInfo.Id <= 0 Then
                reportInfo = New CLS_ReportInfo
            End If
            reportInfo.Name = reportName
            reportInfo.ReportType = CLS_ReportInfo.eReportType.Query
            reportInfo.SQLStatement = query

            Dim ListQuestions As New List(Of CLS_ReportQuestionInfo)
            Dim ReportQuestion As CLS_ReportQuestionInfo
            'PREGUNTAS
            ReportQuestion = New CLS_ReportQuestionInfo
            ReportQuestion.FilterName = My.Resources.gMaestraBAL_GetOrCreateGetReporteGetVentasCliente_100_01
            ReportQuestion.FilterPrompt = My.Resources.sReporteFacturasCreadasDetallado_02
            ReportQuestion.FieldType = My.Resources.sReporteFacturasCreadasDetallado_18
            ReportQuestion.CompareOperator = My.Resources.rStrEnviosPorProveedor_36
            ListQuestions.Add(ReportQuestion)
            ReportQuestion = New CLS_ReportQuestionInfo
            ReportQuestion.FilterName = My.Resources.rStrEnviosPorProveedor_20
            ReportQuestion.FilterPrompt = My.Resources.sReporteFacturasCreadasDetallado_05
            ReportQuestion.FieldType = My.Resources.sReporteFacturasCreadasDetallado_18
            ReportQuestion.CompareOperator = My.Resources.rStrEnviosPorProveedor_36
            ListQuestions.Add(ReportQuestion)

            If reportInfo.ActualizarPorChk Then IdRepo = reportbll.Save(reportInfo, ListQuestions)
            If reportInfo.Id > 0 Then IdRepo = reportInfo.Id
            Return IdRepo
        End Function

        ''' <summary>
        ''' Two-question report built only from the master field set. It sets no Description, so the
        ''' existing or default description stays.
        ''' </summary>
        Public Function GetOrCreateGetReporteGetVentasProducto_100(ByVal Satellite As Integer,
                                                                   ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames) As Integer
            Dim IdRepo As Integer = 0
            Dim mMaestraDAL As New CLS_MAESTRA
            ' Only Satellite and the master field names reach the data layer for this query.
            Dim query As String = Me.gMaestraDAL.GetReporteGetVentasProducto_100(Satellite, FieldsMaestra)
            Dim reportbll As New CLS_ReportBAL
            ' Satellite 0 uses sREPO_VENTASPORCLIENTE_310 as the lookup name; other values use
            ' GetReporteGetVentasProducto_310 (see the note in the method above).
            Dim reportName As String = If(Satellite = 0, My.Resources.sREPO_VENTASPORCLIENTE_310, My.Resources.GetReporteGetVentasProducto_310)
            Dim reportInfo As CLS_ReportInfo = reportbll.GetReport(reportName)
            If reportInfo Is Nothing OrElse reportInfo.Id <= 0 Then
                reportInfo = New CLS_ReportInfo
            End If
            reportInfo.Name = reportName
            reportInfo.ReportType = CLS_ReportInfo.eReportType.Query
            reportInfo.SQLStatement = query

            Dim ListQuestions As New List(Of CLS_ReportQuestionInfo)
            Dim ReportQuestion As CLS_ReportQuestionInfo
            'PREGUNTAS
            ReportQuestion = New CLS_ReportQuestionInfo
            ReportQuestion.FilterName = My.Resources.gMaestraBAL_GetOrCreateGetReporteGetVentasCliente_100_01
            ReportQuestion.FilterPrompt = My.Resources.sReporteFacturasCreadasDetallado_02
            ReportQuestion.FieldType = My.Resources.sReporteFacturasCreadasDetallado_18
            ReportQuestion.CompareOperator = My.Resources.rStrEnviosPorProveedor_36
            ListQuestions.Add(ReportQuestion)
            ReportQuestion = New CLS_ReportQuestionInfo
            ReportQuestion.FilterName = My.Resources.rStrEnviosPorProveedor_20
            ReportQuestion.FilterPrompt = My.Resources.sReporteFacturasCreadasDetallado_05
            ReportQuestion.FieldType = My.Resources.sReporteFacturasCreadasDetallado_18
            ReportQuestion.CompareOperator = My.Resources.rStrEnviosPorProveedor_36
            ListQuestions.Add(ReportQuestion)

            If reportInfo.ActualizarPorChk Then IdRepo = reportbll.Save(reportInfo, ListQuestions)
            If reportInfo.Id > 0 Then IdRepo = reportInfo.Id
            Return IdRepo
        End Function

        ''' <summary>
        ''' Report with no filter questions. Its query comes from GetReporteGetFacturasDuplicadas
        ''' and depends only on Satellite and the master field set.
        ''' </summary>
        Public Function GetOrCreateGetReporteGetFacturasDuplicadas(ByVal Satellite As Integer,
                                                                   ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames) As Integer
            Dim IdRepo As Integer = 0
            Dim mMaestraDAL As New CLS_MAESTRA
            Dim query As String = Me.gMaestraDAL.GetReporteGetFacturasDuplicadas(Satellite, FieldsMaestra)
            Dim reportbll As New CLS_ReportBAL
            ' For non-zero Satellite the name is built by appending "." and the _01 label to the
            ' base name, giving a separate stored report for each branch without needing its own
            ' resource.
            Dim reportName As String = If(Satellite = 0, My.Resources.sReporteComprobantesDuplicados_Name_310, My.Resources.sReporteComprobantesDuplicados_Name_310 & "." & My.Resources.sReporteFacturasCreadasDetallado_01)
            Dim reportInfo As CLS_ReportInfo = reportbll.GetReport(reportName)
            If reportInfo Is Nothing OrElse reportInfo.Id <= 0 Then
                reportInfo = New CLS_ReportInfo
            End If
            reportInfo.Name = reportName
            reportInfo.Description = String.Format(My.Resources.sReporteComprobantesDuplicados_510, If(Satellite = 0, My.Resources.sReporteFacturasCreadasDetallado_00, My.Resources.sReporteFacturasCreadasDetallado_01))
            reportInfo.ReportType = CLS_ReportInfo.eReportType.Query
            reportInfo.SQLStatement = query

            ' An empty list is still passed to Save, so the saved report has no questions and the
            ' report runs without prompting.
            Dim ListQuestions As New List(Of CLS_ReportQuestionInfo)

            If reportInfo.ActualizarPorChk Then IdRepo = reportbll.Save(reportInfo, ListQuestions)
            If reportInfo.Id > 0 Then IdRepo = reportInfo.Id
            Return IdRepo
        End Function

        ''' <summary>
        ''' Annual report with one filter question. After saving, it also stores a layout file
        ''' attached to the report id.
        ''' </summary>
        Public Function GetOrCreateGetReporteVentasAnualGeneric(ByVal Satellite As Integer,
                                                        ByVal FieldMaestra As CLS_gMaestraInfo.FieldNames,
                                                        ByVal FieldComprobante As CLS_gComprobanteInfo.FieldNames) As Integer
            Dim IdRepo As Integer = 0
            Dim mMaestraDAL As New CLS_MAESTRA
            ' GerReporteVentasAnualScript builds the SQL from Satellite and one master and one
            ' voucher field.
            Dim query As String = Me.gMaestraDAL.GerReporteVentasAnualScript(Satellite, FieldMaestra, FieldComprobante)
            Dim reportbll As New CLS_ReportBAL
            ' Satellite 0 takes the _VENTASANUALES_ name and other values take _COMPRASANUALES_.
            ' The same Satellite test later chooses the matching layout bytes and file name, so
            ' the three choices stay in step.
            Dim reportName As String = If(Satellite = 0, My.Resources.sREPO_VENTASANUALES_GENERIC_310, My.Resources.sREPO_COMPRASANUALES_GENERIC_310)
            Dim reportInfo As CLS_ReportInfo = reportbll.GetReport(reportName)
            If reportInfo Is Nothing OrElse reportInfo.Id <= 0 Then
                reportInfo = New CLS_ReportInfo
            End If
            reportInfo.Name = reportName
            reportInfo.Description = String.Format(My.Resources.sREPO_VENTASANUALES_GENERIC_510, If(Satellite = 0, My.Resources.sReporteFacturasCreadasDetallado_00, My.Resources.sReporteFacturasCreadasDetallado_01))
            reportInfo.ReportType = CLS_ReportInfo.eReportType.Query
            reportInfo.SQLStatement = query

            Dim ListQuestions As New List(Of CLS_ReportQuestionInfo)
            Dim ReportQuestion As CLS_ReportQuestionInfo
            'Preguntas
            ReportQuestion = New CLS_ReportQuestionInfo
            ' The only filter uses its own field type (_06) and a help list from CLS_AniosBAL. It
            ' sets no default value and is not marked mandatory.
            ReportQuestion.FilterName = My.Resources.sFiltroVentasAnuales_18
            ReportQuestion.FilterPrompt = My.Resources.sREPO_VENTASANUALES_GENERIC_02
            ReportQuestion.FieldType = My.Resources.sREPO_VENTASANUALES_GENERIC_06
            ReportQuestion.CompareOperator = My.Resources.rStrEnviosPorProveedor_36
            ' GetHelp_Anios is called as a shared member, so no CLS_AniosBAL instance is needed to
            ' link the help list.
            ReportQuestion.HelpId = CLS_AniosBAL.GetHelp_Anios()
            ListQuestions.Add(ReportQuestion)
            'end preguntas

            If reportInfo.ActualizarPorChk Then IdRepo = reportbll.Save(reportInfo, ListQuestions)
            ' After this line IdRepo is either the existing report's id or Save's return, and the
            ' attachment step below is keyed on that value.
            If reportInfo.Id > 0 Then IdRepo = reportInfo.Id Else IdRepo = IdRepo


            ' The attachment is written only under the same ActualizarPorChk condition as the
            ' report save, so the layout file is refreshed exactly when the definition is.
            If reportInfo.ActualizarPorChk Then
                ' The layout comes from an embedded byte resource that matches the report name
                ' chosen above; it is stored as-is without any conversion.
                Dim VarImage_ As Byte() = If(Satellite = 0, My.Resources.rVentasAnualesGenericRpt_310, My.Resources.rComprasAnualesGenericRpt_310)

                Dim fileBll As New CLS_FileAttach
                ' The lookup is keyed by the ReportEngine module name and the report id. If IdRepo
                ' is still 0 here, both the lookup and any new record use 0 as the id.
                Dim fileInfo As CLS_FileAttachInfo = fileBll.GetFileAttach(ConstantBooks.ModuleName.ReportEngine, IdRepo, False)
                ' When no attachment exists, a new one is created already bound to the module and
                ' report id, so a later call finds and replaces it instead of adding another.
                If fileInfo Is Nothing OrElse fileInfo.Id <= 0 Then
                    fileInfo = New CLS_FileAttachInfo With {
                        .ProgramSec = ConstantBooks.ModuleName.ReportEngine,
                        .IdSec = IdRepo
                    }
                End If
                ' The date, file name and data are overwritten on every run, even when an existing
                ' attachment was found.
                fileInfo.AttachDate = Now
                fileInfo.FileName = If(Satellite = 0, My.Resources.sREPO_VENTASANUALES_GENERIC_04, My.Resources.sREPO_COMPRASANUALES_GENERIC_04)
                fileInfo.FileData = VarImage_
                ' Save's return value is not used, so a failure to store the attachment does not
                ' change the id this method returns.
                fileBll.Save(fileInfo)
            End If
            ' Returns the report id resolved before the attachment step. The attachment's own id
            ' is never returned to the caller.
            Return IdRepo
        End Function

#End Region

    End Class

End Namespace
