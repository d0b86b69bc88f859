Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
    ''' <summary>Cancelación en el satélite, índices de la maestra y consultas de los reportes automáticos que llama CLS_gMaestraBAL.</summary>
    Partial Public Class CLS_gMaestraDAL

        ''' <summary>Marca cancelado el comprobante (por uuid) con su fecha y acuse de cancelación; True si lo encontró.</summary>
        Public Function CancelOnSatellite(ByVal MaestraInfo As CLS_gMaestraInfo, ByVal FieldName As CLS_gMaestraInfo.FieldNames) As Boolean
            Try
                Return SqlHelper.ExecuteNonQuery(String.Format("UPDATE [{0}] SET [{1}] = 1, [{2}] = @FechaCancelacion, [{3}] = @AcuseCancelado WHERE [{4}] = @uuid", TablaMaestra(),
                                                               CLS_gMaestraInfo.FieldNames.Cancelado, CLS_gMaestraInfo.FieldNames.FechaCancelacion, CLS_gMaestraInfo.FieldNames.AcuseCancelado, CLS_gMaestraInfo.FieldNames.uuid),
                                                 ConnectionString, New SqlParameter("@FechaCancelacion", MaestraInfo.FechaCancelacion), New SqlParameter("@AcuseCancelado", MaestraInfo.AcuseCancelado),
                                                 New SqlParameter("@uuid", MaestraInfo.uuid)) > 0
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

#Region "Índices"
        Private Function CrearIndice(ByVal Sql As String) As Boolean
            Try
                SqlHelper.ExecuteNonQuery(Sql, ConnectionString)
                Return True
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        Private Function QueryIndice(ByVal Nombre As String, ByVal ParamArray Columnas() As String) As String
            Dim sTabla As String = TablaMaestra()
            Return String.Format("CREATE INDEX [IX_{0}_{1}] ON [{0}] ({2})", sTabla, Nombre, String.Join(", ", Columnas.Select(Function(c) "[" & c & "]")))
        End Function

        Public Function CreateAnioMesOrigenIndex() As Boolean
            Return CrearIndice(BuidQueryAnioMesOrigenIndex())
        End Function

        Public Function BuidQueryAnioMesOrigenIndex() As String
            Return QueryIndice("AnioMesOrigen", CLS_gMaestraInfo.FieldNames.Año, CLS_gMaestraInfo.FieldNames.Mes, CLS_gMaestraInfo.FieldNames.Origen)
        End Function

        Public Function CreateResumenAnualIndex() As Boolean
            Return CrearIndice(BuildQueryResumenAnualIndex())
        End Function

        Public Function BuildQueryResumenAnualIndex() As String
            Return QueryIndice("ResumenAnual", CLS_gMaestraInfo.FieldNames.Año, CLS_gMaestraInfo.FieldNames.Origen, CLS_gMaestraInfo.FieldNames.TipoComprobante)
        End Function

        Public Function CreateComprobantesImportadosIndex() As Boolean
            Return CrearIndice(BuildQueryComprobantesImportadosIndex())
        End Function

        Public Function BuildQueryComprobantesImportadosIndex() As String
            Return QueryIndice("ComprobantesImportados", CLS_gMaestraInfo.FieldNames.Origen, CLS_gMaestraInfo.FieldNames.uuid)
        End Function

        Public Function CreateComprobantesConPagoIndex() As Boolean
            Return CrearIndice(BuildQueryComprobantesConPagoIndex())
        End Function

        Public Function BuildQueryComprobantesConPagoIndex() As String
            Return QueryIndice("ComprobantesConPago", CLS_gMaestraInfo.FieldNames.MetodoDePago, CLS_gMaestraInfo.FieldNames.FechaPago)
        End Function
#End Region

