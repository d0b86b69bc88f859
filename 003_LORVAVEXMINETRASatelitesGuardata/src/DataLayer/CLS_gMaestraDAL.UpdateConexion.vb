' Writes one record's fields to the "Maestra" book. It maps each property of the info object to a
' column name with an optional field type, looks up the header table name through CLS_MAESTRA
' using the caller's connection string, and passes the column list to UpdateinBook keyed by the
' record ID. The looked-up name is stored in the class member hm. The result is UpdateinBook's
' return value, or 0 when there is nothing to update or no header table is found.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Boosting.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace DataLayer
    Partial Public Class CLS_gMaestraDAL

        ''' <summary>
        ''' Returns UpdateinBook's result on success and 0 in both skip cases; conn is used both for
        ''' the table lookup and for the update itself.
        ''' </summary>
        Public Function Update(gMaestraInfo As CLS_gMaestraInfo, conn As String) As Integer

            Try
                ' A Nothing argument raises no error and falls through to Return 0.
                If gMaestraInfo IsNot Nothing Then

                    With gMaestraInfo
                        Dim LstFields As New List(Of CLS_FieldValues)
                        ' The stamping date is sent only when it is later than 1901-01-01, so a
                        ' default Date (year 1) leaves the stored column as it is. This check is
                        ' slightly stricter than the year > 1900 checks below: 1901-01-01 itself
                        ' is skipped here but would pass them.
                        If .FechaTimbrado > New Date(1901, 1, 1) Then LstFields.Add(New CLS_FieldValues("DTTMDF", gMaestraInfo.FechaTimbrado, ModEnums.FieldType.FIELDCHARPUNTODBF))
                        LstFields.Add(New CLS_FieldValues("FACTURA", gMaestraInfo.Folio))
                        LstFields.Add(New CLS_FieldValues("IVA", gMaestraInfo.Iva, ModEnums.FieldType.FIELDNUM))
                        LstFields.Add(New CLS_FieldValues("ORIGEN", gMaestraInfo.Origen))
                        LstFields.Add(New CLS_FieldValues("IDPDF", gMaestraInfo.IdPDF, ModEnums.FieldType.FIELDNUM))
                        LstFields.Add(New CLS_FieldValues("EMPRESA", gMaestraInfo.RazonSocialEmisor))
                        LstFields.Add(New CLS_FieldValues("CLIENTNAME", gMaestraInfo.RazonSocialReceptor))
                        LstFields.Add(New CLS_FieldValues("RFC", gMaestraInfo.RFCEmisor))
                        LstFields.Add(New CLS_FieldValues("CLIENTCODE", gMaestraInfo.RFCReceptor))
                        LstFields.Add(New CLS_FieldValues("SERIE", gMaestraInfo.Serie))
                        LstFields.Add(New CLS_FieldValues("SUBTOTAL", gMaestraInfo.Subtotal, ModEnums.FieldType.FIELDNUM))
                        LstFields.Add(New CLS_FieldValues("TOTAL", gMaestraInfo.Total, ModEnums.FieldType.FIELDNUM))
                        LstFields.Add(New CLS_FieldValues("UUID", gMaestraInfo.uuid))
                        LstFields.Add(New CLS_FieldValues("XML", gMaestraInfo.XML))
                        ' The ID fills CASOID as FIELDREAL and is also the key passed to
                        ' UpdateinBook, so the row's key column is rewritten with its own value.
                        LstFields.Add(New CLS_FieldValues("CASOID", gMaestraInfo.ID, ModEnums.FieldType.FIELDREAL))
                        LstFields.Add(New CLS_FieldValues("TIPO", gMaestraInfo.TipoComprobante))
                        LstFields.Add(New CLS_FieldValues("AGRUPACION", gMaestraInfo.AgrupacionId, ModEnums.FieldType.FIELDNUM))
                        LstFields.Add(New CLS_FieldValues("ANO", gMaestraInfo.Año, ModEnums.FieldType.FIELDNUM))
                        LstFields.Add(New CLS_FieldValues("MS", gMaestraInfo.Mes))
                        ' IIf returns Object, hence the CInt; for example, Cancelado = True stores
                        ' 1 and False stores 0. VALIDADOR and BLOQUEADO use the same 1/0 encoding.
                        LstFields.Add(New CLS_FieldValues("STATUS", CInt(IIf(gMaestraInfo.Cancelado, 1, 0)), ModEnums.FieldType.FIELDNUM))
                        LstFields.Add(New CLS_FieldValues("MONEDA", gMaestraInfo.Moneda))
                        LstFields.Add(New CLS_FieldValues("TC", gMaestraInfo.TipoDeCambio, ModEnums.FieldType.FIELDNUM))
                        LstFields.Add(New CLS_FieldValues("INFOADIC", gMaestraInfo.Informacion))
                        LstFields.Add(New CLS_FieldValues("VALIDADOR", CInt(IIf(gMaestraInfo.IsValid, 1, 0)), ModEnums.FieldType.FIELDNUM))
                        LstFields.Add(New CLS_FieldValues("IDCliente", gMaestraInfo.ClaveNomina))
                        LstFields.Add(New CLS_FieldValues("IDRecibo", gMaestraInfo.TipoNomina))
                        LstFields.Add(New CLS_FieldValues("NOMPERIOD", gMaestraInfo.PeriodicidadPago))
                        ' The payment and invoicing dates are included only when their year is
                        ' after 1900, so unset dates do not overwrite existing values.
                        If gMaestraInfo.FechaPago.Year > 1900 Then LstFields.Add(New CLS_FieldValues("NOMFECPAG", gMaestraInfo.FechaPago, ModEnums.FieldType.FIELDCHARPUNTODBF))
                        If gMaestraInfo.FechaFacturacion.Year > 1900 Then LstFields.Add(New CLS_FieldValues("FREGISTRO", gMaestraInfo.FechaFacturacion, ModEnums.FieldType.FIELDCHARPUNTODBF))
                        LstFields.Add(New CLS_FieldValues("BLOQUEADO", CInt(IIf(gMaestraInfo.CanceladoContabilizado, 1, 0)), ModEnums.FieldType.FIELDNUM))
                        LstFields.Add(New CLS_FieldValues("AUXILIAR", gMaestraInfo.AcuseCancelado))
                        LstFields.Add(New CLS_FieldValues("SHPERCENT", gMaestraInfo.ISHPorcentaje, ModEnums.FieldType.FIELDNUM))
                        LstFields.Add(New CLS_FieldValues("ISH", gMaestraInfo.ISHImporte, ModEnums.FieldType.FIELDNUM))
                        LstFields.Add(New CLS_FieldValues("DESC_001", gMaestraInfo.Descuento, ModEnums.FieldType.FIELDNUM))
                        LstFields.Add(New CLS_FieldValues("SUCURSAL", gMaestraInfo.Sucursal, ModEnums.FieldType.FIELDNUM))
                        LstFields.Add(New CLS_FieldValues("VersionCFDI", gMaestraInfo.VersionCFDI))
                        LstFields.Add(New CLS_FieldValues("FACTURA40", gMaestraInfo.FormaDePago))
                        LstFields.Add(New CLS_FieldValues("ESTADO", gMaestraInfo.MetodoDePago))
                        LstFields.Add(New CLS_FieldValues("clientstat", gMaestraInfo.LugarExpedicion))

                        ' This instance serves only to resolve the header table name against the
                        ' given connection.
                        Dim BookTable As New CLS_MAESTRA() With {.ConnectionString = conn}
                        hm = BookTable.GetHeaderTableName("Maestra")

                        ' Exit Try leaves the block without updating, and the method continues to
                        ' Return 0. A missing or blank table name therefore gives 0 instead of an
                        ' exception.
                        If String.IsNullOrWhiteSpace(hm) Then Exit Try
                        Return UpdateinBook("Maestra", LstFields, Nothing, gMaestraInfo.ID, conn)
                    End With
                End If
            Catch ex As Exception
                ' Callers receive a plain Exception with the same message; the original exception
                ' type and inner exception are not carried over.
                Throw New Exception(ex.Message)
            End Try
            ' This line is reached only when the info is Nothing or the header table name is
            ' blank.
            Return 0
        End Function

    End Class
End Namespace
