' Reads monthly tax-report data and runs small maintenance queries against one database
' connection. Most report methods look up a stored SQL statement by report name through
' CLS_ReportBAL, substitute the year, month and sometimes a type into its placeholders as literal
' text, and run it through SqlHelper into a DataTable. The two AuditaNet report methods instead
' pass year and month as parameters to a stored procedure. Every public method rethrows failures
' as a new Exception whose text is a Spanish prefix plus the original message; the original
' exception is not attached as the inner exception.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Text

Namespace DataLayer.DIOT
    Public Class CLS_DIOT_DAL
        Public Const ReportDIOT As String = "Guardata_DIOT"
        Public Const ReportFacturas As String = "Facturas_DIOT"
        Public Const ReportPagos As String = "Pagos_DIOT"
        Public Const ReporteDIOT As String = "Reporte_DIOT"
        Public Const ReportePedimentosPartidas As String = "Reporte_PedimentosYPartidas_DIOT"
        Public Const storeProcedurePagosAuditaNet As String = "usp_PAGOS_DIOT_AUDITANET"
        Public Const storeProcedureFacturasAuditaNet As String = "usp_FACTURAS_DIOT_AUDITANET"

        ''' <summary>
        ''' Used only by getCatalogoCuentas, to resolve the physical header and detail table names
        ''' that are spliced into the account-catalog query.
        ''' </summary>
        Private dal As CLS_MAESTRA
        Private _ConnectionString As String


        Public Sub New()
            ' Adopts the global system connection string only when it is non-empty; otherwise
            ' ConnectionString stays Nothing until the caller assigns it.
            If String.IsNullOrEmpty(ConnectionString) Then
                If Not PROCNASA.[GLOBAL].CONFIG.SystemConnectionString Is Nothing AndAlso Not String.IsNullOrEmpty(PROCNASA.[GLOBAL].CONFIG.SystemConnectionString) Then
                    ConnectionString = PROCNASA.[GLOBAL].CONFIG.SystemConnectionString
                End If
            End If
            dal = New CLS_MAESTRA()
        End Sub

        Public Property ConnectionString As String
            Get
                Return _ConnectionString
            End Get
            Set(value As String)
                _ConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' Doubles each single quote so a value can sit inside a quoted SQL literal, e.g. a'b
        ''' becomes a''b; Nothing is returned unchanged.
        ''' </summary>
        Private Shared Function EscapeSql(value As String) As String
            If value Is Nothing Then
                Return Nothing
            End If
            Return value.Replace("'", "''")
        End Function

        Public Function GetDIOT(Year As Integer, Month As Integer) As DataTable
            Try
                ' Replace is plain text substitution, so the stored statement must contain the
                ' exact tokens @YEAR and @MONTH. CStr adds no zero padding, so month 4 becomes 4,
                ' not 04. A token such as @YEARS would also be partly rewritten. A fresh
                ' CLS_ReportBAL is built on each call with this instance's connection string.
                Return SqlHelper.ExecuteDatatable(New CLS_ReportBAL With {.ConnectionString = ConnectionString}.GetReport(ReportDIOT).SQLStatement.Replace("@YEAR", CStr(Year)).Replace("@MONTH", CStr(Month)), ConnectionString, 0)
            Catch ex As Exception
                Throw New Exception(String.Format("Error al obtener el reporte de DIOT: {0}", ex.Message))
            End Try
        End Function

        Public Function GetFacturas(Year As Integer, Month As Integer) As DataTable
            Try
                Return SqlHelper.ExecuteDatatable(New CLS_ReportBAL With {.ConnectionString = ConnectionString}.GetReport(ReportFacturas).SQLStatement.Replace("@YEAR", CStr(Year)).Replace("@MONTH", CStr(Month)), ConnectionString, 0)
            Catch ex As Exception
                Throw New Exception(String.Format("Error al obtener el reporte de facturas: {0}", ex.Message))
            End Try
        End Function

        Public Function GetPagos(Year As Integer, Month As Integer) As DataTable
            Try
                Return SqlHelper.ExecuteDatatable(New CLS_ReportBAL With {.ConnectionString = ConnectionString}.GetReport(ReportPagos).SQLStatement.Replace("@YEAR", CStr(Year)).Replace("@MONTH", CStr(Month)), ConnectionString, 0)
            Catch ex As Exception
                Throw New Exception(String.Format("Error al obtener el reporte de pagos: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' The error text describes invoices without payment amounts, which is the only hint of
        ''' what the stored Reporte_DIOT statement returns.
        ''' </summary>
        Public Function GetReporteDIOT(Year As Integer, Month As Integer) As DataTable
            Try
                Return SqlHelper.ExecuteDatatable(New CLS_ReportBAL With {.ConnectionString = ConnectionString}.GetReport(ReporteDIOT).SQLStatement.Replace("@YEAR", CStr(Year)).Replace("@MONTH", CStr(Month)), ConnectionString, 0)
            Catch ex As Exception
                Throw New Exception(String.Format("Error al obtener el reporte de facturas sin importes de pago: {0}", ex.Message))
            End Try
        End Function

        Public Function GetReportePartidasPedimentos(Year As Integer, Month As Integer, Type As String) As DataTable
            Try
                ' Unlike @YEAR and @MONTH, @TYPE is replaced with a quoted and escaped string
                ' literal, so Type = a'b becomes 'a''b' in the SQL. A Nothing Type becomes an
                ' empty literal ''.
                Return SqlHelper.ExecuteDatatable(New CLS_ReportBAL With {.ConnectionString = ConnectionString}.GetReport(ReportePedimentosPartidas).SQLStatement.Replace("@YEAR", CStr(Year)).Replace("@MONTH", CStr(Month)).Replace("@TYPE", String.Format("'{0}'", EscapeSql(Type))), ConnectionString, 0)
            Catch ex As Exception
                Throw New Exception(String.Format("Error al obtener el reporte de pedimentos y partidas: {0}", ex.Message))
            End Try
        End Function

        Public Function GetPagosAuditaNet(Year As Integer, Month As Integer) As DataTable
            Try
                ' Keys carry the @ prefix and values stay typed integers, handed to SqlHelper as
                ' stored procedure parameters.
                Dim tmpPagos As New Hashtable()
                tmpPagos.Add("@YEAR", Year)
                tmpPagos.Add("@MONTH", Month)
                Return SqlHelper.GetTableFromStoredProcedure(storeProcedurePagosAuditaNet, tmpPagos, ConnectionString, 0)
            Catch ex As Exception
                Throw New Exception(String.Format("Error al obtener el reporte de pedimentos y partidas: {0}", ex.Message))
            End Try
        End Function

        Public Function GetFacturasAuditaNet(Year As Integer, Month As Integer) As DataTable
            Try
                Dim tmpFacturas As New Hashtable()
                tmpFacturas.Add("@YEAR", Year)
                tmpFacturas.Add("@MONTH", Month)
                Return SqlHelper.GetTableFromStoredProcedure(storeProcedureFacturasAuditaNet, tmpFacturas, ConnectionString, 0)
            Catch ex As Exception
                Throw New Exception(String.Format("Error al obtener el reporte de pedimentos y partidas: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Returns Nothing without touching the database when either argument is Nothing. Otherwise
        ''' it returns whatever ExecuteDatatable gives for a DELETE statement, typed as Object.
        ''' </summary>
        Public Function DeleteByClave(BookName As String, Row As String) As Object
            Try
                If BookName IsNot Nothing AndAlso Row IsNot Nothing Then
                    Return SqlHelper.ExecuteDatatable(String.Format("DELETE FROM ELE_HEADER_INVOICE_DIOT WHERE BookCode = '{0}' AND Row = '{1}'", EscapeSql(BookName), EscapeSql(Row)), ConnectionString, 0)
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("Hubo algunn error al intentar borrar los registros por su clave principal: {0}", ex.Message))
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Runs the same DELETE statement on BookCode and Row as DeleteByClave. Only the wording of
        ''' the error message differs.
        ''' </summary>
        Public Function DeleteByNumFolio(bookName As String, row As String) As Object
            Try
                If bookName IsNot Nothing AndAlso row IsNot Nothing Then
                    Return SqlHelper.ExecuteDatatable(String.Format("DELETE FROM ELE_HEADER_INVOICE_DIOT WHERE BookCode = '{0}' AND Row = '{1}'", EscapeSql(bookName), EscapeSql(row)), ConnectionString, 0)
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("Hubo algún error al intentar borrar los registros por número de folio: {0}", ex.Message))
            End Try
            Return Nothing
        End Function

        Public Function getXMLAuditaNet(UUID As String) As String
            Try
                ' The UUID is matched against ArchiveName. Convert.ToString turns a missing row or
                ' a NULL value into an empty string rather than Nothing.
                Return Convert.ToString(SqlHelper.ExecuteScalar(String.Format("SELECT ArchiveContent From ELE_ARCHIVES WHERE ArchiveName = '{0}'", EscapeSql(UUID)), ConnectionString))
            Catch ex As Exception
                Throw New Exception(String.Format("Hubo algún error al intentar obtener el xml para su carga al portal: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Builds a vendor account-catalog query for the ERP named by origen, compared
        ''' case-insensitively. A Nothing origen raises inside the Try and comes back as the wrapped
        ''' catalog error.
        ''' </summary>
        Function getCatalogoCuentas(origen As String) As DataTable
            Try
                Dim tmpQuery As New StringBuilder
                ' Any origen other than ORACLE or SAP leaves the builder empty, and an empty
                ' statement is sent to the database.
                Select Case origen.ToUpper()
                    Case "ORACLE"
                        tmpQuery.AppendLine("Select code NumCuenta, description NomCuenta  from dim_account_accounts ")
                        ' Resolves the real table names through dal, so the query text depends on
                        ' CLS_MAESTRA's naming. Accounts are restricted to master ids whose header
                        ' account matches the ELE_CONFIGA entry tagged ProveedoresNacInt.
                        tmpQuery.AppendLine(String.Format("where active = 1 and masterid in (select masterid from {0} aa", dal.GetDetailTableName("DIM_ACCOUNT_ACCOUNTS")))
                        tmpQuery.AppendLine(String.Format("INNER JOIN {0} aa2 on aa2.idAdress = aa.Headeraccount", dal.GetHeaderTableName("DIM_ACCOUNT_ACCOUNTS")))
                        tmpQuery.AppendLine(String.Format("WHERE aa.Headeraccount =  (select distinct idAdress from  {0} da where da.Tag = 'ProveedoresNacInt'))", dal.GetHeaderTableName("ELE_CONFIGA")))
                        tmpQuery.AppendLine("ORDER BY masterid ASC")
                    Case "SAP"
                        tmpQuery.AppendLine(String.Format("select aa.Code NumCuenta, aa.description NomCuenta from dim_account_accounts aa INNER JOIN {0} aa2 on Aa.Idaddress = aa2.Idaddress", dal.GetHeaderTableName("DIM_ACCOUNTS")))
                        ' The -- starts a SQL line comment, so the table name after it is not part
                        ' of the query. The open parenthesis before it is closed on the next line.
                        tmpQuery.AppendLine(String.Format("where Aa.Active = 1 and( --{0} aa", dal.GetHeaderTableName("DIM_ACCOUNT_ACCOUNTS")))
                        tmpQuery.AppendLine(String.Format("AA.Headeraccount = (select distinct idAdress from  {0} da where da.Tag = 'ProveedoresNacInt'))", dal.GetHeaderTableName("ELE_CONFIGA")))
                        tmpQuery.AppendLine("ORDER BY masterid ASC")
                End Select
                Dim tmpSql As String = tmpQuery.ToString()
                ' Echoes the generated SQL to the console before executing it.
                Console.WriteLine(tmpSql)
                ' Unlike the other methods, this call passes no third argument to
                ' ExecuteDatatable.
                Return SqlHelper.ExecuteDatatable(tmpQuery.ToString(), ConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("No fué posible obtener el catalogo se cuentas de proveedores: {0}", ex.Message))
            End Try
        End Function

    End Class
End Namespace
