' Provides the month, year, UUID and payroll queries over master fiscal records for one part of
' CLS_gMaestraBAL. Nearly every method forwards its arguments unchanged to the shared gMaestraDAL
' object and returns its result. Most of the query wrappers catch any exception and throw a new
' plain Exception with the same message, so callers cannot branch on the original exception type.
' Two methods look up a saved ADO report by name in the eBook reporting layer, overwrite its SQL
' and filter prompts, and persist it only when the report's ActualizarPorChk flag is set.
' GetMaestraOutputFileName builds a file name by replacing <<COLUMN>> placeholders with values
' from one master record.
Imports System.Data.SqlClient
Imports System.Linq
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace BusinessLayer

    Partial Public Class CLS_gMaestraBAL

        ''' <summary>
        ''' Function to get entities from a specific month and year
        ''' </summary>
        Public Function GetEntityObjectsbyMesAño2Dt(
                                                    ByVal Mes As String,
                                                    ByVal Anio As Integer,
                                                    ByVal IncludeXML As Boolean,
                                                    ByVal FieldName As CLS_gMaestraInfo.FieldNames,
                                                    Optional ByVal Origen As String = "'Clientes','Proveedores','Recibos de Nómina'") As DataTable
            ' The default Origen here is a list of single-quoted names, unlike the plain comma
            ' list used by the cancelled and tax methods below; callers must pass Origen in the
            ' form the called DAL method expects.
            Try
                Return gMaestraDAL.GetEntityObjectsbyMesAño2dt(Mes, Anio, IncludeXML, FieldName, Origen)
            Catch ex As Exception
                ' Only the message is carried over, so the original exception type and stack trace
                ' do not reach the caller.
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Function to get an entity data table by UUID
        ''' </summary>
        Public Function GetEntitydtbyUUID(
                                    ByVal IncludeXML As Boolean,
                                    ByVal FieldName As CLS_gMaestraInfo.FieldNames,
                                    ByVal UUID As String,
                                    Optional ByVal Origen As String = "'Clientes','Proveedores','Recibos de Nómina'") As DataTable
            Try
                ' Forwards the UUID, the XML flag, the field set and Origen as given; no trimming
                ' or validation happens here.
                Return gMaestraDAL.GetEntitydtbyUUID(IncludeXML, FieldName, UUID, Origen)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Creates or refreshes the stored payroll report for the "Excel RFC" view and returns its
        ''' Id. The report has three mandatory filters. Repeated calls with the same Satellite find
        ''' and update the same named report.
        ''' </summary>
        Public Function GetOrCreateGetGenericGetNominaExcelRFC(
                                             ByVal Satellite As Integer,
                                             ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames,
                                             ByVal FieldsComprobante As CLS_gComprobanteInfo.FieldNames,
                                             ByVal FieldsRecibo As CLS_ReciboInfo.FieldNames) As Integer

            Dim bReturn As Integer = 0
            Dim MinetraMaestraDAL As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
            Dim eBookReport As CoreFoundation.eBook.EntityObjects.CLS_ReportInfo

            ' The DAL builds the report's SQL text from the satellite and the three field-name
            ' sets; the text is stored verbatim on the report further down.
            Dim SQLStatement As String = gMaestraDAL.GetNominaExcelRFC(Satellite, FieldsMaestra, FieldsComprobante, FieldsRecibo)

            Dim eReportBAL As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL

            '---Primero buscar que no exista el documento
            Dim ReportName As String =
                If(Satellite = gSatelliteType.Guardata_Clientes, "Nomina Clientes Excel RFC", "Nomina Proveedores Excel RFC")

            ' The lookup is by name, which is why both the name and the description depend only on
            ' the client/supplier choice.
            eBookReport = eReportBAL.GetReport(ReportName)

            ' A missing report and a report without a positive Id are both treated as not found,
            ' and a fresh CLS_ReportInfo is used in their place.
            If eBookReport Is Nothing OrElse eBookReport.Id <= 0 Then
                eBookReport = New CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
            End If

            ' Name, description, type and SQL are overwritten on every call, so an existing report
            ' always takes the current SQL from the DAL, though it is saved only when
            ' ActualizarPorChk is set.
            eBookReport.Name = ReportName
            eBookReport.Description =
                String.Format(
                    "Se utiliza para consultar los recibos de nómina de los {0}",
                    If(Satellite = gSatelliteType.Guardata_Clientes, "Clientes", "Proveedores"))
            ' ADO marks the report as running SQLStatement directly.
            eBookReport.ReportType = CoreFoundation.eBook.EntityObjects.CLS_ReportInfo.eReportType.ADO
            eBookReport.SQLStatement = SQLStatement

            '--- Create Reports Questions
            Dim ReportQuestions As New List(Of CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo)
            Dim ReportQuestion As CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo

            'Fecha Emision - Inicio
            ReportQuestion = New CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
            ' The date filters are declared as text (Varchar) rather than date types; the prompt
            ' asks the user for yyyy-MM-dd.
            ReportQuestion.FilterName = "Fecha_Emision_Inicio"
            ReportQuestion.FilterPrompt = "Fecha de Emision Inicial (Formato yyyy-MM-dd)"
            ReportQuestion.FieldType = "Varchar"
            ' Every filter in this method uses "-" as its CompareOperator.
            ReportQuestion.CompareOperator = "-"
            ReportQuestion.Obligatorio = True
            ReportQuestions.Add(ReportQuestion)

            'Fecha Emision - Fin
            ReportQuestion = New CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
            ReportQuestion.FilterName = "Fecha_Emision_Fin"
            ReportQuestion.FilterPrompt = "Fecha de Emision Final (Formato yyyy-MM-dd)"
            ReportQuestion.FieldType = "Varchar"
            ReportQuestion.CompareOperator = "-"
            ReportQuestion.Obligatorio = True
            ReportQuestions.Add(ReportQuestion)

            'Fecha PPS UUID
            ReportQuestion = New CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
            ' The prompt lists three key:value forms: consecutivo_inicio, consecutivo_fin and
            ' folio_unico. The default pre-fills the first key with an empty value for the user to
            ' complete.
            ReportQuestion.FilterName = "Fecha_PPS_UUID"
            ReportQuestion.FilterPrompt =
                "Filtrar por (consecutivo_inicio:Inicial_PPS|consecutivo_fin:Final_PPS|folio_unico:UUID)"
            ReportQuestion.FieldType = "NVarchar"
            ReportQuestion.CompareOperator = "-"
            ReportQuestion.Obligatorio = True
            ReportQuestion.DefaultValue = "consecutivo_inicio:"
            ReportQuestions.Add(ReportQuestion)

            ' When ActualizarPorChk is False nothing is persisted, and the method's result then
            ' depends only on the report's existing Id.
            If eBookReport.ActualizarPorChk Then
                bReturn =
                    eReportBAL.Save(eBookReport, ReportQuestions)
            End If
            ' A positive Id on the report object replaces Save's return value. A report found by
            ' name therefore returns its Id even when it is not saved. Otherwise the result is
            ' Save's value, or 0 if Save was not called.
            If eBookReport.Id > 0 Then bReturn = eBookReport.Id
            Return bReturn

        End Function


        ''' <summary>
        ''' Same create-or-refresh flow as the Excel RFC variant, but with the SQL from
        ''' gMaestraDAL.GetNomina, the "Satelite" report names and only the two emission-date
        ''' filters, with no PPS/UUID filter.
        ''' </summary>
        Public Function GetOrCreateGetGenericGetNomina(
                                              ByVal Satellite As Integer,
                                              ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames,
                                              ByVal FieldsComprobante As CLS_gComprobanteInfo.FieldNames,
                                              ByVal FieldsRecibo As CLS_ReciboInfo.FieldNames) As Integer

            Dim bReturn As Integer = 0
            Dim MinetraMaestraDAL As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
            Dim eBookReport As CoreFoundation.eBook.EntityObjects.CLS_ReportInfo

            ' The SQL comes from GetNomina rather than GetNominaExcelRFC, so the two reports
            ' differ in their SQL text as well as their questions.
            Dim SQLStatement As String = gMaestraDAL.GetNomina(Satellite, FieldsMaestra, FieldsComprobante, FieldsRecibo)

            Dim eReportBAL As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL

            '---Primero buscar que no exista el documento
            Dim ReportName As String =
                If(Satellite = gSatelliteType.Guardata_Clientes, "Nomina Clientes Satelite", "Nomina Proveedores Satelite")
            ' Uses a separate name from the Excel RFC report, so the two methods never overwrite
            ' each other's stored report.
            eBookReport = eReportBAL.GetReport(ReportName)
            If eBookReport Is Nothing OrElse eBookReport.Id <= 0 Then
                eBookReport = New CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
            End If

            eBookReport.Name = ReportName
            eBookReport.Description =
                String.Format(
                    "Se utiliza para consultar los recibos de nómina de los {0}",
                    If(Satellite = gSatelliteType.Guardata_Clientes, "Clientes", "Proveedores"))
            eBookReport.ReportType = CoreFoundation.eBook.EntityObjects.CLS_ReportInfo.eReportType.ADO
            eBookReport.SQLStatement = SQLStatement

            '--- Create Reports Questions
            Dim ReportQuestions As New List(Of CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo)
            Dim ReportQuestion As CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo

            'Fecha Emision - Inicio
            ReportQuestion = New CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
            ReportQuestion.FilterName = "Fecha_Emision_Inicio"
            ReportQuestion.FilterPrompt = "Fecha de Emision Inicial (Formato yyyy-MM-dd)"
            ReportQuestion.FieldType = "Varchar"
            ReportQuestion.CompareOperator = "-"
            ReportQuestion.Obligatorio = True
            ReportQuestions.Add(ReportQuestion)

            'Fecha Emision - Fin
            ReportQuestion = New CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
            ReportQuestion.FilterName = "Fecha_Emision_Fin"
            ReportQuestion.FilterPrompt = "Fecha de Emision Final (Formato yyyy-MM-dd)"
            ReportQuestion.FieldType = "Varchar"
            ReportQuestion.CompareOperator = "-"
            ReportQuestion.Obligatorio = True
            ReportQuestions.Add(ReportQuestion)


            ' Same persistence rule as above: saving happens only when the existing or new report
            ' has ActualizarPorChk set.
            If eBookReport.ActualizarPorChk Then
                bReturn =
                    eReportBAL.Save(eBookReport, ReportQuestions)
            End If
            ' A found report's Id takes precedence over Save's return value.
            If eBookReport.Id > 0 Then bReturn = eBookReport.Id

            Return bReturn

        End Function

        ''' <summary>
        ''' Passes a specific day together with the month and year, and also the document type and
        ''' the issuer and receiver RFC filters, to the DAL. Any filtering or combining of these
        ''' happens there.
        ''' </summary>
        Public Function GetEntityObjectsbyMesAñoExportExcelDaybyDay(
            ByVal Mes As String,
                ByVal Anio As Integer,
            ByVal IncludeXML As Boolean,
                ByVal FieldName As CLS_gMaestraInfo.FieldNames,
                ByVal Origen As String,
                ByVal specificDay As Date,
            ByVal TipoComprobante As String,
                    ByVal RFCEmisorP As String,
                    ByVal RFCReceptorC As String) As DataTable
            Try
                Return gMaestraDAL.GetEntityObjectsbyMesAñoExportExcelDaybyDay(Mes, Anio, IncludeXML, FieldName, Origen, specificDay, TipoComprobante, RFCEmisorP, RFCReceptorC)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns entity objects rather than a DataTable. The default Origen is an unquoted comma
        ''' list.
        ''' </summary>
        Public Function GetCancelledEntityObjectsbyMesAño(
               ByVal Mes As String, ByVal Anio As Integer, ByVal IncludeXML As Boolean, ByVal FieldName As CLS_gMaestraInfo.FieldNames, Optional ByVal Origen As String = "Clientes,Proveedores,Recibos de Nómina") As List(Of CLS_gMaestraInfo)
            Try
                Return gMaestraDAL.GetCancelledEntityObjectsbyMesAño(Mes, Anio, IncludeXML, FieldName, Origen)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' GetImpuestosbyMesAño and GetImpuestosbyMesAño3_3 each call their own DAL counterpart;
        ''' the same holds for the Facturas and Sum pairs below.
        ''' </summary>
        Public Function GetImpuestosbyMesAño(
               ByVal Mes As String,
               ByVal Anio As Integer,
               Optional ByVal Origen As String = "Clientes,Proveedores,Recibos de Nómina") As DataTable
            Try
                Return gMaestraDAL.GetImpuestosbyMesAño(Mes, Anio, Origen)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' The 3_3 suffix selects the matching 3_3 DAL query; the arguments are identical to the
        ''' non-suffixed method.
        ''' </summary>
        Public Function GetImpuestosbyMesAño3_3(
               ByVal Mes As String, ByVal Anio As Integer, Optional ByVal Origen As String = "Clientes,Proveedores,Recibos de Nómina") As DataTable
            Try
                Return gMaestraDAL.GetImpuestosbyMesAño3_3(Mes, Anio, Origen)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same wrapping pattern, for the combined invoices-and-taxes query.
        ''' </summary>
        Public Function GetFacturasAndImpuestosbyMesAño(ByVal Mes As String, ByVal Anio As Integer, Optional ByVal Origen As String = "Clientes,Proveedores,Recibos de Nómina") As DataTable
            Try
                Return gMaestraDAL.GetFacturasAndImpuestosbyMesAño(Mes, Anio, Origen)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        Public Function GetFacturasAndImpuestosbyMesAño3_3(ByVal Mes As String, ByVal Anio As Integer, Optional ByVal Origen As String = "Clientes,Proveedores,Recibos de Nómina") As DataTable
            Try
                Return gMaestraDAL.GetFacturasAndImpuestosbyMesAño3_3(Mes, Anio, Origen)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sum variants call the DAL's aggregated queries with the same month, year and Origen
        ''' inputs.
        ''' </summary>
        Public Function GetImpuestosbyMesAñoSum(
               ByVal Mes As String,
               ByVal Anio As Integer, Optional ByVal Origen As String = "Clientes,Proveedores,Recibos de Nómina") As DataTable
            Try
                Return gMaestraDAL.GetImpuestosbyMesAñoSum(Mes, Anio, Origen)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' The month arrives as a String while the year is an Integer, and both are forwarded as
        ''' received.
        ''' </summary>
        Public Function GetImpuestosbyMesAñoSum3_3(
               ByVal Mes As String, ByVal Anio As Integer, Optional ByVal Origen As String = "Clientes,Proveedores,Recibos de Nómina") As DataTable
            Try
                Return gMaestraDAL.GetImpuestosbyMesAñoSum3_3(Mes, Anio, Origen)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same pattern as the other wrappers, for the summed invoices-and-taxes query.
        ''' </summary>
        Public Function GetFacturasAndImpuestosbyMesAñoSum(
               ByVal Mes As String,
               ByVal Anio As Integer, Optional ByVal Origen As String = "Clientes,Proveedores,Recibos de Nómina") As DataTable
            Try
                Return gMaestraDAL.GetFacturasAndImpuestosbyMesAñoSum(Mes, Anio, Origen)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Last of the exception-wrapping wrappers; the methods after this one let DAL exceptions
        ''' propagate unchanged.
        ''' </summary>
        Public Function GetFacturasAndImpuestosbyMesAñoSum3_3(
               ByVal Mes As String,
               ByVal Anio As Integer, Optional ByVal Origen As String = "Clientes,Proveedores,Recibos de Nómina") As DataTable
            Try
                Return gMaestraDAL.GetFacturasAndImpuestosbyMesAñoSum3_3(Mes, Anio, Origen)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Overload with only month, year and the XML flag. It has no try/catch, so DAL exceptions
        ''' reach the caller with their original type.
        ''' </summary>
        Public Function GetDTbyMesAño(ByVal Mes As String, ByVal Anio As Integer, ByVal IncludeXML As Boolean) As DataTable
            Return gMaestraDAL.GetDTbyMesAño(Mes, Anio, IncludeXML)
        End Function

        ''' <summary>
        ''' The third argument here is IncludeCancelled, not IncludeXML as in the overload above,
        ''' even though both are Booleans in the same position.
        ''' </summary>
        Public Function GetDTbyMesAño(
               ByVal Mes As String,
               ByVal Anio As Integer,
               ByVal IncludeCancelled As Boolean,
               ByVal FieldName As CLS_gMaestraInfo.FieldNames,
               Optional ByVal Origen As String = "'Clientes','Proveedores','Recibos de Nómina'") As DataTable
            Return gMaestraDAL.GetDTbyMesAño(Mes, Anio, IncludeCancelled, FieldName, Origen)
        End Function

        ''' <summary>
        ''' Returns a Boolean and takes the connection ByRef, so the DAL can run on and replace the
        ''' caller's SqlConnection.
        ''' </summary>
        Public Function GetDTbyMesAñoCalculado(
               ByVal Mes As String, ByVal Anio As Integer, ByVal IncludeCancelled As Boolean, ByVal Origen As String,
               ByVal FieldName As CLS_gMaestraInfo.FieldNames,
               ByRef Connection As SqlConnection) As Boolean
            Return gMaestraDAL.GetDTbyMesAñoCalculado(Mes, Anio, IncludeCancelled, Origen, FieldName, Connection)
        End Function

        ''' <summary>
        ''' Here the year comes before the month and both are Integers, unlike the month-first
        ''' String/Integer order used above. UUIDs is a single string passed through as given.
        ''' </summary>
        Public Function GetNCDtByUUIDs(ByVal Anio As Integer, ByVal Mes As Integer, ByVal UUIDs As String, ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsComprobante As CLS_gComprobanteInfo.FieldNames) As DataTable
            Return gMaestraDAL.GetNCDtByUUIDs(Anio, Mes, UUIDs, FieldsMaestra, FieldsComprobante)
        End Function

        ''' <summary>
        ''' Takes a table name instead of a UUID string and runs on the caller's connection.
        ''' </summary>
        Public Function GetNCDtByUUIDs2(ByVal Anio As Integer, ByVal Mes As Integer, ByVal TableName As String, ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsComprobante As CLS_gComprobanteInfo.FieldNames, ByRef Connection As SqlConnection) As DataTable
            Return gMaestraDAL.GetNCDtByUUIDs2(Anio, Mes, TableName, FieldsMaestra, FieldsComprobante, Connection)
        End Function

        Public Function GetNCDtByUUIDsCalculado(ByVal Anio As Integer, ByVal Mes As Integer, ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsComprobante As CLS_gComprobanteInfo.FieldNames, ByRef Connection As SqlConnection) As DataTable
            Return gMaestraDAL.GetNCDtByUUIDsCalculado(Anio, Mes, FieldsMaestra, FieldsComprobante, Connection)
        End Function

        ''' <summary>
        ''' The CType only converts the DAL's return value to DataTable; it throws if that value is
        ''' of another type.
        ''' </summary>
        Public Function GetDtTotalesCalculado(ByRef Connection As SqlConnection) As DataTable
            Return CType(gMaestraDAL.GetDtTotalesCalculado(Connection), DataTable)
        End Function

        Public Function getVersionAud_Sucursal() As String
            Return gMaestraDAL.getVersionAud_Sucursal()
        End Function

        ''' <summary>
        ''' The parameter has no declared type and is passed as Object. The function has no Return
        ''' statement, so callers always receive Nothing.
        ''' </summary>
        Public Function UpdateVersionAud_Suc(ByVal version) As Object
            gMaestraDAL.UpdateVersionAud_Suc(version)
        End Function

        ''' <summary>
        ''' Builds a file name for a master record. With no format, or if anything fails, the result
        ''' is the record's uuid. Otherwise each &lt;&lt;COLUMN&gt;&gt; placeholder in OutputFormat
        ''' is replaced by that column's value from the record's row.
        ''' </summary>
        Public Function GetMaestraOutputFileName(ByVal gMaestraInfo As CLS_gMaestraInfo, ByVal OutputFormat As String) As String

            Dim FileName As String
            Dim CurrentCol As DataColumn
            Dim KeyName As String
            Dim DataValue As String
            Dim DateValue As Date
            Dim dtInvoice As DataTable

            If String.IsNullOrEmpty(OutputFormat) Then
                FileName = gMaestraInfo.uuid
            Else
                FileName = gMaestraInfo.uuid
                'Se obtienen los datos de la factura par reemplazar los campos    
                Try
                    ' Loads the record's row by its ID; only the first row of the table is used
                    ' below.
                    dtInvoice = gMaestraDAL.GetDtMaestraById(gMaestraInfo.ID)

                    ' Substitution starts from the format text, so any placeholder without a
                    ' matching column stays in the result literally.
                    FileName = OutputFormat
                    'Permite reemplazar los valores de los keys conel valor del row de los datos obtenidos
                    For Each CurrentCol In dtInvoice.Columns
                        ' The key is built from the column name and upper-cased before replacing,
                        ' so placeholders in OutputFormat must be upper-case. For a column
                        ' "Serie", "<<SERIE>>" is replaced but "<<Serie>>" is left as is, because
                        ' String.Replace is case-sensitive.
                        KeyName = $"<<{CurrentCol.ColumnName}>>"
                        ' A DBNull value converts to an empty string, so its placeholder is
                        ' removed. An empty table throws here, which leads to the uuid fallback.
                        DataValue = dtInvoice.Rows(0)(CurrentCol.ColumnName).ToString

                        ' Any value that DateTime.TryParse accepts under the current culture is
                        ' rewritten as yyyyMMdd, so dates carry no separators in the file name.
                        If DateTime.TryParse(DataValue, DateValue) Then
                            DataValue = DateValue.ToString("yyyyMMdd")
                            DataValue = DataValue.Replace("-", "")
                        End If

                        ' Surrounding spaces are trimmed from the value; for example, a value "A "
                        ' replaces "<<SERIE>>" with "A".
                        FileName = FileName.Replace(KeyName.Trim.ToUpper, DataValue.Trim)
                    Next

                    Return FileName

                Catch ex As Exception
                    ' Any failure, whether in the lookup, a missing row or a replacement, falls
                    ' back to the uuid instead of a partly built name.
                    Return gMaestraInfo.uuid
                End Try
            End If

            Return FileName

        End Function


        ''' <summary>
        ''' Year-only overload; the DAL decides which fields are loaded.
        ''' </summary>
        Public Function GetEntityObjectsbyAño(ByVal Anio As Integer) As List(Of CLS_gMaestraInfo)
            Return gMaestraDAL.GetEntityObjectsbyAño(Anio)
        End Function

        ''' <summary>
        ''' Same year query, restricted to the given field set.
        ''' </summary>
        Public Function GetEntityObjectsbyAño(
               ByVal Anio As Integer,
               ByVal FieldName As CLS_gMaestraInfo.FieldNames) As List(Of CLS_gMaestraInfo)

            Return gMaestraDAL.GetEntityObjectsbyAño(Anio, FieldName)

        End Function

        ''' <summary>
        ''' Returns the year's records as a DataTable. There is no try/catch, so DAL exceptions
        ''' propagate unchanged.
        ''' </summary>
        Public Function GetDTbyAño(ByVal Anio As Integer) As DataTable
            Return gMaestraDAL.GetDTbyAño(Anio)
        End Function


    End Class


End Namespace
