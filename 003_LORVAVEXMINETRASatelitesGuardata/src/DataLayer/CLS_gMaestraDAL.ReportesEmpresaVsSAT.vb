' Builds T-SQL text for yearly income and expense reports, a monthly credit-note and withholding
' batch, and a payments-to-invoices listing, and returns that text for callers to execute. It also
' runs one lookup of a single record by UUID and creates two empty DataTable layouts for
' reconciliation results. Each builder first turns book names into physical table names through
' CLS_MAESTRA.GetHeaderTableName, then joins them into SQL with String.Format and a StringBuilder.
' The methods share no state except that GetEntityObjectsByUUID writes the resolved table name
' into hm, so they can be called in any order.
Imports System.Text
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.Procesos
Imports LORVAVEX.MINETRA.CoreFoundation.eFacturas.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Utilities
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PRONASA.Library
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.Entities
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer

Namespace DataLayer



    Partial Public Class CLS_gMaestraDAL

#Region "GetTable"




#End Region


        ''' <summary>
        ''' Returns one SELECT, without running it, that groups non-cancelled rows by origin,
        ''' issuer, receiver, voucher type and year. Column names come from FieldMaestra, but GROUP
        ''' BY and several CASE tests use literal names such as Origen and TipoComprobante. Every
        ''' non-aggregated selected column must appear in GROUP BY, so a FieldNames value that
        ''' differs from its literal name would make SQL Server reject the query.
        ''' </summary>
        Public Function GerReporteClientSuplierGenericScript(Satellite As Integer, ByVal FieldMaestra As CLS_gMaestraInfo.FieldNames) As String

            Try

                Dim daoMaestra As New CLS_MAESTRA

                Dim table As String = String.Empty

                ' When Satellite = 1, the book name goes through String.Format("{0}", ...), which
                ' produces its string form; otherwise it is passed to GetHeaderTableName directly.
                If Satellite = 1 Then


                    table = daoMaestra.GetHeaderTableName(String.Format("{0}", gBook.RecepcionPagos))

                Else

                    table = daoMaestra.GetHeaderTableName(gBook.RecepcionPagos)

                End If

                Dim Query As New StringBuilder
                Query.AppendLine(String.Format("Select M.{0}, M.{1},", FieldMaestra.TipoComprobante, FieldMaestra.Origen))
                Query.AppendLine(String.Format("IIF(M.{0} = 'CLIENTE', M.RFCReceptor, M.{1}) as 'RFC',", FieldMaestra.Origen, FieldMaestra.RFCEmisor))
                Query.AppendLine(String.Format("M.{0},", FieldMaestra.RFCReceptor))
                Query.AppendLine("M.RFCEmisor, M.RazonSocialEmisor,")
                Query.AppendLine(String.Format("IIF(M.{0} = 'CLIENTE', M.RazonSocialReceptor, M.{1}) as 'Razon_Social',", FieldMaestra.Origen, FieldMaestra.RazonSocialEmisor))
                Query.AppendLine(String.Format("M.{0},", FieldMaestra.RazonSocialReceptor))
                ' Each monthly column adds Total only for CLIENTE rows whose date falls in that
                ' month. For example, a March CLIENTE row with Total 100 adds 100 to Mar_Ingreso,
                ' while a supplier row adds 0 to every month column.
                Query.AppendLine(String.Format("Sum(Case When Month(M.{0}) = 1 Then IIF(M.Origen = 'CLIENTE', M.Total,0) ELSE 0 END) as 'Ene_Ingreso',", FieldMaestra.Mes))
                Query.AppendLine(String.Format("Sum(Case When Month(M.{0}) = 2 Then IIF(M.Origen = 'CLIENTE', M.Total, 0) ELSE 0 END) as 'Feb_Ingreso',", FieldMaestra.Mes))
                Query.AppendLine(String.Format("Sum(Case When Month(M.{0}) = 3 Then IIF(M.Origen = 'CLIENTE', M.Total, 0)ELSE 0 END) as 'Mar_Ingreso',", FieldMaestra.Mes))
                Query.AppendLine(String.Format("Sum(Case When Month(M.{0}) = 4 Then IIF(M.Origen = 'CLIENTE',M.Total, 0) ELSE 0 END) as 'Abr_Ingreso',", FieldMaestra.Mes))
                Query.AppendLine(String.Format("Sum(Case When Month(M.{0}) = 5 Then IIF(M.Origen = 'CLIENTE', M.Total, 0) ELSE 0 END) as 'May_Ingreso',", FieldMaestra.Mes))
                Query.AppendLine(String.Format("Sum(Case When Month(M.{0}) = 6 Then IIF(M.Origen = 'CLIENTE', M.Total, 0) ELSE 0 END) as 'Jun_Ingreso',", FieldMaestra.Mes))
                Query.AppendLine(String.Format("Sum(Case When Month(M.{0}) = 7 Then IIF(M.Origen = 'CLIENTE', M.Total, 0) ELSE 0 END) as 'Jul_Ingreso',", FieldMaestra.Mes))
                Query.AppendLine(String.Format("Sum(Case When Month(M.{0}) = 8 Then IIF(M.Origen = 'CLIENTE', M.Total, 0) ELSE 0 END) as 'Ago_Ingreso',", FieldMaestra.Mes))
                Query.AppendLine(String.Format("Sum(Case When Month(M.{0}) = 9 Then IIF(M.Origen = 'CLIENTE', M.Total, 0) ELSE 0 END) as 'Sep_Ingreso',", FieldMaestra.Mes))
                Query.AppendLine(String.Format("Sum(Case When Month(M.{0}) = 10 Then IIF(M.Origen = 'CLIENTE', M.Total, 0) ELSE 0 END) as 'Oct_Ingreso',", FieldMaestra.Mes))
                Query.AppendLine(String.Format("Sum(Case When Month(M.{0}) = 11 Then IIF(M.Origen = 'CLIENTE', M.Total, 0) ELSE 0 END) as 'Nov_Ingreso',", FieldMaestra.Mes))
                Query.AppendLine(String.Format("Sum(Case When Month(M.{0}) = 12 Then IIF(M.Origen = 'CLIENTE', M.Total, 0) ELSE 0 END) as 'Dic_Ingreso',", FieldMaestra.Mes))
                ' Total_Anual sums Total for every row in the group, whatever its origin, so it
                ' can exceed the sum of the twelve Ingreso columns.
                Query.AppendLine("Sum(M.Total) as 'Total_Anual',")
                Query.AppendLine(String.Format("YEAR(M.{0}) as 'Anio',", FieldMaestra.Año))

                '--Ingreso
                Query.AppendLine(String.Format("Count(Case When M.{0} = 'CLIENTE' then M.{1} END) as 'Cantidad_Ingreso',", FieldMaestra.Origen, FieldMaestra.TipoComprobante))
                ' Each CLIENTE row's Iva is converted with its own TipoDeCambio before summing,
                ' and ROUND is applied once, to the sum. For example, Iva 16 at a rate of 20
                ' contributes 320.
                Query.AppendLine(String.Format("ROUND(Sum(Case When M.Origen = 'CLIENTE' then M.{1} * M.{0} ELSE 0 END),2) as 'Ing_{1}_MXN',", FieldMaestra.TipoDeCambio, FieldMaestra.Iva))
                Query.AppendLine(String.Format("ROUND(Sum(Case When M.Origen <> 'CLIENTE' then M.{1} * M.{0} ELSE 0 END),2) as 'Egr_{1}_MXN',", FieldMaestra.TipoDeCambio, FieldMaestra.Iva))
                Query.AppendLine(String.Format("ROUND(Sum(M.{0}),2) as '{0}',", FieldMaestra.Iva))
                Query.AppendLine(String.Format("Count(Case When M.{0} = 'CLIENTE' then M.{1} END) as 'Cantidad_Ingreso',", FieldMaestra.Origen, FieldMaestra.TipoComprobante))
                Query.AppendLine(String.Format("ROUND(Sum(M.{1} * M.{0}),2) as '{1}_MXN',", FieldMaestra.TipoDeCambio, FieldMaestra.Subtotal))
                Query.AppendLine(String.Format("ROUND(Sum(Case When M.Origen = 'CLIENTE' then M.{0} ELSE 0 END),2) as 'Ing_{0}',", FieldMaestra.Subtotal))
                '--Egresos
                Query.AppendLine(String.Format("Count(Case When M.{0} <> 'CLIENTE' then M.{1} END) as 'Cantidad_Egreso',", FieldMaestra.Origen, FieldMaestra.TipoComprobante))
                Query.AppendLine(String.Format("ROUND(Sum(Case When M.Origen = 'CLIENTE' then M.{1} * M.{0} ELSE 0 END),2) as 'Ing_{1}_MXN',", FieldMaestra.TipoDeCambio, FieldMaestra.Subtotal))
                Query.AppendLine(String.Format("ROUND(Sum(Case When M.Origen <> 'CLIENTE' then M.{0} ELSE 0 END),2) as 'Egr_{0}',", FieldMaestra.Subtotal))
                Query.AppendLine(String.Format("ROUND(Sum(Case When M.Origen <> 'CLIENTE' then M.{1} * M.{0} ELSE 0 END),2) as 'Egr_{1}_TC',", FieldMaestra.TipoDeCambio, FieldMaestra.Subtotal))
                Query.AppendLine(String.Format("ROUND(Sum(M.{0}),2) as 'Total_{0}',", FieldMaestra.Subtotal))
                Query.AppendLine("ROUND(Sum(M.Total),2) as 'Total',")
                ' Counts every row whose Origen is not NULL, which gives the voucher count for the
                ' whole group.
                Query.AppendLine(String.Format("Count(Case When M.{0} is not null then M.{1} END) as 'Cantidad_Comprobantes',", FieldMaestra.Origen, FieldMaestra.TipoComprobante))
                Query.AppendLine(String.Format("ROUND(Sum(M.{1} * M.{0}),2) as '{1}_TC',", FieldMaestra.TipoDeCambio, FieldMaestra.Total))
                Query.AppendLine(String.Format("ROUND(Sum(M.{0}),2) as '{0}_Original',", FieldMaestra.Total))
                Query.AppendLine(String.Format("Count(Case When M.{0} <> 'CLIENTE' then M.{1} END) as 'Cantidad_Egreso',", FieldMaestra.Origen, FieldMaestra.TipoComprobante))
                Query.AppendLine(String.Format("ROUND(Sum(M.{1} * M.{0}),2) as '{1}_TC',", FieldMaestra.TipoDeCambio, FieldMaestra.Total))
                Query.AppendLine(String.Format("ROUND(Sum(M.{0}),2) as '{0}_Original',", FieldMaestra.Total))
                Query.AppendLine(String.Format("ROUND(Sum(Case When M.Origen <> 'CLIENTE' then M.{1} * M.{0} ELSE 0 END),2) as 'Egr_{1}_TC',", FieldMaestra.TipoDeCambio, FieldMaestra.Total))
                Query.AppendLine(String.Format("ROUND(Sum(Case When M.Origen <> 'CLIENTE' then M.{0} ELSE 0 END),2) as 'Egr_{0}',", FieldMaestra.Total))
                Query.AppendLine("Max(M.TipoDeCambio) as 'TipoDeCambio',")
                ' COUNT of the cancelled column counts only non-NULL values. A row whose flag is
                ' NULL passes the WHERE filter but is not counted here.
                Query.AppendLine(String.Format("Count(M.{0}) as 'Cantidad'", FieldMaestra.Cancelado))
                ' ISNULL maps a NULL cancelled flag to 0, so rows with no flag are kept together
                ' with rows explicitly marked 0.
                Query.AppendLine(String.Format("FROM {0} M Where ISNULL(M.{2},0)= '0' Group By M.Origen, M.RFCEmisor, M.RazonSocialEmisor, M.RFCReceptor, M.RazonSocialReceptor, M.TipoComprobante, YEAR(M.{1})", table, FieldMaestra.Año, FieldMaestra.Cancelado))
                Query.AppendLine(String.Format("Order By M.{0}", FieldMaestra.Origen))

                ' Only the SQL text is returned; the caller must execute it against the connection
                ' that owns the resolved table.
                Return Query.ToString

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Builds the batch without running it. The function returns the script text in
        ''' resultado.
        ''' </summary>
        Public Function GetReporteEmpresaVsSATAnualGenericScript() As Object

            Try
                Dim DAOMaestra As New CLS_MAESTRA

                Dim tableIngresos As String = String.Empty
                Dim tableEgresos As String = String.Empty

                ' The satellite value is fixed at "-1" and is used only to choose the label and to
                ' fill the header comment of the script.
                Dim satelite As String = "-1"

                Dim cliente As String = String.Empty
                Dim resultado As String = String.Empty

                tableEgresos = DAOMaestra.GetHeaderTableName(String.Format("{0}", gBook.RecepcionPagos))
                tableIngresos = DAOMaestra.GetHeaderTableName(gBook.RecepcionPagos)

                ' The result of a for the fixed satellite value chooses between the GENERAL and
                ' CLIENTE labels, and that label appears only in the SQL comment line.
                If a(satelite) Then
                    cliente = "GENERAL"
                Else
                    cliente = "CLIENTE"
                End If

                Dim builder As New StringBuilder

                builder.AppendLine(String.Format("/********Cliente ""{0}"", Satelite:{1}***********/", cliente, satelite))
                builder.AppendLine("Declare @clienteacceso as int = -1")
                builder.AppendLine()
                builder.AppendLine("--Parametros de entrada")
                builder.AppendLine("Declare @rfcCliente varchar(50)")
                builder.AppendLine("Declare @mes int")
                builder.AppendLine("Declare @anio int")
                builder.AppendLine("Declare @saldoinicialpesos money")
                builder.AppendLine()
                ' The whole report branch runs only if the table named by the raw book name has a
                ' TipoCambioNC column. If it does not, the batch's Else branch returns a single
                ' row containing -1, which callers can check for.
                builder.AppendLine(String.Format("if exists (select COLUMN_NAME from INFORMATION_SCHEMA.COLUMNS where TABLE_NAME = '{0}' and COLUMN_NAME='TipoCambioNC')", gBook.RecepcionPagos))
                builder.AppendLine(String.Format("begin", String.Format("{0}", gBook.RecepcionPagos)))
                builder.AppendLine()
                builder.AppendLine("    --Sentencia de la nota de credito sin deducibles")
                builder.AppendLine("    set @saldoinicialpesos = 0")
                ' Both inserts below write all sixteen columns of this temporary table. The first
                ' fills only the IVA and Subtotal columns and the second only the withholding and
                ' IVA columns, with zeros elsewhere.
                builder.AppendLine("    create table #NotasCredito (Anio int, Mes int, Rfc varchar(50), Razon_Social nvarchar(500), RetencionISR money, RetencionISR_MXP money, RetencionIVA money, RetencionIVA_MXP money, IVA money, IVA_MXP money, Subtotal money, Subtotal_MXP money, TotalIVA money, TotalIVA_MXP money, Bruto money, Bruto_MXP money)")
                builder.AppendLine("    insert into #NotasCredito")
                ' Rows are grouped by exchange rate, so each rate yields its own row, whose IVA is
                ' the summed IVA times that rate. For example, IVA 10 and 6 at rate 20 give IVA
                ' 320 and IVA_MXP 16.
                builder.AppendLine("    select year(M.FechaFacturacion) AS Anio, month(M.FechaFacturacion) AS Mes, '{0}' AS RFC, '{0}' AS ""Razon_Social"", 0 AS RetencionISR, 0 AS RetencionISR_MXP, 0 AS RetencionIVA, 0 AS RetencionIVA_MXP, Round((Sum(M.IVA)* M.[TipoDeCambio]),2) AS IVA, Round((Sum(M.IVA)),2) AS IVA_MXP, Round(sum(M.[Subtotal]* M.[TipoDeCambio]),2) AS Subtotal, Round(sum(M.[Subtotal]),2) AS Subtotal_MXP, 0 AS TotalIva, 0 AS TotalIva_MXP, 0 AS Bruto, 0 as Bruto_MXP")
                builder.AppendLine(String.Format("    from {0} as M", tableIngresos))
                ' Keeps only non-cancelled client vouchers with a billing date in @anio/@mes that
                ' have nomina = 1 and idtipocomprobante 'N'.
                builder.AppendLine("    where M.origen = 'Cliente' and M.FechaFacturacion is not null and ISNULL(M.ACancelar,0)= '0' and Year(M.FechaFacturacion) = @anio and Month(M.FechaFacturacion) = @mes and m.nomina = 1 and m.idtipocomprobante = 'N'")
                builder.AppendLine("    group by Year(M.FechaFacturacion), month(M.FechaFacturacion), m.TipoDeCambio")
                ' Each balance is converted by its TipoDeCambio, and also by TipoCambioNC when
                ' that is non-zero. For example, Saldo 100 at rate 20 gives 2000 when TipoCambioNC
                ' is 0, and 3000 when TipoCambioNC is 1.5.
                builder.AppendLine("    set @saldoinicialpesos = (select round(Sum(case when 1 > ( case when c.[TipoCambioNC] = 0 then 0 else 1 end) then (c.[Saldo]*c.[TipoDeCambio]) else ((c.[Saldo]*c.[TipoDeCambio])*c.[TipoCambioNC]) end),2)")
                builder.AppendLine(String.Format("    from {0} as c", tableIngresos))
                ' The opening balance is taken only from rows at the latest client cut date in the
                ' year before @anio, limited to the IVA, TOTAL and X movement types.
                builder.AppendLine("    where c.FechaDeCorte = (select max(C.FechaDeCorte) from gCOMPROBANTES_EDOSCTA AS C where C.ORIGEN = 'CLIENTE' and year(c.FechaDeCorte) = (@anio - 1) and c.TipodeMovimiento in ('IVA','TOTAL','X')) AND")
                builder.AppendLine("    1 > (select case when count(idcomprobante) > 0 then 1 else 0 end from #NotasCredito where ID = c.IdComprobante))")
                builder.AppendLine()
                builder.AppendLine("insert into #NotasCredito")
                ' This aggregate has no GROUP BY, so it always inserts exactly one row. If no rows
                ' match, its SUM columns are NULL.
                builder.AppendLine("select @anio, @mes, '{0}', '{0}',")
                ' Each column sums ImporteDeComprobante for one movement type in the requested
                ' month: ISRR feeds RetencionISR and IVAR feeds RetencionIVA. The columns without
                ' the _MXP suffix are multiplied by the row's TipoDeCambio.
                builder.AppendLine("    SUM(case when month(FechaDeCorte) = @mes and year(FechaDeCorte)=@anio and tipodemovimiento='ISRR' then (ImporteDeComprobante * c.TipoDeCambio) else 0 end) AS RetencionISR,")
                builder.AppendLine("    SUM(case when month(FechaDeCorte) = @mes and year(FechaDeCorte)=@anio and tipodemovimiento='ISRR' then ImporteDeComprobante else 0 end) AS RetencionISR_MXP,")
                builder.AppendLine("    sum(case when month(FechaDeCorte) = @mes and year(FechaDeCorte)  = @anio and tipodemovimiento = 'IVAR' then (ImporteDeComprobante * c.TipoDeCambio) else 0 end) AS RetencionIVA,")
                builder.AppendLine("    sum(case when month(FechaDeCorte) = @mes and year(FechaDeCorte)  = @anio and tipodemovimiento = 'IVAR' then ImporteDeComprobante else 0 end) AS RetencionIVA_MXP,")
                builder.AppendLine("    sum(case when month(FechaDeCorte) = @mes and year(FechaDeCorte)  = @anio and tipodemovimiento = 'IVA' then (ImporteDeComprobante * c.TipoDeCambio) else 0 end) AS IVA,")
                builder.AppendLine("    sum(case when month(FechaDeCorte) = @mes and year(FechaDeCorte)  = @anio and tipodemovimiento = 'IVA' then ImporteDeComprobante else 0 end) AS IVA_MXP,")
                builder.AppendLine("    0 as Subtotal, 0 as Subtotal_MXP, 0 as TotalIVA, 0 as TotalIVA_MXP, 0 as Bruto,")
                builder.AppendLine("    0 as Bruto_MXP")
                builder.AppendLine(String.Format("    from {0} as c", tableEgresos))
                ' Restricts the withholding rows to the latest client cut date inside @anio/@mes
                ' across the listed movement types. The conditions that follow repeat the origin,
                ' year, month and type filters on the outer rows.
                builder.AppendLine("where c.FechaDeCorte = (select max(C.FechaDeCorte) from gCOMPROBANTES_EDOSCTA AS C where C.ORIGEN = 'CLIENTE' and year(c.FechaDeCorte) = @anio and month(c.FechaDeCorte) = @mes and c.TipodeMovimiento in ('ISRR','IVAR','IVA','TOTAL','X')) AND")
                builder.AppendLine("    C.ORIGEN = 'CLIENTE' AND")
                builder.AppendLine()
                builder.AppendLine("    year(c.FechaDeCorte) = @anio and")
                builder.AppendLine()
                builder.AppendLine("    month(c.FechaDeCorte) = @mes and")
                builder.AppendLine("    c.Origen = 'CLIENTE' and")
                builder.AppendLine("    c.TipodeMovimiento in ('ISRR','IVAR','IVA','TOTAL','X')")
                ' Adds the rows from both inserts together per year and month, so every reported
                ' column mixes the credit-note and withholding figures.
                builder.AppendLine("select Anio, Mes, '{0}' as 'RFC', '{0}' as 'Razon_Social', SUM(RetencionISR) as 'RetencionISR', SUM(RetencionISR_MXP )as 'RetencionISR_MXP', SUM(RetencionIVA) as 'RetencionIVA', SUM(RetencionIVA_MXP) as 'RetencionIVA_MXP', SUM(IVA) as 'IVA', SUM(IVA_MXP) as 'IVA_MXP', SUM(Subtotal) as 'Subtotal', SUM(Subtotal_MXP) as 'Subtotal_MXP', SUM(TotalIva) as 'TotalIva', SUM(TotalIva_MXP) as 'TotalIva_MXP', SUM(Bruto) as 'Bruto', SUM(Bruto_MXP) as 'Bruto_MXP' from #NotasCredito group by Anio, Mes")
                ' Dropping the temporary table at the end lets the same session run the batch
                ' again without a name clash on CREATE TABLE.
                builder.AppendLine("drop table #NotasCredito")
                builder.AppendLine("End")
                builder.AppendLine()
                builder.AppendLine("Else")
                builder.AppendLine("Begin")
                builder.AppendLine("select -1")
                builder.AppendLine("end")

                resultado = builder.ToString

                Return resultado

            Catch ex As Exception
                Throw ex
            End Try

        End Function


        ''' <summary>
        ''' Returns a batch of three statements. The first stores payment-type bank movements in
        ''' #Movimientos, the second lists invoices of the given origin that have a dated,
        ''' non-cancelled payment, and the third lists the documents related to each non-cancelled
        ''' payment. The caller receives the second and third statements as separate result sets.
        ''' </summary>
        Public Function GetFacturasPagosProveedoresClientesScript(Satellite As Integer, Origen As String, ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsPagosPago As CLS_Pago.FieldNames, ByVal FieldsDocumenRel As CLS_DoctoRelacionado.FieldNames) As String

            Try
                Dim DAOMaestra As New CLS_MAESTRA

                Dim tablePagos As String = String.Empty
                Dim tableFDR As String = String.Empty
                Dim TableBanco As String = String.Empty
                Dim estado As String = String.Empty

                Dim table As String = String.Empty

                ' When Satellite = 1, each book name goes through String.Format before its table
                ' name is resolved. Both branches use the same table for current accounts.
                If Satellite = 1 Then

                    table = DAOMaestra.GetHeaderTableName(String.Format("{0}", gBook.RecepcionPagos))
                    tablePagos = DAOMaestra.GetHeaderTableName(String.Format("{0}", gBook.Pagos))
                    tableFDR = DAOMaestra.GetHeaderTableName(String.Format("{0}", gBook.Pagos_FacturasRelacionadas))
                    TableBanco = DAOMaestra.GetHeaderTableName(gBook.Bancos_Operaciones)
                    estado = "gc.CUENTASCORRIENTES"
                Else

                    table = DAOMaestra.GetHeaderTableName(gBook.RecepcionPagos)
                    tablePagos = DAOMaestra.GetHeaderTableName(gBook.Pagos)
                    tableFDR = DAOMaestra.GetHeaderTableName(gBook.Pagos_FacturasRelacionadas)
                    TableBanco = DAOMaestra.GetHeaderTableName(gBook.Bancos_Operaciones)
                    estado = "gc.CUENTASCORRIENTES"
                End If

                ' A Nothing origin becomes an empty string, and single quotes are doubled so the
                ' value can sit inside a SQL string literal. For example, O'Neil becomes O''Neil.
                Dim OrigenSql As String = If(Origen, String.Empty).Replace("'", "''")

                Dim Query As New StringBuilder

                ' Only bank operations with TipoOrigen 'P' are collected. Grouping by operation,
                ' movement and account removes duplicate rows before they are joined below.
                Query.AppendLine(String.Format("select TB.OperacionId 'IdOperacion', TB.Movimiento 'IdMovimiento', GC.ID 'CuentaID'"))
                Query.AppendLine(String.Format(" into #Movimientos"))
                Query.AppendLine(String.Format(" from {1} TB INNER JOIN {0} as GC on TB.CuentasCorrienteID = GC.ID", estado, TableBanco))
                Query.AppendLine(String.Format(""))
                Query.AppendLine(String.Format(" WHERE TB.TipoOrigen = 'P'"))
                Query.AppendLine(String.Format(" Group By TB.OperacionId, TB.Movimiento, GC.ID"))
                Query.AppendLine(String.Format(""))
                Query.AppendLine(String.Format("select M.{0}, M.{1}, M.{2}, M.{3}, OP.ID 'pagoID', TB.IdMovimiento 'IdMovimiento'", New Object() {FieldsMaestra.ID, FieldsMaestra.uuid, FieldsMaestra.FechaFacturacion, FieldsMaestra.FechaTimbrado}))
                Query.AppendLine(String.Format(" from {0} M", table))
                Query.AppendLine(String.Format(""))
                Query.AppendLine(String.Format(" INNER JOIN #Movimientos TB on"))
                Query.AppendLine(String.Format(" M.ID = TB.IdOperacion"))
                Query.AppendLine(String.Format(" and M.{0} = '{1}' and M.{3} is not null", New Object() {FieldsMaestra.Origen, OrigenSql, FieldsMaestra.TipoComprobante, FieldsMaestra.uuid}))
                Query.AppendLine(String.Format(" INNER JOIN"))
                Query.AppendLine(String.Format(" {0} OP on OP.{1} = M.{2}", tablePagos, FieldsPagosPago.OperacionId, FieldsMaestra.ID))
                ' The CASE yields 0 for a payment without FechaPago, so the join drops undated
                ' payments. The matching end keyword is emitted on the next line.
                Query.AppendLine(String.Format(" and 1 = case when OP.{0} is null then 0 else 1", FieldsPagosPago.FechaPago))
                Query.AppendLine(String.Format("end"))
                Query.AppendLine(String.Format(""))
                ' A NULL cancelled flag on the invoice is treated as 0, so those invoices stay in
                ' the result; cancelled payments are excluded separately.
                Query.AppendLine(String.Format(" WHERE ISNULL(M.{0},0) = 0", FieldsMaestra.Cancelado))
                Query.AppendLine(String.Format(" AND OP.Cancelado=0"))
                Query.AppendLine(String.Format(""))
                Query.AppendLine(String.Format("select M.{0}, FR.{1}, FR.{2}, FR.{3}, FR.{4}, FR.{5}, FR.{6}, OP.{7}, FR.{8}, FR.{9}, FR.{10}, FR.{11}", New Object() {FieldsMaestra.ID, FieldsDocumenRel.IdDocumento, FieldsDocumenRel.Serie, FieldsDocumenRel.Folio, FieldsDocumenRel.MonedaDR, FieldsDocumenRel.TipoCambioDR, FieldsDocumenRel.MetodoDePagoDR, FieldsPagosPago.FormaDePagoP, FieldsDocumenRel.NumParcialidad, FieldsDocumenRel.ImpSaldoAnt, FieldsDocumenRel.ImpPagado, FieldsDocumenRel.ImpSaldoInsoluto}))
                Query.AppendLine(String.Format(", M.Origen 'Origen', OP.ID 'pagoID'"))
                Query.AppendLine(String.Format(" from {0} OP", tablePagos, FieldsPagosPago.OperacionId))
                Query.AppendLine(String.Format(" INNER JOIN {0} FR on FR.{1}=OP.{2}", tableFDR, FieldsDocumenRel.OperacionId, FieldsPagosPago.ID))
                Query.AppendLine(String.Format(""))
                ' Related documents are matched to invoices whose uuid equals the document's
                ' IdDocumento, limited to the same escaped origin as the second statement.
                Query.AppendLine(String.Format(" INNER JOIN (select ID, Origen, uuid, {0}, {1}", FieldsMaestra.FechaFacturacion, FieldsMaestra.FechaTimbrado))
                Query.AppendLine(String.Format(" from {0}) M on M.{1} = FR.IdDocumento AND M.{2} = '{3}'", New Object() {table, FieldsMaestra.uuid, FieldsMaestra.Origen, OrigenSql}))
                Query.AppendLine(String.Format(""))
                Query.AppendLine(String.Format(" WHERE OP.Cancelado=0"))
                ' Dropping #Movimientos at the end of the batch frees the name for the next run in
                ' the same session.
                Query.AppendLine(String.Format("drop table #Movimientos"))

                Return Query.ToString

            Catch ex As Exception
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Resolves the physical table for gBookName, selects the rows whose uuid column equals the
        ''' escaped UUID, and maps only the first row through GetEntityObjects. It returns Nothing
        ''' when the table name is empty or no row matches; if several rows share the UUID, the
        ''' first one returned wins.
        ''' </summary>
        Public Function GetEntityObjectsByUUID(ByVal Satellite As Integer, gBookName As String, ByVal UUID As String, ByVal FieldName As CLS_gMaestraInfo.FieldNames) As CLS_gMaestraInfo
            Try

                Dim Dao As New CLS_MAESTRA

                Dao.ConnectionString = Me.ho

                Dim DAOMaestra = Dao.GetHeaderTableName(gBookName)

                ' The resolved name is kept in hm, and the query below reads it back from there.
                Me.hm = DAOMaestra

                If Not String.IsNullOrEmpty(Me.hm) Then

                    ' A Nothing UUID is treated as an empty string, and single quotes are doubled
                    ' before the value is embedded in the WHERE literal.
                    Dim TableResult As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} where {1}='{2}'", Me.hm, FieldName.uuid, If(UUID, String.Empty).Replace("'", "''")), ConnectionString, 0)

                    If TableResult IsNot Nothing AndAlso TableResult.Rows.Count > 0 Then

                        Return GetEntityObjects(TableResult.Rows(0))

                    End If

                End If


                Return Nothing



            Catch ex As Exception

                ' Callers receive a new plain Exception that carries only the original message
                ' text.
                Throw New Exception(ex.Message)

            End Try
        End Function

        ''' <summary>
        ''' Creates an empty table named gBookFields.TableMain with eight columns, all typed String,
        ''' including Total and the dates, so values must be converted to text before rows are
        ''' added.
        ''' </summary>
        Public Function LoadTableConcentrado() As DataTable

            Dim table As New DataTable
            Dim tablemain As New DataTable(gBookFields.TableMain)

            Dim field As DataColumn
            field = tablemain.Columns.Add(gBookFields.ID, GetType(String))
            field = tablemain.Columns.Add(gBookFields.UUID, GetType(String))
            field = tablemain.Columns.Add(gBookFields.RazonSocialEmisor, GetType(String))
            field = tablemain.Columns.Add(gBookFields.RFCEmisor, GetType(String))
            field = tablemain.Columns.Add(gBookFields.FechaFacturacion, GetType(String))
            field = tablemain.Columns.Add(gBookFields.FechaTimbrado, GetType(String))
            field = tablemain.Columns.Add(gBookFields.TipoComprobante, GetType(String))
            field = tablemain.Columns.Add(gBookFields.Total, GetType(String))

            Return tablemain

        End Function

        ''' <summary>
        ''' Creates an empty results table whose first eight columns repeat LoadTableConcentrado's
        ''' names and order. It adds error code and description text columns plus two Boolean
        ''' reconciliation flags.
        ''' </summary>
        Public Function LoadTableResult() As DataTable

            Dim table As New DataTable
            Dim tableresult As New DataTable(gBookFields.TableResult)

            Dim field As DataColumn
            field = tableresult.Columns.Add(gBookFields.ID, GetType(String))
            field = tableresult.Columns.Add(gBookFields.UUID, GetType(String))
            field = tableresult.Columns.Add(gBookFields.RazonSocialEmisor, GetType(String))
            field = tableresult.Columns.Add(gBookFields.RFCEmisor, GetType(String))
            field = tableresult.Columns.Add(gBookFields.FechaFacturacion, GetType(String))
            field = tableresult.Columns.Add(gBookFields.FechaTimbrado, GetType(String))
            field = tableresult.Columns.Add(gBookFields.TipoComprobante, GetType(String))
            field = tableresult.Columns.Add(gBookFields.Total, GetType(String))
            field = tableresult.Columns.Add(gBookFields.ErrorCode, GetType(String))
            field = tableresult.Columns.Add(gBookFields.Conciliado, GetType(Boolean))
            field = tableresult.Columns.Add(gBookFields.Description, GetType(String))
            field = tableresult.Columns.Add(gBookFields.ConciliadoEnOracle, GetType(Boolean))

            Return tableresult
        End Function

    End Class

End Namespace
