' Builds a list of field values from a CLS_gMaestraInfo record and sends it to
' Functions.UpdateinBook as an update of an existing row. The row is identified by the record's
' ID. Update first asks CLS_MAESTRA for a header table name, using the shared Conn connection
' string. It then stores that name in the tabla field and performs the write only when the name is
' non-blank. Three date fields are sent only when they hold a real date, so their stored values
' are left unchanged otherwise.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace DataLayer


    Partial Public Class CLS_gMaestraDAL

#Region "Properties"


        ''' <summary>
        ''' Holds the header table name from the most recent Update call and is overwritten on every
        ''' call that gets past the null check.
        ''' </summary>
        Private tabla As String

        ''' <summary>
        ''' Connection string used both for the CLS_MAESTRA lookup and for UpdateinBook; nothing in
        ''' this method assigns it, so it must be set before Update runs.
        ''' </summary>
        Private Conn As String

        Private _conexionBase As Integer


#End Region

#Region "Transacciones"


        ''' <summary>
        ''' Returns whatever UpdateinBook returns, or 0 when gMaestraInfo is Nothing or no header
        ''' table name is found.
        ''' </summary>
        Public Overridable Function Update(ByVal gMaestraInfo As CLS_gMaestraInfo) As Integer
            Try
                If gMaestraInfo IsNot Nothing Then
                    With gMaestraInfo
                        Dim Values As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)
                        ' The comparison is strict, so an unset Date (1/1/0001) or exactly
                        ' midnight on 1 Jan 1901 skips the field entirely instead of writing a
                        ' placeholder date.
                        If .FechaTimbrado > #1/1/1901# Then Values.Add(New CLS_FieldValues(s.a(538311886), .FechaTimbrado, ModEnums.FieldType.FieldDateTime))
                        Values.Add(New CLS_FieldValues(s.a(538304814), .Folio, ModEnums.FieldType.FieldString))
                        Values.Add(New CLS_FieldValues(s.a(538311660), .Iva, ModEnums.FieldType.FieldNumeric))
                        Values.Add(New CLS_FieldValues(s.a(538301416), .Origen, ModEnums.FieldType.FieldString))
                        Values.Add(New CLS_FieldValues(s.a(538257216), .IdPDF, ModEnums.FieldType.FieldNumeric))
                        Values.Add(New CLS_FieldValues(s.a(538290505), .RazonSocialEmisor, ModEnums.FieldType.FieldString))
                        Values.Add(New CLS_FieldValues(s.a(538290545), .RazonSocialReceptor, ModEnums.FieldType.FieldString))
                        Values.Add(New CLS_FieldValues(s.a(538290587), .RFCEmisor, ModEnums.FieldType.FieldString))
                        Values.Add(New CLS_FieldValues(s.a(538290571), .RFCReceptor, ModEnums.FieldType.FieldString))
                        Values.Add(New CLS_FieldValues(s.a(538304818), .Serie, ModEnums.FieldType.FieldString))
                        Values.Add(New CLS_FieldValues(s.a(538284392), .Subtotal, ModEnums.FieldType.FieldNumeric))
                        Values.Add(New CLS_FieldValues(s.a(538311664), .Total, ModEnums.FieldType.FieldNumeric))
                        Values.Add(New CLS_FieldValues(s.a(538297737), .uuid, ModEnums.FieldType.FieldString))
                        Values.Add(New CLS_FieldValues(s.a(538290911), .XML, ModEnums.FieldType.FieldString))
                        ' The ID is sent as a FieldId entry in the value list and is also passed
                        ' on its own as the key argument to UpdateinBook below.
                        Values.Add(New CLS_FieldValues(s.a(538215087), .ID, ModEnums.FieldType.FieldId))
                        Values.Add(New CLS_FieldValues(s.a(538297259), .TipoComprobante, ModEnums.FieldType.FieldString))
                        Values.Add(New CLS_FieldValues(s.a(538257247), .AgrupacionId, ModEnums.FieldType.FieldNumeric))
                        Values.Add(New CLS_FieldValues(s.a(538290113), .Año, ModEnums.FieldType.FieldNumeric))
                        Values.Add(New CLS_FieldValues(s.a(538280927), .Mes, ModEnums.FieldType.FieldString))
                        ' Booleans are written as numeric 1 or 0; True gives 1. The same pattern
                        ' is used for IsValid and CanceladoContabilizado.
                        Values.Add(New CLS_FieldValues(s.a(538284479), IIf(.Cancelado, 1, 0), ModEnums.FieldType.FieldNumeric))
                        Values.Add(New CLS_FieldValues(s.a(538284343), .Moneda, ModEnums.FieldType.FieldString))
                        Values.Add(New CLS_FieldValues(s.a(538312123), .TipoDeCambio, ModEnums.FieldType.FieldNumeric))
                        Values.Add(New CLS_FieldValues(s.a(538309234), .Informacion, ModEnums.FieldType.FieldString))
                        Values.Add(New CLS_FieldValues(s.a(538290170), IIf(.IsValid, 1, 0), ModEnums.FieldType.FieldNumeric))
                        Values.Add(New CLS_FieldValues(s.a(538290621), .ClaveNomina, ModEnums.FieldType.FieldString))
                        Values.Add(New CLS_FieldValues(s.a(538290607), .TipoNomina, ModEnums.FieldType.FieldString))
                        Values.Add(New CLS_FieldValues(s.a(538303610), .PeriodicidadPago, ModEnums.FieldType.FieldString))
                        Dim fecha As Date = .FechaPago
                        ' The check uses the year only, so 1 Jan 1901 00:00 passes here even
                        ' though the same instant fails the FechaTimbrado test above. A default
                        ' Date with year 1 is skipped.
                        If fecha.Year > 1900 Then Values.Add(New CLS_FieldValues(s.a(538305477), .FechaPago, ModEnums.FieldType.FieldDateTime))
                        Dim fechaf As Date = .FechaFacturacion
                        If fechaf.Year > 1900 Then Values.Add(New CLS_FieldValues(s.a(538290464), .FechaFacturacion, ModEnums.FieldType.FieldDateTime))
                        Values.Add(New CLS_FieldValues(s.a(538257276), IIf(.CanceladoContabilizado, 1, 0), ModEnums.FieldType.FieldNumeric))
                        Values.Add(New CLS_FieldValues(s.a(538257307), .AcuseCancelado, ModEnums.FieldType.FieldString))
                        Values.Add(New CLS_FieldValues(s.a(538257294), .ISHPorcentaje, ModEnums.FieldType.FieldNumeric))
                        Values.Add(New CLS_FieldValues(s.a(538312169), .ISHImporte, ModEnums.FieldType.FieldNumeric))
                        Values.Add(New CLS_FieldValues(s.a(538312502), .Descuento, ModEnums.FieldType.FieldNumeric))
                        Values.Add(New CLS_FieldValues(s.a(538282578), .Sucursal, ModEnums.FieldType.FieldNumeric))
                        Values.Add(New CLS_FieldValues(s.a(538310656), .VersionCFDI, ModEnums.FieldType.FieldString))
                        Values.Add(New CLS_FieldValues(s.a(538310718), .FormaDePago, ModEnums.FieldType.FieldString))
                        Values.Add(New CLS_FieldValues(s.a(538303725), .MetodoDePago, ModEnums.FieldType.FieldString))
                        Values.Add(New CLS_FieldValues(s.a(538257395), .MontoPago, ModEnums.FieldType.FieldNumeric))
                        Values.Add(New CLS_FieldValues(s.a(538256947), .LugarExpedicion, ModEnums.FieldType.FieldString))

                        ' Uses the same connection string as the update, so the table lookup and
                        ' the write hit the same database.
                        Dim bookDal As CLS_MAESTRA = New CLS_MAESTRA With {.ConnectionString = Conn}
                        tabla = bookDal.GetHeaderTableName(s.a(538271050))
                        ' With a blank name the With block ends without a return, and control
                        ' falls through to Return 0, so no update is attempted.
                        If Not String.IsNullOrWhiteSpace(tabla) Then
                            Return Functions.UpdateinBook(s.a(538271050), Values, Nothing, .ID, Conn)
                        End If

                    End With
                End If
            Catch ex As Exception
                ' Any failure is rethrown as a plain Exception that carries only the original
                ' message, so callers cannot catch by the original exception type.
                Throw New Exception(ex.Message)
            End Try
            ' Reached only when nothing was updated: a null record or a missing header table.
            Return 0
        End Function


#End Region

    End Class
End Namespace
