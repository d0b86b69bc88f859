' Inserts one record from a CLS_gMaestraInfo into the book named by BookName. Insert copies the
' entity's properties into a list of CLS_FieldValues, each pairing a column name with a value and
' a FieldType. It then asks CLS_MAESTRA for the book's header table name and calls InsertinBook
' only when that name is not blank. The result of InsertinBook is returned; every other path
' returns 0.
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.Satelites.Guardata.Core.EntityObjects

Namespace DataLayer
Partial Public Class CLS_gMaestraDAL

#Region " Methods "
    ''' <summary>
    ''' FieldName supplies most column names, but several entries use PropertyNames instead. Callers
    ''' can therefore choose the column naming for most fields, while those few always use
    ''' PropertyNames. A Nothing gMaestraInfo is not an error: nothing is written and 0 is returned.
    ''' </summary>
    Public Function Insert(ByVal gMaestraInfo As CLS_gMaestraInfo, ByVal FieldName As CLS_gMaestraInfo.FieldNames) As Integer
        Dim functionReturnValue As Integer
        Try
            If Not gMaestraInfo Is Nothing Then
                With gMaestraInfo
                    ' The list order follows the statements below. Optional dates may be left out,
                    ' so later entries do not keep a fixed position.
                    Dim list As New List(Of CLS_FieldValues)
                    list.Add(New CLS_FieldValues(FieldName.FechaTimbrado, .FechaTimbrado, FieldType.ftDate))
                    list.Add(New CLS_FieldValues(FieldName.Folio, .Folio, FieldType.ftString))
                    list.Add(New CLS_FieldValues(FieldName.Iva, .Iva, FieldType.ftNumeric))
                    list.Add(New CLS_FieldValues(FieldName.Origen, .Origen, FieldType.ftString))
                    list.Add(New CLS_FieldValues(FieldName.IdPDF, .IdPDF, FieldType.ftNumeric))
                    list.Add(New CLS_FieldValues(FieldName.RazonSocialEmisor, .RazonSocialEmisor, FieldType.ftString))
                    list.Add(New CLS_FieldValues(FieldName.RazonSocialReceptor, .RazonSocialReceptor, FieldType.ftString))

                    list.Add(New CLS_FieldValues(FieldName.RFCEmisor, .RFCEmisor, FieldType.ftString))
                    list.Add(New CLS_FieldValues(FieldName.RFCReceptor, .RFCReceptor, FieldType.ftString))
                    list.Add(New CLS_FieldValues(FieldName.Serie, .Serie, FieldType.ftString))
                    list.Add(New CLS_FieldValues(FieldName.Subtotal, .Subtotal, FieldType.ftNumeric))
                    list.Add(New CLS_FieldValues(FieldName.Total, .Total, FieldType.ftNumeric))
                    list.Add(New CLS_FieldValues(FieldName.uuid, .uuid, FieldType.ftString))
                    list.Add(New CLS_FieldValues(FieldName.XML, .XML, FieldType.ftString))
                    list.Add(New CLS_FieldValues(FieldName.TipoComprobante, .TipoComprobante, FieldType.ftString))
                    list.Add(New CLS_FieldValues(FieldName.AgrupacionId, .AgrupacionId, FieldType.ftNumeric))
                    list.Add(New CLS_FieldValues(FieldName.Año, .Año, FieldType.ftNumeric))
                    list.Add(New CLS_FieldValues(FieldName.Mes, .Mes, FieldType.ftString))
                    ' Boolean flags are stored as numeric 1 or 0. For example, Cancelado = True
                    ' adds the value 1 with type ftNumeric. IsValid and CanceladoContabilizado are
                    ' handled the same way.
                    list.Add(New CLS_FieldValues(FieldName.Cancelado, IIf(.Cancelado, 1, 0), FieldType.ftNumeric))
                    list.Add(New CLS_FieldValues(FieldName.Moneda, .Moneda, FieldType.ftString))
                    list.Add(New CLS_FieldValues(FieldName.TipoDeCambio, .TipoDeCambio, FieldType.ftNumeric))
                    list.Add(New CLS_FieldValues(FieldName.Informacion, .Informacion, FieldType.ftString))
                    list.Add(New CLS_FieldValues(FieldName.IsValid, IIf(.IsValid, 1, 0), FieldType.ftNumeric))
                    list.Add(New CLS_FieldValues(FieldName.ClaveNomina, .ClaveNomina, FieldType.ftString))
                    list.Add(New CLS_FieldValues(FieldName.TipoNomina, .TipoNomina, FieldType.ftString))

                    list.Add(New CLS_FieldValues(FieldName.PeriodicidadPago, .PeriodicidadPago, FieldType.ftString))
                    ' FechaPago is added only when its year is after 1900. An unset DateTime
                    ' defaults to year 1, so it is left out and not written as a date. A payment
                    ' date in 1900 or earlier is dropped the same way.
                    If .FechaPago.Year > 1900 Then
                        list.Add(New CLS_FieldValues(FieldName.FechaPago, .FechaPago, FieldType.ftDate))
                    End If

                    ' FechaFacturacion follows the same rule as FechaPago: it is included only
                    ' when its year is greater than 1900.
                    If .FechaFacturacion.Year > 1900 Then
                        list.Add(New CLS_FieldValues(FieldName.FechaFacturacion, .FechaFacturacion, FieldType.ftDate))
                    End If
                    list.Add(New CLS_FieldValues(FieldName.CanceladoContabilizado, IIf(.CanceladoContabilizado, 1, 0), FieldType.ftNumeric))
                    list.Add(New CLS_FieldValues(FieldName.AcuseCancelado, .AcuseCancelado, FieldType.ftString))

                    list.Add(New CLS_FieldValues(FieldName.ISHPorcentaje, .ISHPorcentaje, FieldType.ftNumeric))
                    list.Add(New CLS_FieldValues(FieldName.ISHImporte, .ISHImporte, FieldType.ftNumeric))
                    ' Sucursal, VersionCFDI, LugarExpedicion and Observaciones1 to Observaciones5
                    ' take their column names from PropertyNames, not from the FieldName argument.
                    list.Add(New CLS_FieldValues(PropertyNames.Sucursal, .Sucursal, FieldType.ftNumeric))

                    list.Add(New CLS_FieldValues(FieldName.Descuento, .Descuento, FieldType.ftNumeric))
                    list.Add(New CLS_FieldValues(PropertyNames.VersionCFDI, .VersionCFDI, FieldType.ftString))

                    list.Add(New CLS_FieldValues(FieldName.FormaDePago, .FormaDePago, FieldType.ftString))
                    list.Add(New CLS_FieldValues(FieldName.MetodoDePago, .MetodoDePago, FieldType.ftString))

                    list.Add(New CLS_FieldValues(PropertyNames.LugarExpedicion, .LugarExpedicion, FieldType.ftString))
                    list.Add(New CLS_FieldValues(PropertyNames.Observaciones1, .Observaciones1, FieldType.ftString))
                    list.Add(New CLS_FieldValues(PropertyNames.Observaciones2, .Observaciones2, FieldType.ftString))
                    list.Add(New CLS_FieldValues(PropertyNames.Observaciones3, .Observaciones3, FieldType.ftString))
                    list.Add(New CLS_FieldValues(PropertyNames.Observaciones4, .Observaciones4, FieldType.ftString))
                    list.Add(New CLS_FieldValues(PropertyNames.Observaciones5, .Observaciones5, FieldType.ftString))

                    Dim cls_Book As New CLS_MAESTRA
                    cls_Book.ConnectionString = ho
                    ' The header table name is stored in Me.hm, so it is still on this instance
                    ' after Insert returns. When the name is null, empty or whitespace, the insert
                    ' is skipped and the method falls through to return 0.
                    Me.hm = cls_Book.GetHeaderTableName(BookName)
                    If Not String.IsNullOrWhiteSpace(Me.hm) Then
                        ' InsertinBook receives this object's own ConnectionString, not the value
                        ' assigned to cls_Book. Nothing is passed as its third argument.
                        functionReturnValue = InsertinBook(BookName, list, Nothing, ConnectionString)
                        Return functionReturnValue
                    End If

                End With
            End If
        Catch ex As Exception
            ' Any failure is rethrown as a plain Exception that carries only the original message.
            ' Callers therefore cannot catch specific exception types such as SqlException.
            Throw New Exception(ex.Message)
        End Try
        ' Reached when gMaestraInfo is Nothing or no header table name was found. Callers cannot
        ' tell these two cases apart from the return value.
        Return 0
    End Function
#End Region
End Class
End Namespace
