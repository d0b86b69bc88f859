Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace DataLayer
    ''' <summary>
    ''' Libros de los complementos de pago: el complemento (ComplementosPagos), sus pagos, los documentos relacionados y los
    ''' impuestos de cada pago, y las retenciones y traslados de cada impuesto. Cada fila apunta a la de su padre por la columna
    ''' OperacionId de su FieldNames (en los pagos, IDENC). Las columnas son las de los FieldNames de cada entidad.
    ''' </summary>
    Public Class CLS_ComplementosPagosDAL
        Inherits CLS_BaseDataObject

        ''' <summary>
        ''' Each Libro constant names a book. Tabla turns it into its header table through
        ''' GetHeaderTableName, and Alta and Cambio write to it through InsertinBook and
        ''' UpdateinBook.
        ''' </summary>
        Private Const LibroComplemento As String = "ComplementosPagos"
        Private Const LibroPago As String = "ComplementosPagosPago"
        Private Const LibroDocto As String = "ComplementosPagosDoctoRelacionado"
        Private Const LibroImpuestos As String = "ComplementosPagosImpuestos"
        Private Const LibroRetencion As String = "ComplementosPagosRetencion"
        Private Const LibroTraslado As String = "ComplementosPagosTraslado"
        ''' <summary>
        ''' These FieldNames instances supply the column names. The Valores overloads use them to
        ''' write and the row readers use them to read, so one name serves both directions.
        ''' </summary>
        Private ReadOnly FP As New CLS_Pago.FieldNames
        Private ReadOnly FD As New CLS_DoctoRelacionado.FieldNames
        Private ReadOnly FI As New CLS_Impuestos.FieldNames
        Private ReadOnly FR As New CLS_Retencion.FieldNames
        Private ReadOnly FT As New CLS_Traslado.FieldNames

        ''' <summary>Libro de los documentos relacionados de los pagos.</summary>
        Public ReadOnly Property BookName2 As String
            Get
                ' This property returns the same text as LibroDocto, but as a separate literal. If
                ' only one of the two changes, callers of this property point at a different book
                ' than the one written here.
                Return "ComplementosPagosDoctoRelacionado"
            End Get
        End Property

        ''' <summary>Libro de los pagos.</summary>
        Public ReadOnly Property BookName3 As String
            Get
                ' This property returns the same text as LibroPago, as a separate literal. The two
                ' must stay equal.
                Return "ComplementosPagosPago"
            End Get
        End Property

