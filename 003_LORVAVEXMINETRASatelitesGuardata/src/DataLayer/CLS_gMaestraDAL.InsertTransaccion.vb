' Turns one master-record entity into a list of column/value pairs and inserts it as a row of the
' G_MAESTRA book, inside a transaction the caller supplies. Insert tags each property with a
' ModEnums.FieldType and leaves out any date column whose year is 1900 or earlier. It then asks
' CLS_MAESTRA for the book's header table name, using the same transaction. InsertinBook runs only
' when that name is not blank. The class-level HeaderTableName is overwritten on every call, so
' later code in the partial class sees the last lookup.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.Encoder
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects


Namespace DataLayer
Partial Public Class CLS_gMaestraDAL
    Dim RowValue As Integer

    ''' <summary>
    ''' Inserta en la maestra el registro desde la extracción
    ''' </summary>
    ''' <param name="gMaestraInfo">Es el entityobject de la maestra</param>
    Public Function Insert(ByVal gMaestraInfo As CLS_gMaestraInfo, ByRef Transaction As CLS_SqlCommandWithTransaction) As Integer

        ' Result keeps the Integer default 0 when gMaestraInfo is Nothing or no header table is
        ' found, so a return of 0 means no insert was attempted.
        Dim Result As Integer

        ' A Nothing entity is skipped without raising an error, and the function returns 0.
        If Not gMaestraInfo Is Nothing Then

            With gMaestraInfo

                ' Each entry pairs a column-name constant with its value and field type. Numeric
                ' values, including IdPDF, Año, AgrupacionId and Sucursal, are all tagged Moneda.
                Dim FieldsValues As New List(Of CLS_FieldValues)
                ' FechaTimbrado is always added, unlike the other date columns below, which are
                ' guarded by a year check.
                FieldsValues.Add(New CLS_FieldValues(G_FECHA_TIMBRADO, .FechaTimbrado, ModEnums.FieldType.xDate))

                'Se insertan los campos obligatorios
                FieldsValues.Add(New CLS_FieldValues(G_FOLIO, .Folio, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(G_IVA, .Iva, ModEnums.FieldType.Moneda))
                FieldsValues.Add(New CLS_FieldValues(G_ORIGEN, .Origen, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(G_ID_PDF, .IdPDF, ModEnums.FieldType.Moneda))
                FieldsValues.Add(New CLS_FieldValues(G_RAZON_SOCIAL_EMISOR, .RazonSocialEmisor, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(G_RAZON_SOCIAL_RECEPTOR, .RazonSocialReceptor, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(G_RFC_EMISOR, .RFCEmisor, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(G_RFC_RECEPTOR, .RFCReceptor, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(G_SERIE, .Serie, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(G_SUBTOTAL, .Subtotal, ModEnums.FieldType.Moneda))
                FieldsValues.Add(New CLS_FieldValues(G_TOTAL, .Total, ModEnums.FieldType.Moneda))
                FieldsValues.Add(New CLS_FieldValues(G_UUID, .uuid, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(G_XML, .XML, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(G_TIPO_COMPROBANTE, .TipoComprobante, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(G_AGRUPACION_ID, .AgrupacionId, ModEnums.FieldType.Moneda))
                FieldsValues.Add(New CLS_FieldValues(G_AÑO, .Año, ModEnums.FieldType.Moneda))
                FieldsValues.Add(New CLS_FieldValues(G_MES, .Mes, ModEnums.FieldType.Texto))
                ' Booleans are stored as 1 or 0 under the Moneda type. IIf returns Object, so the
                ' value reaches CLS_FieldValues boxed as an Integer.
                FieldsValues.Add(New CLS_FieldValues(G_CANCELADO, IIf(.Cancelado, 1, 0), ModEnums.FieldType.Moneda))
                FieldsValues.Add(New CLS_FieldValues(G_MONEDA, .Moneda, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(G_TIPO_DE_CAMBIO, .TipoDeCambio, ModEnums.FieldType.Moneda))
                FieldsValues.Add(New CLS_FieldValues(G_INFORMACION, .Informacion, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(G_IS_VALID, IIf(.IsValid, 1, 0), ModEnums.FieldType.Moneda))


                'Se agrega la información que contiene el structure a insert:
                FieldsValues.Add(New CLS_FieldValues(G_CLAVE_NOMINA, .ClaveNomina, ModEnums.FieldType.Texto))       'para exportar nóminas
                FieldsValues.Add(New CLS_FieldValues(G_TIPO_DE_NOMINA, .TipoNomina, ModEnums.FieldType.Texto))       'para exportar nóminas
                FieldsValues.Add(New CLS_FieldValues(G_PERIODICIDAD_PAGO, .PeriodicidadPago, ModEnums.FieldType.Texto)) 'para exportar nóminas

                ' An unassigned Date has year 1, so it fails this test and the column is left out
                ' of the insert. For example, FechaPago = Date.MinValue is skipped, while a date
                ' in 1901 is included.
                If .FechaPago.Year > 1900 Then
                    FieldsValues.Add(New CLS_FieldValues(G_FECHA_PAGO_NOMINA, .FechaPago, ModEnums.FieldType.xDate)) 'para exportar nóminas
                End If

                ' This uses the same year rule as FechaPago, so an empty billing date is omitted
                ' rather than written as year 1.
                If .FechaFacturacion.Year > 1900 Then
                    FieldsValues.Add(New CLS_FieldValues(G_FECHA_FACTURACION_NOMINA, .FechaFacturacion, ModEnums.FieldType.xDate)) 'para exportar nóminas
                End If

                FieldsValues.Add(New CLS_FieldValues(G_CANCELADO_CONTABILIZADO, IIf(.CanceladoContabilizado, 1, 0), ModEnums.FieldType.Moneda))
                FieldsValues.Add(New CLS_FieldValues(G_ACUSE_DE_CANCELACION, .AcuseCancelado, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(G_ISH_PORCENTAJE, .ISHPorcentaje, ModEnums.FieldType.Moneda))
                FieldsValues.Add(New CLS_FieldValues(G_ISH_IMPORTE, .ISHImporte, ModEnums.FieldType.Moneda))

                FieldsValues.Add(New CLS_FieldValues(G_DESC_IMPORTE, .Descuento, ModEnums.FieldType.Moneda))

                FieldsValues.Add(New CLS_FieldValues(G_SUCURSAL, .Sucursal, ModEnums.FieldType.Moneda))

                'Para los addendas:
                FieldsValues.Add(New CLS_FieldValues(G_VERSION_CFDI, .VersionCFDI, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(G_FORMA_PAGO, .FormaDePago, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(G_METODO_DE_PAGO, .MetodoDePago, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(G_MONTO_PAGO, .MontoPago, ModEnums.FieldType.Moneda))

                'lugar de expedición del XML
                FieldsValues.Add(New CLS_FieldValues(G_LUGAR_EXPEDICION, .LugarExpedicion, ModEnums.FieldType.Texto))

                'Contabilidad electrónica
                If .FechaGeneracionPoliza.Year > 1900 Then
                    FieldsValues.Add(New CLS_FieldValues(G_FECHA_HORA_GENERACION_POLIZA, .FechaGeneracionPoliza, ModEnums.FieldType.xDate))
                End If
                ' Unlike Cancelado and IsValid, this flag is passed as a Boolean with the Logico
                ' type instead of being converted to 1/0 Moneda.
                FieldsValues.Add(New CLS_FieldValues(G_POLIZA_GENERADA, .PolizaGenerada, ModEnums.FieldType.Logico))

                'Observaciones:
                FieldsValues.Add(New CLS_FieldValues("Observaciones1", .Observaciones1, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues("Observaciones2", .Observaciones2, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues("Observaciones3", .Observaciones3, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues("Observaciones4", .Observaciones4, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues("Observaciones5", .Observaciones5, ModEnums.FieldType.Texto))

                Dim bookDAL As New CLS_MAESTRA

                ' The header table name is read within the same transaction, so it sees any
                ' uncommitted changes that transaction has made to the book definition.
                HeaderTableName = bookDAL.GetHeaderTableName(G_MAESTRA, Transaction)

                If Not String.IsNullOrWhiteSpace(HeaderTableName) Then

                    ' The whole field list goes to InsertinBook against G_MAESTRA. Its integer
                    ' result becomes this function's return value.
                    Result = InsertinBook(G_MAESTRA, FieldsValues, Nothing, Transaction)

                End If

            End With

        End If

        ' The caller receives InsertinBook's result, or 0 when either guard above skipped the
        ' insert.
        Return Result

    End Function


End Class
End Namespace
