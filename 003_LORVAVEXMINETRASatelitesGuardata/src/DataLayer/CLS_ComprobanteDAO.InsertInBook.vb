' Adds the insert path for comprobante records to the partial CLS_ComprobanteDAO. Insert turns a
' CLS_ComprobanteInfo into a list of named field values and passes it to the eBOOK InsertinBook
' function for the named book, inside the caller's transaction. Before building the list it
' removes any text ahead of the XML declaration in CFDXML and turns Boolean flags into 1 or 0. The
' book's numeric id is looked up by name through CLS_Conf_Bloq. After the insert, the new record
' id and the book id are written back into the same info object.
Imports LORVAVEX.MINETRA.CoreFoundation.common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace DataLayer
    Partial Public Class CLS_ComprobanteDAO
        Inherits CLS_BaseDataObject

        ''' <summary>
        ''' Returns the id that InsertinBook gives the new record. It also changes the
        ''' ComprobanteInfo passed in: CFDXML may be cut, and Id and ComprobanteBookId are set.
        ''' CFDXML must not be Nothing, because IndexOf is called on it.
        ''' </summary>
        Public Function Insert(ComprobanteInfo As CLS_ComprobanteInfo, Book_Name As String, Transaction As CLS_SqlCommandWithTransaction) As Integer

            Try

                ' The book id comes from CLS_Conf_Bloq using this DAO's ConnectionString.
                ' Transaction is not passed to it, so the lookup runs apart from the insert. The
                ' id is only used afterwards to fill ComprobanteBookId. The insert itself goes by
                ' Book_Name.
                Dim objConfBoloq As New CLS_Conf_Bloq
                objConfBoloq.ConnectionString = ConnectionString
                Dim BookId As Integer = objConfBoloq.GetBookId(Book_Name)

                Dim FieldValues As New List(Of CLS_FieldValues)
                ' Finds the XML declaration so that any leading text can be dropped. An index of 0
                ' means nothing comes before it. An index of -1 means there is no declaration. In
                ' both cases the string stays as it is.
                Dim xmlHeadIndex As Integer = ComprobanteInfo.CFDXML.IndexOf("<?xml")
                If xmlHeadIndex > 0 Then
                    ' Example: "ab<?xml ..." gives index 2, and Substring(2, Length - 2) keeps
                    ' everything from "<?xml" to the end. The shortened string is stored back on
                    ' ComprobanteInfo, so the caller sees it too.
                    ComprobanteInfo.CFDXML = ComprobanteInfo.CFDXML.Substring(xmlHeadIndex, ComprobanteInfo.CFDXML.Length - xmlHeadIndex)
                End If
                With ComprobanteInfo
                    FieldValues.Add(New CLS_FieldValues("CertificateSerialNumber", .CertificateSerialNumber, ModEnums.FieldType.free_text))
                    ' The trimmed XML is what gets stored. The object's own CFDXML keeps any
                    ' trailing whitespace, because only the Substring result is assigned back.
                    FieldValues.Add(New CLS_FieldValues("CFDXML", .CFDXML.Trim, ModEnums.FieldType.free_text))
                    FieldValues.Add(New CLS_FieldValues("DigitalSeal", .DigitalSeal, ModEnums.FieldType.free_text))
                    FieldValues.Add(New CLS_FieldValues("FolioApprovalNumber", .FolioApprovalNumber, ModEnums.FieldType.LookUp))
                    FieldValues.Add(New CLS_FieldValues("FolioNumber", .FolioNumber, ModEnums.FieldType.free_text))
                    FieldValues.Add(New CLS_FieldValues("FolioApprovalYear", .FolioApprovalYear, ModEnums.FieldType.LookUp))
                    FieldValues.Add(New CLS_FieldValues("FolioSeries", .FolioSeries, ModEnums.FieldType.free_text))
                    FieldValues.Add(New CLS_FieldValues("OriginalString", .OriginalString, ModEnums.FieldType.free_text))
                    FieldValues.Add(New CLS_FieldValues("Version", .Version, ModEnums.FieldType.free_text))
                    FieldValues.Add(New CLS_FieldValues("Email", .Email, ModEnums.FieldType.free_text))
                    FieldValues.Add(New CLS_FieldValues("InvoiceDate", .InvoiceDate, ModEnums.FieldType.Date))
                    FieldValues.Add(New CLS_FieldValues("OperationType", .OperationType, ModEnums.FieldType.LookUp))
                    FieldValues.Add(New CLS_FieldValues("SerieId", .SerieId, ModEnums.FieldType.LookUp))
                    FieldValues.Add(New CLS_FieldValues("OperationBookId", .OperationBookId, ModEnums.FieldType.LookUp))
                    FieldValues.Add(New CLS_FieldValues("OperationId", .OperationId, ModEnums.FieldType.LookUp))
                    FieldValues.Add(New CLS_FieldValues("ReceptorRfc", .ReceptorRfc, ModEnums.FieldType.free_text))
                    FieldValues.Add(New CLS_FieldValues("ReceptorName", .ReceptorName, ModEnums.FieldType.free_text))
                    FieldValues.Add(New CLS_FieldValues("ReceptorResponse", .ReceptorResponse, ModEnums.FieldType.free_text))
                    FieldValues.Add(New CLS_FieldValues("SubTotal", .SubTotal, ModEnums.FieldType.LookUp))
                    FieldValues.Add(New CLS_FieldValues("Descuento", .Descuento, ModEnums.FieldType.LookUp))
                    FieldValues.Add(New CLS_FieldValues("TasaIVA", .TasaIVA, ModEnums.FieldType.LookUp))

                    FieldValues.Add(New CLS_FieldValues("Iva", .Iva, ModEnums.FieldType.LookUp))
                    FieldValues.Add(New CLS_FieldValues("IvaRetenido", .IvaRetenido, ModEnums.FieldType.LookUp))
                    FieldValues.Add(New CLS_FieldValues("IsrRetenido", .IsrRetenido, ModEnums.FieldType.LookUp))
                    FieldValues.Add(New CLS_FieldValues("Total", .Total, ModEnums.FieldType.LookUp))
                    ' Boolean flags are stored as 1 or 0 with the LookUp field type. IsSent,
                    ' IsPaid, IsProgramado, IsInGuardata, IsValid, IsCancelledInGuardata and
                    ' EstatusRelacion below follow the same pattern.
                    FieldValues.Add(New CLS_FieldValues("IsCancelled", IIf(.IsCancelled, 1, 0), ModEnums.FieldType.LookUp))
                    FieldValues.Add(New CLS_FieldValues("IsSent", IIf(.IsSent, 1, 0), ModEnums.FieldType.LookUp))
                    FieldValues.Add(New CLS_FieldValues("NumeroControl", .NumeroControl, ModEnums.FieldType.free_text))
                    FieldValues.Add(New CLS_FieldValues("NumeroOrden", .NumeroOrden, ModEnums.FieldType.free_text))
                    FieldValues.Add(New CLS_FieldValues("NumeroRemision", .NumeroRemision, ModEnums.FieldType.free_text))
                    FieldValues.Add(New CLS_FieldValues("Pedimento", .Pedimento, ModEnums.FieldType.free_text))
                    FieldValues.Add(New CLS_FieldValues("FechaPedimento", .FechaPedimento, ModEnums.FieldType.free_text))
                    FieldValues.Add(New CLS_FieldValues("Aduana", .Aduana, ModEnums.FieldType.free_text))
                    FieldValues.Add(New CLS_FieldValues("IsPaid", IIf(.IsPaid, 1, 0), ModEnums.FieldType.LookUp))
                    FieldValues.Add(New CLS_FieldValues("IsProgramado", IIf(.IsProgramado, 1, 0), ModEnums.FieldType.LookUp))
                    FieldValues.Add(New CLS_FieldValues("UUID", .UUID, ModEnums.FieldType.free_text))

                    ' FechaTimbrado is added only when it is later than 1950-01-01. An unset Date
                    ' (0001-01-01) fails this test, so the field is left out of the insert
                    ' entirely instead of being written.
                    If .FechaTimbrado > New Date(1950, 1, 1) Then
                        FieldValues.Add(New CLS_FieldValues("FechaTimbrado", .FechaTimbrado, ModEnums.FieldType.Date))
                    End If

                    FieldValues.Add(New CLS_FieldValues("EmisorClave", .EmisorClave, ModEnums.FieldType.free_text))
                    FieldValues.Add(New CLS_FieldValues("EmisorRFC", .EmisorRFC, ModEnums.FieldType.free_text))
                    FieldValues.Add(New CLS_FieldValues("EmisorName", .EmisorName, ModEnums.FieldType.free_text))
                    FieldValues.Add(New CLS_FieldValues("Moneda", .Moneda, ModEnums.FieldType.free_text))
                    FieldValues.Add(New CLS_FieldValues("Paridad", .Paridad, ModEnums.FieldType.LookUp))
                    FieldValues.Add(New CLS_FieldValues("ClaveCliente", .ClaveCliente, ModEnums.FieldType.free_text))

                    FieldValues.Add(New CLS_FieldValues("Departamento", .Departamento, ModEnums.FieldType.free_text))
                    FieldValues.Add(New CLS_FieldValues("IsInGuardata", IIf(.IsInGuardata, 1, 0), ModEnums.FieldType.LookUp))

                    FieldValues.Add(New CLS_FieldValues("IsValid", IIf(.IsValid, 1, 0), ModEnums.FieldType.LookUp))
                    FieldValues.Add(New CLS_FieldValues("IsCancelledInGuardata", IIf(.IsCancelledInGuardata, 1, 0), ModEnums.FieldType.LookUp))

                    FieldValues.Add(New CLS_FieldValues("PSECFDI", .PSECFDI, ModEnums.FieldType.LookUp))
                    FieldValues.Add(New CLS_FieldValues("EstatusRelacion", IIf(.EstatusRelacion, 1, 0), ModEnums.FieldType.LookUp))
                    FieldValues.Add(New CLS_FieldValues("Sucursal", .Sucursal, ModEnums.FieldType.free_text))
                    FieldValues.Add(New CLS_FieldValues("TotalEnLetras", .TotalEnLetras, ModEnums.FieldType.free_text))
                    FieldValues.Add(New CLS_FieldValues("CertificadoSAT", .CertificadoSAT, ModEnums.FieldType.free_text))
                    FieldValues.Add(New CLS_FieldValues("TimbreDigital", .TimbreDigital, ModEnums.FieldType.free_text))
                    FieldValues.Add(New CLS_FieldValues("LugarExpedicion", .LugarExpedicion, ModEnums.FieldType.free_text))

                    FieldValues.Add(New CLS_FieldValues("EstadoPagado", .EstadoPagado, ModEnums.FieldType.LookUp))
                    ' EstatusCancelacion goes through CInt, so its integer value is stored, not
                    ' its text.
                    FieldValues.Add(New CLS_FieldValues("EstatusCancelacion", CInt(.EstatusCancelacion), ModEnums.FieldType.LookUp))
                    FieldValues.Add(New CLS_FieldValues("PSECFDICAN", .PSECFDICAN, ModEnums.FieldType.LookUp))
                    FieldValues.Add(New CLS_FieldValues("FolioCancelacion", .FolioCancelacion, ModEnums.FieldType.free_text))

                    FieldValues.Add(New CLS_FieldValues("IDCliente", .IDCliente, ModEnums.FieldType.LookUp))
                    FieldValues.Add(New CLS_FieldValues("AgrupacionId", .AgrupacionId, ModEnums.FieldType.LookUp))
                End With


                ' Passing Transaction makes the insert part of the caller's unit of work, and
                ' Nothing is given as the third argument. The returned value becomes both the
                ' method's result and ComprobanteInfo.Id.
                Dim NewComprobanteId As Integer = CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(Book_Name, FieldValues, Nothing, Transaction)

                ' These assignments run only after InsertinBook returns. If it throws, Id and
                ' ComprobanteBookId on the object keep their earlier values.
                ComprobanteInfo.Id = NewComprobanteId
                ComprobanteInfo.ComprobanteBookId = BookId

                Return NewComprobanteId

            Catch ex As Exception
                ' Any failure from the book lookup, the XML handling or the insert goes back to
                ' the caller. Nothing is logged or swallowed here.
                Throw ex
            End Try

        End Function


    End Class
End Namespace