#Region "Reportes"
        ''' <summary>FROM de la maestra (m) con sus comprobantes (c) y conceptos (d) del libro gComprobanteENC.</summary>
        Private Function FromConConceptos() As String
            Dim Book As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
            Return String.Format("FROM [{0}] m INNER JOIN [{1}] c ON c.[{2}] = m.[{3}] INNER JOIN [{4}] d ON d.[{5}] = c.[{6}]", TablaMaestra(),
                                 Book.GetHeaderTableName(CLS_gComprobanteDAL.m_BookName), CLS_gComprobanteInfo.FieldNames.IdgMaestra, CLS_gMaestraInfo.FieldNames.ID,
                                 Book.GetDetailTableName(CLS_gComprobanteDAL.m_BookName), CLS_gComprobanteDetalleInfo.FieldNames.ComprobanteId, CLS_gComprobanteInfo.FieldNames.Id)
        End Function

        ''' <summary>Los 100 RFC con más importe del origen dado, por año y mes.</summary>
        Private Function Top100PorRFC(ByVal Origen As String, ByVal RFC As String, ByVal RazonSocial As String) As String
            Return String.Format("SELECT TOP 100 m.[Año] AS Anio, m.Mes, m.[{0}], m.[{1}], COUNT(*) AS Comprobantes, SUM(m.Total) AS Total FROM [{2}] m WHERE m.Origen = '{3}' GROUP BY m.[Año], m.Mes, m.[{0}], m.[{1}] ORDER BY SUM(m.Total) DESC",
                                 RFC, RazonSocial, TablaMaestra(), Origen)
        End Function

        ''' <summary>Los 100 productos con más importe del origen dado, por año y mes.</summary>
        Private Function Top100PorProducto(ByVal Origen As String) As String
            Return String.Format("SELECT TOP 100 m.[Año] AS Anio, m.Mes, d.NoIdentificacion, d.Descripcion, SUM(d.Cantidad) AS Cantidad, SUM(d.Importe) AS Importe {0} WHERE m.Origen = '{1}' GROUP BY m.[Año], m.Mes, d.NoIdentificacion, d.Descripcion ORDER BY SUM(d.Importe) DESC",
                                 FromConConceptos(), Origen)
        End Function

        ''' <summary>Comprobantes con sus conceptos; se filtra por Anio, Mes y Origen.</summary>
        Public Function GetFacturasDetallado(ByVal Satellite As Integer, ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsComprobante As CLS_gComprobanteInfo.FieldNames, ByVal FieldsComprobanteDet As CLS_gComprobanteDetalleInfo.FieldNames) As String
            Return "SELECT m.[Año] AS Anio, m.Mes, m.Origen, m.uuid, m.Serie, m.Folio, m.FechaTimbrado, m.RFCEmisor, m.RazonSocialEmisor, m.RFCReceptor, m.RazonSocialReceptor, m.Total, " &
                   "d.NoIdentificacion, d.Descripcion, d.Cantidad, d.ValorUnitario, d.Importe " & FromConConceptos()
        End Function

        ''' <summary>Número e importes de los comprobantes por año, mes, origen y tipo.</summary>
        Public Function GetReporteFacturasResumen(ByVal Satellite As Integer, ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsComprobante As CLS_gComprobanteInfo.FieldNames) As String
            Return String.Format("SELECT m.[Año] AS Anio, m.Mes, m.Origen, m.TipoComprobante, COUNT(*) AS Comprobantes, SUM(m.Subtotal) AS Subtotal, SUM(m.Iva) AS Iva, SUM(m.Total) AS Total FROM [{0}] m GROUP BY m.[Año], m.Mes, m.Origen, m.TipoComprobante", TablaMaestra())
        End Function

        Public Function GetReporteGetVentasCliente_100(ByVal Satellite As Integer, ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsComprobante As CLS_gComprobanteInfo.FieldNames) As String
            Return Top100PorRFC("Clientes", CLS_gMaestraInfo.FieldNames.RFCReceptor, CLS_gMaestraInfo.FieldNames.RazonSocialReceptor)
        End Function

        Public Function GetReporteGetComprasProveedor_100(ByVal Satellite As Integer, ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsComprobante As CLS_gComprobanteInfo.FieldNames) As String
            Return Top100PorRFC("Proveedores", CLS_gMaestraInfo.FieldNames.RFCEmisor, CLS_gMaestraInfo.FieldNames.RazonSocialEmisor)
        End Function

        Public Function GetReporteGetComprasProducto_100(ByVal Satellite As Integer, ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsComprobante As CLS_gComprobanteInfo.FieldNames, ByVal FieldsComprobanteDet As CLS_gComprobanteDetalleInfo.FieldNames) As String
            Return Top100PorProducto("Proveedores")
        End Function

        Public Function GetReporteGetVentasProducto_100(ByVal Satellite As Integer, ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames) As String
            Return Top100PorProducto("Clientes")
        End Function
#End Region

    End Class
End Namespace