#Region " Escritura "
        ''' <summary>
        ''' This overload and the other overloads without a connection argument use this object's
        ''' ConnectionString.
        ''' </summary>
        Public Function Insert(ByVal RecepcionPagos As CLS_ComplementosPagosInfo) As Integer
            Return Insert(RecepcionPagos, ConnectionString)
        End Function
        ''' <summary>
        ''' The value returned by InsertinBook is passed back unchanged, and RecepcionPagos.Id is
        ''' not set. The caller must keep it, because it is the OperacionId that each pago of this
        ''' complemento needs.
        ''' </summary>
        Public Function Insert(ByVal RecepcionPagos As CLS_ComplementosPagosInfo, ByVal ConexionDataBase As String) As Integer
            Return Alta(LibroComplemento, Valores(RecepcionPagos), ConexionDataBase)
        End Function
        Public Function Update(ByVal RecepcionPagos As CLS_ComplementosPagosInfo) As Integer
            Return Update(RecepcionPagos, ConnectionString)
        End Function
        ''' <summary>
        ''' Returns RecepcionPagos.Id when a row was updated, otherwise 0 (see Cambio).
        ''' </summary>
        Public Function Update(ByVal RecepcionPagos As CLS_ComplementosPagosInfo, ByVal ConexionDataBase As String) As Integer
            Return Cambio(LibroComplemento, Valores(RecepcionPagos), RecepcionPagos.Id, ConexionDataBase)
        End Function

        ''' <summary>Is_eFact_ReceivedCFD no cambia dónde se escribe: ningún llamador muestra qué haría; va a la conexión de este objeto.</summary>
        Public Function Insert2(ByVal Pago As CLS_Pago, ByVal Is_eFact_ReceivedCFD As Boolean) As Integer
            Return Insert2(Pago, ConnectionString)
        End Function
        Public Function Insert2(ByVal Pago As CLS_Pago, ByVal ConexionDataBase As String) As Integer
            ' Pago.OperacionId must hold the complemento's Id, because GetComplementoByOperationId
            ' reads pagos back through GetComplementoByOperationId2(Complemento.Id).
            Return Alta(LibroPago, Valores(Pago), ConexionDataBase)
        End Function
        Public Function Update2(ByVal Pago As CLS_Pago) As Integer
            Return Update2(Pago, ConnectionString)
        End Function
        Public Function Update2(ByVal Pago As CLS_Pago, ByVal ConexionDataBase As String) As Integer
            Return Cambio(LibroPago, Valores(Pago), Pago.Id, ConexionDataBase)
        End Function

        ''' <summary>
        ''' Doc.OperacionId must be the Id of its pago, because Pago reads documents by p.Id.
        ''' </summary>
        Public Function Insert3(ByVal Doc As CLS_DoctoRelacionado, ByVal Is_eFact_ReceivedCFD As Boolean) As Integer
            Return Insert3(Doc, ConnectionString)
        End Function
        Public Function Insert3(ByVal Doc As CLS_DoctoRelacionado, ByVal ConexionDataBase As String) As Integer
            Return Alta(LibroDocto, Valores(Doc), ConexionDataBase)
        End Function
        Public Function Update3(ByVal Doc As CLS_DoctoRelacionado) As Integer
            Return Update3(Doc, ConnectionString)
        End Function
        Public Function Update3(ByVal Doc As CLS_DoctoRelacionado, ByVal ConexionDataBase As String) As Integer
            Return Cambio(LibroDocto, Valores(Doc), Doc.Id, ConexionDataBase)
        End Function

        ''' <summary>
        ''' Impuestos.OperacionId must be the Id of its pago, because Pago reads them by p.Id.
        ''' </summary>
        Public Function Insert4(ByVal Impuestos As CLS_Impuestos, ByVal Is_eFact_ReceivedCFD As Boolean) As Integer
            Return Insert4(Impuestos, ConnectionString)
        End Function
        Public Function Insert4(ByVal Impuestos As CLS_Impuestos, ByVal ConexionDataBase As String) As Integer
            Return Alta(LibroImpuestos, Valores(Impuestos), ConexionDataBase)
        End Function
        Public Function Update4(ByVal Impuestos As CLS_Impuestos) As Integer
            Return Update4(Impuestos, ConnectionString)
        End Function
        Public Function Update4(ByVal Impuestos As CLS_Impuestos, ByVal ConexionDataBase As String) As Integer
            Return Cambio(LibroImpuestos, Valores(Impuestos), Impuestos.Id, ConexionDataBase)
        End Function

        ''' <summary>
        ''' Retencion.OperacionId must be the Id of its Impuestos row, because Impuestos reads them
        ''' by i.Id.
        ''' </summary>
        Public Function Insert5(ByVal Retencion As CLS_Retencion, ByVal Is_eFact_ReceivedCFD As Boolean) As Integer
            Return Insert5(Retencion, ConnectionString)
        End Function
        Public Function Insert5(ByVal Retencion As CLS_Retencion, ByVal ConexionDataBase As String) As Integer
            Return Alta(LibroRetencion, Valores(Retencion), ConexionDataBase)
        End Function
        Public Function Update5(ByVal Retencion As CLS_Retencion) As Integer
            Return Update5(Retencion, ConnectionString)
        End Function
        Public Function Update5(ByVal Retencion As CLS_Retencion, ByVal ConexionDataBase As String) As Integer
            Return Cambio(LibroRetencion, Valores(Retencion), Retencion.Id, ConexionDataBase)
        End Function

        ''' <summary>
        ''' Traslado.OperacionId must be the Id of its Impuestos row, because Impuestos reads them
        ''' by i.Id.
        ''' </summary>
        Public Function Insert6(ByVal Traslado As CLS_Traslado, ByVal Is_eFact_ReceivedCFD As Boolean) As Integer
            Return Insert6(Traslado, ConnectionString)
        End Function
        Public Function Insert6(ByVal Traslado As CLS_Traslado, ByVal ConexionDataBase As String) As Integer
            Return Alta(LibroTraslado, Valores(Traslado), ConexionDataBase)
        End Function
        Public Function Update6(ByVal Traslado As CLS_Traslado) As Integer
            Return Update6(Traslado, ConnectionString)
        End Function
        Public Function Update6(ByVal Traslado As CLS_Traslado, ByVal ConexionDataBase As String) As Integer
            Return Cambio(LibroTraslado, Valores(Traslado), Traslado.Id, ConexionDataBase)
        End Function

        ''' <summary>Marca el pago PagoId como generado (IsGenerated = 1) con el comprobante que lo timbró; devuelve las filas cambiadas.</summary>
        Public Function UpdatePagoGen(ByVal PagoId As Integer, ByVal ComprobanteId As Integer, ByVal ComprobanteBookId As Integer) As Integer
            ' This calls UpdateinBook directly instead of through Cambio, so it returns the raw
            ' affected-row count rather than the Id. Both ids are written as text, and IsGenerated
            ' is written as the text "1".
            Return eBook.DataLayer.Functions.UpdateinBook(LibroPago, Campos(FP.IsGenerated, "1", FP.ComprobanteId, ComprobanteId.ToString, FP.ComprobanteBookId, ComprobanteBookId.ToString), Nothing, PagoId, ConnectionString)
        End Function
