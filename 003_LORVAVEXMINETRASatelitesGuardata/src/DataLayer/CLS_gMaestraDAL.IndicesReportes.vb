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
                ' The field names are formatted into the statement text, and the date,
                ' acknowledgement and uuid values go in as parameters. The row count is compared
                ' with zero, so True means at least one row with that uuid was marked; an unknown
                ' uuid gives False rather than an error.
                Return SqlHelper.ExecuteNonQuery(String.Format("UPDATE [{0}] SET [{1}] = 1, [{2}] = @FechaCancelacion, [{3}] = @AcuseCancelado WHERE [{4}] = @uuid", TablaMaestra(),
                                                               CLS_gMaestraInfo.FieldNames.Cancelado, CLS_gMaestraInfo.FieldNames.FechaCancelacion, CLS_gMaestraInfo.FieldNames.AcuseCancelado, CLS_gMaestraInfo.FieldNames.uuid),
                                                 ConnectionString, New SqlParameter("@FechaCancelacion", MaestraInfo.FechaCancelacion), New SqlParameter("@AcuseCancelado", MaestraInfo.AcuseCancelado),
                                                 New SqlParameter("@uuid", MaestraInfo.uuid)) > 0
            Catch ex As Exception
                ' Any failure is rethrown as a plain Exception that carries only the original
                ' message, so callers see a generic exception type here and in every method below
                ' that uses the same catch.
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>Guarda el cambio de estatus del comprobante (por ID): Cancelado, Informacion, IsValid y la fecha del cambio.</summary>
        Public Function ActualizarFechaCambioEstatus(ByVal gMaestraInfo As CLS_gMaestraInfo) As Boolean
            Try
                ' FechaCambioEstatus takes GETDATE(), the database server's clock rather than the
                ' application's. Cancelado is written from the object here, so it can also be set
                ' back to 0, unlike CancelOnSatellite. True means a row with that ID existed.
                Return SqlHelper.ExecuteNonQuery(String.Format("UPDATE [{0}] SET [{1}] = @Cancelado, [{2}] = @Informacion, [{3}] = @IsValid, [{4}] = GETDATE() WHERE [{5}] = @ID", TablaMaestra(),
                                                               CLS_gMaestraInfo.FieldNames.Cancelado, CLS_gMaestraInfo.FieldNames.Informacion, CLS_gMaestraInfo.FieldNames.IsValid, CLS_gMaestraInfo.FieldNames.FechaCambioEstatus, CLS_gMaestraInfo.FieldNames.ID),
                                                 ConnectionString, New SqlParameter("@Cancelado", gMaestraInfo.Cancelado), New SqlParameter("@Informacion", gMaestraInfo.Informacion),
                                                 New SqlParameter("@IsValid", gMaestraInfo.IsValid), New SqlParameter("@ID", gMaestraInfo.ID)) > 0
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>Tabla vacía con las columnas del libro: las del detalle si tipo es "D" o "Detalle", si no las del encabezado.</summary>
        Public Function GetTableSchemaG(ByVal Book As String, ByVal tipo As String) As DataTable
            Try
                Dim oBook As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
                ' The comparison is exact and case-sensitive, so "D" or "Detalle" selects the
                ' detail table, while "d", "detalle", Nothing or any other text falls through to
                ' the header table.
                Dim sTabla As String = If(tipo = "D" OrElse tipo = "Detalle", oBook.GetDetailTableName(Book), oBook.GetHeaderTableName(Book))
                ' An empty or missing table name means the book was not found, and the exception
                ' raised here reaches the outer catch and is rethrown with the same message.
                If String.IsNullOrEmpty(sTabla) Then Throw New Exception(String.Format("El libro {0} no está en el catálogo", Book))
                ' TOP 0 returns no rows but still brings back the column schema, so the caller
                ' gets an empty DataTable with the book's columns.
                Return SqlHelper.ExecuteDatatable(String.Format("SELECT TOP 0 * FROM [{0}]", sTabla), ConnectionString)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>Una página (Numero_pagina desde 1, TamañoPagina filas) de los comprobantes del origen timbrados entre las fechas, por ID.</summary>
        Public Function Comprobantes_Sat_Paginado(ByVal Numero_pagina As String, ByVal TamañoPagina As String, ByVal Count As Integer, ByVal Fecha_inicial As Date, ByVal fecha_final As Date, ByVal origen As String) As DataTable
            Try
                ' Row numbers are assigned over the filtered set in ID order, so pages stay stable
                ' between calls. The @To bound is the day after fecha_final with a strict <, which
                ' includes the whole final day. For example, page 3 of size 20 gives @Desde =
                ' (3-1)*20+1 = 41 and @Hasta = 3*20 = 60. Non-numeric page text makes CInt throw,
                ' and the catch rethrows it.
                Return SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM (SELECT *, ROW_NUMBER() OVER (ORDER BY [{0}]) AS NumFila FROM [{1}] WHERE [{2}] >= @From AND [{2}] < @To AND [{3}] = @Origen) Pagina WHERE NumFila BETWEEN @Desde AND @Hasta ORDER BY NumFila",
                                                                CLS_gMaestraInfo.FieldNames.ID, TablaMaestra(), CLS_gMaestraInfo.FieldNames.FechaTimbrado, CLS_gMaestraInfo.FieldNames.Origen), ConnectionString,
                                                  New SqlParameter("@From", Fecha_inicial.Date), New SqlParameter("@To", fecha_final.Date.AddDays(1)), New SqlParameter("@Origen", origen),
                                                  New SqlParameter("@Desde", (CInt(Numero_pagina) - 1) * CInt(TamañoPagina) + 1), New SqlParameter("@Hasta", CInt(Numero_pagina) * CInt(TamañoPagina)))
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

