Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace DataLayer
    ''' <summary>
    ''' Operaciones (documentos que originan un comprobante). Cada serie guarda sus operaciones en su libro
    ''' (CLS_SerieInfo.BookId); las columnas del encabezado llevan el nombre de la propiedad de CLS_OperacionInfo
    ''' (ReceptorRfc para Receptor.RFC) y la llave es la del libro.
    ''' </summary>
    Public Class CLS_OperacionDAO
        Inherits CLS_BaseDataObject

#Region "Insert / Update"
        Public Function Insert(ByVal SerieInfo As CLS_SerieInfo, ByVal OperacionInfo As CLS_OperacionInfo) As Integer
            ' Copies the serie's book onto the operation, so the row is stored in that book and
            ' the object remembers where it lives.
            OperacionInfo.BookId = SerieInfo.BookId
            Return Insert(OperacionInfo)
        End Function

        Public Function Insert(ByVal OperacionInfo As CLS_OperacionInfo) As Integer
            Try
                ' Campos supplies the sixteen header columns. The Id from InsertinBook is written
                ' back into OperacionInfo, so later Update* calls on the same object hit the new
                ' row.
                OperacionInfo.Id = InsertinBook(OperacionInfo.BookId, Campos(OperacionInfo), Nothing, ConnectionString)
                Return OperacionInfo.Id
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>Reescribe la operación OperacionInfo.Id de su libro; devuelve su Id.</summary>
        Public Function Update(ByVal OperacionInfo As CLS_OperacionInfo) As Integer
            ' Rewrites only the sixteen columns from Campos. Payment flags, PDFFile and the póliza
            ' folios keep their stored values. The count returned by Actualizar is discarded.
            Actualizar(OperacionInfo.BookId, OperacionInfo.Id, Campos(OperacionInfo))
            Return OperacionInfo.Id
        End Function

        Public Function UpdateUUID(ByVal OperacionInfo As CLS_OperacionInfo) As Integer
            ' Like the other single-column updates below, this touches only the named column and
            ' leaves everything else Update wrote alone.
            Return Actualizar(OperacionInfo.BookId, OperacionInfo.Id, New CLS_FieldValues("UUID", OperacionInfo.UUID, FieldType.Texto))
        End Function

        Public Function UpdateOperacionComprobante(ByVal OperacionInfo As CLS_OperacionInfo) As Integer
            ' Stores the comprobante's Id and book Id in one call, so the pair is written
            ' together.
            Return Actualizar(OperacionInfo.BookId, OperacionInfo.Id, New CLS_FieldValues("CfdId", OperacionInfo.CfdId, FieldType.Numerico),
                              New CLS_FieldValues("CfdBookId", OperacionInfo.CfdBookId, FieldType.Numerico))
        End Function

        Public Function UpdatePDFFile(ByVal OperacionInfo As CLS_OperacionInfo) As Integer
            Return Actualizar(OperacionInfo.BookId, OperacionInfo.Id, New CLS_FieldValues("PDFFile", OperacionInfo.PDFFile, FieldType.Texto))
        End Function

        ''' <summary>Marca la operación como generada; un UUID no vacío se guarda también.</summary>
        Public Function UpdateStatusGenerado(ByVal OperacionInfo As CLS_OperacionInfo, ByVal UUID As String) As Boolean
            Dim Valores As New List(Of CLS_FieldValues) From {New CLS_FieldValues("IsGenerated", True, FieldType.Logico)}
            ' The UUID is written only when non-empty, so passing an empty string keeps a stored
            ' UUID instead of blanking it.
            If Not String.IsNullOrEmpty(UUID) Then Valores.Add(New CLS_FieldValues("UUID", UUID, FieldType.Texto))
            ' The in-memory flag is set before the write, so it stays True even if Actualizar then
            ' throws.
            OperacionInfo.IsGenerated = True
            ' True when the update reports at least one affected row.
            Return Actualizar(OperacionInfo.BookId, OperacionInfo.Id, Valores.ToArray) > 0
        End Function

        ''' <summary>Guarda el folio de la póliza de CXC, el de la cancelación en FolioPolizaCancelacionCXC.</summary>
        Public Function UpdateFolioPolizaCXC(ByVal OperacionInfo As CLS_OperacionInfo, ByVal EsCancelacion As Boolean) As Boolean
            ' The flag picks the column, but the value is always FolioPolizaCXC. For example,
            ' EsCancelacion True with FolioPolizaCXC "P-12" stores "P-12" in
            ' FolioPolizaCancelacionCXC, so the caller must load the cancellation folio into
            ' FolioPolizaCXC first.
            Return Actualizar(OperacionInfo.BookId, OperacionInfo.Id, New CLS_FieldValues(If(EsCancelacion, "FolioPolizaCancelacionCXC", "FolioPolizaCXC"), OperacionInfo.FolioPolizaCXC, FieldType.Texto)) > 0
        End Function

        Public Function UpdateStatusPagado(ByVal OperacionInfo As CLS_OperacionInfo) As Integer
            With OperacionInfo
                ' Writes the three payment columns together from the object's current values. It
                ' does not set IsPaid or PaidOn itself.
                Return Actualizar(.BookId, .Id, New CLS_FieldValues("IsProgramado", .IsProgramado, FieldType.Logico),
                                  New CLS_FieldValues("IsPaid", .IsPaid, FieldType.Logico), New CLS_FieldValues("PaidOn", .PaidOn, FieldType.Fecha))
            End With
        End Function

        Public Function UpdateStatusPagado2(ByVal OperacionInfo As CLS_OperacionInfo) As Integer
            ' EstadoPagado is a text column written on its own, independent of IsPaid.
            Return Actualizar(OperacionInfo.BookId, OperacionInfo.Id, New CLS_FieldValues("EstadoPagado", OperacionInfo.EstadoPagado, FieldType.Texto))
        End Function

        ''' <summary>Marca como prepago la operación del comprobante (ComprobanteInfo.OperationId) en el libro de la serie.</summary>
        Public Function UpdatePrepagoTEMP(ByVal SerieInfo As CLS_SerieInfo, ByVal ComprobanteInfo As CLS_ComprobanteInfo) As Integer
            ' The book comes from the serie, while the row Id comes from the comprobante's
            ' OperationId.
            Return Actualizar(SerieInfo.BookId, ComprobanteInfo.OperationId, New CLS_FieldValues("Prepago", True, FieldType.Logico))
        End Function

        Public Function UpdatePedidoPreFactura(ByVal OperacionId As Integer, ByVal SerieName As String, ByVal Pedido As Integer) As Integer
            ' Resolves the serie's book by name on every call. LibroDeSerie throws if the name is
            ' unknown.
            Return Actualizar(LibroDeSerie(SerieName), OperacionId, New CLS_FieldValues("Pedido", Pedido, FieldType.Numerico))
        End Function

        ''' <summary>Agrega la columna Observaciones a los pagos (ComplementosPagosPago) si no la tiene; 1 si la agregó.</summary>
        Public Function AlterObservacionesPagos() As Integer
            Try
                ' Checks information_schema first, so a repeated call returns 0 without running
                ' ALTER again.
                If CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM information_schema.Columns WHERE TABLE_NAME = 'ComplementosPagosPago' AND COLUMN_NAME = 'Observaciones'", ConnectionString)) > 0 Then Return 0
                SqlHelper.ExecuteNonQuery("ALTER TABLE ComplementosPagosPago ADD Observaciones NVARCHAR(MAX) NULL", ConnectionString)
                Return 1
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function
#End Region

#Region "Consultas"
        Public Function GetOperacion(ByVal SerieInfo As CLS_SerieInfo, ByVal OperacionInfo As CLS_OperacionInfo) As CLS_OperacionInfo
            ' Passing Nothing as the filter makes Buscar match the book's key column against
            ' OperacionInfo.Id.
            Return Buscar(SerieInfo.BookId, Nothing, OperacionInfo.Id)
        End Function

        ''' <summary>La operación del libro de OperacionInfo con su tipo de comprobante y número de control.</summary>
        Public Function GetOperacion(ByVal TipoComprobante As Integer, ByVal OperacionInfo As CLS_OperacionInfo) As CLS_OperacionInfo
            ' Uses OperacionInfo.BookId rather than a serie. If several rows match, Buscar returns
            ' the one with the lowest key.
            Return Buscar(OperacionInfo.BookId, "TipoComprobante = @TipoComprobante AND NumeroControl = @NumeroControl",
                          New SqlParameter("@TipoComprobante", TipoComprobante), New SqlParameter("@NumeroControl", OperacionInfo.NumeroControl))
        End Function

        Public Function GetOperacionByNumeroControl(ByVal SerieInfo As CLS_SerieInfo, ByVal OperacionInfo As CLS_OperacionInfo) As CLS_OperacionInfo
            Return Buscar(SerieInfo.BookId, "NumeroControl = @NumeroControl", New SqlParameter("@NumeroControl", OperacionInfo.NumeroControl))
        End Function

        ''' <summary>La operación de un comprobante (su OperationBookId y OperationId); sin libro, el de la serie.</summary>
        Public Function GetOperacionByComprobante(ByVal SerieInfo As CLS_SerieInfo, ByVal OperationBookId As Integer, ByVal OperationId As Integer) As CLS_OperacionInfo
            ' A book Id of zero or less falls back to the serie's book. With serie book 7, (0, 42)
            ' reads row 42 of book 7, while (12, 42) reads row 42 of book 12.
            Return Buscar(If(OperationBookId > 0, OperationBookId, SerieInfo.BookId), Nothing, OperationId)
        End Function

        ''' <summary>La operación del complemento de pago Num_Doc (ComplementosPagos.OperacionId/OperacionBookId).</summary>
        Public Function GetOperacionByComprobantePago(ByVal Num_Doc As String, Optional ByVal ConnString As String = "") As CLS_OperacionInfo
            ' A non-empty ConnString replaces this object's ConnectionString for good, so later
            ' calls on the same instance use it too.
            If Not String.IsNullOrEmpty(ConnString) Then ConnectionString = ConnString
            Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT OperacionId, OperacionBookId FROM ComplementosPagos WHERE NUM_DOC = @Num_Doc", ConnectionString, New SqlParameter("@Num_Doc", Num_Doc))
            ' Returns Nothing, not an error, when there is no pago row or the pago has no book
            ' recorded. Only the first row is used if Num_Doc repeats.
            If dt.Rows.Count = 0 OrElse IsDBNull(dt.Rows(0)("OperacionBookId")) Then Return Nothing
            Return Buscar(CInt(dt.Rows(0)("OperacionBookId")), Nothing, CInt(dt.Rows(0)("OperacionId")))
        End Function

        ''' <summary>El Id más alto del libro de la serie; 0 sin operaciones.</summary>
        Public Function GetLastOperacion(ByVal serie As String) As Integer
            Dim oBook = Libro(LibroDeSerie(serie))
            ' Table and key come from the catalog and are bracketed because they are formatted
            ' into the SQL text.
            Dim Ultimo As Object = SqlHelper.ExecuteScalar(String.Format("SELECT MAX([{0}]) FROM [{1}]", Llave(oBook), oBook.HeaderTable), ConnectionString)
            ' MAX over an empty table yields NULL, which arrives as DBNull, so the result is 0.
            Return If(IsDBNull(Ultimo) OrElse Ultimo Is Nothing, 0, CInt(Ultimo))
        End Function

        Public Function GetOperacionPolizaCXCByUUID(ByVal SerieInfo As CLS_SerieInfo, ByVal UUID As String) As CLS_OperacionInfo
            ' Returns the first match in key order if the UUID repeats.
            Return Buscar(SerieInfo.BookId, "UUID = @UUID", New SqlParameter("@UUID", UUID))
        End Function

        Public Function GetOperacionPolizaCXCByFolioNumber(ByVal SerieInfo As CLS_SerieInfo, ByVal FolioNumber As String) As CLS_OperacionInfo
            Return Buscar(SerieInfo.BookId, "FolioNumber = @FolioNumber", New SqlParameter("@FolioNumber", FolioNumber))
        End Function

        ''' <summary>El UUID de la operación con ese folio; vacío si no hay.</summary>
        Public Function getOperacionByFolioNumber(ByVal SerieInfo As CLS_SerieInfo, ByVal FolioNumber As String) As String
            Dim Operacion As CLS_OperacionInfo = GetOperacionPolizaCXCByFolioNumber(SerieInfo, FolioNumber)
            ' An empty string covers two cases: no operation found, and an operation whose UUID
            ' column is NULL, which Buscar reads as "".
            Return If(Operacion Is Nothing, String.Empty, Operacion.UUID)
        End Function