#End Region

#Region " Lectura "
        ''' <summary>El complemento de la operación con sus pagos (vacío, Id 0, si no hay).</summary>
        Public Function GetComplementoByOperationId(ByVal OperationBookId As Integer, ByVal OperationId As Integer) As CLS_ComplementosPagosInfo
            Dim Complemento As New CLS_ComplementosPagosInfo
            ' The ? placeholders are filled in array order, so the names and values list
            ' OperacionId first, then OperacionBookId. This is the reverse of the argument order
            ' of the method.
            Dim dt As DataTable = ExecuteDatatable(String.Format("SELECT * FROM [{0}] WHERE [{1}] = ? AND [{2}] = ?", Tabla(LibroComplemento), CLS_ComplementosPagosInfo.Fields.OperacionId, CLS_ComplementosPagosInfo.Fields.OperacionBookId), {"OperacionId", "OperacionBookId"}, {OperationId, OperationBookId})
            If dt.Rows.Count > 0 Then
                ' Only the first matching row is read. Any further complementos of the same
                ' operation are ignored.
                Dim Dr As DataRow = dt.Rows(0)
                Complemento.Id = CInt(Dr(CLS_ComplementosPagosInfo.Fields.ID))
                Complemento.Version = Texto(Dr, CLS_ComplementosPagosInfo.Fields.Version)
                ' Both values are copied from the arguments, which equal the filtered columns.
                Complemento.OperacionId = OperationId
                Complemento.OperacionBookId = OperationBookId
                ' A NULL OperacionGenericId leaves the property at its default.
                If Not IsDBNull(Dr(CLS_ComplementosPagosInfo.Fields.OperacionGenericId)) Then Complemento.OperacionGenericId = CInt(Dr(CLS_ComplementosPagosInfo.Fields.OperacionGenericId))
                ' Loading is recursive, one query per child list. A complemento with 2 pagos, each
                ' with one impuestos row, runs 1 + 1 + 2×2 + 2×2 = 10 queries.
                Complemento.Pagos = GetComplementoByOperationId2(Complemento.Id)
            End If
            Return Complemento
        End Function

        ''' <summary>Los pagos del complemento OperationId, cada uno con sus documentos e impuestos.</summary>
        Public Function GetComplementoByOperationId2(ByVal OperationId As Integer) As List(Of CLS_Pago)
            ' Filters LibroPago by the pago's OperacionId column. Each row is read through Pago,
            ' which also loads its documents and impuestos.
            Return Lista(Of CLS_Pago)(LibroPago, FP.OperacionId, OperationId, AddressOf Pago)
        End Function
        ''' <summary>
        ''' Documents of the pago OperationId. Docto loads no children.
        ''' </summary>
        Public Function GetComplementoByOperationId3(ByVal OperationId As Integer) As List(Of CLS_DoctoRelacionado)
            Return Lista(Of CLS_DoctoRelacionado)(LibroDocto, FD.OperacionId, OperationId, AddressOf Docto)
        End Function
        ''' <summary>
        ''' Impuestos of the pago OperationId. Each row loads its retenciones and traslados.
        ''' </summary>
        Public Function GetComplementoByOperationId4(ByVal OperationId As Integer) As List(Of CLS_Impuestos)
            Return Lista(Of CLS_Impuestos)(LibroImpuestos, FI.OperacionId, OperationId, AddressOf Impuestos)
        End Function
        Public Function GetComplementoByOperationId5(ByVal OperationId As Integer) As List(Of CLS_Retencion)
            ' OperacionId is taken from the argument, not the row, and every other value is read
            ' as text through Texto.
            Return Lista(Of CLS_Retencion)(LibroRetencion, FR.OperacionId, OperationId, Function(Dr) New CLS_Retencion With {.Id = CInt(Dr(FR.ID)), .Impuesto = Texto(Dr, FR.Impuesto), .Importe = Texto(Dr, FR.Importe), .OperacionId = OperationId})
        End Function
        Public Function GetComplementoByOperationId6(ByVal OperationId As Integer) As List(Of CLS_Traslado)
            ' As with retenciones, OperacionId comes from the argument and the rest is text.
            Return Lista(Of CLS_Traslado)(LibroTraslado, FT.OperacionId, OperationId, Function(Dr) New CLS_Traslado With {.Id = CInt(Dr(FT.ID)), .Impuesto = Texto(Dr, FT.Impuesto), .TipoFactor = Texto(Dr, FT.TipoFactor), .TasaOCuota = Texto(Dr, FT.TasaOCuota), .Importe = Texto(Dr, FT.Importe), .OperacionId = OperationId})
        End Function

        ''' <summary>El pago NumDoc (uno vacío si no existe).</summary>
        Public Function GetComplementoByNumDoc(ByVal NumDoc As Integer) As CLS_Pago
            ' The lookup is by ID, so at most one row is expected. A found pago still loads all
            ' its children.
            Return If(Lista(Of CLS_Pago)(LibroPago, FP.ID, NumDoc, AddressOf Pago).FirstOrDefault, New CLS_Pago)
        End Function

        ''' <summary>Los pagos del RFC; con Generated no vacío, sólo los de ese estado de generación.</summary>
        Public Function GetComplementoByRFC(ByVal RFC As String, ByVal Generated As String) As List(Of CLS_Pago)
            ' All pagos of the RFC, children included, are loaded before the filter runs in
            ' memory. Because VB treats a Nothing string as equal to String.Empty, Nothing also
            ' means no filter. IsGenerated is compared as the exact text Texto returned.
            Return Lista(Of CLS_Pago)(LibroPago, FP.RFC, RFC, AddressOf Pago).Where(Function(p) Generated = String.Empty OrElse p.IsGenerated = Generated).ToList
        End Function

        ''' <summary>Los documentos relacionados (pagos hechos) del comprobante UUID.</summary>
        Public Function GetDocumentsByUUID(ByVal UUID As String) As List(Of CLS_DoctoRelacionado)
            ' The UUID is matched against the IdDocumento column of the documents book.
            Return Lista(Of CLS_DoctoRelacionado)(LibroDocto, FD.IdDocumento, UUID, AddressOf Docto)
        End Function

        ''' <summary>Si la base GuadataConnectionString ya tiene pagos del comprobante UUID.</summary>
        Public Function GetComplementoPagoByOperationID(ByVal UUID As String, ByVal GuadataConnectionString As String) As Boolean
            ' An empty GuadataConnectionString falls back to this object's connection, through
            ' GetComprobantesByUUID.
            Return GetComprobantesByUUID(UUID, GuadataConnectionString).Rows.Count > 0
        End Function

        ''' <summary>Los pagos del comprobante UUID en la base GuardataConnetion (la de este objeto si es vacía), con lo pagado de él en cada uno.</summary>
        Public Function GetComprobantesByUUID(ByVal UUID As String, ByVal GuardataConnetion As String) As DataTable
            ' Conexion is used both to resolve the table names and to run the query, so both books
            ' must exist in that database.
            Dim Conexion As String = If(String.IsNullOrEmpty(GuardataConnetion), ConnectionString, GuardataConnetion)
            ' The join gives one row per matching document. A pago that lists the UUID twice
            ' appears twice, each time with that document's installment number, balances and paid
            ' amount.
            Dim sql As String = String.Format("SELECT P.*, D.[{2}], D.[{3}], D.[{4}], D.[{5}], D.[{6}] FROM [{0}] P INNER JOIN [{1}] D ON D.[{7}] = P.[{8}] WHERE D.[{2}] = @UUID",
                                              Tabla(LibroPago, Conexion), Tabla(LibroDocto, Conexion), FD.IdDocumento, FD.NumParcialidad, FD.ImpSaldoAnt, FD.ImpPagado, FD.ImpSaldoInsoluto, FD.OperacionId, FP.ID)
            Return SqlHelper.ExecuteDatatable(sql, Conexion, New SqlParameter("@UUID", UUID))
        End Function

        ''' <summary>Los pagos con sus documentos relacionados cuya fecha de pago cae en el periodo (TypeDate: sólo la fecha, sin la hora, del fin); Filter, si no es vacío, es una condición SQL más.</summary>
        Public Function GetPagos(ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal TypeDate As Boolean, ByVal Filter As String) As DataTable
            ' The range is half-open, start inclusive and end exclusive.
            Dim sql As String = String.Format("SELECT P.*, D.* FROM [{0}] P INNER JOIN [{1}] D ON D.[{2}] = P.[{3}] WHERE P.[{4}] >= ? AND P.[{4}] < ?", Tabla(LibroPago), Tabla(LibroDocto), FD.OperacionId, FP.ID, FP.FechaPago)
            ' Filter is appended as raw SQL. The parentheses stop an OR inside it from combining
            ' with the date range.
            If Not String.IsNullOrEmpty(Filter) Then sql &= " AND (" & Filter & ")"
            ' With TypeDate, a FechaFin at 15:30 becomes the next midnight, so the whole last day
            ' is included. Without it, an end of 10:00:00 becomes 10:00:01, which includes
            ' 10:00:00 itself.
            Return ExecuteDatatable(sql, {"FechaInicio", "FechaFin"}, {If(TypeDate, FechaInicio.Date, FechaInicio), If(TypeDate, FechaFin.Date.AddDays(1), FechaFin.AddSeconds(1))})
        End Function

        ''' <summary>Los comprobantes de la maestra cuyos UUID da la lista UUIDs ('a','b',...), cada uno con los pagos que lo saldan.</summary>
        Public Function GetPagosDtByUUIDs(ByVal UUIDs As String, ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsPago As CLS_Pago.FieldNames, ByVal FieldsDocto As CLS_DoctoRelacionado.FieldNames) As DataTable
            Dim Parametros As New List(Of SqlParameter)
            ' Each item is trimmed of spaces and then of single quotes. "'a', 'b'" becomes @u0 = a
            ' and @u1 = b.
            For Each UUID As String In UUIDs.Split(","c)
                Parametros.Add(New SqlParameter("@u" & Parametros.Count, UUID.Trim.Trim("'"c)))
            Next
            ' The IN list holds only parameter names, so no UUID text enters the SQL.
            Dim sql As String = PagosDeMaestra("M.*, P.*, D.*", FieldsMaestra, FieldsPago, FieldsDocto, ConnectionString) & " WHERE M.[" & FieldsMaestra.uuid & "] IN (" & String.Join(",", Parametros.Select(Function(p) p.ParameterName)) & ")"
            Return SqlHelper.ExecuteDatatable(sql, ConnectionString, Parametros.ToArray)
        End Function

        ''' <summary>Como GetPagosDtByUUIDs, con los UUID de la columna uuid de la tabla TableNameUUIDs en la conexión abierta Connection.</summary>
        Public Function GetPagosDtByUUIDs2(ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsPago As CLS_Pago.FieldNames, ByVal FieldsDocto As CLS_DoctoRelacionado.FieldNames, ByVal TableNameUUIDs As String, ByRef Connection As SqlConnection) As DataTable
            Dim uuid As String = FieldsMaestra.uuid
            ' TableNameUUIDs goes into the SQL as given, without brackets. Connection serves both
            ' to resolve the book names and to run the query, and it is not reassigned.
            Return Llenar(PagosDeMaestra("M.*, P.*, D.*", FieldsMaestra, FieldsPago, FieldsDocto, Connection.ConnectionString) & String.Format(" WHERE M.[{0}] IN (SELECT [{0}] FROM {1})", uuid, TableNameUUIDs), Connection)
        End Function

        ''' <summary>Por comprobante de la maestra con pagos: su UUID, el total pagado (suma de ImpPagado), el saldo que queda (el menor ImpSaldoInsoluto) y el número de pagos.</summary>
        Public Function GetPagosDtByUUIDsCalculado(ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsPago As CLS_Pago.FieldNames, ByVal FieldsDocto As CLS_DoctoRelacionado.FieldNames, ByRef Connection As SqlConnection) As DataTable
            Dim uuid As String = FieldsMaestra.uuid
            ' The values are cast to DECIMAL(18,6) before being added, so a value that can't be
            ' converted fails the whole query. Two pagos of one invoice with ImpPagado 60 and 40
            ' and ImpSaldoInsoluto 40 and 0 give 100, 0 and 2.
            Dim sql As String = PagosDeMaestra(String.Format("M.[{0}], SUM(CAST(D.[{1}] AS DECIMAL(18,6))) AS {1}, MIN(CAST(D.[{2}] AS DECIMAL(18,6))) AS {2}, COUNT(*) AS Pagos", uuid, FieldsDocto.ImpPagado, FieldsDocto.ImpSaldoInsoluto),
                                               FieldsMaestra, FieldsPago, FieldsDocto, Connection.ConnectionString)
            ' Only the UUID is selected besides the aggregates, so it is the only grouping column.
            Return Llenar(sql & " GROUP BY M.[" & uuid & "]", Connection)
        End Function
#End Region

#Region " Auxiliares "
        Private Function PagosDeMaestra(ByVal Columnas As String, ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsPago As CLS_Pago.FieldNames, ByVal FieldsDocto As CLS_DoctoRelacionado.FieldNames, ByVal Conexion As String) As String
            ' Joins go from the maestra to documents on D.IdDocumento = M.uuid, then from
            ' documents to pagos on P.ID = D.OperacionId. A comprobante with no pagos gives no
            ' row. Callers append their WHERE or GROUP BY after this text.
            Return String.Format("SELECT {7} FROM [{0}] M INNER JOIN [{1}] D ON D.[{3}] = M.[{4}] INNER JOIN [{2}] P ON P.[{5}] = D.[{6}]",
                                 Tabla(New Facturak.Data.CLS_gMaestraDAL().BookName, Conexion), Tabla(LibroDocto, Conexion), Tabla(LibroPago, Conexion),
                                 FieldsDocto.IdDocumento, FieldsMaestra.uuid, FieldsPago.ID, FieldsDocto.OperacionId, Columnas)
        End Function

        ''' <summary>
        ''' SqlDataAdapter.Fill opens a closed connection and closes it again afterwards, but leaves
        ''' an already open connection open. The caller's connection state is therefore kept.
        ''' </summary>
        Private Shared Function Llenar(ByVal sql As String, ByVal Connection As SqlConnection) As DataTable
            Dim dt As New DataTable
            Using da As New SqlDataAdapter(sql, Connection)
                da.Fill(dt)
            End Using
            Return dt
        End Function

        ''' <summary>
        ''' A Nothing or empty Conexion resolves the book on this object's connection.
        ''' </summary>
        Private Function Tabla(ByVal Libro As String, Optional ByVal Conexion As String = "") As String
            Return eBook.DataLayer.Functions.GetHeaderTableName(Libro, If(String.IsNullOrEmpty(Conexion), ConnectionString, Conexion))
        End Function

        Private Function Lista(Of T)(ByVal Libro As String, ByVal Columna As String, ByVal Valor As Object, ByVal Leer As Func(Of DataRow, T)) As List(Of T)
            ' There is one ? parameter, named Valor. ORDER BY 1 sorts by the first column. Leer
            ' runs only after the whole table is read, so the extra child queries in Pago and
            ' Impuestos do not overlap this one.
            Return ExecuteDatatable(String.Format("SELECT * FROM [{0}] WHERE [{1}] = ? ORDER BY 1", Tabla(Libro), Columna), {"Valor"}, {Valor}).Rows.Cast(Of DataRow).Select(Function(Dr) Leer(Dr)).ToList
        End Function

        Private Function Alta(ByVal Libro As String, ByVal Valores As List(Of CLS_FieldValues), ByVal Conexion As String) As Integer
            Return eBook.DataLayer.Functions.InsertinBook(Libro, Valores, Nothing, Conexion)
        End Function

        ''' <summary>Actualiza el registro Id; devuelve Id si lo encontró, si no 0.</summary>
        Private Function Cambio(ByVal Libro As String, ByVal Valores As List(Of CLS_FieldValues), ByVal Id As Integer, ByVal Conexion As String) As Integer
            ' The affected-row count becomes Id or 0. Updating Id 42 with one row changed returns
            ' 42, and a missing record returns 0.
            Return If(eBook.DataLayer.Functions.UpdateinBook(Libro, Valores, Nothing, Id, Conexion) > 0, Id, 0)
        End Function

        ''' <summary>Pares nombre, valor como campos de libro.</summary>
        Private Shared Function Campos(ByVal ParamArray Pares() As Object) As List(Of CLS_FieldValues)
            Dim l As New List(Of CLS_FieldValues)
            ' The arguments alternate name and value. An odd count makes Pares(i + 1) go out of
            ' range at the last name.
            For i As Integer = 0 To Pares.Length - 1 Step 2
                ' Fields are built without a FieldType, unlike the FechaPago field in the pago
                ' overload.
                l.Add(New CLS_FieldValues(CStr(Pares(i)), Pares(i + 1)))
            Next
            Return l
        End Function

        ''' <summary>El texto de la columna; vacío si es nula; una fecha en el formato del CFDI.</summary>
        Private Shared Function Texto(ByVal Dr As DataRow, ByVal Columna As String) As String
            ' A NULL becomes an empty string, so optional CFDI values read back as "".
            If IsDBNull(Dr(Columna)) Then Return String.Empty
            ' A date value 14:05:09 reads back as "…T14:05:09". Any other value type uses its own
            ' ToString.
            If TypeOf Dr(Columna) Is Date Then Return CDate(Dr(Columna)).ToString("yyyy-MM-ddTHH:mm:ss")
            Return Dr(Columna).ToString
        End Function

        Private Function Valores(ByVal c As CLS_ComplementosPagosInfo) As List(Of CLS_FieldValues)
            Return Campos(CLS_ComplementosPagosInfo.Fields.Version, c.Version, CLS_ComplementosPagosInfo.Fields.OperacionId, c.OperacionId,
                          CLS_ComplementosPagosInfo.Fields.OperacionBookId, c.OperacionBookId, CLS_ComplementosPagosInfo.Fields.OperacionGenericId, c.OperacionGenericId)
        End Function

        Private Function Valores(ByVal p As CLS_Pago) As List(Of CLS_FieldValues)
            ' Every pago field except FechaPago is passed through Campos untyped.
            Dim l As List(Of CLS_FieldValues) = Campos(FP.FormaDePagoP, p.FormaDePagoP, FP.MonedaP, p.MonedaP, FP.TipoCambioP, p.TipoCambioP, FP.Monto, p.Monto,
                FP.NumOperacion, p.NumOperacion, FP.RfcEmisorCtaOrd, p.RfcEmisorCtaOrd, FP.NomBancoOrdExt, p.NomBancoOrdExt, FP.CtaOrdenante, p.CtaOrdenante,
                FP.RfcEmisorCtaBen, p.RfcEmisorCtaBen, FP.CtaBeneficiario, p.CtaBeneficiario, FP.TipoCadPago, p.TipoCadPago, FP.CertPago, p.CertPago,
                FP.CadPago, p.CadPago, FP.SelloPago, p.SelloPago, FP.OperacionId, p.OperacionId, FP.RFC, p.RFC, FP.IsGenerated, p.IsGenerated,
                FP.ComprobanteId, p.ComprobanteId, FP.ComprobanteBookId, p.ComprobanteBookId)
            ' FechaPago is added with FieldType.Fecha so it is stored as a date. GetPagos compares
            ' it as a date, and Texto reads it back in CFDI format.
            l.Add(New CLS_FieldValues(FP.FechaPago, p.FechaPago, FieldType.Fecha))
            Return l
        End Function

        Private Function Valores(ByVal d As CLS_DoctoRelacionado) As List(Of CLS_FieldValues)
            ' OperacionId here is the Id of the pago this document belongs to.
            Return Campos(FD.IdDocumento, d.IdDocumento, FD.Serie, d.Serie, FD.Folio, d.Folio, FD.MonedaDR, d.MonedaDR, FD.TipoCambioDR, d.TipoCambioDR,
                          FD.MetodoDePagoDR, d.MetodoDePagoDR, FD.NumParcialidad, d.NumParcialidad, FD.ImpSaldoAnt, d.ImpSaldoAnt, FD.ImpPagado, d.ImpPagado,
                          FD.ImpSaldoInsoluto, d.ImpSaldoInsoluto, FD.OperacionId, d.OperacionId)
        End Function

        Private Function Valores(ByVal i As CLS_Impuestos) As List(Of CLS_FieldValues)
            ' Only the totals and the link to the pago are stored. Retenciones and traslados go to
            ' their own books through Insert5 and Insert6.
            Return Campos(FI.TotalImpuestosRetenidos, i.TotalImpuestosRetenidos, FI.TotalImpuestosTrasladados, i.TotalImpuestosTrasladados, FI.OperacionId, i.OperacionId)
        End Function

        Private Function Valores(ByVal r As CLS_Retencion) As List(Of CLS_FieldValues)
            Return Campos(FR.Impuesto, r.Impuesto, FR.Importe, r.Importe, FR.OperacionId, r.OperacionId)
        End Function

        Private Function Valores(ByVal t As CLS_Traslado) As List(Of CLS_FieldValues)
            Return Campos(FT.Impuesto, t.Impuesto, FT.TipoFactor, t.TipoFactor, FT.TasaOCuota, t.TasaOCuota, FT.Importe, t.Importe, FT.OperacionId, t.OperacionId)
        End Function

        Private Function Pago(ByVal Dr As DataRow) As CLS_Pago
            ' Every field except Id is read through Texto, so NULL columns become empty strings.
            ' Id must not be NULL, or CInt fails.
            Dim p As New CLS_Pago With {.Id = CInt(Dr(FP.ID)), .FechaPago = Texto(Dr, FP.FechaPago), .FormaDePagoP = Texto(Dr, FP.FormaDePagoP), .MonedaP = Texto(Dr, FP.MonedaP),
                .TipoCambioP = Texto(Dr, FP.TipoCambioP), .Monto = Texto(Dr, FP.Monto), .NumOperacion = Texto(Dr, FP.NumOperacion), .RfcEmisorCtaOrd = Texto(Dr, FP.RfcEmisorCtaOrd),
                .NomBancoOrdExt = Texto(Dr, FP.NomBancoOrdExt), .CtaOrdenante = Texto(Dr, FP.CtaOrdenante), .RfcEmisorCtaBen = Texto(Dr, FP.RfcEmisorCtaBen),
                .CtaBeneficiario = Texto(Dr, FP.CtaBeneficiario), .TipoCadPago = Texto(Dr, FP.TipoCadPago), .CertPago = Texto(Dr, FP.CertPago), .CadPago = Texto(Dr, FP.CadPago),
                .SelloPago = Texto(Dr, FP.SelloPago), .RFC = Texto(Dr, FP.RFC), .IsGenerated = Texto(Dr, FP.IsGenerated), .ComprobanteId = Texto(Dr, FP.ComprobanteId),
                .ComprobanteBookId = Texto(Dr, FP.ComprobanteBookId)}
            ' A NULL OperacionId leaves the property at its default.
            If Not IsDBNull(Dr(FP.OperacionId)) Then p.OperacionId = CInt(Dr(FP.OperacionId))
            ' Documents and impuestos are loaded by this pago's Id, with one query each per pago.
            p.Documentos = GetComplementoByOperationId3(p.Id)
            p.Impuestos = GetComplementoByOperationId4(p.Id)
            Return p
        End Function

        Private Function Docto(ByVal Dr As DataRow) As CLS_DoctoRelacionado
            ' As in Pago, only Id must be non-NULL, and the rest become text.
            Dim d As New CLS_DoctoRelacionado With {.Id = CInt(Dr(FD.ID)), .IdDocumento = Texto(Dr, FD.IdDocumento), .Serie = Texto(Dr, FD.Serie), .Folio = Texto(Dr, FD.Folio),
                .MonedaDR = Texto(Dr, FD.MonedaDR), .TipoCambioDR = Texto(Dr, FD.TipoCambioDR), .MetodoDePagoDR = Texto(Dr, FD.MetodoDePagoDR), .NumParcialidad = Texto(Dr, FD.NumParcialidad),
                .ImpSaldoAnt = Texto(Dr, FD.ImpSaldoAnt), .ImpPagado = Texto(Dr, FD.ImpPagado), .ImpSaldoInsoluto = Texto(Dr, FD.ImpSaldoInsoluto)}
            If Not IsDBNull(Dr(FD.OperacionId)) Then d.OperacionId = CInt(Dr(FD.OperacionId))
            Return d
        End Function

        Private Function Impuestos(ByVal Dr As DataRow) As CLS_Impuestos
            ' The totals are kept as text, empty when NULL.
            Dim i As New CLS_Impuestos With {.Id = CInt(Dr(FI.ID)), .TotalImpuestosRetenidos = Texto(Dr, FI.TotalImpuestosRetenidos), .TotalImpuestosTrasladados = Texto(Dr, FI.TotalImpuestosTrasladados)}
            If Not IsDBNull(Dr(FI.OperacionId)) Then i.OperacionId = CInt(Dr(FI.OperacionId))
            ' Retenciones and traslados are loaded by this impuestos row's Id, with one query each
            ' per row.
            i.Retenciones = GetComplementoByOperationId5(i.Id)
            i.Traslados = GetComplementoByOperationId6(i.Id)
            Return i
        End Function
#End Region
    End Class
End Namespace
