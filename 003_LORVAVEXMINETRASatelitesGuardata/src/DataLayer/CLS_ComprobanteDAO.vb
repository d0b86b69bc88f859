Imports System.Data
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer

    Partial Public Class CLS_ComprobanteDAO
        Inherits CLS_BaseDataObject

#Region "Miembros de CFD"
        ''' <summary>
        ''' Fixed prefix of the book name; the two-argument Insert overload writes this literal
        ''' directly and then appends the year and two-digit month.
        ''' </summary>
        Public Const m_BookNamePrefix As String = "eFact_Cfds"

        ''' <summary>
        ''' Returns the same text as the prefix constant, without any year or month suffix.
        ''' </summary>
        Public Shared ReadOnly Property BookName As String
            Get
                Return "eFact_Cfds"
            End Get
        End Property
#End Region

#Region "Propiedades"
        ''' <summary>
        ''' Backing field for the Transaction property. In the Insert overloads below, the local
        ''' Using variable named Transaction shadows this property, so those methods do not read it.
        ''' </summary>
        Private m_Transaction As CLS_SqlCommandWithTransaction
        Public Property Transaction As CLS_SqlCommandWithTransaction
            Get
                Return m_Transaction
            End Get
            Set(value As CLS_SqlCommandWithTransaction)
                m_Transaction = value
            End Set
        End Property
#End Region

#Region "Métodos Públicos"
        ''' <summary>
        ''' Opens a new transaction on the inherited ConnectionString and passes it to the overload
        ''' that derives the book name from InvoiceDate.
        ''' </summary>
        Public Function Insert(ByVal ComprobanteInfo As CLS_ComprobanteInfo) As Integer
            'Begin Transaction
            Using Transaction As New CLS_SqlCommandWithTransaction(ConnectionString)
                Dim id = Insert(ComprobanteInfo, Transaction)

                ' Reached only when the inner Insert returns normally; if it throws, the Using
                ' block disposes the transaction without this commit.
                Transaction.CommitTransaction()

                Return id
                'End Transaction
            End Using
        End Function

        ''' <summary>
        ''' Picks a per-month book for the receipt from its InvoiceDate and inserts within the
        ''' caller's transaction. Committing is left to the caller.
        ''' </summary>
        Public Function Insert(ByVal ComprobanteInfo As CLS_ComprobanteInfo, ByVal Transaction As CLS_SqlCommandWithTransaction) As Integer
            Try
                Dim bookName As String
                Dim mesFolder As String
                Dim year As String
                With ComprobanteInfo
                    ' The "0000" format pads the year to four digits.
                    year = Format(.InvoiceDate.Year, "0000")
                    ' Pads single-digit months with a leading zero, so the suffix is always two
                    ' digits. Month 3 gives "03"; month 11 stays "11".
                    mesFolder = If(.InvoiceDate.Month < 10, String.Format("0{0}", .InvoiceDate.Month), .InvoiceDate.Month.ToString)
                    ' Produces "eFact_Cfds_" followed by the four-digit year and the two-digit
                    ' month, for example "eFact_Cfds_202103" for month 3 of that year.
                    bookName = String.Format("{0}_{1}{2}", "eFact_Cfds", year, mesFolder)
                    Return Me.Insert(ComprobanteInfo, bookName, Transaction)
                End With
            Catch ex As System.Exception
                ' Any exception is rethrown to the caller, so the wrapping overload skips its
                ' commit.
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Like the single-argument Insert, but the caller names the book instead of having it
        ''' derived from the invoice date. The transaction is created and committed here.
        ''' </summary>
        Public Function Insert(ByVal ComprobanteInfo As CLS_ComprobanteInfo, ByVal Book_Name As String) As Integer
            Try
                Using Transaction As New CLS_SqlCommandWithTransaction(ConnectionString)
                    Dim id = Insert(ComprobanteInfo, Book_Name, Transaction)

                    Transaction.CommitTransaction()

                    Return id
                    'End Transaction
                End Using
            Catch ex As System.Exception
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Obtener un registro de la tabla de cabecera de la nota de venta
        ''' </summary>
        Public Function GetNotaVenta(filtro As String) As DataTable
            ' The header table name is resolved for the invoice document type, not from the
            ' filter.
            Dim daoMaestra As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
            '1 tabla de la nota
            Dim tplantillahead As String = daoMaestra.GetHeaderTableName(ModEnums.DocumentType.invoice)


            ' filtro is placed unchanged after WHERE, so it must be a complete SQL condition. The
            ' table name is wrapped in brackets.
            Dim sql As String = "SELECT * FROM [{0}] WHERE {1}"
            ' Runs on the inherited ConnectionString outside any transaction and returns all
            ' columns of the matching rows.
            Return SqlHelper.ExecuteDatatable(String.Format(sql, tplantillahead, filtro), ConnectionString)
        End Function


        ''' <summary>
        ''' Builds a list of column/value pairs from the receipt and inserts one header row into the
        ''' named book within the given transaction. It then writes the new row id and the book id
        ''' back onto the receipt.
        ''' </summary>
        Public Function InsertaNota(ComprobanteInfo As CLS_ComprobanteInfo, Book_Name As String, Transaction As CLS_SqlCommandWithTransaction) As Integer
            Try
                Dim daoBloque = New CLS_Conf_Bloq With {.ConnectionString = ConnectionString}

                ' The book id is looked up before the insert; only the book name is passed, not
                ' the transaction.
                Dim bookID = daoBloque.GetBookId(Book_Name)

                Dim idCFD As Integer

                Dim contenidoPascal As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)

                ' Any text before the first "<cfdi:Comprobante" tag, such as an XML declaration,
                ' is removed. CFDXML must not be Nothing, or IndexOf throws.
                Dim buscado As String = "<cfdi:Comprobante"
                Dim iEncontrado = ComprobanteInfo.CFDXML.IndexOf(buscado)
                ' Index 0 (tag already first) and -1 (tag absent) both leave the XML unchanged. If
                ' the tag starts at index 38, the first 38 characters are dropped. This modifies
                ' the caller's object.
                If iEncontrado > 0 Then
                    ComprobanteInfo.CFDXML = ComprobanteInfo.CFDXML.Substring(iEncontrado, ComprobanteInfo.CFDXML.Length - iEncontrado)
                End If


                ' The third constructor argument varies by field: 0 for the text fields, 1 for the
                ' two date fields, and 3 for the numeric and flag fields. The calls without it use
                ' another constructor overload.
                With ComprobanteInfo
                    contenidoPascal.Add(New CLS_FieldValues("CertificateSerialNumber", .CertificateSerialNumber, 0))
                    ' Trim runs after the prefix cut, so trailing whitespace is not stored either.
                    contenidoPascal.Add(New CLS_FieldValues("CFD", .CFDXML.Trim, 0))
                    contenidoPascal.Add(New CLS_FieldValues("DigitalSeal", .DigitalSeal, 0))
                    contenidoPascal.Add(New CLS_FieldValues("FolioApprovalNumber", .FolioApprovalNumber, 3))
                    contenidoPascal.Add(New CLS_FieldValues("FolioNumber", .FolioNumber, 0))
                    contenidoPascal.Add(New CLS_FieldValues("FolioApprovalYear", .FolioApprovalYear, 3))

                    contenidoPascal.Add(New CLS_FieldValues("FolioSeries", .FolioSeries, 0))
                    contenidoPascal.Add(New CLS_FieldValues("OriginalString", .OriginalString, 0))
                    contenidoPascal.Add(New CLS_FieldValues("Version", .Version, 0))


                    contenidoPascal.Add(New CLS_FieldValues("Email", .Email, 0))
                    contenidoPascal.Add(New CLS_FieldValues("InvoiceDate", .InvoiceDate, 1))
                    contenidoPascal.Add(New CLS_FieldValues("CFD_Type", .OperationType, 3))

                    contenidoPascal.Add(New CLS_FieldValues("SerieId", .SerieId, 3))
                    contenidoPascal.Add(New CLS_FieldValues("OperationBookId", .OperationBookId, 3))
                    contenidoPascal.Add(New CLS_FieldValues("OperationId", .OperationId, 3))

                    contenidoPascal.Add(New CLS_FieldValues("ReceptorRfc", .ReceptorRfc))
                    contenidoPascal.Add(New CLS_FieldValues("ReceptorName", .ReceptorName))
                    contenidoPascal.Add(New CLS_FieldValues("ReceptorResponse", .ReceptorResponse))

                    contenidoPascal.Add(New CLS_FieldValues("SubTotal", .SubTotal, 3))
                    contenidoPascal.Add(New CLS_FieldValues("Descuento", .Descuento, 3))

                    contenidoPascal.Add(New CLS_FieldValues("TasaIVA", .TasaIVA, 3))
                    contenidoPascal.Add(New CLS_FieldValues("Iva", .Iva, 3))
                    contenidoPascal.Add(New CLS_FieldValues("IvaRetenido", .IvaRetenido, 3))
                    contenidoPascal.Add(New CLS_FieldValues("IsrRetenido", .IsrRetenido, 3))

                    contenidoPascal.Add(New CLS_FieldValues("Total", .Total, 3))
                    ' Boolean flags are stored as the integers 1 or 0 under code 3. The same
                    ' pattern is used for IsSent, IsPaid, IsInGuardata, IsValid and
                    ' IsCancelledInGuardata.
                    contenidoPascal.Add(New CLS_FieldValues("IsCancelled", IIf(.IsCancelled, 1, 0), 3))
                    contenidoPascal.Add(New CLS_FieldValues("IsSent", IIf(.IsSent, 1, 0), 3))

                    contenidoPascal.Add(New CLS_FieldValues("NumeroControl", .NumeroControl))
                    contenidoPascal.Add(New CLS_FieldValues("NumeroOrden", .NumeroOrden))
                    contenidoPascal.Add(New CLS_FieldValues("NumeroRemision", .NumeroRemision))
                    contenidoPascal.Add(New CLS_FieldValues("Pedimento", .Pedimento))
                    contenidoPascal.Add(New CLS_FieldValues("FechaPedimento", .FechaPedimento))
                    contenidoPascal.Add(New CLS_FieldValues("Aduana", .Aduana))

                    contenidoPascal.Add(New CLS_FieldValues("IsPaid", IIf(.IsPaid, 1, 0), 3))
                    contenidoPascal.Add(New CLS_FieldValues("UUID", .UUID))

                    ' FechaTimbrado is added only when it is later than the start of 1950. An
                    ' unset Date (Date.MinValue) therefore leaves the column out of the insert
                    ' entirely instead of writing a placeholder date.
                    If .FechaTimbrado > New Date(1950, 1, 1) Then
                        contenidoPascal.Add(New CLS_FieldValues("FechaTimbrado", .FechaTimbrado, 1))
                    End If
                    contenidoPascal.Add(New CLS_FieldValues("EmisorClave", .EmisorClave))
                    contenidoPascal.Add(New CLS_FieldValues("EmisorRFC", .EmisorRFC))
                    contenidoPascal.Add(New CLS_FieldValues("EmisorName", .EmisorName))
                    contenidoPascal.Add(New CLS_FieldValues("Moneda", .Moneda))
                    contenidoPascal.Add(New CLS_FieldValues("Paridad", .Paridad, 3))
                    contenidoPascal.Add(New CLS_FieldValues("ClaveCliente", .ClaveCliente))

                    contenidoPascal.Add(New CLS_FieldValues("Departamento", .Departamento))
                    contenidoPascal.Add(New CLS_FieldValues("IsInGuardata", IIf(.IsInGuardata, 1, 0), 3))

                    contenidoPascal.Add(New CLS_FieldValues("IsValid", IIf(.IsValid, 1, 0), 3))
                    contenidoPascal.Add(New CLS_FieldValues("IsCancelledInGuardata", IIf(.IsCancelledInGuardata, 1, 0), 3))

                    contenidoPascal.Add(New CLS_FieldValues("IDCliente", .IDCliente, 3))

                End With

                'Insertar en Tablas de Cabecera
                idCFD = Lorvavex.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(Book_Name, contenidoPascal, Nothing, Transaction)
                'Datos de la bitacora de la nota asignados al objeto
                ComprobanteInfo.Id = idCFD
                ' Id receives the value returned by InsertinBook, and ComprobanteBookId receives
                ' the id looked up before the insert, so callers can read both from the receipt
                ' after the call.
                ComprobanteInfo.ComprobanteBookId = bookID

                ' Returns the same id that was just stored on the receipt.
                Return idCFD

            Catch ex As Exception
                ' Rethrows without handling, so a caller-owned transaction is left for the caller
                ' to resolve.
                Throw ex
            End Try
        End Function

#End Region

    End Class


End Namespace