#End Region

#Region "Auxiliares"
        Private Function Campos(ByVal OperacionInfo As CLS_OperacionInfo) As List(Of CLS_FieldValues)
            With OperacionInfo
                ' ReceptorRfc is filled from Receptor.RFC, so Receptor must not be Nothing. The
                ' order of the list is the order the values are handed to the book layer.
                Return New List(Of CLS_FieldValues) From {
                    New CLS_FieldValues("TipoComprobante", .TipoComprobante, FieldType.Numerico),
                    New CLS_FieldValues("NumeroControl", .NumeroControl, FieldType.Texto),
                    New CLS_FieldValues("CfdId", .CfdId, FieldType.Numerico),
                    New CLS_FieldValues("CfdBookId", .CfdBookId, FieldType.Numerico),
                    New CLS_FieldValues("UUID", .UUID, FieldType.Texto),
                    New CLS_FieldValues("FolioSerie", .FolioSerie, FieldType.Texto),
                    New CLS_FieldValues("FolioNumber", .FolioNumber, FieldType.Texto),
                    New CLS_FieldValues("FechaFactura", .FechaFactura, FieldType.Fecha),
                    New CLS_FieldValues("FormaPago", .FormaPago, FieldType.Texto),
                    New CLS_FieldValues("MetodoPago", .MetodoPago, FieldType.Texto),
                    New CLS_FieldValues("Moneda", .Moneda, FieldType.Texto),
                    New CLS_FieldValues("Paridad", .Paridad, FieldType.Numerico),
                    New CLS_FieldValues("TotalImporte", .TotalImporte, FieldType.Numerico),
                    New CLS_FieldValues("ReceptorRfc", .Receptor.RFC, FieldType.Texto),
                    New CLS_FieldValues("IsGenerated", .IsGenerated, FieldType.Logico),
                    New CLS_FieldValues("IsCancelled", .IsCancelled, FieldType.Logico)}
            End With
        End Function

        Private Function Actualizar(ByVal BookId As Integer, ByVal Id As Integer, ByVal ParamArray Valores() As CLS_FieldValues) As Integer
            ' The ParamArray overload lets callers list field values inline. Both overloads end in
            ' the same UpdateinBook call.
            Return Actualizar(BookId, Id, Valores.ToList)
        End Function

        Private Function Actualizar(ByVal BookId As Integer, ByVal Id As Integer, ByVal Valores As List(Of CLS_FieldValues)) As Integer
            Try
                ' UpdateinBook's result is returned as is. UpdateStatusGenerado and
                ' UpdateFolioPolizaCXC treat a value above 0 as success.
                Return UpdateinBook(BookId, Valores, Nothing, Id, ConnectionString)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        Private Function Libro(ByVal BookId As Integer) As CoreFoundation.eBook.EntityObjects.CLS_BookInfo
            Dim oBook = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetBook(BookId)
            ' An empty HeaderTable is how an unknown book shows up. The method throws with the
            ' book Id rather than building SQL with an empty table name.
            If oBook.HeaderTable = "" Then Throw New Exception(String.Format("El libro {0} de operaciones no está en el catálogo", BookId))
            Return oBook
        End Function

        Private Shared Function Llave(ByVal oBook As CoreFoundation.eBook.EntityObjects.CLS_BookInfo) As String
            ' Books with no declared primary key use "Id" as the key column.
            Return If(oBook.PrimaryKey = "", "Id", oBook.PrimaryKey)
        End Function

        Private Function LibroDeSerie(ByVal SerieName As String) As Integer
            Dim SerieInfo As CLS_SerieInfo = New CLS_SerieDAO() With {.ConnectionString = ConnectionString}.GetSerieBySerie(SerieName)
            ' Throws rather than returning 0, so no query is ever aimed at a nonexistent book.
            If SerieInfo Is Nothing Then Throw New Exception(String.Format("No existe la serie {0}", SerieName))
            Return SerieInfo.BookId
        End Function

        ''' <summary>La primera operación del libro que cumple Filtro (sin filtro, la de llave Id); Nothing si no hay.</summary>
        Private Function Buscar(ByVal BookId As Integer, ByVal Filtro As String, ByVal Id As Integer) As CLS_OperacionInfo
            ' Wraps the Id as the @Id parameter that the default key filter in the other overload
            ' expects.
            Return Buscar(BookId, Filtro, New SqlParameter("@Id", Id))
        End Function

        Private Function Buscar(ByVal BookId As Integer, ByVal Filtro As String, ByVal ParamArray Parametros() As SqlParameter) As CLS_OperacionInfo
            Try
                Dim oBook = Libro(BookId)
                ' The default filter uses the book's key column. For example, key "Folio" gives
                ' "[Folio] = @Id".
                If Filtro Is Nothing Then Filtro = String.Format("[{0}] = @Id", Llave(oBook))
                ' Filtro is pasted into the SQL text. Every caller here passes a fixed condition
                ' and sends the values as parameters. TOP 1 with ORDER BY key returns the
                ' lowest-keyed match.
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT TOP 1 * FROM [{0}] WHERE {1} ORDER BY [{2}]", oBook.HeaderTable, Filtro, Llave(oBook)), ConnectionString, Parametros)
                If dt.Rows.Count = 0 Then Return Nothing
                Dim Row As DataRow = dt.Rows(0)
                ' Dato returns Nothing for a missing column or a NULL value, so books lacking some
                ' columns still load. The If defaults below then apply.
                Dim Dato = Function(Columna As String) If(dt.Columns.Contains(Columna) AndAlso Not IsDBNull(Row(Columna)), Row(Columna), Nothing)
                ' The key column is read directly, without Dato, so it must exist and be non-null.
                ' Missing values default to 0, "", Date.MinValue or False, except Paridad, which
                ' defaults to 1.
                Dim Operacion As New CLS_OperacionInfo With {.Id = CInt(Row(Llave(oBook))), .BookId = BookId,
                    .TipoComprobante = CInt(If(Dato("TipoComprobante"), 0)), .NumeroControl = CStr(If(Dato("NumeroControl"), "")),
                    .CfdId = CInt(If(Dato("CfdId"), 0)), .CfdBookId = CInt(If(Dato("CfdBookId"), 0)),
                    .UUID = CStr(If(Dato("UUID"), "")), .FolioSerie = CStr(If(Dato("FolioSerie"), "")), .FolioNumber = CStr(If(Dato("FolioNumber"), "")),
                    .FechaFactura = CDate(If(Dato("FechaFactura"), Date.MinValue)), .FormaPago = CStr(If(Dato("FormaPago"), "")),
                    .MetodoPago = CStr(If(Dato("MetodoPago"), "")), .Moneda = CStr(If(Dato("Moneda"), "")),
                    .Paridad = CDec(If(Dato("Paridad"), 1D)), .TotalImporte = CDec(If(Dato("TotalImporte"), 0D)),
                    .IsGenerated = CBool(If(Dato("IsGenerated"), False)), .IsCancelled = CBool(If(Dato("IsCancelled"), False)),
                    .IsProgramado = CBool(If(Dato("IsProgramado"), False)), .IsPaid = CBool(If(Dato("IsPaid"), False)),
                    .PaidOn = CDate(If(Dato("PaidOn"), Date.MinValue)), .EstadoPagado = CStr(If(Dato("EstadoPagado"), "")),
                    .PDFFile = CStr(If(Dato("PDFFile"), "")), .FolioPolizaCXC = CStr(If(Dato("FolioPolizaCXC"), ""))}
                ' RFC is set after construction on the Receptor object the entity provides, which
                ' must not be Nothing.
                Operacion.Receptor.RFC = CStr(If(Dato("ReceptorRfc"), ""))
                Return Operacion
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function
#End Region

    End Class
End Namespace