#Region "Índices"
        ''' <summary>
        ''' This either returns True or throws, so it never returns False. The statement has no
        ''' existence check, so creating an index that already exists comes back as the server's
        ''' error rethrown.
        ''' </summary>
        Private Function CrearIndice(ByVal Sql As String) As Boolean
            Try
                SqlHelper.ExecuteNonQuery(Sql, ConnectionString)
                Return True
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' The name combines the master table and Nombre, and the columns are bracketed in the
        ''' order given. For example, Nombre "ResumenAnual" on table T gives CREATE INDEX
        ''' [IX_T_ResumenAnual] ON [T] ([c1], [c2], [c3]). The column order is the key order of the
        ''' index.
        ''' </summary>
        Private Function QueryIndice(ByVal Nombre As String, ByVal ParamArray Columnas() As String) As String
            Dim sTabla As String = TablaMaestra()
            Return String.Format("CREATE INDEX [IX_{0}_{1}] ON [{0}] ({2})", sTabla, Nombre, String.Join(", ", Columnas.Select(Function(c) "[" & c & "]")))
        End Function

        ''' <summary>
        ''' Each Create method runs the text from its matching public Build method, and the Build
        ''' methods only return the SQL, so the statement can be read without executing it.
        ''' </summary>
        Public Function CreateAnioMesOrigenIndex() As Boolean
            Return CrearIndice(BuidQueryAnioMesOrigenIndex())
        End Function

        Public Function BuidQueryAnioMesOrigenIndex() As String
            ' Year leads, then month and origin, matching the year, month and origin columns the
            ' report queries below group on.
            Return QueryIndice("AnioMesOrigen", CLS_gMaestraInfo.FieldNames.Año, CLS_gMaestraInfo.FieldNames.Mes, CLS_gMaestraInfo.FieldNames.Origen)
        End Function

        Public Function CreateResumenAnualIndex() As Boolean
            Return CrearIndice(BuildQueryResumenAnualIndex())
        End Function

        Public Function BuildQueryResumenAnualIndex() As String
            ' The key is year, origin and comprobante type; the summary report below also groups
            ' by these.
            Return QueryIndice("ResumenAnual", CLS_gMaestraInfo.FieldNames.Año, CLS_gMaestraInfo.FieldNames.Origen, CLS_gMaestraInfo.FieldNames.TipoComprobante)
        End Function

        Public Function CreateComprobantesImportadosIndex() As Boolean
            Return CrearIndice(BuildQueryComprobantesImportadosIndex())
        End Function

        Public Function BuildQueryComprobantesImportadosIndex() As String
            ' The key is origin followed by uuid; uuid is also the column CancelOnSatellite
            ' matches on.
            Return QueryIndice("ComprobantesImportados", CLS_gMaestraInfo.FieldNames.Origen, CLS_gMaestraInfo.FieldNames.uuid)
        End Function

        Public Function CreateComprobantesConPagoIndex() As Boolean
            Return CrearIndice(BuildQueryComprobantesConPagoIndex())
        End Function

        Public Function BuildQueryComprobantesConPagoIndex() As String
            ' The key is payment method followed by payment date.
            Return QueryIndice("ComprobantesConPago", CLS_gMaestraInfo.FieldNames.MetodoDePago, CLS_gMaestraInfo.FieldNames.FechaPago)
        End Function
#End Region

#Region "Reportes"
        ''' <summary>FROM de la maestra (m) con sus comprobantes (c) y conceptos (d) del libro gComprobanteENC.</summary>
        Private Function FromConConceptos() As String
            ' A new CLS_MAESTRA is created on each call to look up the header and detail tables of
            ' the comprobante book. The joins are inner joins: master m to comprobante c on
            ' c.IdgMaestra = m.ID, then to concept d on d.ComprobanteId = c.Id. Masters without a
            ' comprobante or without concept lines are therefore dropped.
            Dim Book As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
            Return String.Format("FROM [{0}] m INNER JOIN [{1}] c ON c.[{2}] = m.[{3}] INNER JOIN [{4}] d ON d.[{5}] = c.[{6}]", TablaMaestra(),
                                 Book.GetHeaderTableName(CLS_gComprobanteDAL.m_BookName), CLS_gComprobanteInfo.FieldNames.IdgMaestra, CLS_gMaestraInfo.FieldNames.ID,
                                 Book.GetDetailTableName(CLS_gComprobanteDAL.m_BookName), CLS_gComprobanteDetalleInfo.FieldNames.ComprobanteId, CLS_gComprobanteInfo.FieldNames.Id)
        End Function

        ''' <summary>Los 100 RFC con más importe del origen dado, por año y mes.</summary>
        Private Function Top100PorRFC(ByVal Origen As String, ByVal RFC As String, ByVal RazonSocial As String) As String
            ' TOP 100 applies after grouping by year, month, RFC and name across all periods, so
            ' the result is the 100 largest groups overall, not 100 per month. The same RFC can
            ' appear once for each month. Origen is placed in the text as a quoted literal.
            Return String.Format("SELECT TOP 100 m.[Año] AS Anio, m.Mes, m.[{0}], m.[{1}], COUNT(*) AS Comprobantes, SUM(m.Total) AS Total FROM [{2}] m WHERE m.Origen = '{3}' GROUP BY m.[Año], m.Mes, m.[{0}], m.[{1}] ORDER BY SUM(m.Total) DESC",
                                 RFC, RazonSocial, TablaMaestra(), Origen)
        End Function

        ''' <summary>Los 100 productos con más importe del origen dado, por año y mes.</summary>
        Private Function Top100PorProducto(ByVal Origen As String) As String
            ' Quantity and amount are summed from the concept lines, grouped by product code and
            ' description within year and month. Two descriptions for the same code therefore form
            ' separate groups.
            Return String.Format("SELECT TOP 100 m.[Año] AS Anio, m.Mes, d.NoIdentificacion, d.Descripcion, SUM(d.Cantidad) AS Cantidad, SUM(d.Importe) AS Importe {0} WHERE m.Origen = '{1}' GROUP BY m.[Año], m.Mes, d.NoIdentificacion, d.Descripcion ORDER BY SUM(d.Importe) DESC",
                                 FromConConceptos(), Origen)
        End Function

        ''' <summary>Comprobantes con sus conceptos; se filtra por Anio, Mes y Origen.</summary>
        Public Function GetFacturasDetallado(ByVal Satellite As Integer, ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsComprobante As CLS_gComprobanteInfo.FieldNames, ByVal FieldsComprobanteDet As CLS_gComprobanteDetalleInfo.FieldNames) As String
            ' The text ends with the joins and has no WHERE, and each row is one concept line, so
            ' the master columns repeat for every concept of a comprobante.
            Return "SELECT m.[Año] AS Anio, m.Mes, m.Origen, m.uuid, m.Serie, m.Folio, m.FechaTimbrado, m.RFCEmisor, m.RazonSocialEmisor, m.RFCReceptor, m.RazonSocialReceptor, m.Total, " &
                   "d.NoIdentificacion, d.Descripcion, d.Cantidad, d.ValorUnitario, d.Importe " & FromConConceptos()
        End Function

        ''' <summary>Número e importes de los comprobantes por año, mes, origen y tipo.</summary>
        Public Function GetReporteFacturasResumen(ByVal Satellite As Integer, ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsComprobante As CLS_gComprobanteInfo.FieldNames) As String
            ' There is no filter here, so every master row counts, grouped by year, month, origin
            ' and type, with totals taken from the master's own Subtotal, Iva and Total.
            Return String.Format("SELECT m.[Año] AS Anio, m.Mes, m.Origen, m.TipoComprobante, COUNT(*) AS Comprobantes, SUM(m.Subtotal) AS Subtotal, SUM(m.Iva) AS Iva, SUM(m.Total) AS Total FROM [{0}] m GROUP BY m.[Año], m.Mes, m.Origen, m.TipoComprobante", TablaMaestra())
        End Function

        Public Function GetReporteGetVentasCliente_100(ByVal Satellite As Integer, ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsComprobante As CLS_gComprobanteInfo.FieldNames) As String
            ' For origin "Clientes" the ranking is by the receptor's RFC and name.
            Return Top100PorRFC("Clientes", CLS_gMaestraInfo.FieldNames.RFCReceptor, CLS_gMaestraInfo.FieldNames.RazonSocialReceptor)
        End Function

        Public Function GetReporteGetComprasProveedor_100(ByVal Satellite As Integer, ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsComprobante As CLS_gComprobanteInfo.FieldNames) As String
            ' For origin "Proveedores" the ranking is by the emisor's RFC and name.
            Return Top100PorRFC("Proveedores", CLS_gMaestraInfo.FieldNames.RFCEmisor, CLS_gMaestraInfo.FieldNames.RazonSocialEmisor)
        End Function

        Public Function GetReporteGetComprasProducto_100(ByVal Satellite As Integer, ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsComprobante As CLS_gComprobanteInfo.FieldNames, ByVal FieldsComprobanteDet As CLS_gComprobanteDetalleInfo.FieldNames) As String
            ' Purchases by product use the "Proveedores" rows through the concept join.
            Return Top100PorProducto("Proveedores")
        End Function

        Public Function GetReporteGetVentasProducto_100(ByVal Satellite As Integer, ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames) As String
            ' Sales by product use the "Clientes" rows through the concept join.
            Return Top100PorProducto("Clientes")
        End Function
        ''' <summary>SQL del reporte de recibos de nómina duplicados. El texto no está en el repositorio y queda vacío (el README lo lista).</summary>
        Public Function GetRecibosDuplicados(ByVal Satellite As Integer, ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsComprobante As CLS_gComprobanteInfo.FieldNames, ByVal FieldsRecibo As CLS_ReciboInfo.FieldNames) As String
            Return String.Empty
        End Function

        ''' <summary>SQL del reporte de nómina de los trabajadores para Excel. El texto no está en el repositorio y queda vacío (el README lo lista).</summary>
        Public Function GetNominaExcel(ByVal Satellite As Integer, ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsComprobante As CLS_gComprobanteInfo.FieldNames, ByVal FieldsRecibo As CLS_ReciboInfo.FieldNames) As String
            Return String.Empty
        End Function

        ''' <summary>SQL del listado de pagos de clientes o proveedores (por comprobante o por complemento de pago). El texto no está en el repositorio y queda vacío (el README lo lista).</summary>
        Public Function GetPagosProveedoresClientes(ByVal Satellite As Integer, ByVal Origen As String, ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsPagosPago As CLS_Pago.FieldNames, ByVal FieldsDocumenRel As CLS_DoctoRelacionado.FieldNames) As String
            Return String.Empty
        End Function
#End Region

    End Class
End Namespace
