' Writes invoice records back into a named book through Functions.UpdateinBook. Each method builds
' a list of CLS_FieldValues entries, each holding a column name, the value as text and a field
' type. The full Update copies almost every property of a CLS_ComprobanteInfo, drops any text
' before the XML declaration, and stores the book id on the info object. The other methods change
' one to three columns. UpdateEmail and UpdateStatusEnvio find the book through the
' ComprobanteBookId already stored on the info object, so that id must be set first, for example
' by the full Update. Every method passes exceptions on to the caller.
#Region "Imports"
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBoox.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BussinessLogic
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.CFD.Core.eFacturas.v3._3._0._23
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BussinessLogic
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
#End Region

Namespace DataLayer

#Region "ComprobanteDAO"

    Partial Public Class CLS_ComprobanteDAO
        Inherits CLS_BaseDataObject

        ''' <summary>
        ''' Rewrites one comprobante row identified by ComprobanteInfo.Id in the book named
        ''' Book_Name. It returns that Id when UpdateinBook reports at least one affected row, and 0
        ''' otherwise.
        ''' </summary>
        Public Function Update(ByVal ComprobanteInfo As CLS_ComprobanteInfo,
             ByVal Book_Name As String) As Integer

            Dim FieldsValues As List(Of CLS_FieldValues)
            Dim index As Integer
            Dim result As Integer
            Dim ComprobanteBookId As Integer

            Try

                ' The numeric book id is looked up by name with this DAO's connection string
                ' before the field list is built, so a failed lookup throws before anything is
                ' written.
                ComprobanteBookId = New CLS_Conf_Bloq With {.ConnectionString = Me.ConnectionString}.GetBookId(Book_Name)
                FieldsValues = New List(Of CLS_FieldValues)()

                ' IndexOf returns -1 when the declaration is absent and 0 when it already starts
                ' the text. Only a positive index trims: with three stray characters in front,
                ' index is 3 and Substring(3, Length - 3) keeps everything from the declaration
                ' on. The trimmed XML replaces CFDXML on the caller's object, not just in the
                ' saved row.
                index = ComprobanteInfo.CFDXML.IndexOf(Lit.XMLDeclaration)
                If index > 0 Then ComprobanteInfo.CFDXML = ComprobanteInfo.CFDXML.Substring(index, ComprobanteInfo.CFDXML.Length - index)

                With ComprobanteInfo
                    ' Numbers and dates are turned into text with CStr, which formats by the
                    ' current culture. The FieldType value that goes with each entry tells
                    ' UpdateinBook how to treat that text.
                    FieldsValues.Add(New CLS_FieldValues("NumeroCertificado", .CertificateSerialNumber, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("XMLFile", .CFDXML, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("DigitalSeal", .DigitalSeal, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("NoAprobacion", CStr(.FolioApprovalNumber), ModEnums.FieldType.Int))
                    FieldsValues.Add(New CLS_FieldValues("Folio", .FolioNumber, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("AnoAprobacion", CStr(.FolioApprovalYear), ModEnums.FieldType.Int))
                    FieldsValues.Add(New CLS_FieldValues("Serie", .FolioSeries, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("CadenaOriginal", .OriginalString, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("Version", .Version, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("Email", .Email, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("FechaEmision", CStr(.InvoiceDate), ModEnums.FieldType.Date))
                    FieldsValues.Add(New CLS_FieldValues("TipoOperacion", CStr(.OperationType), ModEnums.FieldType.Int))
                    FieldsValues.Add(New CLS_FieldValues("SerieId", CStr(.SerieId), ModEnums.FieldType.Int))
                    FieldsValues.Add(New CLS_FieldValues("OrderId", CStr(.OperationBookId), ModEnums.FieldType.Int))
                    FieldsValues.Add(New CLS_FieldValues("InvoiceId", CStr(.OperationId), ModEnums.FieldType.Int))
                    FieldsValues.Add(New CLS_FieldValues("ReceptorRFC", .ReceptorRfc, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("ReceptorNombre", .ReceptorName, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("ReceptorResponsable", .ReceptorResponse, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("SubTotal", CStr(.SubTotal), ModEnums.FieldType.Int))
                    FieldsValues.Add(New CLS_FieldValues("Descuento", CStr(.Descuento), ModEnums.FieldType.Int))
                    FieldsValues.Add(New CLS_FieldValues("TasaIva", CStr(.TasaIVA), ModEnums.FieldType.Int))
                    FieldsValues.Add(New CLS_FieldValues("Iva", CStr(.Iva), ModEnums.FieldType.Int))
                    FieldsValues.Add(New CLS_FieldValues("IvaRetenido", CStr(.IvaRetenido), ModEnums.FieldType.Int))
                    FieldsValues.Add(New CLS_FieldValues("IsrRetenido", CStr(.IsrRetenido), ModEnums.FieldType.Int))
                    FieldsValues.Add(New CLS_FieldValues("Total", CStr(.Total), ModEnums.FieldType.Int))
                    FieldsValues.Add(New CLS_FieldValues("NumeroPedimento", .Pedimento, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("AduanaFechaPedimento", .FechaPedimento, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("Aduana", .Aduana, ModEnums.FieldType.None))
                    ' Booleans are stored as 1 or 0: IIf picks an Integer boxed as Object, and
                    ' CStr turns it into "1" or "0". The same pattern is used for the paid,
                    ' scheduled, Guardata, valid, cancelled and relation flags below.
                    FieldsValues.Add(New CLS_FieldValues("FacturaEnviada", CStr(IIf(.IsSent, 1, 0)), ModEnums.FieldType.Int))
                    FieldsValues.Add(New CLS_FieldValues("NumeroControl", .NumeroControl, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("NumeroOrden", .NumeroOrden, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("NumeroRemision", .NumeroRemision, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("FacturaPagada", CStr(IIf(.IsPaid, 1, 0)), ModEnums.FieldType.Int))
                    FieldsValues.Add(New CLS_FieldValues("Programado", CStr(IIf(.IsProgramado, 1, 0)), ModEnums.FieldType.Int))
                    FieldsValues.Add(New CLS_FieldValues("UUID", .UUID, ModEnums.FieldType.None))

                    ' FechaTimbrado is added only when it is later than 1 January 1950. An unset
                    ' Date, whose default is year 1, is therefore left out of the list instead of
                    ' being written.
                    If .FechaTimbrado > #1/1/1950# Then FieldsValues.Add(New CLS_FieldValues("FechaTimbrado", CStr(.FechaTimbrado), ModEnums.FieldType.Date))
                    FieldsValues.Add(New CLS_FieldValues("EmisorClave", .EmisorClave, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("EmisorRFC", .EmisorRFC, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("EmisorNombre", .EmisorName, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("Moneda", .Moneda, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("Paridad", CStr(.Paridad), ModEnums.FieldType.Int))
                    FieldsValues.Add(New CLS_FieldValues("ClienteClave", .ClaveCliente, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("Departamento", .Departamento, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("IsInGuardata", CStr(IIf(.IsInGuardata, 1, 0)), ModEnums.FieldType.Int))
                    FieldsValues.Add(New CLS_FieldValues("Valid", CStr(IIf(.IsValid, 1, 0)), ModEnums.FieldType.Int))
                    FieldsValues.Add(New CLS_FieldValues("Cancelada", CStr(IIf(.IsCancelledInGuardata, 1, 0)), ModEnums.FieldType.Int))
                    FieldsValues.Add(New CLS_FieldValues("PSECFDI", .PSECFDI, ModEnums.FieldType.Int))
                    FieldsValues.Add(New CLS_FieldValues("PDFFile", .PDFFile, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("Relacion", CStr(IIf(.EstatusRelacion, 1, 0)), ModEnums.FieldType.Int))
                    FieldsValues.Add(New CLS_FieldValues("Sucursal", .Sucursal, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("TotalEnLetras", .TotalEnLetras, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("CertificadoSAT", .CertificadoSAT, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("TimbreDigital", .TimbreDigital, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("LugarExpedicion", .LugarExpedicion, ModEnums.FieldType.None))
                    ' EstadoPagado and EstatusCancelacion are written through CStr as Int fields,
                    ' unlike the 1/0 flags above, so any integer value they hold is passed through
                    ' unchanged.
                    FieldsValues.Add(New CLS_FieldValues("ComprobantePagado", CStr(.EstadoPagado), ModEnums.FieldType.Int))
                    FieldsValues.Add(New CLS_FieldValues("ComprobanteCancelado", CStr(.EstatusCancelacion), ModEnums.FieldType.Int))
                    FieldsValues.Add(New CLS_FieldValues("PSECFDI_CAN", CStr(.PSECFDICAN), ModEnums.FieldType.Int))
                    FieldsValues.Add(New CLS_FieldValues("FolioCancelacion", .FolioCancelacion, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("IDCliente", CStr(.IDCliente), ModEnums.FieldType.Int))
                    FieldsValues.Add(New CLS_FieldValues("AgrupacionId", CStr(.AgrupacionId), ModEnums.FieldType.Int))
                End With

                ' Updates by book name, passing Nothing as the third argument and the row Id
                ' widened to Long. The return value is the count of affected rows, which is used
                ' next.
                Dim affected As Integer = Functions.UpdateinBook(Book_Name, FieldsValues, Nothing, CLng(ComprobanteInfo.Id), Me.ConnectionString)
                ' The book id is stored on the info object even when no row was affected.
                ' UpdateEmail and UpdateStatusEnvio later use it to address the same book.
                ComprobanteInfo.ComprobanteBookId = ComprobanteBookId
                ' IIf returns an Object that is converted to Integer: affected 1 with Id 42 gives
                ' 42, and affected 0 gives 0.
                result = IIf(affected > 0, ComprobanteInfo.Id, 0)

                Return result
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Overload that sets only the XmlValido column of row Id to Valor. It returns 1 whenever
        ''' UpdateinBook finishes without throwing, even if no row matched.
        ''' </summary>
        Public Function Update(ByVal Valor As String, ByVal Id As Long, ByVal Book_Name As String) As Integer
            Try

                Dim FieldValues As New List(Of CLS_FieldValues)

                FieldValues.Add(New CLS_FieldValues("XmlValido", Valor, ModEnums.FieldType.None))
                Functions.UpdateinBook(Book_Name, FieldValues, Nothing, Id, Me.ConnectionString)

                Return 1

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Same pattern as the XmlValido overload, but it writes Valor to the Listas column. It
        ''' also returns 1 unless an exception is raised.
        ''' </summary>
        Public Function UpdateLista(ByVal Valor As String, ByVal Id As Long, ByVal Book_Name As String) As Integer
            Try

                Dim FieldValues As New List(Of CLS_FieldValues)

                FieldValues.Add(New CLS_FieldValues("Listas", Valor, ModEnums.FieldType.None))
                Functions.UpdateinBook(Book_Name, FieldValues, Nothing, Id, Me.ConnectionString)

                Return 1

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Changes only the Email column. It uses the UpdateinBook overload that takes the numeric
        ''' ComprobanteBookId instead of a book name, and returns that call's result directly.
        ''' </summary>
        Public Function UpdateEmail(ComprobanteInfo As CLS_ComprobanteInfo) As Integer
            Try
                Dim FieldsValues As New List(Of CLS_FieldValues)
                With ComprobanteInfo
                    FieldsValues.Add(New CLS_FieldValues("Email", .Email, ModEnums.FieldType.None))
                End With
                Return Functions.UpdateinBook(ComprobanteInfo.ComprobanteBookId, FieldsValues, Nothing, CLng(ComprobanteInfo.Id), Me.ConnectionString)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Writes the sending status as a 1/0 flag together with Email and PDFFile, so a send can
        ''' store the address and document in the same call. It returns UpdateinBook's result for
        ''' the book in ComprobanteBookId.
        ''' </summary>
        Public Function UpdateStatusEnvio(ComprobanteInfo As CLS_ComprobanteInfo) As Integer
            Try
                Dim FieldsValues As New List(Of CLS_FieldValues)
                With ComprobanteInfo
                    FieldsValues.Add(New CLS_FieldValues("FacturaEnviada", CStr(IIf(.IsSent, 1, 0)), ModEnums.FieldType.Int))
                    FieldsValues.Add(New CLS_FieldValues("Email", .Email, ModEnums.FieldType.None))
                    FieldsValues.Add(New CLS_FieldValues("PDFFile", .PDFFile, ModEnums.FieldType.None))
                End With
                Return Functions.UpdateinBook(ComprobanteInfo.ComprobanteBookId, FieldsValues, Nothing, CLng(ComprobanteInfo.Id), Me.ConnectionString)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

    End Class

#End Region

End Namespace
