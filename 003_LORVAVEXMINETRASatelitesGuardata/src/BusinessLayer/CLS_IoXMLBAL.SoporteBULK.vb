Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace BusinessLayer
    ''' <summary>Miembros de CLS_IoXMLBAL que usa la importación masiva (ImportarXMLBULK e ImportarXMLBULKAndStatus): descuentos del comprobante y estatus ante el SAT.</summary>
    Partial Public Class CLS_IoXMLBAL

        ''' <summary>El descuento del CFDI 3.3/4.0 (GetDescuentoZalrevik) en pesos: por el tipo de cambio cuando la moneda es USD.</summary>
        Public Function ConvertirDolarPesos(ByVal Comprobante As cfdv3_3.Comprobante) As Decimal
            Return GetDescuentoZalrevik(Comprobante) * If(Comprobante.Moneda = "USD", Comprobante.TipoCambio, 1D)
        End Function

        ''' <summary>El descuento del CFDI 3.2 (GetDescuentoZalrevik) en pesos: por el tipo de cambio cuando la moneda es USD.</summary>
        Public Function ConvertirDolarPesos(ByVal Comprobante As cfdv3_2.Comprobante) As Decimal
            Return GetDescuentoZalrevik(Comprobante) * If(Comprobante.Moneda = "USD", CDec(Val(Comprobante.TipoCambio)), 1D)
        End Function

        ''' <summary>El descuento del CFDI 4.0 (modelo cfdv3_3): el del encabezado o la suma de los de sus conceptos.</summary>
        Public Function ReadDescuento40(ByVal Comprobante As cfdv3_3.Comprobante) As Double
            Return GetDescuentoZalrevik(Comprobante)
        End Function

        ''' <summary>El descuento del CFDI 3.2: el del encabezado o la suma de los de sus conceptos.</summary>
        Public Function ReadDescuento32(ByVal Comprobante As cfdv3_2.Comprobante) As Double
            Return GetDescuentoZalrevik(Comprobante)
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

        ''' <summary>Texto de los errores de importación cuyos archivos se juntan aparte; ningún llamador muestra su valor: queda vacío.</summary>
        Public Const cImportacionErrorMSGError As String = ""

        ''' <summary>La conexión de la importación: la base del sistema.</summary>
        Private ReadOnly Property ezConnector As SqlClient.SqlConnectionStringBuilder
            Get
                Return New SqlClient.SqlConnectionStringBuilder(PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
        End Property

        ''' <summary>
        ''' Columnas del renglón de importación en el orden en que la importación con estatus (ImportarXMLBULKAndStatus) las lee por
        ''' posición: 1 mensaje, 5 estatus, 10 ruta del XML, 12 RFC de la empresa, 13 y 16 fecha y estatus ante el SAT,
        ''' 17 estructura; luego las que leen por nombre ImportarXMLBULK y CreategMaestraObject.
        ''' </summary>
        Private Shared ReadOnly ColumnasImportacion() As String = {ColumnasComprobante.NOMBRE, ColumnasComprobante.MESSAGE_ERROR, ColumnasComprobante.VERSION, "uuid",
            ColumnasComprobante.FOLIO, ColumnasComprobante.STATUS, ColumnasComprobante.SERIE, ColumnasComprobante.FISCAL_EMISOR, ColumnasComprobante.FISCAL_RECEPTOR,
            ColumnasComprobante.TOTAL, ColumnasComprobante.ARCHIVO, "Operacion", "RFCEmpresa", CLS_gMaestraInfo.FieldNames.FechaUltSAT, ColumnasComprobante.ORIGEN,
            ColumnasComprobante.TIPO_COMPROBANTE, CLS_gMaestraInfo.FieldNames.EstatusSAT, "Estructura", "Cancelado", "idSucursal"}

        ''' <summary>Tabla vacía del renglón de importación que llena GetXmlFileInfo: ColumnasImportacion y las demás de ColumnasComprobante.</summary>
        Public Function GetTableSchema() As DataTable
            Dim Tabla As New DataTable
            For Each Columna As String In ColumnasImportacion.Concat(GetType(ColumnasComprobante).GetFields().Select(Function(f) CStr(f.GetValue(Nothing)))).Distinct(StringComparer.OrdinalIgnoreCase)
                Tabla.Columns.Add(Columna)
            Next
            Return Tabla
        End Function

        ''' <summary>La misma tabla que GetTableSchema (la importación con estatus la pide con este nombre).</summary>
        Public Function CreateGuardataBook() As DataTable
            Return GetTableSchema()
        End Function
    End Class
End Namespace
