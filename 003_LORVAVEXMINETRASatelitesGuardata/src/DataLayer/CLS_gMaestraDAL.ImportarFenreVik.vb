' Builds a SQL Server script for an 80/20 supplier purchase report, and imports invoice rows from
' an Oracle function into a SQL Server work table. The report method only returns text. The caller
' runs it and gets two result sets: suppliers inside the first 80% of the signed total, then the
' rest. The import method checks the work table with ExisteTabla, empties it, reads a ref cursor
' from Oracle, filters rows by company RFC, writes them in one transaction, then runs the script
' from ImportarMaestraFenreVik. It replaces the instance ConnectionString when a new one is given,
' and it reports failures as returned text after clearing the work table again.
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.Data.OleDb
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.modGuardata
Imports System.Drawing.Drawing2D
Imports System.Text
Imports Oracle.ManagedDataAccess.Client
Imports System.Text.RegularExpressions
Imports LORVAVEX.PROCNASA.DataAccess
Imports CFDLib
Imports eFacturas
Imports System.Security.Cryptography.X509Certificates
Imports LORVAVEX.CORP.ReportesElectronicos

Namespace DataLayer
Partial Public Class CLS_gMaestraDAL


#Region "Reportes"
    ''' <summary>
    ''' Obtiene el script general del query de compras ausentes y presentes 80/20
    ''' </summary>
    ''' <returns>Devuelve el script general del query de compras ausentes y presentes (80/20)</returns>
    ''' <remarks></remarks>
    Public Function GerReporteComprasProveedores8020GenericScript(ByVal Satellite As Integer, ByVal FieldMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldComprobante As CLS_gComprobanteInfo.FieldNames) As String
        ' mHeaderTable and mHeaderTableCCOSTO are interpolated into the FROM and OUTER APPLY
        ' clauses of both inserts below, so the satellite choice decides which tables the report
        ' reads.
        Dim mHeaderTable = String.Empty
        Dim mHeaderTableCCOSTO = String.Empty
        Dim mSDI = String.Empty
        Dim mSDCCOSTO = String.Empty

        Try

            Dim header As New CLS_MAESTRA

            ' The eBratador satellite reads the retention table prefixed with the BRATADOR client
            ' name plus its own cost-centre table. Any other Satellite value takes the unprefixed
            ' retention table and the ITalvimex table as cost-centre source.
            If Satellite = CLS_gMaestraInfo.Satellite.eBratador Then
                mHeaderTable = header.GetHeaderTableName($"{LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo.ClientBRATADOR}_{LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo.SAT_Retencion}")
                mSDI = "SumaDeIVO"
                mHeaderTableCCOSTO = header.GetHeaderTableName(LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo.SAT_RetencionCCOSTO)
                mSDCCOSTO = "SumaDeCCOSTO"
            Else
                mHeaderTable = header.GetHeaderTableName(LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo.SAT_Retencion)
                mSDI = "SumaDeIVA"
                mHeaderTableCCOSTO = header.GetHeaderTableName(LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo.ClientGruposITalvimex)
                mSDCCOSTO = "SumaDeCCOSTO"
            End If

            Dim Moneda As String
            ' Moneda only appears in the leading SQL comment line, so this choice labels the
            ' script and does not change any amount; the actual conversion is the CASE on
            ' CFD.Moneda below.
            If (AplicaConversion(mSDI)) Then
                Moneda = "CFD.Moneda"
            Else
                Moneda = "CFD.TipoDeCambio"
            End If

            Dim Query = New System.Text.StringBuilder()

            Query.AppendLine($"-- Moneda: {Moneda}, Suma: {mSDI}")
            ' The drops make the batch rerunnable on one session; a temp table left from an
            ' earlier run would otherwise make the CREATE TABLE and SELECT INTO statements fail.
            Query.AppendLine("IF OBJECT_ID('tempdb..#Final') IS NOT NULL DROP TABLE #Final")
            Query.AppendLine("IF OBJECT_ID('tempdb..#FinalCabeceras') IS NOT NULL DROP TABLE #FinalCabeceras")
            Query.AppendLine("IF OBJECT_ID('tempdb..#FinalPresente') IS NOT NULL DROP TABLE #FinalPresente")
            Query.AppendLine("IF OBJECT_ID('tempdb..#FinalAusente') IS NOT NULL DROP TABLE #FinalAusente")
            Query.AppendLine("IF OBJECT_ID('tempdb..#tables') IS NOT NULL DROP TABLE #tables")
            Query.AppendLine("IF OBJECT_ID('tempdb..#cols') IS NOT NULL DROP TABLE #cols")
            Query.AppendLine()

            'CREATE TABLE FINAL
            Query.AppendLine("CREATE TABLE #FinalCabeceras")
            Query.AppendLine("(RFCEmisor VARCHAR(20) NULL, RazonSocialEmisor VARCHAR(MAX) NULL, Iva NUMERIC(26,6) NULL, Subtotal NUMERIC(26,6) NULL, Total NUMERIC(26,6) NULL)")
            Query.AppendLine()

            ' Invoices enter with positive amounts. A missing currency counts as MXN, and any
            ' other currency is multiplied by the header's exchange rate: 100 USD at TipoDeCambio
            ' 17.5 is stored as 1750. Column names come from the FieldMaestra and FieldComprobante
            ' values interpolated as text, except Moneda, which is written literally.
            Query.AppendLine("insert into #FinalCabeceras")
            Query.AppendLine($"SELECT CFD.{FieldMaestra.RFCEmisor}, CFD.{FieldMaestra.RazonSocialEmisor},")
            Query.AppendLine("CASE WHEN ISNULL(CFD.Moneda, 'MXN') <> 'MXN' THEN")
            Query.AppendLine($"CFD.{FieldMaestra.TipoDeCambio} * CFD.{FieldComprobante.Iva}")
            Query.AppendLine($"ELSE CFD.{FieldComprobante.Iva}")
            Query.AppendLine("END,")
            Query.AppendLine("CASE WHEN ISNULL(CFD.Moneda, 'MXN') <> 'MXN' THEN")
            Query.AppendLine($"CFD.{FieldMaestra.TipoDeCambio} * CFD.{FieldComprobante.Subtotal}")
            Query.AppendLine($"ELSE CFD.{FieldComprobante.Subtotal}")
            Query.AppendLine("END,")
            Query.AppendLine("CASE WHEN ISNULL(CFD.Moneda, 'MXN') <> 'MXN' THEN")
            Query.AppendLine($"CFD.{FieldMaestra.TipoDeCambio} * CFD.{FieldComprobante.Total}")
            Query.AppendLine($"ELSE CFD.{FieldComprobante.Total}")
            Query.AppendLine("END")
            Query.AppendLine($"FROM {mHeaderTable} CFD WITH(NOLOCK)")
            ' OUTER APPLY keeps headers that have no cost-centre row and takes at most one row per header.
            Query.AppendLine($"OUTER APPLY (SELECT TOP 1 * FROM {mHeaderTableCCOSTO} C WITH(NOLOCK) WHERE C.{FieldComprobante.IdgMaestra} = CFD.Id) CC")
            Query.AppendLine("WHERE 1 = 1")
            ' Only uncancelled invoices with an Origen and a billing date count; a null Cancelado
            ' is treated as not cancelled.
            Query.AppendLine($"AND CFD.{FieldMaestra.Origen} IS NOT NULL AND CFD.{FieldMaestra.TipoComprobante} = 'FACTURA'")
            Query.AppendLine($"AND ISNULL(CFD.{FieldMaestra.Cancelado}, 0) = 0 AND CFD.{FieldMaestra.FechaFacturacion} IS NOT NULL")
            Query.AppendLine()

            ' Credit notes pass through the same conversion with every amount negated, so after
            ' grouping they reduce the supplier's totals: an invoice of 1000 and a note of 200 net
            ' to 800.
            Query.AppendLine("insert into #FinalCabeceras")
            Query.AppendLine($"SELECT CFD.{FieldMaestra.RFCEmisor}, CFD.{FieldMaestra.RazonSocialEmisor},")
            Query.AppendLine("CASE WHEN ISNULL(CFD.Moneda, 'MXN') <> 'MXN' THEN")
            Query.AppendLine($"-CFD.{FieldMaestra.TipoDeCambio} * CFD.{FieldComprobante.Iva}")
            Query.AppendLine($"ELSE -CFD.{FieldComprobante.Iva}")
            Query.AppendLine("END,")
            Query.AppendLine("CASE WHEN ISNULL(CFD.Moneda, 'MXN') <> 'MXN' THEN")
            Query.AppendLine($"-CFD.{FieldMaestra.TipoDeCambio} * CFD.{FieldComprobante.Subtotal}")
            Query.AppendLine($"ELSE -CFD.{FieldComprobante.Subtotal}")
            Query.AppendLine("END,")
            Query.AppendLine("CASE WHEN ISNULL(CFD.Moneda, 'MXN') <> 'MXN' THEN")
            Query.AppendLine($"-CFD.{FieldMaestra.TipoDeCambio} * CFD.{FieldComprobante.Total}")
            Query.AppendLine($"ELSE -CFD.{FieldComprobante.Total}")
            Query.AppendLine("END")
            Query.AppendLine($"FROM {mHeaderTable} CFD WITH(NOLOCK)")
            Query.AppendLine($"OUTER APPLY (SELECT TOP 1 * FROM {mHeaderTableCCOSTO} C WITH(NOLOCK) WHERE C.{FieldComprobante.IdgMaestra} = CFD.Id) CC")
            Query.AppendLine("WHERE 1 = 1")
            Query.AppendLine($"AND CFD.{FieldMaestra.Origen} IS NOT NULL AND CFD.{FieldMaestra.TipoComprobante} = 'NOTA DE CREDITO'")
            Query.AppendLine($"AND ISNULL(CFD.{FieldMaestra.Cancelado}, 0) = 0 AND CFD.{FieldMaestra.FechaFacturacion} IS NOT NULL")
            Query.AppendLine()

            ' Rows are grouped by RFC and name together, so one RFC recorded under two different
            ' names becomes two rows in the ranking.
            Query.AppendLine("SELECT RFCEmisor, RazonSocialEmisor, SUM(Iva) AS Iva, SUM(Subtotal) AS Subtotal, SUM(Total) AS Total")
            Query.AppendLine("INTO #Final FROM #FinalCabeceras GROUP BY RFCEmisor, RazonSocialEmisor")
            Query.AppendLine()

            ' ISNULL keeps @GranTotal at 0 instead of NULL when no invoice or note matched.
            Query.AppendLine("DECLARE @GranTotal NUMERIC(26,6) = ISNULL((SELECT SUM(Total) FROM #Final), 0)")
            Query.AppendLine()

            Query.AppendLine("SELECT F.RFCEmisor, F.RazonSocialEmisor, F.Iva, F.Subtotal, F.Total,")
            ' Acumulado is a running sum from the largest total down, with ties broken by
            ' RFCEmisor. A row is Presente while the sum before it is still under 80% of the grand
            ' total, so the row that crosses the line is included. With totals 500, 300, 150, 50
            ' (grand 1000, limit 800): 500 has 0 before it and 300 has 500, so both are Presente;
            ' 150 has 800, which is not under 800, so it and 50 are Ausente.
            Query.AppendLine("CASE WHEN F.Acumulado - F.Total < @GranTotal * 0.8 THEN 'Presente' ELSE 'Ausente' END AS Alerta")
            Query.AppendLine("INTO #FinalPresente FROM")
            Query.AppendLine("(")
            Query.AppendLine("SELECT *, SUM(Total) OVER (ORDER BY Total DESC, RFCEmisor ROWS UNBOUNDED PRECEDING) AS Acumulado")
            Query.AppendLine("FROM #Final")
            Query.AppendLine(") F")
            Query.AppendLine()

            ' #FinalAusente takes every row whose RFC has an Ausente row. The DELETE then leaves
            ' only Presente rows in #FinalPresente, and the two final SELECTs return them as the
            ' first and second result sets, largest total first.
            Query.AppendLine("SELECT * INTO #FinalAusente")
            Query.AppendLine("FROM #FinalPresente WHERE RFCEmisor IN")
            Query.AppendLine("(")
            Query.AppendLine("SELECT RFCEmisor FROM #FinalPresente WHERE Alerta = 'Ausente'")
            Query.AppendLine(")")
            Query.AppendLine()

            Query.AppendLine("DELETE FROM #FinalPresente WHERE Alerta = 'Ausente'")
            Query.AppendLine("SELECT * FROM #FinalPresente ORDER BY Total DESC")
            Query.AppendLine("SELECT * FROM #FinalAusente ORDER BY Total DESC")

            Return Query.ToString()

        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Importar funciones FenreVik"

    ''' <summary>
    ''' Returns String.Empty on success and an error text otherwise; the failures it handles come
    ''' back as text rather than as exceptions. FHAINI and FHAFIN are passed unchanged to the Oracle
    ''' function as FHAINI_P and FHAFIN_P.
    ''' </summary>
    Public Function ImportarFenreVikGuardata(FHAINI As Integer, FHAFIN As Integer, m_Servidor As String, m_protocolo As String, m_puerto As String, m_Service_Name As String,
                                        m_database As String, m_usuario As String, m_password As String, ByVal Origen As String, ByVal PaqueteOracle As String,
                                        ByVal FuncionProveedores As String, ByVal Procedimiento As String, MultiEmpresa As Integer, ByVal LicenciaM As String,
                                        ByVal Id_proyecto As Integer, ConexionStringNuevo As String, TablaActiva As String, RFC_Empresa As String) As String

        Dim RIn1 As DataRow
        Dim dsProv As New DataSet
        Dim comm As OracleCommand
        Dim dt_Sheet As New DataSet
        Dim query As New System.Text.StringBuilder
        Dim _dtProv As DataRow()
        Dim cnnOrigen As SqlClient.SqlConnection = Nothing
        Dim pora_Conn As OracleConnection = Nothing
        Try
            Dim da As SqlClient.SqlDataAdapter

            ' The existence check runs before TablaActiva is placed into any SQL text. OBJECT_ID
            ' with N'U' only matches a user table, so only such a name reaches the truncate,
            ' delete and SELECT statements built below.
            If Not ExisteTabla(TablaActiva, If(String.IsNullOrEmpty(ConexionStringNuevo), ConnectionString, ConexionStringNuevo)) Then
                Return "No se encontró la tabla de trabajo indicada"
            End If

            'inicia script general de creacion query
            query.AppendLine($"delete from {TablaActiva}")

            Dim l_LanguageText = LORVAVEX.MINETRA.CoreLanguage.Core.CLS_CoreLanguage.GetLenguageText()

            ' Overwrites the instance ConnectionString, so every later SQL call in this method,
            ' and later calls on the same instance, use the new database.
            If Not String.IsNullOrEmpty(ConexionStringNuevo) Then
                ConnectionString = ConexionStringNuevo
            End If

            Dim header As CLS_MAESTRA = New CLS_MAESTRA With {.ConnectionString = ConnectionString}
            'crear cabecera 
            Dim HeaderTable = header.GetHeaderTableName(LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo.SAT_Retencion)

            ' The table is truncated here and a DELETE of the same table is kept in query for
            ' failures, so the work table only ever holds rows from the current run.
            LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(String.Format("truncate table {0}", TablaActiva).ToString, ConnectionString)

            cnnOrigen = New SqlClient.SqlConnection(ConnectionString)
            cnnOrigen.Open()
            ' SELECT TOP 1 on the just-truncated table loads no rows, only the schema. AddWithKey
            ' brings the primary key, which SqlCommandBuilder needs to generate the update and
            ' delete commands, and dt_Sheet's table then buffers the new rows.
            da = New SqlClient.SqlDataAdapter(String.Format("SELECT TOP 1 * FROM {0}", TablaActiva), cnnOrigen)
            da.MissingSchemaAction = MissingSchemaAction.AddWithKey

            Dim builder As SqlClient.SqlCommandBuilder
            builder = New SqlClient.SqlCommandBuilder(da)
            da.InsertCommand = builder.GetInsertCommand()
            da.UpdateCommand = builder.GetUpdateCommand()
            da.DeleteCommand = builder.GetDeleteCommand()
            da.Fill(dt_Sheet, TablaActiva)


            pora_Conn = New OracleConnection(String.Format("Data Source={0}://{1}:{2}/{3};User Id={4};Password={5};", m_protocolo, m_Servidor, m_puerto, m_Service_Name, m_usuario, m_password))

            ' A failed open returns the exception text; the work table needs no clean-up here
            ' because it has only been truncated.
            Try
                pora_Conn.Open()
            Catch ex As Exception
                pora_Conn.Close()
                cnnOrigen.Close()
                Return ex.ToString
            End Try

            comm = New OracleCommand
            Dim cont As Integer = 0
            Try

                comm.Connection = pora_Conn
                comm.CommandText = String.Format("{0}.{1}.{2}", m_database, PaqueteOracle, FuncionProveedores) 'Se obtienen datos fenrevik generico llega el nombre del cliente.pck_.f_proveedores
                comm.CommandType = CommandType.StoredProcedure
                ' BindByName matches parameters by name, so their order here need not follow the
                ' function signature. The ref cursor is declared as ReturnValue because the target
                ' is a function, and the adapter reads that cursor into dsProv.
                comm.BindByName = True
                comm.Parameters.Add(New OracleParameter("FHAINI_P", OracleDbType.Decimal)).Value = FHAINI
                comm.Parameters.Add(New OracleParameter("FHAFIN_P", OracleDbType.Decimal)).Value = FHAFIN
                comm.Parameters.Add("p_Cursor", OracleDbType.RefCursor).Direction = ParameterDirection.ReturnValue
                Dim dataAdap = New OracleDataAdapter(comm)
                dataAdap.Fill(dsProv, TablaActiva)

                ' cont ends up as the fetched row count in both branches, before any RFC filter.
                ' Every imported row later stores this same number in Orden: with 42 rows fetched,
                ' each row gets Orden 42.
                If dsProv.Tables(0).Rows.Count = 0 Then
                    cont = 0
                Else
                    cont = dsProv.Tables(0).Rows.Count
                End If

            Catch ex As Exception
                ' query holds only the DELETE of TablaActiva; each failure path after the truncate
                ' runs it so no partial import stays in the work table.
                LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(query.ToString, ConnectionString)
                pora_Conn.Close()
                cnnOrigen.Close()

                Return ex.ToString
            End Try

            ' Doubling single quotes keeps an RFC containing an apostrophe from breaking the
            ' DataTable.Select expression; a null RFC_Empresa filters on the empty string.
            Dim rfcFiltro = If(RFC_Empresa, String.Empty).Replace("'", "''")

            ' Suppliers and creditors are matched on RfcRelacion and clients on RfcRecibe. Origen
            ' must equal the ToString of one of these three values, because no other branch
            ' assigns _dtProv.
            Select Case Origen
                Case CLS_gMaestraInfo.TipoComprobanteFenreVik.PROVEEDOR.ToString()
                    'importar solamente registros FP
                    _dtProv = dsProv.Tables(0).Select($"RfcRelacion='{rfcFiltro}'")


                Case CLS_gMaestraInfo.TipoComprobanteFenreVik.ACREEDOR.ToString
                    'importar solamente registros FP
                    _dtProv = dsProv.Tables(0).Select($"RfcRelacion='{rfcFiltro}'")

                Case CLS_gMaestraInfo.TipoComprobanteFenreVik.CLIENTE.ToString()
                    'importar solamente registros FC
                    _dtProv = dsProv.Tables(0).Select($"RfcRecibe='{rfcFiltro}'")


            End Select


            ' An empty filter result returns before anything is written, leaving the work table
            ' truncated and empty.
            If _dtProv.Length = 0 Then
                pora_Conn.Close()
                cnnOrigen.Close()
                Return "No se encontraron registros de Proveedores y Acreedores"
            End If
            For Each Rw1 As DataRow In _dtProv
                Try

                    ' Each source row is copied field by field into a new row with the work-table
                    ' schema. A row whose copy throws, for example because a source column is
                    ' missing or a value cannot convert, is skipped by the empty Catch, and the
                    ' loop continues.
                    If Not String.IsNullOrEmpty(Rw1("UUID")) Then
                        RIn1 = dt_Sheet.Tables(TablaActiva).NewRow()
                        RIn1("UUID") = Rw1("UUID")
                        RIn1("RfcRelacion") = Rw1("RfcRelacion")
                        RIn1("Folio") = Rw1("Folio")
                        RIn1("Serie") = Rw1("Serie")
                        RIn1("FechaFacturacion") = Rw1("FechaFacturacion")
                        RIn1("RazonSocialEmisor") = Rw1("RazonSocialEmisor")
                        If IsDBNull(Rw1("Iva")) Then
                            RIn1("Iva") = DBNull.Value
                        Else
                            RIn1("Iva") = Rw1("Iva")
                        End If
                        If IsDBNull(Rw1("Retencion")) Then
                            RIn1("Retencion") = DBNull.Value
                        Else
                            RIn1("Retencion") = Rw1("Retencion")
                        End If
                        RIn1("TotalImporte") = Rw1("TotalImporte")
                        RIn1("TotalFacturado") = Rw1("TotalFacturado")
                        RIn1("Tipo_cambio") = Rw1("Tipo_cambio")
                        RIn1("RazonSocialReceptor") = Rw1("RazonSocialReceptor")
                        RIn1("Pedidos") = Rw1("Pedidos")
                        RIn1("FechasRecepcion") = Rw1("FechasRecepcion")
                        RIn1("Fecha_Registro") = Rw1("Fecha_Registro")
                        RIn1("Archivo") = String.Empty
                        RIn1("Estatus") = DBNull.Value
                        RIn1("Orden") = cont

                        dt_Sheet.Tables(TablaActiva).Rows.Add(RIn1)
                    End If

                Catch ex As Exception

                End Try

            Next


            ' The transaction is opened on the connection the adapter uses, and each generated
            ' command must carry it, or SqlClient refuses to execute while a local transaction is
            ' pending. Update sends only the rows added in the loop, as INSERTs.
            Dim trans As SqlClient.SqlTransaction = cnnOrigen.BeginTransaction

            da.InsertCommand.Transaction = trans
            da.UpdateCommand.Transaction = trans
            da.DeleteCommand.Transaction = trans

            Try
                da.Update(dt_Sheet, TablaActiva)
                trans.Commit()
            Catch ex As System.Exception
                ' On a failed write the inserts are rolled back, and the DELETE also runs before
                ' the error text is returned.
                trans.Rollback()
                LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(query.ToString, ConnectionString)
                pora_Conn.Close()
                cnnOrigen.Close()
                Return ex.ToString()
            End Try
            Dim _DatatablePA As New DataTable
            Try
                'Inserta datos de proveedores y acreedores

                Select Case Origen
                    Case CLS_gMaestraInfo.TipoComprobanteFenreVik.PROVEEDOR.ToString()
                        ' All three origins make the same call. ImportarMaestraFenreVik returns
                        ' SQL built from the work table, origin and RFC, and the first row of its
                        ' result is read as a status row.
                        _DatatablePA = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(ImportarMaestraFenreVik(TablaActiva, Origen, ConnectionString, RFC_Empresa), ConnectionString)
                    Case CLS_gMaestraInfo.TipoComprobanteFenreVik.ACREEDOR.ToString()
                        _DatatablePA = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(ImportarMaestraFenreVik(TablaActiva, Origen, ConnectionString, RFC_Empresa), ConnectionString)
                    Case CLS_gMaestraInfo.TipoComprobanteFenreVik.CLIENTE.ToString()
                        _DatatablePA = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(ImportarMaestraFenreVik(TablaActiva, Origen, ConnectionString, RFC_Empresa), ConnectionString)
                End Select

                ' A non-empty value in the column named by l_LanguageText.CampoCustom1 on the
                ' first row is treated as an error message and thrown, which sends control to the
                ' Catch below.
                If _DatatablePA.Rows.Count >= 1 Then
                    If Not String.IsNullOrEmpty(_DatatablePA.AsEnumerable()(0)(l_LanguageText.CampoCustom1).ToString()) Then
                        Throw New Exception(_DatatablePA.AsEnumerable()(0)(l_LanguageText.CampoCustom1).ToString())
                    End If
                End If

            Catch ex As Exception
                ' This Catch rethrows with a fixed prefix, using the status text when rows came
                ' back and the exception message otherwise. The outer Catch receives it, runs the
                ' DELETE and returns that message, so the caller still gets text.
                pora_Conn.Close()
                cnnOrigen.Close()
                If _DatatablePA IsNot Nothing AndAlso _DatatablePA.Rows.Count > 0 Then
                    Throw New Exception($"No se pudo procesar la información origen porque hay un error de estructura en la contratación del cliente. {_DatatablePA.AsEnumerable()(0)(l_LanguageText.CampoCustom1).ToString()}")
                Else
                    Throw New Exception($"No se pudo procesar la información origen porque hay un error de estructura en la contratación del cliente. {ex.Message}")
                End If
            End Try

            ' The successful path closes both connections and returns String.Empty, which the
            ' return contract treats as success.
            pora_Conn.Close()
            cnnOrigen.Close()

            ImportarFenreVikGuardata = String.Empty
        Catch ex As Exception
            ' The outer handler catches everything above, including the wrapped import errors. The
            ' Nothing checks cover failures before either connection was created, and the DELETE
            ' clears whatever the run had written.
            If pora_Conn IsNot Nothing Then pora_Conn.Close()
            If cnnOrigen IsNot Nothing Then cnnOrigen.Close()
            LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(query.ToString, ConnectionString)
            ImportarFenreVikGuardata = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Asks SQL Server for the object id of a user table named nombre, sent as a parameter.
    ''' OBJECT_ID returns NULL, seen here as DBNull, when no such table exists or the name belongs
    ''' to another kind of object; a null nombre is sent as an empty string and also yields False.
    ''' </summary>
    Private Shared Function ExisteTabla(ByVal nombre As String, ByVal cadena As String) As Boolean
        Using cnn As New SqlClient.SqlConnection(cadena)
            Using cmd As New SqlClient.SqlCommand("SELECT OBJECT_ID(@nombre, N'U')", cnn)
                cmd.Parameters.AddWithValue("@nombre", If(nombre, String.Empty))
                cnn.Open()
                Dim resultado = cmd.ExecuteScalar()
                Return resultado IsNot Nothing AndAlso Not IsDBNull(resultado)
            End Using
        End Using
    End Function

#End Region
End Class
End Namespace
