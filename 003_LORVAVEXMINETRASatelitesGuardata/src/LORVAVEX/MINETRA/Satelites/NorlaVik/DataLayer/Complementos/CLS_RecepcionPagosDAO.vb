Imports LORVAVEX.MINETRA.Satelites.Guardata.Core
Imports System.Data.SqlClient
Imports System.Text
Imports System.Windows.Forms
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess

Namespace Global.LORVAVEX.MINETRA.Satelites.NorlaVik.DataLayer.Complementos

    Public Class CLS_RecepcionPagosDAO
        Inherits CLS_BaseDataObject

        Public Shared ReadOnly Property BookName As String
            Get
                Return "CPENC_DOCPAGOS"
            End Get
        End Property
        'Asig el nombre del libro 
        Private Function GeteBOOKName() As String
            Return GeteBOOKName(BookName)
        End Function
        Public Shared ReadOnly Property BookName2 As String
            Get
                Return "eBooks CPENC"
            End Get
        End Property
        Private Function GeteBOOKName2() As String
            Return GeteBOOKName(BookName2)
        End Function
        Public Shared ReadOnly Property BookName3 As String
            Get
                Return "eBooks CDETA"
            End Get
        End Property
        Private Function GeteBOOKName3() As String
            Return GeteBOOKName(BookName3)
        End Function
        Public Shared ReadOnly Property BookName4 As String
            Get
                Return "Impuestos General"
            End Get
        End Property
        Private Function GeteBOOKName4() As String
            Return GeteBOOKName(BookName4)
        End Function
        Public Shared ReadOnly Property BookName5 As String
            Get
                Return "Complementos Retenciones"
            End Get
        End Property
        Private Function GeteBOOKName5() As String
            Return GeteBOOKName(BookName5)
        End Function
        Public Shared ReadOnly Property BookName6 As String
            Get
                Return "Complementos Impuesto Trasladados"
            End Get
        End Property
        Private Function GeteBOOKName6() As String
            Return GeteBOOKName(BookName6)
        End Function
        Private Function GeteBOOKName(ByVal BookName As String) As String

            Dim headerTable As String = String.Empty

            ' Valida la Conexion antes de Inicializar
            If LORVAVEX.PROCNASA.[GLOBAL].CONFIG IsNot Nothing Then
                If String.IsNullOrEmpty(Me.ConnectionString) = False Then
                    headerTable = New eBOOK.DataLayer.CLS_MAESTRA().GetHeaderTableName(BookName)
                End If
            End If

            Return headerTable

        End Function

        Private Function QueryDatatable(ByVal sql As String, ByVal ParamArray parameters() As SqlParameter) As DataTable
            Using cn As New SqlConnection(Me.ConnectionString)
                Using cmd As New SqlCommand(sql, cn)
                    cmd.Parameters.AddRange(parameters)
                    Dim dt As New DataTable
                    Using da As New SqlDataAdapter(cmd)
                        da.Fill(dt)
                    End Using
                    Return dt
                End Using
            End Using
        End Function

        Private Function ExecuteParameterizedNonQuery(ByVal sql As String, ByVal ParamArray parameters() As SqlParameter) As Integer
            Using cn As New SqlConnection(Me.ConnectionString)
                Using cmd As New SqlCommand(sql, cn)
                    cmd.Parameters.AddRange(parameters)
                    cn.Open()
                    Return cmd.ExecuteNonQuery()
                End Using
            End Using
        End Function

        Private Shared Function BuildInList(ByVal values As String, ByVal prefix As String, ByVal parameters As List(Of SqlParameter)) As String
            Dim names As New List(Of String)
            For Each item As String In If(values, String.Empty).Split(","c)
                Dim value As String = item.Trim()
                If value.Length >= 2 AndAlso value.StartsWith("'") AndAlso value.EndsWith("'") Then
                    value = value.Substring(1, value.Length - 2).Replace("''", "'")
                End If
                Dim name As String = "@" & prefix & names.Count.ToString()
                parameters.Add(New SqlParameter(name, value))
                names.Add(name)
            Next
            Return String.Join(",", names)
        End Function

        Private Shared Function IsDigits(ByVal value As String) As Boolean
            If String.IsNullOrEmpty(value) Then Return False
            For Each c As Char In value
                If c < "0"c OrElse c > "9"c Then Return False
            Next
            Return True
        End Function


        Private Function IsEmitido(ByVal Num_Doc As String) As Boolean
            Try

                Dim sb As New StringBuilder
                sb.AppendLine("Select Count(*) From (Select Estatus From EFACTURA_TEMP where Num_Doc=@Num_Doc")
                sb.AppendLine("and Estatus is not null")
                sb.AppendLine(")")
                sb.AppendLine("AS T Where T.Estatus In (")
                sb.AppendLine("'Emitido', 'Timbrado'")
                sb.AppendLine(")")
                Dim dtEmitido As DataTable = QueryDatatable(sb.ToString, New SqlParameter("@Num_Doc", If(Num_Doc, String.Empty)))
                Dim blnEmitido As Boolean = dtEmitido.Rows.Count > 0 AndAlso CInt(dtEmitido.Rows(0)(0)) > 0
                Return blnEmitido
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        Public Function GetPagoByNoDeControl(ByVal NoDeControl As String) As CLS_Pago
            Dim Pago As CLS_Pago = Nothing
            Try
                Dim tableName As String = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName2)

                If String.IsNullOrEmpty(tableName) = False Then

                    Dim sql As String = String.Format("Select * from {0}  Where NO_CONTROL=@NoDeControl", tableName)

                    Dim dt As DataTable = QueryDatatable(sql, New SqlParameter("@NoDeControl", If(NoDeControl, String.Empty)))
                    If dt IsNot Nothing Then
                        If dt.Rows.Count > 0 Then
                            Pago = GetComplementoFromDataRow(dt.Rows(0))
                        End If
                    End If
                End If
            Catch
            End Try
            Return Pago
        End Function

        Public Function PagoActual(ByVal ID As Integer) As DataRow
            Dim dr As DataRow = Nothing
            Try
                Dim T As New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}

                Dim HeaderTableName As String = T.GetHeaderTableName(BookName3)
                Dim HeaderTableName2 As String = T.GetHeaderTableName(BookName2)

                Dim sql As String

                If String.IsNullOrEmpty(HeaderTableName) = False And String.IsNullOrEmpty(HeaderTableName2) = False Then
                    sql = String.Format("Select * from {0}  Where ID={1}", HeaderTableName2, ID)

                    Dim dt As DataTable = ExecuteDatatable(sql, Nothing, Nothing)
                    If dt IsNot Nothing Then
                        If dt.Rows.Count > 0 Then
                            dr = dt.Rows(0)

                            Dim dtEnc As DataTable
                            Dim dtDetalle As DataTable
                            Dim sqlEnc As String
                            Dim sqlDetalle As String

                            sqlEnc = String.Format("Select * from CPENC where num_doc in(Select MAX(num_doc) from CPENC where YEAR(FECHA) ={0} and MONTH(FECHA)={1})", Year(CDate(dr("Fecha"))), Format(Month(CDate(dr("Fecha"))), "00"))
                            dtEnc = ExecuteDatatable(sqlEnc, Nothing, Nothing)
                            If dtEnc IsNot Nothing Then
                                If dtEnc.Rows.Count > 0 Then
                                    dr = dtEnc.Rows(0)
                                    sqlDetalle = String.Format("Select {1}.*,(Select TOP 1 TIPO FROM [TCAMB-TIPOSCAMBIO] WHERE LTRIM(STR(ANO))='{0}' ORDER BY ID DESC) as [TipoCambioDelRegistro], {2}.* From {2} inner join {1} on {2}.ID = {1}.IDENC Where YEAR({2}.FECHA) = '{3}' And {2}.ID = '{4}'", dr("Ejercicio"), HeaderTableName, HeaderTableName2, dr("Ejercicio"), ID)
                                    dtDetalle = ExecuteDatatable(sqlDetalle, Nothing, Nothing)

                                    If dtDetalle IsNot Nothing Then
                                        If dtDetalle.Rows.Count > 0 Then
                                            dr = dtDetalle.Rows(0)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
            Return dr
        End Function

        Public Function CuentaPago(ByVal ID As Integer) As String
            Dim CTA As String = String.Empty
            Try
                Dim tableName As String = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName2)

                If String.IsNullOrEmpty(tableName) = False Then

                    Dim sql As String = String.Format("Select CUENTA from {0}  Where id={1}", tableName, ID)

                    CTA = ExecuteDatatable(sql, Nothing, Nothing).Rows(0)("CUENTA")

                End If
            Catch
            End Try
            Return CTA
        End Function

        Public Function SuprimirPago(ByVal ID As Integer) As Integer
            Dim deleted As Integer = 0
            Try
                Dim T As New eBOOK.DataLayer.CLS_MAESTRA
                T.ConnectionString = Me.ConnectionString

                Dim HeaderTableName As String = T.GetHeaderTableName(BookName2)
                Dim Sql As String
                Dim dt As DataTable

                Sql = String.Format("select * from {0} Where ID={1}", HeaderTableName, ID)
                dt = ExecuteDatatable(Sql, Nothing, Nothing)
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        Dim Documento As String = CType(dt.Rows(0)("Num_Doc"), String)
                        Dim FACTU2 As String = T.GetHeaderTableName(BookName3)
                        Dim CFACTU2 As String = T.GetHeaderTableName("CDETA")
                        Dim FACTURA As String = T.GetHeaderTableName("RECEPCION_EFACTURAS")
                        Dim FACTU As String = T.GetHeaderTableName(Documento)

                        Dim sb As New StringBuilder
                        sb.AppendLine(String.Format("Delete from {0} Where ID ={1}", HeaderTableName, ID))
                        sb.AppendLine(String.Format("delete from {0} where IDENC not in (select ID from {1})", FACTU, HeaderTableName))
                        sb.AppendLine(String.Format("delete from {0} where ID ={1}", HeaderTableName, ID))
                        sb.AppendLine(String.Format("delete from {0} where IDENC ={1}", FACTU2, ID))
                        sb.AppendLine(String.Format("delete from {0} where Num_Doc not in (select Num_Doc from {1})", FACTU, HeaderTableName))
                        sb.AppendLine(String.Format("delete from {0} where NUM_DOC not in (select NUM_DOC from {1})", FACTURA, FACTU))
                        sb.AppendLine(String.Format("delete from {0} where IDENC not in (select IDENC from {1})", CFACTU2, FACTURA))

                        SQLHelper.ExecuteNonQuery(sb.ToString, ConnectionString)

                        deleted = 1

                    End If
                End If
            Catch ex As Exception
            End Try
            Return deleted
        End Function

        Public Function EmailPago(ByVal IdP As Integer) As DataRow
            Dim Dr As DataRow = Nothing
            Try

                Dim T As New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}

                Dim HeaderTableNameD As String = T.GetHeaderTableName(BookName3)
                Dim HeaderTableName2 As String = T.GetHeaderTableName(BookName2)
                Dim HeaderTableName As String = T.GetHeaderTableName("GRAL")
                Dim Sql As String
                Dim dtPago, dtTercero As DataTable
                If String.IsNullOrEmpty(HeaderTableNameD) = False And String.IsNullOrEmpty(HeaderTableName2) = False Then

                    Sql = String.Format("select * from {0} where ID={1}", HeaderTableName2, IdP)
                    dtPago = ExecuteDatatable(Sql, Nothing, Nothing)
                    If dtPago IsNot Nothing AndAlso dtPago.Rows.Count > 0 Then
                        Dr = dtPago.Rows(0)
                        Dim cuenta As String = Dr("CUENTA").ToString.Trim
                        Dim numDoc As String = Dr("Num_Doc").ToString.Trim
                        Dim sqltercero = String.Format("select top(1) {2}.EMAIL1 , {2}.EMAIL2,Socio,S.EMAIL3,grtercer.LIMITECREDITO, grtercer.DiasCredito, ('{0}') as Cuenta,('{1}') as Num_DOC, '0' as Nserie,(select Serie From Cuentas_Fiscales where cuenta='{3}')as 'Pref' from grtercer,  Socios S,{2} where grtercer.Cuenta='{3}' and {2}.Cuenta='{3}' and S.Cuenta=grtercer.Socio", cuenta, numDoc, HeaderTableName, cuenta)

                        dtTercero = ExecuteDatatable(sqltercero, Nothing, Nothing)
                        If dtTercero IsNot Nothing AndAlso dtTercero.Rows.Count > 0 Then
                            Dr = dtTercero.Rows(0)
                        End If
                        Return Dr
                    End If
                End If
                EmailPago = Nothing
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function GetCFDXMLFactByPago(ByVal Num_Doc As String, ByVal UUID As String)
            Dim dr As DataRow = Nothing
            Dim dt As DataTable
            Try
                Dim tableName As String = New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName2)

                If String.IsNullOrEmpty(tableName) = False Then

                    ' Obtener el número de operación de la factura
                    Dim sql As String = String.Format("SELECT IDENC FROM {0} WHERE Num_Doc = @Num_Doc AND Comprobante = '1'", tableName)

                    dt = QueryDatatable(sql, New SqlParameter("@Num_Doc", If(Num_Doc, String.Empty)))

                    If dt IsNot Nothing Then
                        If dt.Rows.Count > 0 Then
                            If IsDBNull(dt.Rows(0)("IDENC")) = False Then
                                dr = dt.Rows(0)

                                ' Consultar los datos para el XML  
                                Dim OpId As String = CType(IIf(String.IsNullOrEmpty(dr("IDENC")) = False, dr("IDENC"), 0), String)
                                Dim sql2 As String = "SELECT * FROM CFDXML_FACT WHERE IDENC = @IDENC AND UUID = @UUID"
                                Dim dt2 As DataTable = QueryDatatable(sql2, New SqlParameter("@IDENC", If(OpId, String.Empty)), New SqlParameter("@UUID", If(UUID, String.Empty)))
                                If dt2 IsNot Nothing Then
                                    If dt2.Rows.Count > 0 Then
                                        If IsDBNull(dt2.Rows(0)("Id_CFDXML_FACT")) = False Then
                                            dr = dt2.Rows(0)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                Return dr
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function GetXMLByOperationID(ByVal OpID As Integer)
            Dim dr As DataRow = Nothing
            Dim dt As DataTable
            Try
                Dim T As New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}

                Dim HeaderTableName As String = T.GetHeaderTableName(BookName3)
                Dim HeaderTableName2 As String = T.GetHeaderTableName(BookName2)

                Dim Sql As String
                Dim sql2 As String

                If String.IsNullOrEmpty(HeaderTableName) = False And String.IsNullOrEmpty(HeaderTableName2) = False Then

                    ' Consulta para tomar el UUID timbrado y obtener el número de operación
                    Sql = String.Format("Select top 1 {1}.ID as IdP, {1}.BookId from {1} inner join {0} on {0}.IDENC = {1}.ID Where {0}.UUID is not null and {1}.IDENC={2} order by {1}.FECHA desc", HeaderTableName, HeaderTableName2, OpID)
                    dt = ExecuteDatatable(Sql, Nothing, Nothing)

                    If dt IsNot Nothing Then
                        If dt.Rows.Count > 0 Then
                            If IsDBNull(dt.Rows(0)("IdP")) = False Then
                                dr = dt.Rows(0)

                                ' Consultar los datos para el XML
                                Dim BookId As String = CType(IIf(dr("BookId") > 0, dr("BookId"), 0), String)
                                sql2 = String.Format("Select * from {1} inner join {0} on {0}.IDENC = {1}.ID Where {0}.UUID is not null and {1}.BookId ={2} and {1}.IDENC={3}", HeaderTableName, HeaderTableName2, BookId, OpID)
                                Dim dt2 As DataTable = ExecuteDatatable(sql2, Nothing, Nothing)

                                If dt2 IsNot Nothing Then
                                    If dt2.Rows.Count > 0 Then
                                        dr = dt2.Rows(0)
                                    End If
                                End If
                            End If
                        End If
                    End If

                End If

                Return dr

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        Public Function GetNum_DocBookIdByOperationID(ByVal OpID As Integer)
            Dim drResult As DataRow = Nothing
            Try
                Dim dt As DataTable
                Dim tableName As String = New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName2)

                If String.IsNullOrEmpty(tableName) = False Then

                    Dim sql As String = String.Format("SELECT Num_Doc, [Id],BookId,Comprobante FROM {0} WHERE IDENC = '{1}'", tableName, OpID)

                    dt = ExecuteDatatable(sql, Nothing, Nothing)

                    If dt IsNot Nothing Then
                        If dt.Rows.Count > 0 Then
                            drResult = dt.Rows(0)
                        End If
                    End If
                End If
                Return drResult
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function GetComplementoByRFC(ByVal RFC As String, ByVal Generated As String) As List(Of CLS_Pago)

            Dim ListaPagos As New List(Of CLS_Pago)

            Try
                Dim headerTable As String = New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName2)
                Dim dt As DataTable
                Dim sql As String

                If String.IsNullOrEmpty(headerTable) = False Then

                    sql = String.Format("SELECT * FROM {0} WHERE RFC = @RFC AND Comprobante='1'", headerTable)
                    Dim parameters As New List(Of SqlParameter)
                    parameters.Add(New SqlParameter("@RFC", If(RFC, String.Empty)))

                    If Generated <> String.Empty Then
                        sql += " AND Generated = @Generated"
                        parameters.Add(New SqlParameter("@Generated", Generated))
                    End If

                    dt = QueryDatatable(sql, parameters.ToArray())

                    If dt IsNot Nothing Then
                        If dt.Rows.Count > 0 Then
                            For Each dr As DataRow In dt.Rows
                                ListaPagos.Add(GetComplementoFromDataRow(dr))
                            Next
                        End If
                    End If
                End If

                Return ListaPagos

            Catch ex As Exception

                Throw ex

            End Try

        End Function

        Public Function GetDocumentsByUUID(ByVal UUID As String) As List(Of CLS_DoctoRelacionado)

            Dim ListaDocumentos As New List(Of CLS_DoctoRelacionado)

            Try
                Dim headerTable As String = New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName3)
                Dim dt As DataTable
                Dim sql As String

                If String.IsNullOrEmpty(headerTable) = False Then

                    sql = String.Format("SELECT * FROM {0} WHERE UUID = @UUID", headerTable)

                    dt = QueryDatatable(sql, New SqlParameter("@UUID", If(UUID, String.Empty)))

                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        For Each dr As DataRow In dt.Rows
                            ListaDocumentos.Add(GetComplementoFromDataRow3(dr))
                        Next
                    End If
                End If

                Return ListaDocumentos

            Catch ex As Exception

                Throw ex

            End Try

        End Function

        Public Function GetDocByUUID(ByVal UUID As String) As List(Of CLS_DoctoRelacionado)

            Dim ListaDocumentos As New List(Of CLS_DoctoRelacionado)

            Try
                Dim headerTable As String = New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName3)
                Dim dt As DataTable
                Dim sql As String

                If String.IsNullOrEmpty(headerTable) = False Then

                    sql = String.Format("SELECT * FROM {0} WHERE UUID = @UUID", headerTable)

                    dt = QueryDatatable(sql, New SqlParameter("@UUID", If(UUID, String.Empty)))

                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        For Each dr As DataRow In dt.Rows
                            ListaDocumentos.Add(GetDocFromDataRow(dr))
                        Next
                    End If
                End If

                Return ListaDocumentos

            Catch ex As Exception

                Throw ex

            End Try

        End Function

        Public Function GetSaldoByUUID(ByVal UUID As String) As Double

            Try
                Dim dt As DataTable
                Dim sql As StringBuilder
                Dim T As New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                Dim eBooksSginFijo As String = T.GetHeaderTableName(BookName3)
                Dim eBooksCmpentosSginFijo As String = T.GetHeaderTableName(BookName2)
                Dim TmaeBookCFD As String = T.GetHeaderTableName("RECEPCION_EFACTURAS")

                If String.IsNullOrEmpty(eBooksSginFijo) = False Then
                    If String.IsNullOrEmpty(eBooksCmpentosSginFijo) = False Then

                        sql = New StringBuilder

                        sql.AppendLine(String.Format("SELECT TOP 1 D.UUID as TOTAL, D.Folio, D.Serie, D.Moneda, D.TotalParcialidad, (D.SubTotal + D.Iva - D.Retencion) As Segundo FROM {0} D INNER JOIN {1} P ON P.ID = D.IDENC", eBooksSginFijo, eBooksCmpentosSginFijo))
                        sql.AppendLine(String.Format("INNER JOIN {0} R ON D.Id = R.Comprobante", TmaeBookCFD))
                        sql.AppendLine("WHERE D.UUID = @UUID ORDER BY R.ID DESC")


                        dt = QueryDatatable(sql.ToString, New SqlParameter("@UUID", If(UUID, String.Empty)))

                        If dt IsNot Nothing Then
                            If dt.Rows.Count > 0 Then
                                If IsDBNull(dt.Rows(0)("Segundo")) = False AndAlso Not dt.Rows(0)("Segundo") = 0 Then

                                    Return CType(dt.Rows(0)("Segundo"), Double)

                                End If

                            End If
                        End If
                    End If

                End If

                Return 0

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        Public Function GetComprobantesByUUID(ByVal UUID As String) As DataTable

            Dim Resultado As New DataTable

            Try

                Dim T As New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                Dim headerTable As String = T.GetHeaderTableName(BookName2)
                Dim headerTable2 As String = T.GetHeaderTableName(BookName3)
                Dim dt As DataTable
                Dim dt2 As DataTable
                Dim dr As DataRow
                Dim sql As String

                If String.IsNullOrEmpty(headerTable) = False Then
                    sql = String.Format("SELECT * FROM {0} P INNER JOIN {1} D ON D.IDENC = P.ID WHERE D.UUID = @UUID", headerTable, headerTable2)
                    Try
                        dt = QueryDatatable(sql, New SqlParameter("@UUID", If(UUID, String.Empty)))
                    Catch
                        dt = Nothing
                    End Try

                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

                        Resultado.Columns.Add("NumeroDocumento", Type.GetType("System.String"))
                        Resultado.Columns.Add("UUID", Type.GetType("System.String"))
                        Resultado.Columns.Add("UUIDRelacionado", Type.GetType("System.String"))
                        Resultado.Columns.Add("FechaDePago", Type.GetType("System.String"))
                        Resultado.Columns.Add("ImporteAPagar", Type.GetType("System.String"))
                        Resultado.Columns.Add("Emisor", Type.GetType("System.String"))
                        Resultado.Columns.Add("FechaFacturacion", Type.GetType("System.String"))
                        Resultado.Columns.Add("Receptor", Type.GetType("System.String"))

                        For Each d As DataRow In dt.Rows

                            If d("BookId").ToString.Trim <> String.Empty Then

                                sql = String.Format("SELECT * FROM {0} WHERE ID = '{1}'", T.GetHeaderTableName(CInt(d("BookId"))), d("Comprobante"))
                                dt2 = ExecuteDatatable(sql, Nothing, Nothing)

                                If dt2 IsNot Nothing AndAlso dt2.Rows.Count > 0 Then

                                    dr = Resultado.NewRow

                                    dr("NumeroDocumento") = d("ID").ToString.Trim
                                    dr("UUID") = UUID
                                    dr("UUIDRelacionado") = dt2.Rows(0)("UUID").ToString.Trim
                                    dr("FechaDePago") = d("FechaPago").ToString.Trim
                                    dr("ImporteAPagar") = d("ImpPagado").ToString.Trim
                                    dr("Emisor") = dt2.Rows(0)("Emisor").ToString.Trim
                                    dr("FechaFacturacion") = dt2.Rows(0)("FechaFacturacion").ToString.Trim
                                    dr("Receptor") = dt2.Rows(0)("Receptor").ToString.Trim

                                    Resultado.Rows.Add(dr)

                                End If
                            Else

                                dr = Resultado.NewRow

                                dr("NumeroDocumento") = d("ID").ToString.Trim
                                dr("UUID") = UUID
                                dr("UUIDRelacionado") = String.Empty
                                dr("FechaDePago") = d("FECHA").ToString.Trim
                                dr("ImporteAPagar") = d("ImpPagado").ToString.Trim

                                Resultado.Rows.Add(dr)

                            End If

                        Next

                    End If
                End If

                Return Resultado

            Catch ex As Exception

                Throw ex

            End Try

        End Function

        Function GetComplementoByGenericId(ByVal GenericOperationId As Integer) As CLS_ComplementosPagosInfo

            Dim RecepcionPagos As CLS_ComplementosPagosInfo = Nothing

            Try
                Dim tableName As String = New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName)
                Dim sql As String = String.Format("SELECT * FROM {0} WHERE ID = '{1}'", tableName, GenericOperationId)
                Dim dt As DataTable

                dt = ExecuteDatatable(sql, Nothing, Nothing)

                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        RecepcionPagos = GetRecepcionPagosFromDataRow(dt.Rows(0))
                    End If
                End If

                Return RecepcionPagos

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        Public Function GetComplementoByNumOperacion2(ByVal NumOperacion As String) As List(Of CLS_Pago)

            Dim Pagos As New List(Of CLS_Pago)

            Try
                Dim headerTable As String = New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName2)
                Dim dt As DataTable
                Dim sql As String

                If String.IsNullOrEmpty(headerTable) = False Then

                    sql = String.Format("SELECT * FROM {0} WHERE NumOperacion = @NumOperacion", headerTable)

                    dt = QueryDatatable(sql, New SqlParameter("@NumOperacion", If(NumOperacion, String.Empty)))

                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        For Each dr As DataRow In dt.Rows
                            Pagos.Add(GetComplementoFromDataRow(dr))
                        Next
                    End If
                End If

                Return Pagos

            Catch ex As Exception

                Throw ex

            End Try

        End Function


        Public Function GetComplementoByOperationId(ByVal OperationBookId As Integer, ByVal OperationId As Integer) As CLS_ComplementosPagosInfo

            Dim RecepcionPagos As New CLS_ComplementosPagosInfo

            Try
                Dim tableName As String = New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName)

                If String.IsNullOrEmpty(tableName) = False Then

                    Dim sql As String = String.Format("SELECT * FROM {0} WHERE IDENC = '{1}' AND OperacionBookId = '{2}'", tableName, OperationId, OperationBookId)
                    Dim dt As DataTable

                    dt = ExecuteDatatable(sql, Nothing, Nothing)

                    If dt IsNot Nothing Then
                        If dt.Rows.Count > 0 Then
                            RecepcionPagos = GetRecepcionPagosFromDataRow(dt.Rows(0))
                        End If
                    End If
                End If

                Return RecepcionPagos

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        Private Function GetRecepcionPagosFromDataRow(ByVal Dr As DataRow) As CLS_ComplementosPagosInfo
            Dim Complemento As CLS_ComplementosPagosInfo = Nothing
            If Dr IsNot Nothing Then
                Complemento = New CLS_ComplementosPagosInfo
                Complemento.Id = Dr.Item("ID")
                Complemento.Version = Dr.Item("Version").ToString
                Complemento.Pagos = New List(Of CLS_Pago)
                Complemento.Pagos = GetComplementoByOperationId2(Complemento.Id)
                Complemento.OperacionId = Dr.Item("IDENC")
                Complemento.OperacionBookId = CType(IIf(IsDBNull(Dr("OperacionBookId")) = False, Dr("OperacionBookId"), 0), Integer)
                Complemento.OperacionGenericId = CType(IIf(IsDBNull(Dr("OperacionGenericId")) = False, Dr("OperacionGenericId"), 0), Integer)
            End If
            Return Complemento
        End Function

        Public Function GetComplementoByOperationId2(ByVal OperationId As Integer) As List(Of CLS_Pago)

            Dim Pagos As New List(Of CLS_Pago)

            Try
                Dim headerTable As String = New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName2)
                Dim dt As DataTable
                Dim sql As String

                If String.IsNullOrEmpty(headerTable) = False Then

                    sql = String.Format("SELECT * FROM {0} WHERE IDENC = '{1}'", headerTable, OperationId)

                    dt = ExecuteDatatable(sql, Nothing, Nothing)

                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        For Each dr As DataRow In dt.Rows
                            Pagos.Add(GetComplementoFromDataRow(dr))
                        Next
                    End If
                End If

                Return Pagos

            Catch ex As Exception

                Throw ex

            End Try

        End Function

        Private Function GetComplementoFromDataRow(ByVal Dr As DataRow) As CLS_Pago
            Dim Complemento As CLS_Pago = Nothing
            If Dr IsNot Nothing Then
                Complemento = New CLS_Pago
                Complemento.Id = Dr.Item("ID")
                Complemento.CuentaPago = CType(IIf(IsDBNull(Dr("CUENTA")), String.Empty, Dr("CUENTA").ToString.Trim), String)
                Complemento.FechaPago = CType(IIf(IsDBNull(Dr("FechaPago")), String.Empty, Dr("FechaPago")), String)
                Complemento.FormaDePagoP = CType(IIf(IsDBNull(Dr("FormaDePagoP")), String.Empty, Dr("FormaDePagoP")), String)
                Complemento.MonedaP = CType(IIf(IsDBNull(Dr("MonedaP")), String.Empty, Dr("MonedaP")), String)
                Complemento.TipoCambioP = CType(IIf(IsDBNull(Dr("TipoCambioP")), "1", Dr("TipoCambioP")), String)
                Complemento.Monto = CType(IIf(IsDBNull(Dr("Monto")), "0.00", Dr("Monto")), String)
                Complemento.NumOperacion = CType(IIf(IsDBNull(Dr("NumOperacion")), String.Empty, Dr("NumOperacion")), String)
                Complemento.RfcEmisorCtaOrd = CType(IIf(IsDBNull(Dr("RfcEmisorCtaOrd")), String.Empty, Dr("RfcEmisorCtaOrd")), String)
                Complemento.NomBancoOrdExt = CType(IIf(IsDBNull(Dr("NomBancoOrdExt")), String.Empty, Dr("NomBancoOrdExt")), String)
                Complemento.CtaOrdenante = CType(IIf(IsDBNull(Dr("CtaOrdenante")), String.Empty, Dr("CtaOrdenante")), String)
                Complemento.RfcEmisorCtaBen = CType(IIf(IsDBNull(Dr("RfcEmisorCtaBen")), String.Empty, Dr("RfcEmisorCtaBen")), String)
                Complemento.CtaBeneficiario = CType(IIf(IsDBNull(Dr("CtaBeneficiario")), String.Empty, Dr("CtaBeneficiario")), String)
                Complemento.TipoCadPago = CType(IIf(IsDBNull(Dr("TipoCadPago")), String.Empty, Dr("TipoCadPago")), String)
                Complemento.CertPago = CType(IIf(IsDBNull(Dr("CertPago")), String.Empty, Dr("CertPago")), String)
                Complemento.CadPago = CType(IIf(IsDBNull(Dr("CadPago")), String.Empty, Dr("CadPago")), String)
                Complemento.SelloPago = CType(IIf(IsDBNull(Dr("SelloPago")), String.Empty, Dr("SelloPago")), String)
                Complemento.Documentos = New List(Of CLS_DoctoRelacionado)
                Complemento.Documentos = GetComplementoByOperationId3(Complemento.Id)
                Complemento.Impuestos = New List(Of CLS_Impuestos)
                Complemento.Impuestos = GetComplementoByOperationId4(Complemento.Id)
                Complemento.RFC = CType(IIf(IsDBNull(Dr("RFC")), String.Empty, Dr("RFC")), String)
                Complemento.IsGenerated = CType(IIf(IsDBNull(Dr("Generated")), "0.00", Dr("Generated")), String)
                Complemento.ComprobanteId = CType(IIf(IsDBNull(Dr("Comprobante")), "0.00", Dr("Comprobante")), String)
                Complemento.ComprobanteBookId = CType(IIf(IsDBNull(Dr("BookId")), "0.00", Dr("BookId")), String)
                Complemento.OperacionId = CType(IIf(IsDBNull(Dr("IDENC")), "0.00", Dr("IDENC")), Integer)
                Complemento.TotalPropina = CType(IIf(IsDBNull(Dr("PROPINA")), "0.00", Dr("PROPINA")), String)
                Complemento.GranTotalPago = CType(IIf(IsDBNull(Dr("GranTotal")), "0.00", Dr("GranTotal")), String)
                Complemento.NoDeControl = CType(IIf(IsDBNull(Dr("NO_CONTROL")), String.Empty, Dr("NO_CONTROL")), String)

            End If
            Return Complemento
        End Function

        Public Function GetComplementoByOperationId3(ByVal OperationId As Integer) As List(Of CLS_DoctoRelacionado)

            Dim Pagos As New List(Of CLS_DoctoRelacionado)

            Try
                Dim headerTable As String = New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName3)
                Dim dt As DataTable
                Dim sql As String

                If String.IsNullOrEmpty(headerTable) = False Then

                    sql = String.Format("SELECT * FROM {0} WHERE IDENC = '{1}'", headerTable, OperationId)

                    dt = ExecuteDatatable(sql, Nothing, Nothing)

                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        For Each dr As DataRow In dt.Rows
                            Pagos.Add(GetComplementoFromDataRow3(dr))
                        Next
                    End If
                End If

                Return Pagos

            Catch ex As Exception

                Throw ex

            End Try

        End Function

        Private Function GetComplementoFromDataRow3(ByVal Dr As DataRow) As CLS_DoctoRelacionado
            Dim Complemento As CLS_DoctoRelacionado = Nothing
            If Dr IsNot Nothing Then
                Complemento = New CLS_DoctoRelacionado
                Complemento.Id = Dr.Item("ID")
                Complemento.IdDocumento = CType(Dr.Item("IDDocumento"), String)
                Complemento.Serie = Dr.Item("Serie").ToString
                Complemento.Folio = Dr.Item("Folio").ToString
                Complemento.MonedaDR = Dr.Item("MonedaDR").ToString
                Complemento.TipoCambioDR = CType(IIf(IsDBNull(Dr("TipoCambioDR")) = False, Dr("TipoCambioDR"), String.Empty), String)
                Complemento.MetodoDePagoDR = Dr.Item("MetodoDePagoDR").ToString
                Complemento.NumParcialidad = CType(IIf(IsDBNull(Dr("NumParcialidad")) = False, Dr("NumParcialidad"), String.Empty), String)
                Complemento.ImpSaldoAnt = Dr.Item("ImpSaldoAnt").ToString
                Complemento.ImpPagado = Dr.Item("ImpPagado").ToString
                Complemento.ImpSaldoInsoluto = Dr.Item("ImpSaldoInsoluto").ToString
                Complemento.OperacionId = Dr.Item("IDENC")
                Complemento.PropinaAnt = CType(IIf(IsDBNull(Dr("PropinaAnt")) = False, Dr("PropinaAnt"), "0.00"), String)
                Complemento.PropinaPagada = CType(IIf(IsDBNull(Dr("PropinaPagada")) = False, Dr("PropinaPagada"), "0.00"), String)
                Complemento.PropinaInsoluto = CType(IIf(IsDBNull(Dr("PropinaInsoluto")) = False, Dr("PropinaInsoluto"), "0.00"), String)
                Complemento.GranTotal = CType(IIf(IsDBNull(Dr("GranTotal")) = False, Dr("GranTotal"), "0.00"), String)
            End If

            Return Complemento

        End Function

        Private Function GetDocFromDataRow(ByVal Dr As DataRow) As CLS_DoctoRelacionado
            Dim Complemento As CLS_DoctoRelacionado = Nothing
            If Dr IsNot Nothing Then
                Complemento = New CLS_DoctoRelacionado
                Complemento.Id = Dr.Item("ID")
                Complemento.IdDocumento = CType(Dr.Item("IDDocumento"), String)
                Complemento.Serie = Dr.Item("Serie").ToString
                Complemento.Folio = Dr.Item("Folio").ToString
                Complemento.MonedaDR = Dr.Item("MonedaDR").ToString
                Complemento.TipoCambioDR = CType(IIf(IsDBNull(Dr("TipoCambioDR")) = False, Dr("TipoCambioDR"), String.Empty), String)
                Complemento.MetodoDePagoDR = Dr.Item("MetodoDePagoDR").ToString
                Complemento.NumParcialidad = CType(IIf(IsDBNull(Dr("NumParcialidad")) = False, Dr("NumParcialidad"), String.Empty), String)
                Complemento.ImpSaldoAnt = Dr.Item("ImpSaldoAnt").ToString
                Complemento.ImpPagado = Dr.Item("ImpPagado").ToString
                Complemento.ImpSaldoInsoluto = Dr.Item("ImpSaldoInsoluto").ToString
                Complemento.OperacionId = Dr.Item("IDENC")
                Complemento.PropinaAnt = CType(IIf(IsDBNull(Dr("PropinaAnt")) = False, Dr("PropinaAnt"), "0.00"), String)
                Complemento.PropinaPagada = CType(IIf(IsDBNull(Dr("PropinaPagada")) = False, Dr("PropinaPagada"), "0.00"), String)
                Complemento.PropinaInsoluto = CType(IIf(IsDBNull(Dr("PropinaInsoluto")) = False, Dr("PropinaInsoluto"), "0.00"), String)
                Complemento.GranTotal = CType(IIf(IsDBNull(Dr("GranTotal")) = False, Dr("GranTotal"), "0.00"), String)
            End If

            Return Complemento

        End Function

        Public Function GetComplementoByOperationId4(ByVal OperationId As Integer) As List(Of CLS_Impuestos)

            Dim Impuestos As New List(Of CLS_Impuestos)

            Try
                Dim headerTable As String = New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName4)
                Dim dt As DataTable
                Dim sql As String

                If String.IsNullOrEmpty(headerTable) = False Then

                    sql = String.Format("SELECT * FROM {0} WHERE IDENC = '{1}'", headerTable, OperationId)

                    dt = ExecuteDatatable(sql, Nothing, Nothing)

                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        For Each dr As DataRow In dt.Rows
                            Impuestos.Add(GetComplementoFromDataRow4(dr))
                        Next
                    End If
                End If

                Return Impuestos

            Catch ex As Exception

                Throw ex

            End Try

        End Function

        Private Function GetComplementoFromDataRow4(ByVal Dr As DataRow) As CLS_Impuestos
            Dim Complemento As CLS_Impuestos = Nothing
            If Dr IsNot Nothing Then
                Complemento = New CLS_Impuestos
                Complemento.Id = Dr.Item("ID")
                Complemento.TotalImpuestosRetenidos = CStr(Dr.Item("TOTALIMPRETENID"))
                Complemento.TotalImpuestosTrasladados = CStr(Dr.Item("TOTALIMPTRASLAD"))
                Complemento.Retenciones = New List(Of CLS_Retencion)
                Complemento.Retenciones = GetComplementoByOperationId5(Complemento.Id)
                Complemento.Traslados = New List(Of CLS_Traslado)
                Complemento.Traslados = GetComplementoByOperationId6(Complemento.Id)
            End If
            Return Complemento
        End Function

        Public Function GetComplementoByOperationId5(ByVal OperationId As Integer) As List(Of CLS_Retencion)

            Dim Pagos As New List(Of CLS_Retencion)

            Try
                Dim headerTable As String = New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName5)
                Dim dt As DataTable
                Dim sql As String

                If String.IsNullOrEmpty(headerTable) = False Then

                    sql = String.Format("SELECT * FROM {0} WHERE IDENC = '{1}'", headerTable, OperationId)

                    dt = ExecuteDatatable(sql, Nothing, Nothing)

                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        For Each dr As DataRow In dt.Rows
                            Pagos.Add(GetComplementoFromDataRow5(dr))
                        Next
                    End If
                End If

                Return Pagos

            Catch ex As Exception

                Throw ex

            End Try

        End Function

        Private Function GetComplementoFromDataRow5(ByVal Dr As DataRow) As CLS_Retencion
            Dim Complemento As CLS_Retencion = Nothing
            If Dr IsNot Nothing Then
                Complemento = New CLS_Retencion
                Complemento.Id = Dr.Item("ID")
                Complemento.Impuesto = CStr(Dr.Item("IMPUESTO"))
                Complemento.Importe = CStr(Dr.Item("IMPORTE"))
            End If
            Return Complemento
        End Function

        Public Function GetComplementoByOperationId6(ByVal OperationId As Integer) As List(Of CLS_Traslado)

            Dim Pagos As New List(Of CLS_Traslado)

            Try
                Dim headerTable As String = New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName6)
                Dim dt As DataTable
                Dim sql As String

                If String.IsNullOrEmpty(headerTable) = False Then

                    sql = String.Format("SELECT * FROM {0} WHERE IDENC = '{1}'", headerTable, OperationId)

                    dt = ExecuteDatatable(sql, Nothing, Nothing)

                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        For Each dr As DataRow In dt.Rows
                            Pagos.Add(GetComplementoFromDataRow6(dr))
                        Next
                    End If
                End If

                Return Pagos

            Catch ex As Exception

                Throw ex

            End Try

        End Function

        Private Function GetComplementoFromDataRow6(ByVal Dr As DataRow) As CLS_Traslado
            Dim Complemento As CLS_Traslado = Nothing
            If Dr IsNot Nothing Then
                Complemento = New CLS_Traslado
                Complemento.Id = Dr.Item("ID")
                Complemento.Impuesto = CStr(Dr.Item("IMPUESTO"))
                Complemento.TipoFactor = CStr(Dr.Item("TIPOFACTOR"))
                Complemento.TasaOCuota = CStr(Dr.Item("TASAOCUOTA"))
                Complemento.Importe = CStr(Dr.Item("IMPORTE"))
            End If
            Return Complemento
        End Function

        Public Function GetComplementoByNumDoc(ByVal NumDoc As Integer) As CLS_Pago
            Try
                Dim Pago As CLS_Pago = New CLS_Pago
                Dim tableName As String = New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName2)

                If String.IsNullOrEmpty(tableName) = False Then

                    Dim sql As String = String.Format("Select * from {0}  Where Num_Doc='{1}' Order by Num_Doc DESC", tableName, NumDoc)

                    Dim dt As DataTable = ExecuteDatatable(sql, Nothing, Nothing)
                    If dt IsNot Nothing Then
                        If dt.Rows.Count > 0 Then
                            Pago = GetComplementoFromDataRow(dt.Rows(0))
                        End If
                    End If
                End If

                Return Pago

            Catch ex As Exception
                Throw ex
            End Try
        End Function


        Public Function GetComplementoByNumDocmMulti(ByVal NumDoc As Integer) As List(Of CLS_Pago)
            Dim Pagos As New List(Of CLS_Pago)
            Try
                Dim tableName As String = New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName2)

                If String.IsNullOrEmpty(tableName) = False Then

                    Dim sql As String = String.Format("SELECT * FROM {0} WHERE Num_Doc = '{1}'", tableName, NumDoc)

                    Dim dt As DataTable = ExecuteDatatable(sql, Nothing, Nothing)
                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        For Each dr As DataRow In dt.Rows
                            Pagos.Add(GetComplementoFromDataRow(dr))
                        Next
                    End If
                End If

                Return Pagos

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function Insert(ByVal RecepcionPagos As CLS_ComplementosPagosInfo) As Integer
            Try
                Dim values As New List(Of CLS_FieldValues)
                With RecepcionPagos
                    values.Add(New CLS_FieldValues("Version", .Version, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("IDENC", .OperacionId, ModEnums.FieldType.TypeNumeric))        'IDENC
                    values.Add(New CLS_FieldValues("OperacionBookId", .OperacionBookId, ModEnums.FieldType.TypeNumeric))
                End With
                Return eBOOK.DataLayer.Functions.InsertinBook(BookName, values, Nothing, Me.ConnectionString)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function Update(ByVal RecepcionPagos As CLS_ComplementosPagosInfo) As Integer
            Try
                Dim values As New List(Of CLS_FieldValues)
                With RecepcionPagos
                    values.Add(New CLS_FieldValues("ID", .Id, ModEnums.FieldType.TypeNumeric))
                    values.Add(New CLS_FieldValues("Version", .Version, ModEnums.FieldType.TypeString))
                End With
                Return IIf(eBOOK.DataLayer.Functions.UpdateinBook(BookName, values, Nothing, RecepcionPagos.Id, Me.ConnectionString) > 0, RecepcionPagos.Id, 0)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function Insert2(ByVal Pago As CLS_Pago) As Integer
            Try
                Dim values As New List(Of CLS_FieldValues)
                With Pago
                    values.Add(New CLS_FieldValues("CUENTA", .CuentaPago, ModEnums.FieldType.TypeText))
                    values.Add(New CLS_FieldValues("FechaPago", .FechaPago, ModEnums.FieldType.TypeDate))
                    values.Add(New CLS_FieldValues("FormaDePagoP", .FormaDePagoP, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("MonedaP", .MonedaP, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("TipoCambioP", .TipoCambioP, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("Monto", .Monto, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("NumOperacion", .NumOperacion, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("RfcEmisorCtaOrd", .RfcEmisorCtaOrd, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("NomBancoOrdExt", .NomBancoOrdExt, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("CtaOrdenante", .CtaOrdenante, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("RfcEmisorCtaBen", .RfcEmisorCtaBen, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("CtaBeneficiario", .CtaBeneficiario, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("TipoCadPago", .TipoCadPago, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("CertPago", .CertPago, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("CadPago", .CadPago, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("SelloPago", .SelloPago, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("IDENC", .OperacionId, ModEnums.FieldType.TypeNumeric))        'IDENC
                    values.Add(New CLS_FieldValues("RFC", .RFC, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("PROPINA", .TotalPropina, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("GranTotal", .GranTotalPago, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("NO_CONTROL", .NoDeControl, ModEnums.FieldType.TypeString))
                End With
                Return eBOOK.DataLayer.Functions.InsertinBook(BookName2, values, Nothing, Me.ConnectionString)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function Update2(ByVal Pago As CLS_Pago) As Integer
            Try
                Dim values As New List(Of CLS_FieldValues)
                With Pago
                    values.Add(New CLS_FieldValues("ID", .Id, ModEnums.FieldType.TypeNumeric))
                    values.Add(New CLS_FieldValues("CUENTA", .CuentaPago, ModEnums.FieldType.TypeText))
                    values.Add(New CLS_FieldValues("FechaPago", .FechaPago, ModEnums.FieldType.TypeDate))
                    values.Add(New CLS_FieldValues("FormaDePagoP", .FormaDePagoP, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("MonedaP", .MonedaP, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("TipoCambioP", .TipoCambioP, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("Monto", .Monto, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("NumOperacion", .NumOperacion, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("RfcEmisorCtaOrd", .RfcEmisorCtaOrd, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("NomBancoOrdExt", .NomBancoOrdExt, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("CtaOrdenante", .CtaOrdenante, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("RfcEmisorCtaBen", .RfcEmisorCtaBen, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("CtaBeneficiario", .CtaBeneficiario, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("TipoCadPago", .TipoCadPago, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("CertPago", .CertPago, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("CadPago", .CadPago, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("SelloPago", .SelloPago, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("PROPINA", .TotalPropina, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("GranTotal", .GranTotalPago, ModEnums.FieldType.TypeString))
                End With
                Return IIf(eBOOK.DataLayer.Functions.UpdateinBook(BookName2, values, Nothing, Pago.Id, Me.ConnectionString) > 0, Pago.Id, 0)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function Insert3(ByVal Doc As CLS_DoctoRelacionado) As Integer
            Try
                Dim values As New List(Of CLS_FieldValues)
                With Doc
                    values.Add(New CLS_FieldValues("IDDocumento", .IdDocumento, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("Serie", .Serie, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("Folio", .Folio, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("MonedaDR", .MonedaDR, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("TipoCambioDR", .TipoCambioDR, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("MetodoDePagoDR", .MetodoDePagoDR, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("NumParcialidad", .NumParcialidad, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("ImpSaldoAnt", .ImpSaldoAnt, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("ImpPagado", .ImpPagado, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("ImpSaldoInsoluto", .ImpSaldoInsoluto, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("IDENC", .OperacionId, ModEnums.FieldType.TypeNumeric))        'IDENC
                    values.Add(New CLS_FieldValues("PropinaAnt", .PropinaAnt, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("PropinaPagada", .PropinaPagada, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("PropinaInsoluto", .PropinaInsoluto, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("GranTotal", .GranTotal, ModEnums.FieldType.TypeString))
                End With
                Return eBOOK.DataLayer.Functions.InsertinBook(BookName3, values, Nothing, Me.ConnectionString)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function Update3(ByVal Doc As CLS_DoctoRelacionado) As Integer
            Try
                Dim values As New List(Of CLS_FieldValues)
                With Doc
                    values.Add(New CLS_FieldValues("ID", .Id, ModEnums.FieldType.TypeNumeric))
                    values.Add(New CLS_FieldValues("IDDocumento", .IdDocumento, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("Serie", .Serie, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("Folio", .Folio, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("MonedaDR", .MonedaDR, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("TipoCambioDR", .TipoCambioDR, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("MetodoDePagoDR", .MetodoDePagoDR, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("NumParcialidad", .NumParcialidad, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("ImpSaldoAnt", .ImpSaldoAnt, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("ImpPagado", .ImpPagado, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("ImpSaldoInsoluto", .ImpSaldoInsoluto, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("PropinaAnt", .PropinaAnt, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("PropinaPagada", .PropinaPagada, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("PropinaInsoluto", .PropinaInsoluto, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("GranTotal", .GranTotal, ModEnums.FieldType.TypeString))

                End With
                Return eBOOK.DataLayer.Functions.UpdateinBook(BookName3, values, Nothing, Doc.Id, Me.ConnectionString)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function Insert4(ByVal Impuestos As CLS_Impuestos) As Integer
            Try
                Dim values As New List(Of CLS_FieldValues)
                With Impuestos
                    values.Add(New CLS_FieldValues("TOTALIMPRETENID", .TotalImpuestosRetenidos, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("TOTALIMPTRASLAD", .TotalImpuestosTrasladados, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("IDENC", .OperacionId, ModEnums.FieldType.TypeNumeric))        'IDENC
                End With
                Return eBOOK.DataLayer.Functions.InsertinBook(BookName4, values, Nothing, Me.ConnectionString)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function Update4(ByVal Impuestos As CLS_Impuestos) As Integer
            Try
                Dim values As New List(Of CLS_FieldValues)
                With Impuestos
                    values.Add(New CLS_FieldValues("ID", .Id, ModEnums.FieldType.TypeNumeric))
                    values.Add(New CLS_FieldValues("TOTALIMPRETENID", .TotalImpuestosRetenidos, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("TOTALIMPTRASLAD", .TotalImpuestosTrasladados, ModEnums.FieldType.TypeString))
                End With
                Return eBOOK.DataLayer.Functions.UpdateinBook(BookName4, values, Nothing, Impuestos.Id, Me.ConnectionString)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function Insert5(ByVal Retencion As CLS_Retencion) As Integer
            Try
                Dim values As New List(Of CLS_FieldValues)
                With Retencion
                    values.Add(New CLS_FieldValues("IMPUESTO", .Impuesto, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("IMPORTE", .Importe, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("IDENC", .OperacionId, ModEnums.FieldType.TypeNumeric))        'IDENC
                End With
                Return eBOOK.DataLayer.Functions.InsertinBook(BookName5, values, Nothing, Me.ConnectionString)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function Update5(ByVal Retencion As CLS_Retencion) As Integer
            Try
                Dim values As New List(Of CLS_FieldValues)
                With Retencion
                    values.Add(New CLS_FieldValues("ID", .Id, ModEnums.FieldType.TypeNumeric))
                    values.Add(New CLS_FieldValues("IMPUESTO", .Impuesto, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("IMPORTE", .Importe, ModEnums.FieldType.TypeString))
                End With
                Return eBOOK.DataLayer.Functions.UpdateinBook(BookName5, values, Nothing, Retencion.Id, Me.ConnectionString)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function Insert6(ByVal Traslado As CLS_Traslado) As Integer
            Try
                Dim values As New List(Of CLS_FieldValues)
                With Traslado
                    values.Add(New CLS_FieldValues("IMPUESTO", .Impuesto, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("TIPOFACTOR", .TipoFactor, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("TASAOCUOTA", .TasaOCuota, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("IMPORTE", .Importe, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("IDENC", .OperacionId, ModEnums.FieldType.TypeNumeric))        'IDENC
                End With
                Return eBOOK.DataLayer.Functions.InsertinBook(BookName6, values, Nothing, Me.ConnectionString)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function Update6(ByVal Traslado As CLS_Traslado) As Integer
            Try
                Dim values As New List(Of CLS_FieldValues)
                With Traslado
                    values.Add(New CLS_FieldValues("ID", .Id, ModEnums.FieldType.TypeNumeric))
                    values.Add(New CLS_FieldValues("IMPUESTO", .Impuesto, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("TIPOFACTOR", .TipoFactor, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("TASAOCUOTA", .TasaOCuota, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("IMPORTE", .Importe, ModEnums.FieldType.TypeString))
                End With
                Return eBOOK.DataLayer.Functions.UpdateinBook(BookName6, values, Nothing, Traslado.Id, Me.ConnectionString)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function UpdatePago(ByVal PagoId As Integer, ByVal Pago As CLS_Pago) As Integer
            Try
                Dim values As New List(Of CLS_FieldValues)
                With Pago
                    values.Add(New CLS_FieldValues("TipoCambioP", .TipoCambioP, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("NumOperacion", .NumOperacion, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("RfcEmisorCtaOrd", .RfcEmisorCtaOrd, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("NomBancoOrdExt", .NomBancoOrdExt, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("CtaOrdenante", .CtaOrdenante, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("RfcEmisorCtaBen", .RfcEmisorCtaBen, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("CtaBeneficiario", .CtaBeneficiario, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("TipoCadPago", .TipoCadPago, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("CertPago", .CertPago, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("CadPago", .CadPago, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("SelloPago", .SelloPago, ModEnums.FieldType.TypeString))
                End With
                Return IIf(eBOOK.DataLayer.Functions.UpdateinBook(BookName2, values, Nothing, PagoId, Me.ConnectionString) > 0, PagoId, 0)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function UpdateParcialidadDoc(ByVal DocId As Integer, ByVal Doc As CLS_DoctoRelacionado) As Integer
            Try
                Dim values As New List(Of CLS_FieldValues)
                With Doc
                    values.Add(New CLS_FieldValues("TipoCambioDR", .TipoCambioDR, ModEnums.FieldType.TypeString))
                    values.Add(New CLS_FieldValues("NumParcialidad", .NumParcialidad, ModEnums.FieldType.TypeString))
                End With
                Return eBOOK.DataLayer.Functions.UpdateinBook(BookName3, values, Nothing, DocId, Me.ConnectionString)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function UpdatePagoCuenta(ByVal PagoId As Integer, ByVal CuentaPago As String) As Integer
            Try
                Dim values As New List(Of CLS_FieldValues)
                Dim result As Integer
                With values
                    .Add(New CLS_FieldValues("CUENTA", CuentaPago, ModEnums.FieldType.TypeString))
                End With
                result = eBOOK.DataLayer.Functions.UpdateinBook(BookName2, values, Nothing, PagoId, Me.ConnectionString)
                Return IIf(result > 0, result, 0)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function UpdatePagoGen(ByVal PagoId As Integer, ByVal ComprobanteId As Integer, ByVal ComprobanteBookId As Integer, ByVal OperacionId As Integer) As Integer
            Try
                Dim values As New List(Of CLS_FieldValues)
                Dim result As Integer
                With values
                    .Add(New CLS_FieldValues("IDENC", OperacionId, ModEnums.FieldType.TypeNumeric))
                    .Add(New CLS_FieldValues("Generated", 1, ModEnums.FieldType.TypeString))
                    .Add(New CLS_FieldValues("Comprobante", ComprobanteId, ModEnums.FieldType.TypeString))
                    .Add(New CLS_FieldValues("BookId", ComprobanteBookId, ModEnums.FieldType.TypeString))
                End With
                result = eBOOK.DataLayer.Functions.UpdateinBook(BookName2, values, Nothing, PagoId, Me.ConnectionString)
                Return IIf(result > 0, result, 0)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function UpdatePagoGen(ByVal Pago As CLS_Pago, ByVal ComprobanteId As Integer, ByVal ComprobanteBookId As Integer, ByVal OperacionId As Integer) As Integer
            Try
                Dim values As New List(Of CLS_FieldValues)
                Dim result As Integer
                With values
                    .Add(New CLS_FieldValues("IDENC", OperacionId, ModEnums.FieldType.TypeNumeric))
                    .Add(New CLS_FieldValues("Generated", Pago.IsGenerated, ModEnums.FieldType.TypeString))
                    .Add(New CLS_FieldValues("Comprobante", ComprobanteId, ModEnums.FieldType.TypeString))
                    .Add(New CLS_FieldValues("BookId", ComprobanteBookId, ModEnums.FieldType.TypeString))
                    .Add(New CLS_FieldValues("Monto", Pago.Monto, ModEnums.FieldType.TypeString))
                End With
                result = eBOOK.DataLayer.Functions.UpdateinBook(BookName2, values, Nothing, Pago.Id, Me.ConnectionString)
                Return IIf(result > 0, result, 0)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function VerificaPago(ByRef NoDeControl As String, Optional ByVal ConnString As String = "") As Boolean
            Dim tbl As DataTable
            Try
                Dim Existe As Boolean = True
                tbl = DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(String.Format("Select * From {0} Where NO_CONTROL='{1}'", "DOCTOS", If(NoDeControl, String.Empty).Replace("'", "''")), ConnString)

                If tbl IsNot Nothing Then
                    If tbl.Rows.Count > 0 Then
                        Existe = False
                    End If
                End If
                Return Existe
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function VerificaCtaContable(ByRef CuentaPagoDefault As String) As String
            Dim tbl As DataTable
            Dim headerTable As String
            Dim CuentaContable As String = String.Empty
            Try
                headerTable = New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName("GRAL-CTAS")

                If String.IsNullOrEmpty(headerTable) = False Then
                    Dim sqlD As String = String.Format("SELECT CUENTA FROM {0} WHERE CTABCO=@CTABCO ", headerTable)
                    tbl = QueryDatatable(sqlD, New SqlParameter("@CTABCO", If(CuentaPagoDefault, String.Empty)))
                    If tbl IsNot Nothing Then
                        If tbl.Rows.Count > 0 Then
                            CuentaContable = CType(IIf(IsDBNull(tbl.Rows(0)("CUENTA")), String.Empty, tbl.Rows(0)("CUENTA")), String)
                        End If
                    End If
                End If
                Return CuentaContable
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        Public Function GetComprobantesByUUIDs(ByVal UUIDs As String) As DataTable
            Dim dt As DataTable
            Dim sql As String
            Try
                Dim T As New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                Dim StParams As New Hashtable
                If UUIDs = "0" Then
                    UUIDs = "'0'"
                End If
                StParams.Add("UUIDs", UUIDs)

                Dim parameters As New List(Of SqlParameter)
                sql = String.Format("SELECT * FROM EFACTURAS_TIMBRES WHERE UUID IN ({0})", BuildInList(UUIDs, "UUID", parameters))
                dt = QueryDatatable(sql, parameters.ToArray())

            Catch ex As Exception
                Throw ex
            End Try
            Return dt
        End Function
        Public Function QueryRepPagosRecibidos() As String
            Try
                Dim sb As StringBuilder = New StringBuilder()
                Dim T As New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                Dim eBOOKENC As String = T.GetHeaderTableName(BookName2)
                Dim eBOOKDOCPAGOS As String = T.GetHeaderTableName(BookName3)
                Dim TempTable1 As String = T.GetHeaderTableName("#RepPagosRestantes")

                sb.AppendLine("Select")
                sb.AppendLine("ISNULL(CDSOCIOSPAGO.ID,0) AS [IdPago],")
                sb.AppendLine("ISNULL(CPENC_DOCPAGOS.SERIE,'SCS') AS [Serie],")
                sb.AppendLine("ISNULL(CPENC_DOCPAGOS.NO_CONTROL,'SCF') AS [Num_Doc],")
                sb.AppendLine("ISNULL(CPENC_DOCPAGOS.FECHA,'SCD') AS [Fecha],")
                sb.AppendLine("ISNULL(convert(numeric(18, 2),CPENC_DOCPAGOS.GranTotal),'0.00') as [Total],")
                sb.AppendLine("ISNULL(convert(numeric(18, 2),CDOCREL_DOCPAGOS.ImpPagado),'0.00') AS [ImpPagado],")
                sb.AppendLine("ISNULL(convert(numeric(18, 2),CDOCREL_DOCPAGOS.ImpSaldoInsoluto),'0.00') AS [ImpSaldoInsoluto],")
                sb.AppendLine("ISNULL(CPENC_DOCPAGOS.Socio,'SCS') AS [Socio],")
                sb.AppendLine("ISNULL(CPENC_DOCPAGOS.Nombre,'SCN') AS [Nombre],")
                sb.AppendLine("CPENC_DOCPAGOS.MONEDA,")
                sb.AppendLine("0 AS [Interes],")
                sb.AppendLine("0 AS [Recargo],")
                sb.AppendLine("CPENC_DOCPAGOS.ID,")
                sb.AppendLine("0 AS [Clave],")
                sb.AppendLine("'-' AS MESVENCIDO,")
                sb.AppendLine("CPENC_DOCPAGOS.SERIE AS [Preffix],")
                sb.AppendLine("CPENC_DOCPAGOS.DocEnla AS [DocEnla],")
                sb.AppendLine("CPENC_DOCPAGOS.DocEnla2 AS [DocEnla2],")
                sb.AppendLine("CPENC_DOCPAGOS.DocEnla3 AS [DocEnla3],")
                sb.AppendLine("CPENC_DOCPAGOS.GeneradoPor AS [GeneradoPor],")
                sb.AppendLine(String.Format("'{0}' AS [TipoDocumento], '{1}' AS [TipoDocumentoRelacionado],", eBOOKENC, eBOOKDOCPAGOS))
                sb.AppendLine("(Select Convert(numeric(18,2),Sum(PAGOSAFAVOR.IMPORTE)) From PAGOSAFAVOR")
                sb.AppendLine("Where PAGOSAFAVOR.IDDOCUMENTO = CPENC_DOCPAGOS.DOCENLA And PAGOSAFAVOR.Num_Doc=CDSOCIOSPAGO.IDENC) AS [SumPAF],")
                sb.AppendLine("CASE CDSOCIOSPAGO.ImpSaldoInsoluto")
                sb.AppendLine("WHEN 0 THEN 1")
                sb.AppendLine("WHEN 0.00 THEN 1")
                sb.AppendLine("ELSE 0")
                sb.AppendLine("END AS [Saldado],")
                sb.AppendLine("CASE")
                sb.AppendLine("WHEN ISNULL(CPENC_DOCPAGOS.DocEnla,'') = '' THEN 'SCF'")
                sb.AppendLine("ELSE CPENC_DOCPAGOS.DocEnla")
                sb.AppendLine("END")
                sb.AppendLine("AS [DocFactura],")
                sb.AppendLine("CASE ISNULL(CPENC_DOCPAGOS.DocEnla,'')")
                sb.AppendLine("WHEN '' THEN 0")
                sb.AppendLine("ELSE")
                sb.AppendLine(String.Format("(Select Convert(numeric(18,2),FACTU.TOTAL) From {0} FACTU Where FACTU.Num_Doc=CPENC_DOCPAGOS.DOCENLA)", TempTable1))
                sb.AppendLine("- ISNULL((Select Convert(numeric(18,2),Sum(PAGOSAFAVOR.IMPORTE)) From PAGOSAFAVOR")
                sb.AppendLine("Where PAGOSAFAVOR.IDDOCUMENTO = CPENC_DOCPAGOS.DOCENLA),0)")
                sb.AppendLine("END")
                sb.AppendLine("AS [TOTALF],")
                sb.AppendLine("convert(varchar(30),Year(CPENC_DOCPAGOS.FECHA))+' * '+CASE CPENC_DOCPAGOS.Mes")
                sb.AppendLine("WHEN 1 THEN 'ENE'")
                sb.AppendLine("WHEN 2 THEN 'FEB'")
                sb.AppendLine("WHEN 3 THEN 'MAR'")
                sb.AppendLine("WHEN 4 THEN 'ABR'")
                sb.AppendLine("WHEN 5 THEN 'MAY'")
                sb.AppendLine("WHEN 6 THEN 'JUN'")
                sb.AppendLine("WHEN 7 THEN 'JUL'")
                sb.AppendLine("WHEN 8 THEN 'AGO'")
                sb.AppendLine("WHEN 9 THEN 'SEP'")
                sb.AppendLine("WHEN 10 THEN 'OCT'")
                sb.AppendLine("WHEN 11 THEN 'NOV'")
                sb.AppendLine("WHEN 12 THEN 'DIC'")
                sb.AppendLine("ELSE '' END AS [MesPoliza]")
                sb.AppendLine("FROM CPENC_DOCPAGOS INNER JOIN CPENC_DOCPAGORECIBIDOS ON (CPENC_DOCPAGOS.IDENC = CPENC_DOCPAGORECIBIDOS.ID")
                sb.AppendLine(")")
                sb.AppendLine("LEFT JOIN CDSOCIOSPAGO ON (CDSOCIOSPAGO.IDENC = CPENC_DOCPAGORECIBIDOS.ID")
                sb.AppendLine("AND CDSOCIOSPAGO.ID IS NOT NULL")
                sb.AppendLine(")")
                sb.AppendLine("LEFT JOIN CDOCREL_DOCPAGOS on CDOCREL_DOCPAGOS.IDENC = CDSOCIOSPAGO.ID")
                sb.AppendLine("WHERE NOT EXISTS (Select 1 From DOCTOS WHERE NO_CONTROL=CPENC_DOCPAGOS.NO_CONTROL)")
                sb.AppendLine("ORDER BY")
                sb.AppendLine("CPENC_DOCPAGOS.FECHA ASC")

                Return sb.ToString

            Catch ex As Exception
            End Try
        End Function
        Public Function GetComprobantesPagoByFechas(ByVal FHAINI As Date, ByVal FHAFIN As Date) As DataTable
            Dim dt As DataTable
            Try
                Dim T As New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                Dim eBookPagos As String = T.GetHeaderTableName(BookName2)
                Dim eBook_CMAE_CLIENTES As String = T.GetHeaderTableName("CMAE_CLIENTES")
                Dim sql As New StringBuilder("SELECT")
                sql.AppendLine()
                sql.AppendLine("CPENC_DOCPAGORECIBIDOS.NO_CONTROL AS [Factura],")
                sql.AppendLine("CPENC_DOCPAGORECIBIDOS.MONEDA,")
                sql.AppendLine("CPENC_DOCPAGORECIBIDOS.TIPO_CAMBIO,")
                sql.AppendLine("CPENC_DOCPAGORECIBIDOS.FECHA,")
                sql.AppendLine("CPENC_DOCPAGORECIBIDOS.SOCIO,")
                sql.AppendLine("CPENC_DOCPAGORECIBIDOS.NOMBRE,")
                sql.AppendLine("ISNULL(convert(numeric(18, 2),CDOCREL_DOCPAGOS.ImpPagado),'0.00') as ImpPagado,")
                sql.AppendLine("CPENC_DOCPAGOS.NO_CONTROL AS [NumPago] From CPENC_DOCPAGORECIBIDOS")
                sql.AppendLine(String.Format("INNER JOIN {0} AS CMAE_CLIENTES", eBook_CMAE_CLIENTES))
                sql.AppendLine("ON CPENC_DOCPAGORECIBIDOS.CUENTA = CMAE_CLIENTES.CUENTA")
                sql.AppendLine("INNER JOIN CPENC_DOCPAGOS ON CPENC_DOCPAGORECIBIDOS.NO_CONTROL = CPENC_DOCPAGOS.NO_CONTROL")
                sql.AppendLine("LEFT JOIN CDOCREL_DOCPAGOS ON CDOCREL_DOCPAGOS.IDENC = CPENC_DOCPAGOS.ID")
                sql.AppendLine(String.Format("WHERE CPENC_DOCPAGOS.ID IN (Select ID From {0} Where FECHA BETWEEN '{1}' AND '{2}'", eBookPagos, FHAINI.ToString("yyyy-MM-dd"), FHAFIN.ToString("yyyy-MM-dd")))
                sql.AppendLine("AND NO_CONTROL IS NOT NULL")
                sql.AppendLine("AND NO_CONTROL <> ''")
                sql.AppendLine("AND Monto IS NOT NULL")
                sql.AppendLine("AND IDENC IS NOT NULL")
                sql.AppendLine("AND Comprobante IS NOT NULL")
                sql.AppendLine("AND BookId IS NOT NULL")
                sql.AppendLine("AND Generated = '1'")
                sql.AppendLine(")")
                sql.AppendLine("ORDER BY CPENC_DOCPAGOS.FECHA ASC,")
                sql.AppendLine("CPENC_DOCPAGOS.NO_CONTROL ASC,")
                sql.AppendLine("CPENC_DOCPAGORECIBIDOS.NO_CONTROL ASC,")
                sql.AppendLine("CDOCREL_DOCPAGOS.NumParcialidad ASC")

                dt = ExecuteDatatable(sql.ToString, Nothing, Nothing)
            Catch ex As Exception
                Throw ex
            End Try
            Return dt
        End Function
        Public Function GetComplementoByNumDocP(ByVal NumDoc As Integer, ByVal BookId As Integer) As Integer
            Try
                Dim ID As Integer = 0
                Dim dt As DataTable
                Dim tableName As String = New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName2)

                If String.IsNullOrEmpty(tableName) = False Then

                    Dim sql As String = String.Format("Select ID from {0}  Where BookId='{2}' and  Num_Doc='{1}' Order by Num_Doc DESC", tableName, NumDoc, BookId)

                    dt = ExecuteDatatable(sql, Nothing, Nothing)
                    If dt IsNot Nothing Then
                        If dt.Rows.Count > 0 Then
                            ID = CType(dt.Rows(0)("ID"), Integer)
                        End If
                    End If
                End If
                Return ID
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function GetComplementoByNumDocmMulti(ByVal NumDoc As Integer, ByVal BookId As Integer) As List(Of CLS_Pago)
            Dim Pagos As New List(Of CLS_Pago)
            Try
                Dim tableName As String = New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName2)

                If String.IsNullOrEmpty(tableName) = False Then

                    Dim sql As String = String.Format("SELECT * FROM {0} WHERE BookId='{1}'  and  Num_Doc = '{2}'", tableName, BookId, NumDoc)

                    Dim dt As DataTable = ExecuteDatatable(sql, Nothing, Nothing)
                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        For Each dr As DataRow In dt.Rows
                            Pagos.Add(GetComplementoFromDataRow(dr))
                        Next
                    End If
                End If

                Return Pagos

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function GetStoredProcedurePagAntZalrevik(ByVal Anio As String, ByVal Mes As String, ByVal RFCEMISOR As String) As DataTable
            Try
                If Not IsDigits(Anio) OrElse Not IsDigits(Mes) Then
                    Throw New ArgumentException("Año o mes inválido.")
                End If
                If RFCEMISOR.Length > 10 Then
                    MessageBox.Show("Calcula Totales Acumulados Normales")
                    Dim sql As String = LGC.ProcedimientoCobrosAcumuladosZalrevik.ToString
                    Dim Maestra As New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                    Dim DT As DataTable = SqlHelper.ExecuteDatatable(sql.Replace("{ANO}", Anio).Replace("{MES}", Mes), Me.ConnectionString)

                    Return DT
                Else
                    MessageBox.Show("Calcula Totales Acumulados Con Retencion")
                End If
                Dim DT1 As DataTable = SqlHelper.ExecuteDatatable(LGC.ProcedimientoCobrosAcumuladosZalrevikCONRIVA.ToString.Replace("{ANO}", Anio).Replace("{MES}", Mes), Me.ConnectionString)

                Return DT1
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function GetPrepagosXEmitir() As DataTable
            Try

                Dim T As New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                Dim eBookPagos As String = T.GetHeaderTableName(BookName2)
                Dim eBook_CMAE_CLIENTES As String = T.GetHeaderTableName("CMAE_CLIENTES")
                Dim SQL As String = String.Empty
                SQL += "select "
                SQL += "efacturas_complemento_recepcion.Folio, "
                SQL += "Case when efacturas_complemento_recepcion.Estatus = '2' then 'Emitido' else 'Borrador' End [Estatus], "
                SQL += "efacturas_complemento_recepcion.Moneda, "
                SQL += "efacturas_complemento_recepcion.Tipo_Cambio, "
                SQL += "efacturas_complemento_recepcion.Fecha_Emision, "
                SQL += "efacturas_complemento_recepcion.Socio, "
                SQL += "efacturas_complemento_recepcion.NO_CONTROL_DOC_RELACIONADO, "
                SQL += "NC.NOMBRE as [SOCIO_NOMBRE], "
                SQL += "NC.RFC, "
                SQL += "NC.NO_CONTROL, "
                SQL += String.Format("(Select top 1 CUENTA From {0} Where NO_CONTROL=efacturas_complemento_recepcion.Socio) as [CUENTA],", eBook_CMAE_CLIENTES) & " "
                SQL += "efacturas_complemento_recepcion.ID, "
                SQL += "efacturas_complemento_recepcion.Estatus as [EstatusId] "
                SQL += String.Format("from {0} NC INNER JOIN efacturas_complemento_recepcion ON NC.NO_CONTROL=efacturas_complemento_recepcion.Socio", eBook_CMAE_CLIENTES) & " "
                SQL += "Where efacturas_complemento_recepcion.NO_CONTROL_DOC_RELACIONADO!='' "
                SQL += "and efacturas_complemento_recepcion.NO_CONTROL_DOC_RELACIONADO!='0' "
                SQL += "And efacturas_complemento_recepcion.Fecha_Emision >= '2020-06-01 00:00' "
                SQL += "And Estatus!='2' and Estatus!='3' "
                SQL += String.Format("and efacturas_complemento_recepcion.Folio not in (Select NO_CONTROL From {0}", eBookPagos) & " "
                SQL += "Where NO_CONTROL is not null "
                SQL += "and NO_CONTROL != '' "
                SQL += "and Generated = '1') "
                SQL += "and efacturas_complemento_recepcion.Fecha_Emision <= getDate() "
                SQL += "and efacturas_complemento_recepcion.Socio is not null "
                SQL += "and efacturas_complemento_recepcion.Socio != '' "
                SQL += "order by efacturas_complemento_recepcion.Fecha_Emision desc, "
                SQL += "efacturas_complemento_recepcion.Folio desc "

                Dim dt As DataTable = ExecuteDatatable(SQL.ToString, Nothing, Nothing)
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        Return dt
                    End If
                End If
                Return Nothing

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        Public Function DeletePagosPagoPrepago(ByVal BookId As Integer, ByVal OperacionId As Integer) As Integer
            Try
                Dim eBookCHEAD As String = New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName2)
                Dim MultiDocPagos As String = String.Empty
                Dim SQL As String

                If String.IsNullOrEmpty(eBookCHEAD) = False Then


                    SQL = String.Format("Select ID from {0} Where BookID='{1}' and IDENC='{2}'", eBookCHEAD, BookId, OperacionId)
                    Dim dt As DataTable = ExecuteDatatable(SQL, Nothing, Nothing)
                    If dt IsNot Nothing Then
                        If dt.Rows.Count > 0 Then
                            For Each dr As DataRow In dt.Rows

                                MultiDocPagos += String.Format("'{0}',", dr("ID"))

                            Next

                            MultiDocPagos = Mid(MultiDocPagos, 1, MultiDocPagos.Length - 1)
                            SQL = String.Format("Delete From {0} Where BookID='{1}' and IDENC='{2}'", eBookCHEAD, BookId, OperacionId)
                            ExecuteNonQuery(SQL, Nothing, Nothing)
                            DeleteDocrelPrepagos(MultiDocPagos)

                            Return 1
                        End If
                    End If

                End If

                Return 0

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        Public Function DeleteDocrelPrepagos(ByVal ListaPagosPago As String) As Integer

            Try
                Dim eBookDocRel As String = New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName3)
                If String.IsNullOrEmpty(eBookDocRel) = False Then
                    Dim parameters As New List(Of SqlParameter)
                    Dim Sql As String = String.Format("Delete From {0} Where IDENC IN ({1})", eBookDocRel, BuildInList(ListaPagosPago, "IDENC", parameters))
                    Dim Deleted As Integer = ExecuteParameterizedNonQuery(Sql, parameters.ToArray())
                    Return Deleted
                End If

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        Public Function GetComplementoByPrepago(ByVal BookId As Integer, ByVal OperacionId As Integer) As List(Of CLS_Pago)
            Try
                Dim Pago As New CLS_Pago
                Dim TableNamePago As String = New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName2)

                Dim Pagos As New List(Of CLS_Pago)

                If String.IsNullOrEmpty(TableNamePago) = False Then

                    Dim SQL As String

                    SQL = String.Format("Select " _
                                        + "case when {0}.CUENTA is null then '' else {0}.CUENTA end as [CuentaPago]," _
                                        + "case when {0}.FechaPago is null then '' else {0}.FechaPago end as [FechaPago]," _
                                        + "Case when {0}.FormaDePagoP is null then '' else {0}.FormaDePagoP end as [FormaDePagoP]," _
                                        + "Case when {0}.MonedaP is null then '' Else {0}.MonedaP end as [MonedaP]," _
                                        + "case when {0}.TipoCambioP is null then '1.00' else {0}.TipoCambioP end as [TipoCambioP]," _
                                        + "case when {0}.Monto is null then '0.00' else {0}.Monto end as [Monto]," _
                                        + "case when {0}.NumOperacion is null then '' else {0}.NumOperacion end as [NumOperacion]," _
                                        + "case when {0}.RfcEmisorCtaOrd is null then '' else {0}.RfcEmisorCtaOrd end as [RfcEmisorCtaOrd]," _
                                        + "case when {0}.NomBancoOrdExt is null then '' else {0}.NomBancoOrdExt end as [NomBancoOrdExt]," _
                                        + "case when {0}.CtaOrdenante is null then '' else {0}.CtaOrdenante end as [CtaOrdenante]," _
                                        + "case when {0}.RfcEmisorCtaBen is null then '' else {0}.RfcEmisorCtaBen end as [RfcEmisorCtaBen]," _
                                        + "case when {0}.CtaBeneficiario is null then '' else {0}.CtaBeneficiario end as [CtaBeneficiario]," _
                                        + "case when {0}.TipoCadPago is null then '0.00' else {0}.TipoCadPago end as [TipoCadPago]," _
                                        + "case when {0}.CertPago is null then '' else {0}.CertPago end as [CertPago]," _
                                        + "case when {0}.CadPago is null then '' else {0}.CadPago end as [CadPago]," _
                                        + "case when {0}.SelloPago is null then '' else {0}.SelloPago end as [SelloPago]," _
                                        + " {0}.*" _
                                        + " From {0}" _
                                        + " WHERE {0}.BookID='{1}' and {0}.IDENC='{2}'", TableNamePago, BookId, OperacionId
                                        )

                    Dim dt As DataTable = ExecuteDatatable(SQL, Nothing, Nothing)

                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

                        For Each dr As DataRow In dt.Rows

                            Pago = GetComplementoFromDataRow(dr)

                            Pagos.Add(Pago)


                        Next


                    End If

                End If

                Return Pagos

            Catch ex As Exception
                Throw ex
            End Try
        End Function
        Public Function UpdateComprobanteBookIdAndComprobanteId(ByVal ID As Integer, ByVal BookId As Integer, ByVal ComprobanteId As Integer) As Boolean

            Try
                Dim TableNamePago As String = New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName2)

                Dim SQL As String = String.Format("Update {0} Set BookId = {1}, Comprobante = {2} Where ID = {3}",
                                                  TableNamePago,
                                                  BookId,
                                                  ComprobanteId,
                                                  ID)

                ExecuteNonQuery(SQL, Nothing, Nothing)

                Return True
            Catch
                Return False
            End Try
        End Function
    End Class

End Namespace
