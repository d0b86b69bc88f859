' Reads and updates invoice records that are spread over many period tables, whose names are
' listed in a master table named by TABLE_PREFIX. Most readers first query that master table,
' build one SELECT per listed table, join the parts with UNION and run the combined text as one
' statement. Table names come either from the FullPath column or from
' CLS_MAESTRA.GetHeaderTableName. Single-table methods resolve one name and filter by client, year
' and month, a day, or a user. Update methods report success as a Boolean, most readers pass
' errors on to the caller, and GetVistaComprobantes only returns view text.
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
    Partial Public Class CLS_ComprobanteDAO
        Inherits CLS_BaseDataObject

        ''' <summary>
        ''' Returns issued invoices for one client key from every table listed in the master table.
        ''' Each master row's FullPath yields one SELECT filtered on Cliente_ClaveCliente. Single
        ''' quotes in the key are doubled so it stays inside its quoted literal. UNION also drops
        ''' rows that are identical across tables.
        ''' </summary>
        Public Function GetComprobantesEmitidosTable_ByClaveCliente(ByVal ClaveCliente As String) As DataTable
            Try
                Dim sSQL As String = String.Format("SELECT * FROM[{0}] ORDER BY Id DESC", TABLE_PREFIX)

                Dim dt As DataTable = ExecuteDatatable(sSQL)
                sSQL = String.Empty
                Dim sUnion As String = "UNION"
                Dim rows_Count As Integer = dt.Rows.Count
                Dim counter As Integer = 1

                For Each dr As DataRow In dt.Rows
                    Dim iTempId As Int32 = CInt(dr("Id"))
                    ' FullPath is trimmed because it goes inside [ ] as a table name, where any
                    ' padding would become part of the name.
                    Dim clsTempName As String = dr("FullPath").ToString.Trim
                    ' Serie1 comes from a correlated subquery on the same table, matched to the
                    ' outer row by folio through the alias C. Amounts are cast to numeric(15, 4),
                    ' so every part returns them with four decimals.
                    sSQL += String.Format("SELECT ACUSEXML, NOMBREARCHIVO, FOLIO, SERIE, FORMATO, EXPORTACION, FECHA, CAST(totalretenidos AS numeric(15, 4)) AS totalretenidos, CAST(totaltraslados AS numeric(15, 4)) AS totaltraslados, CAST(subtotal AS numeric(15, 4)) AS subtotal, CAST(Descuento AS numeric(15, 4)) AS Descuento, CAST(total AS numeric(15, 4)) AS total, moneda, tipocambio, TIPOCOMPROBANTE,METODOPAGO,CONCEPTO,USUARIO,VALIDATE,SAP1,SAP2,SAP3,(SELECT RFCEmpresa from {0} where folio=C.FOLIO) as 'Serie1',EMPLEADO,NombreCliente,ImporteSAP,SATStatus,PeriodoFiscal,Cliente_RFC,Cliente_Calle,Cliente_NoInterior,Cliente_NoExterior,Cliente_Colonia,Cliente_Localidad,Cliente_Municipio,Cliente_Estado,Cliente_Pais,Cliente_CP,Cliente_CURP,Cliente_EMail,Otros,Mensaje,Pais_Global,MesAcumulado,AnioAcumulado,TotalImpuestosGlobal,Estab_Clave,Estab_Calle,Estab_NoInt,Estab_NoExt,Estab_Colonia,Estab_Localidad,Estab_Municipio,Estab_Estado,Estab_Pais,Estab_CP FROM[{0}] C WHERE Cliente_ClaveCliente='{1}'", clsTempName, Replace(ClaveCliente, "'", "''"))

                    ' UNION follows every part but the last. With 3 master rows, counter is 1 and
                    ' then 2 on the first two passes (3 > counter), and 3 on the last pass (3 > 3
                    ' is false). The result is SELECT UNION SELECT UNION SELECT.
                    sSQL &= IIf(rows_Count > counter, String.Format("{0} {1}", Environment.NewLine, sUnion), String.Empty)

                    counter += 1
                Next

                ' The ORDER BY comes after the last part, so it sorts the whole union. With an
                ' empty master table no SELECT is built, and the statement is this clause alone.
                sSQL += Environment.NewLine + Space(1) + "ORDER BY Folio DESC"
                Return ExecuteDatatable(sSQL)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Reads one month's rows for a client from a single table. The key is CFDIS, then the
        ''' year, then the month padded to two digits, so Mes 3 becomes "03". CLS_MAESTRA turns that
        ''' key into the real table name, and every row gets a constant Source of 'BOOK'.
        ''' </summary>
        Public Function GetComprobantesEmitidosTable_ByClaveCliente(ByVal ClaveCliente As String, ByVal Anio As Integer, ByVal Mes As Integer) As DataTable
            Try
                Dim table_last_name As String = String.Concat("CFDIS", Anio.ToString, Mes.ToString.PadLeft(2, "0"c))
                Dim table_agent_name As String = (New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(table_last_name)

                ' The String array is passed as the whole format argument list, so its order fixes
                ' the placeholders: table, escaped key, year, month. Year and month go in
                ' unquoted, as numbers.
                Dim params() As String = {table_agent_name, Replace(ClaveCliente, "'", "''"), Anio.ToString, Mes.ToString}
                Dim sSQL As String = String.Format("SELECT *, 'BOOK' AS [Source] FROM[{0}] WHERE Cliente_ClaveCliente='{1}' AND AnioAcumulado={2} AND MesAcumulado={3}", params)

                Return ExecuteDatatable(sSQL)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Works like the client-key reader, with the same union building, quoting and final sort,
        ''' but filters on Cliente_RFC.
        ''' </summary>
        Public Function GetComprobantesEmitidosTable_ByRFCCliente(ByVal RFCCliente As String) As DataTable
            Try
                Dim sSQL As String = String.Format("SELECT * FROM[{0}] ORDER BY Id DESC", TABLE_PREFIX)

                Dim dt As DataTable = ExecuteDatatable(sSQL)
                sSQL = String.Empty
                Dim sUnion As String = "UNION"
                Dim rows_Count As Integer = dt.Rows.Count
                Dim counter As Integer = 1

                For Each dr As DataRow In dt.Rows
                    Dim iTempId As Int32 = CInt(dr("Id"))
                    Dim clsTempName As String = dr("FullPath").ToString.Trim
                    sSQL += String.Format("SELECT ACUSEXML, NOMBREARCHIVO, FOLIO, SERIE, FORMATO, EXPORTACION, FECHA, CAST(totalretenidos AS numeric(15, 4)) AS totalretenidos, CAST(totaltraslados AS numeric(15, 4)) AS totaltraslados, CAST(subtotal AS numeric(15, 4)) AS subtotal, CAST(Descuento AS numeric(15, 4)) AS Descuento, CAST(total AS numeric(15, 4)) AS total, moneda, tipocambio, TIPOCOMPROBANTE,METODOPAGO,CONCEPTO,USUARIO,VALIDATE,SAP1,SAP2,SAP3,(SELECT RFCEmpresa from {0} where folio=C.FOLIO) as 'Serie1',EMPLEADO,NombreCliente,ImporteSAP,SATStatus,PeriodoFiscal,Cliente_RFC,Cliente_Calle,Cliente_NoInterior,Cliente_NoExterior,Cliente_Colonia,Cliente_Localidad,Cliente_Municipio,Cliente_Estado,Cliente_Pais,Cliente_CP,Cliente_CURP,Cliente_EMail,Otros,Mensaje,Pais_Global,MesAcumulado,AnioAcumulado,TotalImpuestosGlobal,Estab_Clave,Estab_Calle,Estab_NoInt,Estab_NoExt,Estab_Colonia,Estab_Localidad,Estab_Municipio,Estab_Estado,Estab_Pais,Estab_CP FROM[{0}] C WHERE Cliente_RFC='{1}'", clsTempName, Replace(RFCCliente, "'", "''"))

                    sSQL &= IIf(rows_Count > counter, String.Format("{0} {1}", Environment.NewLine, sUnion), String.Empty)

                    counter += 1
                Next

                sSQL += Environment.NewLine + Space(1) + "ORDER BY Folio DESC"
                Return ExecuteDatatable(sSQL)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Finds one folio number in every listed table. The number goes in unquoted, both in the
        ''' WHERE and in the Serie1 subquery, which here is not correlated to the outer row. No
        ''' ORDER BY is added, so row order is whatever the union yields.
        ''' </summary>
        Public Function GetComprobantesEmitidosTable_ByFolioNumber(ByVal FolioNumber As Integer) As DataTable
            Try
                Dim sSQL As String = String.Format("SELECT * FROM[{0}] ORDER BY Id DESC", TABLE_PREFIX)

                Dim dt As DataTable = ExecuteDatatable(sSQL)
                sSQL = String.Empty
                Dim sUnion As String = "UNION"
                Dim rows_Count As Integer = dt.Rows.Count
                Dim counter As Integer = 1

                For Each dr As DataRow In dt.Rows
                    Dim iTempId As Int32 = CInt(dr("Id"))
                    Dim clsTempName As String = dr("FullPath").ToString.Trim
                    sSQL += String.Format("SELECT ACUSEXML, NOMBREARCHIVO, FOLIO, SERIE, FORMATO, EXPORTACION, FECHA, CAST(totalretenidos AS numeric(15, 4)) AS totalretenidos, CAST(totaltraslados AS numeric(15, 4)) AS totaltraslados, CAST(subtotal AS numeric(15, 4)) AS subtotal, CAST(Descuento AS numeric(15, 4)) AS Descuento, CAST(total AS numeric(15, 4)) AS total, moneda, tipocambio, TIPOCOMPROBANTE,METODOPAGO,CONCEPTO,USUARIO,VALIDATE,SAP1,SAP2,SAP3,(SELECT RFCEmpresa from {0} where folio={1}) as 'Serie1',EMPLEADO,NombreCliente,ImporteSAP,SATStatus,PeriodoFiscal,Cliente_RFC,Cliente_Calle,Cliente_NoInterior,Cliente_NoExterior,Cliente_Colonia,Cliente_Localidad,Cliente_Municipio,Cliente_Estado,Cliente_Pais,Cliente_CP,Cliente_CURP,Cliente_EMail,Otros,Mensaje,Pais_Global,MesAcumulado,AnioAcumulado,TotalImpuestosGlobal,Estab_Clave,Estab_Calle,Estab_NoInt,Estab_NoExt,Estab_Colonia,Estab_Localidad,Estab_Municipio,Estab_Estado,Estab_Pais,Estab_CP FROM[{0}] WHERE Folio={1}", clsTempName, FolioNumber)

                    sSQL &= IIf(rows_Count > counter, String.Format("{0} {1}", Environment.NewLine, sUnion), String.Empty)

                    counter += 1
                Next

                Return ExecuteDatatable(sSQL)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Builds, without running it, the text of three CREATE VIEW statements separated by blank
        ''' lines. cfdis_todos stacks CFDIS_VALIDOS and CFDIS_NOVALIDOS with UNION ALL, which keeps
        ''' duplicates. It looks up cancellation state and date in CFDIS_CANCELADOS by UUID.
        ''' </summary>
        Private Function GetVistaComprobantes() As String
            Try
                Dim sViewSQL As New StringBuilder("CREATE VIEW [cfdis_todos] AS")
                sViewSQL.AppendLine()
                ' SERIEFOLIO joins series and folio through IfNull, so a null in either part
                ' becomes an empty string instead of making the whole value null.
                sViewSQL.AppendLine("SELECT XML, NOMBREARCHIVO, IfNull(SERIE,'') || IfNull(FOLIO,'') AS 'SERIEFOLIO', FOLIO,  FECHA, DESCUENTO, TOTAL, RECEPTORRFC, RECEPTORNOMBRE, MONEDA, TIPOCAMBIO, FORMADEPAGO, METODODEPAGO, TIPO, ")
                ' Rows with an empty XML get CANCELADO 0 without a lookup. Other rows take
                ' CANCELADO from the matching UUID, or null when no row matches.
                sViewSQL.AppendLine("IIf(XML = '',0, (SELECT CANCELADO FROM [CFDIS_CANCELADOS] C where C.UUID = V.ONLYUUID)) as 'CANCELADO', ")
                sViewSQL.AppendLine("(SELECT FECHA from [CFDIS_CANCELADOS] C where C.UUID = V.ONLYUUID) as 'FECHACANCELACION', ")
                ' Unlike the second branch, this branch selects a constant '' as metadata. Both
                ' branches of UNION ALL must list the same columns in the same order.
                sViewSQL.AppendLine("snc as 'sncfolio', rfce as 'empresanombre', rfcr as 'empresarfc', '' as metadata, id, fullpath, usuario, validate, sap1, sap2, sap3,rfce,nombrecliente,importesap,satstatus,PeriodoFiscal,recepto_calle,recepto_nointerior,recepto_noexterior,recepto_colonia,recepto_localidad,recepto_municipio,recepto_estado,recepto_pais,recepto_cp,recepto_email,cliente_rfc,cliente_calle,cliente_nointerior,cliente_noexterior,cliente_colonia,cliente_localidad,cliente_municipio,cliente_estado,cliente_pais,cliente_cp,cliente_curp,cliente_email,otros,mensaje,pais_global,mesacumulado,anioacumulado,totalimpuestosglobal,estab_clave,estab_calle,estab_nointerior,estab_noexterior,estab_colonia,estab_localidad,estab_municipio,estab_estado,estab_pais,estab_cp, onlyuuid ")
                sViewSQL.AppendLine("FROM [CFDIS_VALIDOS] V")
                sViewSQL.AppendLine("UNION ALL")
                sViewSQL.AppendLine("SELECT XML, NOMBREARCHIVO, IfNull(SERIE,'') || IfNull(FOLIO,'') AS 'SERIEFOLIO', FOLIO,  FECHA, DESCUENTO, TOTAL, RECEPTORRFC, RECEPTORNOMBRE, MONEDA, TIPOCAMBIO, FORMADEPAGO, METODODEPAGO, TIPO, ")
                sViewSQL.AppendLine("IIf(XML = '',0, (SELECT CANCELADO FROM [CFDIS_CANCELADOS] C where C.UUID = V.ONLYUUID)) as 'CANCELADO', ")
                sViewSQL.AppendLine("(SELECT FECHA from [CFDIS_CANCELADOS] C where C.UUID = V.ONLYUUID) as 'FECHACANCELACION', ")
                sViewSQL.AppendLine("snc as 'sncfolio', rfce as 'empresanombre', rfcr as 'empresarfc', metadata, id, fullpath, usuario, validate, sap1, sap2, sap3,rfce,nombrecliente,importesap,satstatus,PeriodoFiscal,recepto_calle,recepto_nointerior,recepto_noexterior,recepto_colonia,recepto_localidad,recepto_municipio,recepto_estado,recepto_pais,recepto_cp,recepto_email,cliente_rfc,cliente_calle,cliente_nointerior,cliente_noexterior,cliente_colonia,cliente_localidad,cliente_municipio,cliente_estado,cliente_pais,cliente_cp,cliente_curp,cliente_email,otros,mensaje,pais_global,mesacumulado,anioacumulado,totalimpuestosglobal,estab_clave,estab_calle,estab_nointerior,estab_noexterior,estab_colonia,estab_localidad,estab_municipio,estab_estado,estab_pais,estab_cp, onlyuuid ")
                sViewSQL.AppendLine("FROM [CFDIS_NOVALIDOS] V")
                sViewSQL.AppendLine()
                ' cfdis_cancelados_pdtes_sat keeps rows that have a cancellation date and a
                ' CANCELADO other than 1, limited to ids whose tipos entry starts with 'cancel'. A
                ' null CANCELADO makes NOT(... = 1) unknown, so such rows are excluded.
                sViewSQL.AppendLine("CREATE VIEW [cfdis_cancelados_pdtes_sat] AS")
                sViewSQL.AppendLine("SELECT [C].*")
                sViewSQL.AppendLine("FROM [cfdis_todos] AS [C]")
                sViewSQL.AppendLine("WHERE ((NOT([C].[CANCELADO] = 1)) AND ([C].[FECHACANCELACION] IS NOT Null)) AND ([C].[id] IN (SELECT [B].[id] FROM [tipos] AS [B] WHERE ([B].[tipo] LIKE 'cancel%')))")
                sViewSQL.AppendLine()
                ' cfdis_sap returns every column and row of cfdis_todos unchanged.
                sViewSQL.AppendLine("CREATE VIEW [cfdis_sap] AS")
                sViewSQL.AppendLine("SELECT [cfdis_todos].*")
                sViewSQL.AppendLine("FROM [cfdis_todos] ")
                sViewSQL.AppendLine()

                Return sViewSQL.ToString
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Reads rows of one resolved table for one user between two FECHA bounds, both inclusive
        ''' and compared as quoted literals. Any error is discarded and Nothing is returned, so
        ''' callers must test for Nothing rather than catch.
        ''' </summary>
        Public Function GetComprobantesTable2(ByVal Book_Name As String, ByVal fini As String, ByVal ffin As String, ByVal usr As String) As DataTable
            Try
                Dim table_agent_name As String = (New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(Book_Name)

                Return SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}] WHERE FECHA >= '{1}' AND FECHA <= '{2}' AND Usuario = '{3}' ", table_agent_name, Replace(fini, "'", "''"), Replace(ffin, "'", "''"), Replace(usr, "'", "''")), Me.ConnectionString, 9999)
            Catch ex As Exception
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Marks one row by setting VALIDATE to 'X'. True only means the statement ran without an
        ''' exception, so an Id that matches no row still gives True. Any error gives False.
        ''' </summary>
        Public Function UpdateValInterna(ByVal Book_Name As String, Id As Integer) As Boolean
            Try
                Dim table_agent_name As String = (New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(Book_Name)

                SqlHelper.ExecuteNonQuery(String.Format("UPDATE [{0}] SET VALIDATE='X' WHERE Id = {1}", table_agent_name, Id), Me.ConnectionString)
                Return True
            Catch ex As Exception
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Writes the three SAP columns of the row whose ONLYUUID matches; placeholder {1} is the
        ''' UUID in the WHERE. DocSAP, MonSAP and ImporteSAP fill SAP1, SAP2 and SAP3 in that order,
        ''' and the IMPORTESAP column is not touched. Success is reported as in UpdateValInterna.
        ''' </summary>
        Public Function UpdateSAP(ByVal Book_Name As String, UUID As String, DocSAP As String, MonSAP As String, ImporteSAP As String) As Boolean
            Try
                Dim table_agent_name As String = (New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(Book_Name)

                SqlHelper.ExecuteNonQuery(String.Format("UPDATE [{0}] SET SAP1='{2}', SAP2='{3}', SAP3='{4}' WHERE ONLYUUID = '{1}'", table_agent_name, Replace(UUID, "'", "''"), Replace(DocSAP, "'", "''"), Replace(MonSAP, "'", "''"), Replace(ImporteSAP, "'", "''")), Me.ConnectionString)
                Return True
            Catch ex As Exception
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Stores free text in OTROS for one row by Id, with quotes doubled. The result follows the
        ''' same True/False rule as the other updates.
        ''' </summary>
        Public Function UpdateComentario(ByVal Book_Name As String, Id As Integer, Comment As String) As Boolean
            Try
                Dim table_agent_name As String = (New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(Book_Name)

                SqlHelper.ExecuteNonQuery(String.Format("UPDATE [{0}] SET OTROS='{1}' WHERE Id = {2}", table_agent_name, Replace(Comment, "'", "''"), Id), Me.ConnectionString)
                Return True
            Catch ex As Exception
            End Try

            Return False
        End Function

        ''' <summary>
        ''' The Comment text is written to the IMPORTESAP column of the row with the given Id. The
        ''' result follows the same True/False rule.
        ''' </summary>
        Public Function UpdateReferencia(ByVal Book_Name As String, Id As Integer, Comment As String) As Boolean
            Try
                Dim table_agent_name As String = (New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(Book_Name)

                SqlHelper.ExecuteNonQuery(String.Format("UPDATE [{0}] SET IMPORTESAP='{1}' WHERE Id = {2}", table_agent_name, Replace(Comment, "'", "''"), Id), Me.ConnectionString)
                Return True
            Catch ex As Exception
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Reads one month from a resolved table. If the CFDIS_CANCELADOS name resolves to an empty
        ''' string, only the book table is filtered by year and month. Otherwise GetSatStatusSQL
        ''' receives an array ordered book table, cancellation table, year, month.
        ''' </summary>
        Public Function GetComprobantesTableEx(ByVal Book_Name As String, ByVal Anio As Integer, ByVal Mes As Integer) As DataTable
            Dim clsHelper As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}


            Try
                Dim table_agent_name As String = clsHelper.GetHeaderTableName(Book_Name)
                Dim linked_table_name As String = clsHelper.GetHeaderTableName("CFDIS_CANCELADOS")


                Dim sSQL As String
                If linked_table_name = String.Empty Then
                    sSQL = String.Format("SELECT BOOK.* FROM [{0}] BOOK WHERE BOOK.ANIOACUMULADO = {1} AND BOOK.MESACUMULADO = {2}", table_agent_name, Anio.ToString, Mes.ToString)
                Else
                    Dim params() As String = {table_agent_name, linked_table_name, Anio.ToString, Mes.ToString}
                    sSQL = Me.GetSatStatusSQL(params)
                End If

                Return SqlHelper.ExecuteDatatable(sSQL, Me.ConnectionString)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' The table key is TABLE_PREFIX, then a four-digit year, then a two-digit month. Only rows
        ''' whose FOLIO is non-null and non-empty are returned, and XML is repeated as XMLCONTENT.
        ''' </summary>
        Public Function GetComprobantesEmitidosByMesTable(ByVal Anio As Integer, ByVal Mes As Integer) As DataTable
            Try
                Dim table_agent_name As String = (New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(TABLE_PREFIX + Format(Anio, "0000") + Format(Mes, "00"))
                Dim dtEmitidos As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT *, XML as XMLCONTENT FROM [{0}] WHERE FOLIO IS NOT NULL and FOLIO <> ''", table_agent_name), Me.ConnectionString)

                Return dtEmitidos
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Collects rows not marked cancelled whose SATStatus starts with 'Cancel', from each
        ''' listed table. Names are resolved by master Id instead of FullPath. CANCELADO&lt;&gt;1 is
        ''' unknown for nulls, so rows with a null CANCELADO are left out.
        ''' </summary>
        Public Function GetCFDIsCanceladosPdtesSATTable() As DataTable
            Try
                Dim sSQL As String = String.Format("SELECT * FROM [{0}] ORDER BY Id DESC", TABLE_PREFIX)

                Dim dt As DataTable = SqlHelper.ExecuteDatatable(sSQL, Me.ConnectionString)
                sSQL = String.Empty
                Dim sUnion As String = "UNION"
                Dim rows_Count As Integer = dt.Rows.Count
                Dim counter As Integer = 1

                For Each dr As DataRow In dt.Rows
                    Dim iTempId As Int32 = CInt(dr("Id"))
                    ' A new CLS_MAESTRA is built on each pass here, while the later readers build
                    ' one before the loop and reuse it.
                    Dim clsTempName As String = (New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(iTempId)

                    sSQL += String.Format("SELECT * FROM[{0}] WHERE CANCELADO<>1 AND SATStatus LIKE 'Cancel%'", clsTempName)
                    sSQL &= IIf(rows_Count > counter, String.Format("{0} {1}", Environment.NewLine, sUnion), String.Empty)

                    counter += 1
                Next

                Return SqlHelper.ExecuteDatatable(sSQL, Me.ConnectionString, 999)
            Catch ex As Exception
                ' The new exception carries only the original message, not its type or inner
                ' details. The message is also written to the console.
                Dim sMsg As String = String.Format("{0}", ex.Message)
                Console.WriteLine(sMsg)
                Throw New Exception(sMsg)
            End Try
        End Function

        ''' <summary>
        ''' Returns every row of every listed table, tagged with Source 'BOOK' and sorted by Folio
        ''' descending. SELECT * in a UNION needs all these tables to have the same number of
        ''' columns in a compatible order.
        ''' </summary>
        Public Function GetAllComprobantesTable() As DataTable
            Try
                Dim sSQL As String = String.Format("SELECT * FROM [{0}] ORDER BY Id DESC", TABLE_PREFIX)

                Dim dt As DataTable = SqlHelper.ExecuteDatatable(sSQL, Me.ConnectionString)
                sSQL = String.Empty
                Dim sUnion As String = "UNION"
                Dim rows_Count As Integer = dt.Rows.Count
                Dim counter As Integer = 1
                Dim clsHelper As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}

                For Each dr As DataRow In dt.Rows
                    Dim iTempId As Int32 = CInt(dr("Id"))
                    Dim clsTempName As String = clsHelper.GetHeaderTableName(iTempId)

                    sSQL += String.Format("SELECT *, 'BOOK' AS [Source] FROM [{0}]", clsTempName)
                    sSQL &= IIf(rows_Count > counter, String.Format("{0} {1}", Environment.NewLine, sUnion), String.Empty)

                    counter += 1
                Next

                sSQL += Environment.NewLine + Space(1) + "ORDER BY Folio DESC"
                Return SqlHelper.ExecuteDatatable(sSQL, Me.ConnectionString)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Reads the rows dated on one day. It first counts master entries for that year and month,
        ''' then reads that many of the highest master Ids. That Id query is not itself filtered by
        ''' month.
        ''' </summary>
        Public Function GetComprobantesbyFecha(ByVal InitialDate As DateTime) As DataTable
            Try
                Dim table_master_name As String = String.Format("SELECT COUNT(MASTER_ID) FROM [{0}] WHERE AnioAcumulado = {1} AND MesAcumulado = {2}", TABLE_PREFIX, InitialDate.Year, InitialDate.Month.ToString("00"))
                ' If the count is zero, TOP 0 returns no Ids, and the final statement text stays
                ' empty.
                Dim record_quantity As Integer = CInt(ExecuteScalar(table_master_name))
                table_master_name = String.Format("SELECT TOP {1} Id FROM [{0}] ORDER BY Id DESC", TABLE_PREFIX, record_quantity)

                Dim dt As DataTable = SqlHelper.ExecuteDatatable(table_master_name, Me.ConnectionString)
                table_master_name = String.Empty

                Dim sUnion As String = "UNION"
                Dim rows_Count As Integer = dt.Rows.Count
                Dim counter As Integer = 1
                Dim clsHelper As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}

                For Each dr As DataRow In dt.Rows
                    Dim iTempId As Int32 = CInt(dr("Id"))
                    Dim clsTempName As String = clsHelper.GetHeaderTableName(iTempId)

                    ' Format puts the date first and % second, giving 'yyyy-MM-dd%'. Any FECHA
                    ' that begins with that day matches, whatever time text follows.
                    table_master_name += String.Format("SELECT *, 'BOOK' AS [Source] FROM [{0}] WHERE FECHA IS NOT Null AND FECHA LIKE '{2}{1}'", clsTempName, "%", Format(InitialDate, "yyyy-MM-dd"))
                    table_master_name &= IIf(rows_Count > counter, String.Format("{0} {1}", Environment.NewLine, sUnion), String.Empty)

                    counter += 1
                Next

                dt = SqlHelper.ExecuteDatatable(table_master_name, Me.ConnectionString)
                Return dt
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Lists Ids from the month's header table, newest Fecha first, and resolves each Id to a
        ''' table through CLS_MAESTRA. It then unions those tables' rows for that year and month.
        ''' Format with "00" only sets a minimum width, so a four-digit year keeps four digits and
        ''' month 3 becomes "03".
        ''' </summary>
        Public Function GetComprobantesToReportTable(ByVal Anio As Integer, ByVal Mes As Integer) As DataTable
            Try
                Dim y As String = Format(Anio, "00")
                Dim m As String = Format(Mes, "00")
                Dim table_master_name As String = String.Concat(TABLE_PREFIX, y, m)
                Dim header_table_name As String = String.Format("[{0}]", table_master_name)

                table_master_name = String.Format("SELECT Id FROM {0} ORDER BY Fecha DESC", header_table_name)
                Dim dt As DataTable = ExecuteDatatable(table_master_name)

                table_master_name = String.Empty
                Dim sUnion As String = "UNION"
                Dim rows_Count As Integer = dt.Rows.Count
                Dim counter As Integer = 1
                Dim clsHelper As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                For Each dr As DataRow In dt.Rows
                    Dim iTempId As Int32 = CInt(dr("Id"))
                    Dim clsTempName As String = clsHelper.GetHeaderTableName(iTempId)

                    ' Year and month go in unquoted, so they compare as numbers. No ORDER BY is
                    ' added to the union.
                    table_master_name += String.Format("SELECT *, 'BOOK' AS [Source] FROM [{0}] WHERE AnioAcumulado = {1} AND MesAcumulado = {2}", clsTempName, Anio.ToString, Mes.ToString)
                    table_master_name &= IIf(rows_Count > counter, String.Format("{0} {1}", Environment.NewLine, sUnion), String.Empty)

                    counter += 1
                Next

                Return ExecuteDatatable(table_master_name)
            Catch ex As Exception
                Dim sMsg As String = String.Format("{0}", ex.Message)
                Console.WriteLine(sMsg)
                Throw New Exception(sMsg)
            End Try
        End Function

        ''' <summary>
        ''' Lists the FullPath of master rows that start with TABLE_PREFIX but not with the
        ''' temporary or log prefixes. The prefixes go straight into LIKE patterns, so any % or _ in
        ''' them acts as a wildcard.
        ''' </summary>
        Public Function GetComprobantesTables() As DataTable
            Dim sSQL As New StringBuilder

            Try
                sSQL.AppendFormat("SELECT [FullPath] FROM [" & CLS_BaseDataObject.TABLE_PREFIX & "]{0}", Environment.NewLine)
                sSQL.AppendFormat("WHERE [FullPath] NOT LIKE '" & CLS_BaseDataObject.TABLE_TMP_PREFIX & "%'{0}", Environment.NewLine)
                sSQL.AppendFormat("AND [FullPath] NOT LIKE '" & CLS_BaseDataObject.TABLE_LOG_PREFIX & "%'{0}", Environment.NewLine)
                sSQL.AppendFormat("AND [FullPath] LIKE '{0}%'", CLS_BaseDataObject.TABLE_PREFIX)

                Return ExecuteDatatable(sSQL.ToString)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

    End Class

End Namespace
