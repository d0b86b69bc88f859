' Insert turns one CLS_gMaestraInfo record into a list of field entries and hands that list to
' Functions.InsertinBook with the given connection string, returning whatever integer that call
' returns. Each entry pairs a name from Cadenas.Obtener with one property of the record and a
' FieldType. Before inserting, a CLS_MAESTRA bound to the same connection looks up the header
' table name for the same key, and only a non-blank name lets the insert run. A Nothing record or
' a blank table name makes Insert return 0. Three optional fields are sent only when they hold a
' meaningful value, and any failure is rethrown as a new Exception.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace DataLayer
Partial Public Class CLS_gMaestraDAL

    ''' <summary>
    ''' Holds the header table name from the latest Insert call and is overwritten on each call, so
    ''' concurrent calls on one instance share and overwrite it.
    ''' </summary>
    Private _HoldingTable As String
    Private _Contador As Integer

    ''' <summary>
    ''' Returns the result of Functions.InsertinBook, or 0 when the record is Nothing or no header
    ''' table name is found for the key.
    ''' </summary>
    Public Function Insert(gMaestraInfo As CLS_gMaestraInfo, conn As String) As Integer
        Try
            If gMaestraInfo IsNot Nothing Then
                With gMaestraInfo
                    Dim gMaestraFieldValues As New List(Of CLS_FieldValues)
                    ' Each entry holds a name from Cadenas.Obtener, a value read from the record,
                    ' and a FieldType that tells InsertinBook how to treat that value. Entries
                    ' follow the order in which they are added.
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538311886), .FechaTimbrado, FieldType.Fecha))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538304814), .Folio, FieldType.Texto))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538311660), .Iva, FieldType.Decimal))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538301416), .Origen, FieldType.Texto))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538257216), .IdPDF, FieldType.Decimal))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538290505), .RazonSocialEmisor, FieldType.Texto))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538290545), .RazonSocialReceptor, FieldType.Texto))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538290587), .RFCEmisor, FieldType.Texto))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538290571), .RFCReceptor, FieldType.Texto))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538304818), .Serie, FieldType.Texto))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538284392), .Subtotal, FieldType.Decimal))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538311664), .Total, FieldType.Decimal))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538297737), .uuid, FieldType.Texto))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538290911), .XML, FieldType.Texto))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538297259), .TipoComprobante, FieldType.Texto))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538257247), .AgrupacionId, FieldType.Decimal))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538290113), .Año, FieldType.Decimal))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538280927), .Mes, FieldType.Texto))
                    ' Booleans are sent as Decimal 1 or 0 through IIf. For example, Cancelado =
                    ' True becomes 1. IsValid and CanceladoContabilizado below are handled the
                    ' same way.
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538284479), IIf(.Cancelado, 1, 0), FieldType.Decimal))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538284343), .Moneda, FieldType.Texto))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538312123), .TipoDeCambio, FieldType.Decimal))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538309234), .Informacion, FieldType.Texto))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538290170), IIf(.IsValid, 1, 0), FieldType.Decimal))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538290621), .ClaveNomina, FieldType.Texto))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538290607), .TipoNomina, FieldType.Texto))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538303610), .PeriodicidadPago, FieldType.Texto))

                    ' A date in year 1900 or earlier, such as an unset Date in year 1, is left out
                    ' of the list. Only a real payment date is written.
                    If .FechaPago.Year > 1900 Then
                        gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538305477), .FechaPago, FieldType.Fecha))
                    End If

                    ' A MontoPago of 0 or less is not sent. For example, 0 leaves the field out,
                    ' while 150.5 adds it.
                    If .MontoPago > 0 Then
                        gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538257395), .MontoPago, FieldType.Decimal))
                    End If
                    ' Uses the same year cutoff as FechaPago: a billing date in year 1900 or
                    ' earlier is omitted.
                    If .FechaFacturacion.Year > 1900 Then
                        gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538290464), .FechaFacturacion, FieldType.Fecha))
                    End If

                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538257276), IIf(.CanceladoContabilizado, 1, 0), FieldType.Decimal))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538257307), .AcuseCancelado, FieldType.Texto))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538257294), .ISHPorcentaje, FieldType.Decimal))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538312169), .ISHImporte, FieldType.Decimal))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538310656), .VersionCFDI, FieldType.Texto))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538310718), .FormaDePago, FieldType.Texto))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538303725), .MetodoDePago, FieldType.Texto))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538256947), .LugarExpedicion, FieldType.Texto))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538290657), .Observaciones1, FieldType.Texto))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538290196), .Observaciones2, FieldType.Texto))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538290235), .Observaciones3, FieldType.Texto))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538290222), .Observaciones4, FieldType.Texto))
                    gMaestraFieldValues.Add(New CLS_FieldValues(Cadenas.Obtener(538290261), .Observaciones5, FieldType.Texto))

                    ' The lookup object uses the same connection string as the insert, so both
                    ' steps work against the same database.
                    Dim eBook = New CLS_MAESTRA With {.ConnectionString = conn}
                    _HoldingTable = eBook.GetHeaderTableName(Cadenas.Obtener(538271050))
                    ' A Nothing, empty or whitespace-only table name skips the insert, and control
                    ' falls through to Return 0.
                    If Not String.IsNullOrWhiteSpace(_HoldingTable) Then
                        ' Uses the same Cadenas.Obtener key as the table lookup. The third
                        ' argument is passed as Nothing.
                        Return Functions.InsertinBook(Cadenas.Obtener(538271050), gMaestraFieldValues, Nothing, conn)
                    End If
                End With
            End If
        Catch ex As Exception
            ' Only the original message is carried over, so callers always receive a plain
            ' Exception whatever the original exception type was.
            Throw New Exception(ex.Message)
        End Try
        ' Reached when gMaestraInfo is Nothing or when the header table name is blank.
        Return 0
    End Function

End Class
End Namespace
