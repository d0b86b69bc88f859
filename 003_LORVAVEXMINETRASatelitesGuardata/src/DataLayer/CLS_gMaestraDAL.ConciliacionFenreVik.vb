' Reads and writes the master records of the FenreVik reconciliation. Two query methods build SQL
' text in a StringBuilder, pass every caller value through TextoSql, and run the text with
' SqlHelper on the connection string they are given: one returns the rows, the other a count. Two
' other methods call an Oracle package function by name with a date range and read its ref cursor
' into a DataTable. On any error they show a message box and return Nothing. InsertBooksG2 turns
' the relative folios in the staged BooksList tables into real folios and then bulk inserts them.
Imports System.Windows.Forms
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Namespace DataLayer
Partial Public Class CLS_gMaestraDAL

    ''' <summary>
    ''' Doubles each single quote so that a value stays inside its '...' literal. For example,
    ''' O'Neil becomes O''Neil. A Nothing value is returned unchanged, and String.Format then writes
    ''' it as an empty string.
    ''' </summary>
    Private Shared Function TextoSql(valor As String) As String
        If valor Is Nothing Then Return valor
        Return valor.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Se obtienen resultados Maestra
    ''' </summary>
    ''' <param name="MaestraTable">Nombre de tabla Maestra </param>
    Public Function GetResultados(MaestraTable As String, Origen As String, RFC_Empresa As String, TablaActiva As String, ConexionNueva As String) As DataTable
        ' Both SELECTs list the same columns in the same order, because UNION needs matching
        ' column counts. The constant '' columns fill fields this table does not hold. Casting
        ' Folio_Interno to UNSIGNED makes it a number rather than text.
        Dim sql As New Text.StringBuilder("SELECT Estatus_factura, CAST(Folio_Interno AS UNSIGNED) as Folio_Interno, Fecha, RFC_Proveedor, Proveedor, Sucursal_Destino, Folio_Provisional as Folio_Factura, Total_Factura, Total, Fecha_ultimo_pago, Estatus,Cat_Tipo_Divisa,Tipo_Cambio,'' as ID_Entrada,Asiento,NoReferencia,Sucursal,TC,  Hash, Porc_Dto AS DescuentoFin,'' as Saldada,'' as Direccion_Empresa,TotalOriginal, Subtotal, Forma_de_Pago,P_U_E,Tipo_de_Poliza  FROM  siccob.siccob_JP_FenreVikMaestra")
        sql.AppendLine()
        sql.AppendLine("WHERE ")
        ' Every branch filters by Siccob_Empresa equal to TablaActiva, so each row belongs to the
        ' active company table.
        sql.AppendLine(String.Format("(Siccob_Empresa ='{0}') AND ", TextoSql(TablaActiva)))

        ' Cash and credit purchases are matched by origin F or P. Every other origin is matched by
        ' comprobante instead.
        If Origen = LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo.TipoComprobanteFenreVik.COMPRA_AL_CONTADO.ToString Or Origen = LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo.TipoComprobanteFenreVik.COMPRA_AL_CREDITO.ToString Then
            ' Only placeholder {1} appears in this format, so the TablaActiva argument has no
            ' effect on this line.
            sql.AppendLine(String.Format("  Origen IN('F', 'P') AND  (RFC_Empresa ='{1}')", TextoSql(TablaActiva), TextoSql(RFC_Empresa)))
        Else
            ' For origins other than cash or credit purchases, Comprobante_ID is compared with
            ' TablaActiva, and RFC_Empresa is compared with the company RFC.
            sql.AppendLine(String.Format("   (Comprobante_ID ='{0}') AND    (RFC_Empresa ='{1}')", TextoSql(TablaActiva), TextoSql(RFC_Empresa)))
        End If
        sql.AppendLine("GROUP BY Comprobante_ID")
        ' UNION, unlike UNION ALL, drops rows that are identical in both SELECTs. Each record
        ' therefore appears once even if both parts return it.
        sql.AppendLine("UNION")
        sql.AppendLine("SELECT Estatus_factura, CAST(Folio_Interno AS UNSIGNED) as Folio_Interno, Fecha, RFC_Proveedor, Proveedor, Sucursal_Destino, Folio_Provisional as Folio_Factura, Total_Factura, Total, Fecha_ultimo_pago, Estatus,Cat_Tipo_Divisa,Tipo_Cambio,'' as ID_Entrada,Asiento,NoReferencia,Sucursal,TC,  Hash, Porc_Dto AS DescuentoFin,'' as Saldada,'' as Direccion_Empresa ,TotalOriginal ,  Subtotal, Forma_de_Pago,P_U_E,Tipo_de_Poliza FROM  siccob..siccob_JP_FenreVikMaestra")
        sql.AppendLine("WHERE")
        sql.AppendLine(String.Format("   (Siccob_Empresa ='{0}') AND ", TextoSql(TablaActiva)))

        If Origen = LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo.TipoComprobanteFenreVik.COMPRA_AL_CONTADO.ToString Or Origen = LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo.TipoComprobanteFenreVik.COMPRA_AL_CREDITO.ToString Then
            ' In this second SELECT, purchases must also have a non-zero Folio_Provisional. Rows
            ' without a provisional folio come only from the first SELECT.
            sql.AppendLine(String.Format("     Origen IN('F', 'P') AND (RFC_Empresa ='{0}')  AND Folio_Provisional<>0  ", TextoSql(RFC_Empresa)))
        Else
            sql.AppendLine(String.Format(" (RFC_Empresa ='{0}')  ", TextoSql(RFC_Empresa)))
        End If

        sql.AppendLine("          GROUP BY Comprobante_ID ")
        sql.AppendLine("")
        sql.AppendLine("")
        sql.AppendLine("")

        If Origen = LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo.TipoComprobanteFenreVik.COMPRA_AL_CONTADO.ToString Then
            sql.AppendLine("")
        ElseIf Origen = LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo.TipoComprobanteFenreVik.COMPRA_AL_CREDITO.ToString Then
            sql.AppendLine("")
        Else
            sql.AppendLine("")
        End If

        sql.AppendLine(String.Format("", TextoSql(RFC_Empresa)))
        sql.AppendLine(String.Format("", MaestraTable))
        sql.AppendLine(String.Format(""))

        If Origen = LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo.TipoComprobanteFenreVik.COMPRA_AL_CONTADO.ToString Then
            sql.AppendLine(String.Format("", TextoSql(RFC_Empresa)))
            sql.AppendLine(String.Format("", TextoSql(TablaActiva), TextoSql(RFC_Empresa)))
        ElseIf Origen = LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo.TipoComprobanteFenreVik.COMPRA_AL_CREDITO.ToString Then
            sql.AppendLine(String.Format("", TextoSql(RFC_Empresa)))
            sql.AppendLine(String.Format("", TextoSql(TablaActiva), TextoSql(RFC_Empresa)))
        Else
            sql.AppendLine(String.Format("", TextoSql(RFC_Empresa)))
            sql.AppendLine(String.Format("", TextoSql(TablaActiva), TextoSql(RFC_Empresa)))
        End If

        sql.AppendLine()
        sql.AppendLine("")
        sql.AppendLine("")
        sql.AppendLine("")
        sql.AppendLine("")
        sql.AppendLine("")
        sql.AppendLine("")
        sql.AppendLine("")
        sql.AppendLine("")
        sql.AppendLine("    UNION")
        sql.AppendLine(String.Format("", TextoSql(TablaActiva)))
        sql.AppendLine("")
        sql.AppendLine("")

        If Origen = LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo.TipoComprobanteFenreVik.COMPRA_AL_CONTADO.ToString Or Origen = LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo.TipoComprobanteFenreVik.ACREEDOR.ToString Then
            sql.AppendLine(String.Format("", TextoSql(RFC_Empresa)))
        Else
            sql.AppendLine(String.Format("", TextoSql(RFC_Empresa)))
        End If

        sql.AppendLine()
        sql.AppendLine("GROUP BY Comprobante_ID")
        sql.AppendLine("")
        ' The ORDER BY applies to the whole combined result. Because Folio_Interno is cast to a
        ' number, folio 9 sorts before folio 10 instead of after it.
        sql.AppendLine("  ORDER BY Folio_Interno ASC")
        ' The finished text runs on ConexionNueva, not on the instance ConnectionString.
        Return SqlHelper.ExecuteDatatable(sql.ToString, ConexionNueva)
    End Function
    Public Function GetComprobantesOracle(FHAINI As Integer, FHAFIN As Integer, m_Servidor As String, m_protocolo As String, m_puerto As String,
                                          m_Service_Name As String, m_database As String, m_usuario As String, m_password As String, PaqueteOracle As String,
                                          FuncionProveedores As String, TipoComprobante As String) As DataTable
        Dim cmd As Oracle.ManagedDataAccess.Client.OracleCommand
        Dim ds As DataSet
        ds = New DataSet

        ' The DataSet table is named from the type, the login, the hour and the minute, without
        ' zero padding. For example, ACREEDOR at 14:05 gives ACREEDOR_<login>_14_5.
        Dim sSelectGeneral As String = String.Format("{0}_{1}_{2}_{3}", TipoComprobante, LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login, Now.Hour, Now.Minute)

        Dim sSelect As String
        sSelect = sSelectGeneral

        Dim conn As Oracle.ManagedDataAccess.Client.OracleConnection
        Dim adapetrGasO As Oracle.ManagedDataAccess.Client.OracleDataAdapter

        Dim dtGastos As DataTable

        Try
            ' The Oracle descriptor is built from its parts: protocol, host, port and service
            ' name, followed by the user and password.
            conn = New Oracle.ManagedDataAccess.Client.OracleConnection(String.Format("Data Source=(DESCRIPTION=(ADDRESS_LIST=(ADDRESS={0}=tcp)(HOST={1})(PORT={2}))(CONNECT_DATA=(SERVICE_NAME ={3})));User Id={4}; Password={5}", m_protocolo, m_Servidor, m_puerto, m_Service_Name, m_usuario, m_password))
            conn.Open()
            cmd = New Oracle.ManagedDataAccess.Client.OracleCommand()
            cmd.Connection = conn
            ' The call target is database.package.function, so PaqueteOracle and
            ' FuncionProveedores together choose which Oracle routine runs.
            cmd.CommandText = String.Format("{0}.{1}.{2}", m_database, PaqueteOracle, FuncionProveedores)
            cmd.CommandType = CommandType.StoredProcedure
            ' Binding by name matches FHA_INI and FHA_FIN to the routine's parameters by name
            ' rather than by the order they were added.
            cmd.BindByName = True
            Dim pEspera As Oracle.ManagedDataAccess.Client.OracleParameter
            pEspera = cmd.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FHA_INI", Oracle.ManagedDataAccess.Client.OracleDbType.Decimal))
            pEspera.Value = FHAINI
            pEspera = cmd.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FHA_FIN", Oracle.ManagedDataAccess.Client.OracleDbType.Decimal))
            pEspera.Value = FHAFIN
            Dim pSPName As Oracle.ManagedDataAccess.Client.OracleParameter
            ' The function's return value is a ref cursor. Declaring RESULT as ReturnValue lets
            ' the adapter read the cursor's rows as the result set.
            pSPName = cmd.Parameters.Add("RESULT", Oracle.ManagedDataAccess.Client.OracleDbType.RefCursor)
            pSPName.Direction = ParameterDirection.ReturnValue
            adapetrGasO = New Oracle.ManagedDataAccess.Client.OracleDataAdapter(cmd)
            Try
                ' The DataSet is new, so the table filled here is always Tables(0).
                adapetrGasO.Fill(ds, sSelect)
                dtGastos = ds.Tables(0)
            Catch ex As Exception
                ' Both the inner and the outer catch show the message to the user and return
                ' Nothing, so callers must check for Nothing before using the table.
                MessageBox.Show(ex.Message)
                dtGastos = Nothing
            End Try
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            dtGastos = Nothing
        End Try

        Return dtGastos


    End Function
    Public Function GetResultadosDuplicados(MaestraTable As String, Origen As String, RFC_Empresa As String, TablaActiva As String, ConexionNueva As String) As Integer

        ' The outer SELECT counts the rows of the derived table ss. Because UNION removes
        ' duplicates, the count is the number of distinct rows across both SELECTs.
        Dim sql As New Text.StringBuilder("SELECT count(Folio_Interno) as D FROM ( select Folio_Interno  FROM siccob.siccob_JP_FenreVikMaestra   ")
        sql.AppendLine()
        sql.AppendLine("    UNION")
        sql.AppendLine("SELECT Folio_Interno FROM  siccob..siccob_JP_FenreVikMaestra")
        sql.AppendLine(" WHERE ")
        ' This WHERE and the GROUP BY below belong only to the SELECT after UNION. The first
        ' SELECT reads the table without a filter.
        sql.AppendLine(String.Format("(Siccob_Empresa ='{0}')  AND ", TextoSql(TablaActiva)))

        If Origen = LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo.TipoComprobanteFenreVik.COMPRA_AL_CONTADO.ToString Or Origen = LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo.TipoComprobanteFenreVik.COMPRA_AL_CREDITO.ToString Then
            sql.AppendLine(String.Format("     Origen IN('F', 'P') AND (RFC_Empresa ='{0}')  AND Folio_Provisional<>0  ", TextoSql(RFC_Empresa)))
        Else
            sql.AppendLine(String.Format(" (RFC_Empresa ='{0}')  ", TextoSql(RFC_Empresa)))
        End If

        sql.AppendLine("          GROUP BY Comprobante_ID ")
        sql.AppendLine("")
        ' The derived table must have an alias, here ss, for the outer SELECT to read from it.
        sql.AppendLine(" ) ss ")

        ' The count comes back as a scalar object, and CInt converts it to Integer.
        Return CInt(SqlHelper.ExecuteScalar(sql.ToString, ConexionNueva))
    End Function
    Public Function InsertBooksG2() As String
        Try
            ' Folio bases for the master, comprobante and receipt tables are fetched first. Every
            ' row rewrite below adds one of these bases to a relative number already in the row.
            IdMaestra = GetFolioG(tMaestra, IdMaestra)
            IdComprobante = GetFolioG(tComprobante, IdComprobante)
            IdRecibo = GetFolioG(tRecibo, IdRecibo)

            ' Rows are changed in place. With IdMaestra 1000, a row whose Folio is 3 becomes 1003.
            ' Running this again on the same rows would add the base a second time.
            For Each row As DataRow In BooksList.Find(Function(f) f.TableName = tMaestra).DataContent.Rows
                row("Folio") = IdMaestra + Convert.ToInt32(row("Folio").ToString)
            Next

            For Each row As DataRow In BooksList.Find(Function(f) f.TableName = tComprobante).DataContent.Rows
                row("Folio") = IdComprobante + Convert.ToInt32(row("Folio").ToString)
            Next

            ' Movement rows get both bases: Folio from the comprobante base and Maestra from the
            ' master base. This keeps each movement linked to the rebased master and comprobante
            ' rows.
            For Each row As DataRow In BooksList.Find(Function(f) f.TableName = tMovimientos).DataContent.Rows
                row("Folio") = IdComprobante + Convert.ToInt32(row("Folio").ToString)
                row("Maestra") = IdMaestra + Convert.ToInt32(row("Maestra").ToString)
            Next

            For Each row As DataRow In BooksList.Find(Function(f) f.TableName = tPagos).DataContent.Rows
                row("Comprobante") = IdComprobante + Convert.ToInt32(row("Comprobante").ToString)
            Next

            For Each row As DataRow In BooksList.Find(Function(f) f.TableName = tRecibo).DataContent.Rows
                row("Folio") = IdRecibo + Convert.ToInt32(row("Folio").ToString)
                row("Comprobante") = IdComprobante + Convert.ToInt32(row("Comprobante").ToString)
            Next

            ' The bulk inserts run only after every table has been rebased, so the inserted rows
            ' already carry their final folios and links.
            BulkInsG(tMaestra, tMovimientos, BooksList.Find(Function(f) f.TableName = tMaestra).DataContent)
            BulkInsG(tComprobante, tMovimientos, BooksList.Find(Function(f) f.TableName = tComprobante).DataContent)
            BulkInsG(tComprobante, tCadenas, BooksList.Find(Function(f) f.TableName = tCadenas).DataContent)
            BulkInsG(tRecibo, tMovimientos, BooksList.Find(Function(f) f.TableName = tRecibo).DataContent)
            ' UpdbloqG is called once for each table pair that was bulk inserted, in the same
            ' order as the inserts above.
            UpdbloqG(tMaestra, tMovimientos)
            UpdbloqG(tComprobante, tMovimientos)
            UpdbloqG(tComprobante, tCadenas)
            UpdbloqG(tRecibo, tMovimientos)

            Return String.Empty
        Catch ex As Exception
            ' Any failure, including a table missing from BooksList (Find returns Nothing) or a
            ' folio that is not numeric, ends here with the message returned instead of thrown.
            ' Rows already rebased stay changed.
            Return ex.Message
        End Try

    End Function
    Public Function ImportarFenreVikGuardataTest(FHAINI As Integer, FHAFIN As Integer, m_Servidor As String, m_protocolo As String, m_puerto As String,
                                           m_Service_Name As String, m_database As String, m_usuario As String, m_password As String, Origen As String, PaqueteOracle As String, FuncionProveedores As String, Procedimiento As String,
                                           MultiEmpresa As Integer, LicenciaM As String, Id_proyecto As Integer, ConexionStringNuevo As String, TablaActiva As String, RFC_Empresa As String) As DataTable

        Dim ds As DataSet
        ds = New DataSet

        ' A non-empty ConexionStringNuevo replaces the instance ConnectionString for this call and
        ' all later calls on this object.
        If String.IsNullOrEmpty(ConexionStringNuevo) = False Then ConnectionString = ConexionStringNuevo

        ' The maestra data layer is given the same connection string so that it resolves the
        ' header table name against the same database.
        Dim mMaestraBL As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}
        Dim mMaestraTable As String = mMaestraBL.GetHeaderTableName(tMaestra)

        ' Create the connection to Oracle

        Dim conn As Oracle.ManagedDataAccess.Client.OracleConnection

        conn = New Oracle.ManagedDataAccess.Client.OracleConnection(String.Format("Data Source=(DESCRIPTION=(ADDRESS_LIST=(ADDRESS={0}=tcp)(HOST={1})(PORT={2}))(CONNECT_DATA=(SERVICE_NAME ={3})));User Id={4}; Password={5}", m_protocolo, m_Servidor, m_puerto, m_Service_Name, m_usuario, m_password))
        Try
            ' If Open fails, the connection is closed and the method goes on. The command below
            ' then fails on the closed connection, and its catch returns Nothing.
            conn.Open()
        Catch ex As Exception
            conn.Close()


        End Try

        ' Create the command based on the connection
        Dim cmd As Oracle.ManagedDataAccess.Client.OracleCommand
        cmd = New Oracle.ManagedDataAccess.Client.OracleCommand()
        Try
            cmd.Connection = conn
            cmd.CommandText = String.Format("{0}.{1}.{2}", m_database, PaqueteOracle, FuncionProveedores)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.BindByName = True
            Dim pEspera As Oracle.ManagedDataAccess.Client.OracleParameter
            pEspera = cmd.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FHA_INI", Oracle.ManagedDataAccess.Client.OracleDbType.Decimal))
            pEspera.Value = FHAINI
            pEspera = cmd.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FHA_FIN", Oracle.ManagedDataAccess.Client.OracleDbType.Decimal))
            pEspera.Value = FHAFIN
            Dim pSPName As Oracle.ManagedDataAccess.Client.OracleParameter
            pSPName = cmd.Parameters.Add("RESULT", Oracle.ManagedDataAccess.Client.OracleDbType.RefCursor)
            pSPName.Direction = ParameterDirection.ReturnValue

            Dim adapterOracle As Oracle.ManagedDataAccess.Client.OracleDataAdapter
            adapterOracle = New Oracle.ManagedDataAccess.Client.OracleDataAdapter(cmd)
            ' Fill's second argument is only the name of the DataSet table. This SELECT text is
            ' never run: the rows come from the package function's ref cursor.
            adapterOracle.Fill(ds, String.Format("Select * from  HCI.xcimp_gasto_po where ORIGEN='{0}'", Origen))
            ' Assigning to the function name sets the return value, which is the first and only
            ' table filled into the new DataSet.
            ImportarFenreVikGuardataTest = ds.Tables(0)
        Catch ex As Exception
            conn.Close()
            MessageBox.Show(ex.Message)
            ImportarFenreVikGuardataTest = Nothing
        End Try
    End Function
End Class
End Namespace
