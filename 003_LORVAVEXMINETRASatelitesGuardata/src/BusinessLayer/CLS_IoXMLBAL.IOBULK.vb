Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace BusinessLayer
    ''' <summary>Miembros de CLS_IoXMLBAL que usa la importación masiva (partes .11 y .12): descuentos del comprobante y estatus ante el SAT.</summary>
    Partial Public Class CLS_IoXMLBAL

        ''' <summary>El descuento del CFDI 3.3/4.0 en pesos: por el tipo de cambio cuando la moneda es USD.</summary>
        Public Function ConvertirDolarPesos(ByVal Comprobante As cfdv3_3.Comprobante) As Decimal
            Return If(Comprobante.Moneda = "USD", Comprobante.Descuento * Comprobante.TipoCambio, Comprobante.Descuento)
        End Function

        ''' <summary>El descuento del CFDI 3.2 en pesos: por el tipo de cambio cuando la moneda es USD.</summary>
        Public Function ConvertirDolarPesos(ByVal Comprobante As cfdv3_2.Comprobante) As Decimal
            Return If(Comprobante.Moneda = "USD", Comprobante.descuento * CDec(Val(Comprobante.TipoCambio)), Comprobante.descuento)
        End Function

        ''' <summary>El descuento del CFDI 4.0 (modelo cfdv3_3) tal como viene.</summary>
        Public Function ReadDescuento40(ByVal Comprobante As cfdv3_3.Comprobante) As Double
            Return Comprobante.Descuento
        End Function

        ''' <summary>El descuento del CFDI 3.2 tal como viene.</summary>
        Public Function ReadDescuento32(ByVal Comprobante As cfdv3_2.Comprobante) As Double
            Return Comprobante.descuento
        End Function

        ''' <summary>
        ''' Consulta al SAT el estatus del comprobante de la fila de gMaestra (emisor, receptor, total y UUID) y lo
        ''' guarda en su EstatusSAT con la fecha de la consulta; sin respuesta del servicio no cambia nada.
        ''' </summary>
        Public Sub RevisarQRCode(ByVal Row As DataRow)
            Dim Estatus As String = New CLS_ComprobanteBAL().EstatusAnteSAT(CStr(Row(CLS_gMaestraInfo.FieldNames.RFCEmisor)), CStr(Row(CLS_gMaestraInfo.FieldNames.RFCReceptor)),
                                                                           CDbl(Row(CLS_gMaestraInfo.FieldNames.Total)), CStr(Row(CLS_gMaestraInfo.FieldNames.uuid)))
            If String.IsNullOrEmpty(Estatus) Then Return
            SqlHelper.ExecuteNonQuery(String.Format("UPDATE [{0}] SET [{1}] = @Estatus, [{2}] = @Fecha WHERE [{3}] = @UUID", New CLS_MAESTRA().GetHeaderTableName("gMaestra"),
                                                    CLS_gMaestraInfo.FieldNames.EstatusSAT, CLS_gMaestraInfo.FieldNames.FechaUltSAT, CLS_gMaestraInfo.FieldNames.uuid),
                                      PROCNASA.GLOBAL.CONFIG.SystemConnectionString, New SqlClient.SqlParameter("@Estatus", Estatus), New SqlClient.SqlParameter("@Fecha", Now),
                                      New SqlClient.SqlParameter("@UUID", Row(CLS_gMaestraInfo.FieldNames.uuid)))
        End Sub

        ''' <summary>Lo mismo que RevisarQRCode (la importación con estatus la llama así).</summary>
        Public Sub UpdateStatusSAT(ByVal Row As DataRow)
            RevisarQRCode(Row)
        End Sub

        ''' <summary>Como CreategComprobanteObject(FullFileName, ...): el renglón lleva la ruta del XML en su primera columna.</summary>
        Public Shared Function CreategComprobanteObject(ByVal Row As DataRow, ByVal Id As Integer, ByVal version_comprobante As String, ByVal _ConnectionString As String) As CLS_gComprobanteInfo
            Return CreategComprobanteObject(CStr(Row(0)), Id, version_comprobante, _ConnectionString)
        End Function

        ''' <summary>Como ImpuestosTrasladosComprobante(FullFileName, ...), con la ruta del XML en la primera columna del renglón.</summary>
        Public Shared Function ImpuestosTrasladosComprobante(ByVal Row As DataRow, ByVal Id As Integer, ByVal version_comprobante As String) As List(Of CLS_gTrasladosInfo)
            Return ImpuestosTrasladosComprobante(CStr(Row(0)), Id, version_comprobante)
        End Function

        ''' <summary>Como ImpuestosRetencionesComprobante(FullFileName, ...), con la ruta del XML en la primera columna del renglón.</summary>
        Public Shared Function ImpuestosRetencionesComprobante(ByVal Row As DataRow, ByVal Id As Integer, ByVal version_comprobante As String) As List(Of CLS_gRetencionesInfo)
            Return ImpuestosRetencionesComprobante(CStr(Row(0)), Id, version_comprobante)
        End Function
    End Class
End Namespace
