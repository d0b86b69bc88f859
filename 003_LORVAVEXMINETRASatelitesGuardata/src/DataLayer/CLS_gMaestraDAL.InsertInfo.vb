' Inserts one CLS_gMaestraInfo record into the eBook_gMaestra table. Insert copies the entity's
' properties into a list of column name, value and field-type entries. Boolean flags become 1 or
' 0, and the two optional dates are left out when unset. A CLS_MAESTRA instance, whose
' ConnectionString is set from ho, is then asked for the header table name of eBook_gMaestra. Only
' when that lookup gives a non-blank value is the list passed to Functions.InsertinBook with this
' class's ConnectionString, and that call's result is returned.
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.Filters
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Namespace DataLayer
Partial Public Class CLS_gMaestraDAL

#Region "Propiedades"
#End Region
#Region "Metodos"
    ''' <summary>
    ''' Returns the Integer from Functions.InsertinBook. In every other case it returns 0, because
    ''' Return Nothing on an Integer gives its default value.
    ''' </summary>
    Public Function Insert(gMaestraInfo As CLS_gMaestraInfo) As Integer
        Try
            ' A Nothing argument skips all work and reaches the final Return Nothing, so the
            ' caller gets 0 and no exception.
            If (gMaestraInfo IsNot Nothing) Then
                With gMaestraInfo
                    ' Each entry pairs a column name with a value and a ModEnums.FieldType.
                    ' Functions.InsertinBook receives this list as the columns of the new row.
                    Dim camposActualizarRegistro As New List(Of CLS_FieldValues)
                    camposActualizarRegistro.Add(New CLS_FieldValues("FechaTimbrado", .FechaTimbrado, ModEnums.FieldType.FECHA))
                    camposActualizarRegistro.Add(New CLS_FieldValues("Folio", .Folio, ModEnums.FieldType.STRING))
                    camposActualizarRegistro.Add(New CLS_FieldValues("IVA", .Iva, ModEnums.FieldType.DOUBLE_NUMBER))
                    camposActualizarRegistro.Add(New CLS_FieldValues("Origen", .Origen, ModEnums.FieldType.STRING))
                    camposActualizarRegistro.Add(New CLS_FieldValues("IdPDF", .IdPDF, ModEnums.FieldType.DOUBLE_NUMBER))
                    camposActualizarRegistro.Add(New CLS_FieldValues("RazonSocialEmisor", .RazonSocialEmisor, ModEnums.FieldType.STRING))
                    camposActualizarRegistro.Add(New CLS_FieldValues("RazonSocialReceptor", .RazonSocialReceptor, ModEnums.FieldType.STRING))
                    camposActualizarRegistro.Add(New CLS_FieldValues("RFCEmisor", .RFCEmisor, ModEnums.FieldType.STRING))
                    camposActualizarRegistro.Add(New CLS_FieldValues("RFCReceptor", .RFCReceptor, ModEnums.FieldType.STRING))
                    camposActualizarRegistro.Add(New CLS_FieldValues("Serie", .Serie, ModEnums.FieldType.STRING))
                    camposActualizarRegistro.Add(New CLS_FieldValues("Subtotal", .Subtotal, ModEnums.FieldType.DOUBLE_NUMBER))
                    camposActualizarRegistro.Add(New CLS_FieldValues("Total", .Total, ModEnums.FieldType.DOUBLE_NUMBER))
                    camposActualizarRegistro.Add(New CLS_FieldValues("uuid", .uuid, ModEnums.FieldType.STRING))
                    camposActualizarRegistro.Add(New CLS_FieldValues("XML", .XML, ModEnums.FieldType.STRING))
                    camposActualizarRegistro.Add(New CLS_FieldValues("TipoComprobante", .TipoComprobante, ModEnums.FieldType.STRING))
                    camposActualizarRegistro.Add(New CLS_FieldValues("AgrupacionId", .AgrupacionId, ModEnums.FieldType.DOUBLE_NUMBER))
                    camposActualizarRegistro.Add(New CLS_FieldValues("Año", .Año, ModEnums.FieldType.DOUBLE_NUMBER))
                    camposActualizarRegistro.Add(New CLS_FieldValues("Mes", .Mes, ModEnums.FieldType.STRING))
                    ' IIf evaluates to 1 when the flag is True and 0 otherwise, and the result is
                    ' sent as a DOUBLE_NUMBER. IsValid and CanceladoContabilizado below are
                    ' converted the same way.
                    camposActualizarRegistro.Add(New CLS_FieldValues("Cancelado", IIf(.Cancelado = True, 1, 0), ModEnums.FieldType.DOUBLE_NUMBER))
                    camposActualizarRegistro.Add(New CLS_FieldValues("Moneda", .Moneda, ModEnums.FieldType.STRING))
                    camposActualizarRegistro.Add(New CLS_FieldValues("TipoDeCambio", .TipoDeCambio, ModEnums.FieldType.DOUBLE_NUMBER))
                    camposActualizarRegistro.Add(New CLS_FieldValues("Informacion", .Informacion, ModEnums.FieldType.STRING))
                    camposActualizarRegistro.Add(New CLS_FieldValues("IsValid", IIf(.IsValid = True, 1, 0), ModEnums.FieldType.DOUBLE_NUMBER))
                    camposActualizarRegistro.Add(New CLS_FieldValues("ClaveNomina", .ClaveNomina, ModEnums.FieldType.STRING))
                    camposActualizarRegistro.Add(New CLS_FieldValues("TipoNomina", .TipoNomina, ModEnums.FieldType.STRING))
                    camposActualizarRegistro.Add(New CLS_FieldValues("PeriodicidadPago", .PeriodicidadPago, ModEnums.FieldType.STRING))
                    ' A Date that was never assigned has year 1, which fails this test. In that
                    ' case the FechaPago column is left out of the insert. For example, 15/03/2023
                    ' passes, while the default value is skipped.
                    If .FechaPago.Year > 1900 Then
                        camposActualizarRegistro.Add(New CLS_FieldValues("FechaPago", .FechaPago, ModEnums.FieldType.FECHA))
                    End If
                    ' FechaFacturacion uses the same rule: it is sent only when its year is later
                    ' than 1900.
                    If .FechaFacturacion.Year > 1900 Then
                        camposActualizarRegistro.Add(New CLS_FieldValues("FechaFacturacion", .FechaFacturacion, ModEnums.FieldType.FECHA))
                    End If
                    ' Boolean flag stored as 1 or 0, like Cancelado above.
                    camposActualizarRegistro.Add(New CLS_FieldValues("CanceladoContabilizado", IIf(.CanceladoContabilizado = True, 1, 0), ModEnums.FieldType.DOUBLE_NUMBER))
                    camposActualizarRegistro.Add(New CLS_FieldValues("AcuseCancelado", .AcuseCancelado, ModEnums.FieldType.STRING))
                    camposActualizarRegistro.Add(New CLS_FieldValues("ISHPorcentaje", .ISHPorcentaje, ModEnums.FieldType.DOUBLE_NUMBER))
                    camposActualizarRegistro.Add(New CLS_FieldValues("ISHImporte", .ISHImporte, ModEnums.FieldType.DOUBLE_NUMBER))
                    camposActualizarRegistro.Add(New CLS_FieldValues("Sucursal", .Sucursal, ModEnums.FieldType.DOUBLE_NUMBER))
                    camposActualizarRegistro.Add(New CLS_FieldValues("VersionCFDI", .VersionCFDI, ModEnums.FieldType.STRING))
                    camposActualizarRegistro.Add(New CLS_FieldValues("FormaDePago", .FormaDePago, ModEnums.FieldType.STRING))
                    camposActualizarRegistro.Add(New CLS_FieldValues("MetodoDePago", .MetodoDePago, ModEnums.FieldType.STRING))
                    camposActualizarRegistro.Add(New CLS_FieldValues("MontoPago", .MontoPago, ModEnums.FieldType.DOUBLE_NUMBER))
                    camposActualizarRegistro.Add(New CLS_FieldValues("LugarExpedicion", .LugarExpedicion, ModEnums.FieldType.STRING))
                    camposActualizarRegistro.Add(New CLS_FieldValues("Observaciones1", .Observaciones1, ModEnums.FieldType.STRING))
                    camposActualizarRegistro.Add(New CLS_FieldValues("Observaciones2", .Observaciones2, ModEnums.FieldType.STRING))
                    camposActualizarRegistro.Add(New CLS_FieldValues("Observaciones3", .Observaciones3, ModEnums.FieldType.STRING))
                    camposActualizarRegistro.Add(New CLS_FieldValues("Observaciones4", .Observaciones4, ModEnums.FieldType.STRING))
                    camposActualizarRegistro.Add(New CLS_FieldValues("Observaciones5", .Observaciones5, ModEnums.FieldType.STRING))

                    '-- PARAMETROS
                    Dim TipoRecibo As New CLS_MAESTRA
                    ' The lookup object uses ho as its connection string, while the insert itself
                    ' uses this class's ConnectionString. The two may therefore point at different
                    ' databases.
                    TipoRecibo.ConnectionString = ho
                    ' The name returned for eBook_gMaestra is assigned to hm, which also keeps it
                    ' after this method ends.
                    hm = TipoRecibo.GetHeaderTableName("eBook_gMaestra")
                    ' When hm is Nothing, empty or only whitespace, nothing is inserted. Control
                    ' then falls through to the final Return Nothing, which yields 0.
                    If Not String.IsNullOrWhiteSpace(hm) Then
                        ' The target table passed here is the literal eBook_gMaestra, not the
                        ' value in hm. The third argument is passed as Nothing.
                        Return Functions.InsertinBook("eBook_gMaestra", camposActualizarRegistro, Nothing, ConnectionString)
                    End If

                End With
            End If
        Catch ex As Exception
            ' Any failure, including one from the lookup or the insert, is rethrown as a new plain
            ' Exception carrying only the original message. The original exception type and stack
            ' trace do not reach the caller.
            Throw New Exception(ex.Message)
        End Try
        ' Reached for null input or a blank header table name. In both cases the method returns 0.
        Return Nothing
    End Function
#End Region
End Class
End Namespace
