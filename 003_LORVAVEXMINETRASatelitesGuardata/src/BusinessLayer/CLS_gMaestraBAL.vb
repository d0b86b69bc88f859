' Business-layer class that fronts a gMaestra data-access object: most members forward to it, and
' many rethrow its failures as plain System.Exception objects that carry only the message. One
' method instead builds and runs its own paged SQL batch. The constructor creates a single
' CLS_gMaestraDAL and stores it both in fp and in the gMaestraDAL property. The connection string
' is read from and written to fp, so the two routes share a connection string only while the
' property still points at that instance. The paged query returns four named tables for one year,
' month and origin list, and ValidExistProcedures fills a procedure template and runs it when the
' existence check reports the procedure missing.
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.Utils
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Translations
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.PublicDefinitions.Enums
Imports LORVAVEX.MINETRA.CoreFoundation.Kernel.BusinessLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.CoreFoundation.Kernel
Imports LORVAVEX.MINETRA.CoreFoundation.Kernel.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports System.Net.Mail
Imports LORVAVEX.PROCNASA.PublicDefinitions
Imports System.Data.SqlClient
Imports System.Text

Namespace BusinessLayer
Partial Public Class CLS_gMaestraBAL

#Region "Properties"

#Region "Properties"
    ''' <summary>
    ''' Book identity constants. As Public Const values they are copied into any referencing
    ''' assembly at compile time, so a change here reaches callers only after they are rebuilt.
    ''' </summary>
    Public Const m_BookDescription As String = ""
    Public Const m_Version As String = "4.4.6.4"
    Public Const m_BookName As String = "gMaestra"

#End Region
    ''' <summary>
    ''' The data-access instance created in the constructor. ConnectionString reads through it
    ''' directly, as do GetEntityObjects for a row, an Id or an origin, GetEntityObjectsByFechas
    ''' without FieldName, GetEntityObjectsByFechas2 and GetEntityObjectsbyMesAño without FieldName.
    ''' They keep using it even if gMaestraDAL is later pointed at another instance.
    ''' </summary>
    Private fp As CLS_gMaestraDAL

    ''' <summary>
    ''' Reads and writes the connection string on fp only. GetDTbySP_ComprobantesConPagosSAT hands
    ''' this value to its own adapter, so setting it before that call decides which database the
    ''' batch runs on.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return fp.ConnectionString
        End Get

        Set(ByVal Value As String)
            fp.ConnectionString = Value
        End Set
    End Property

    ''' <summary>
    ''' Report name constants, mostly in pairs whose values differ only by a Guardata or AuditaNET
    ''' prefix. When adding or renaming a report, keep both members of a pair in step.
    ''' </summary>
    Public Const GetGenericPaymentsReportName_GDTA As String = "Guardata_GetGenericPayments"

    Public Const GetGenericPaymentsReportName_AUD As String = "AuditaNET_GetGenericPayments"

    Public Const GetGenericRecibosDuplicadosName_GDT As String = "Guardata_RecibosDuplicados"

    Public Const GetGenericRecibosDuplicadosName_AUD As String = "AuditaNET_RecibosDuplicados"

    Public Const GetGenericNomiExcelName_GDT As String = "Guardata_NomiExcel"

    Public Const GetGenericNomiExcelName_AUD As String = "AuditaNET_NomiExcel"

    Public Const GetGenericPagosProveedores_GDT As String = "Guardata_ComplementosPagosRecibidos"
    Public Const GetGenericPagosProveedores_AUD As String = "AuditaNET_ComplementosPagosRecibidos"

    Public Const GetGenericPagosClientes_GDT As String = "Guardata_ComplementosPagosEmitidos"
    Public Const GetGenericPagosClientes_AUD As String = "AuditaNET_ComplementosPagosEmitidos"

    Public Const GetGenericComprobantes_AUD As String = "AuditaNET_Comprobantes"
    Public Const GetGenericComprobantes_GDT As String = "Guardata_Comprobantes"
    ''' <summary>
    ''' Unpaired name; it exists only in the Guardata prefix form.
    ''' </summary>
    Public Const ResumenMensualCanceladosReportName As String = "Guardata_ResumenMensualCancelados"

    Public Const GetGenericReporteFacturasDetallado_AUD As String = "AuditaNET_ReporteFacturasDetallado"

    Public Const GetGenericReporteFacturasDetallado_GDT As String = "Guardata_ReporteFacturasDetallado"

    Public Const GetFacturasDetallado_GDT As String = "Guardata_FacturasDetallado"

    Public Const GetFacturasDetallado_AUD As String = "AuditaNET_FacturasDetallado"

    Public Const GetReporteFacturasResumen_GDT As String = "Guardata_FacturasResumen"
    Public Const GetReporteFacturasResumen_AUD As String = "AuditaNET_FacturasResumen"
    Public Const GetReporteGetVentasCliente_100_GDT As String = "Guardata_GetVentasCliente_100"
    Public Const GetReporteGetVentasCliente_100_AUD As String = "AuditaNET_GetVentasCliente_100"
    Public Const GetReporteGetComprasProveedor_100_GDT As String = "Guardata_GetComprasProveedor_100"
    Public Const GetReporteGetComprasProveedor_100_AUD As String = "AuditaNET_GetComprasProveedor_100"
    Public Const GetReporteGetComprasProducto_100_GDT As String = "Guardata_GetComprasProducto_100"
    Public Const GetReporteGetComprasProducto_100_AUD As String = "AuditaNET_GetComprasProducto_100"
    Public Const GetReporteGetVentasProducto_100_GDT As String = "Guardata_GetVentasProducto_100"
    Public Const GetReporteGetVentasProducto_100_AUD As String = "AuditaNET_GetVentasProducto_100"
    Public Const GetReporteGetFacturasDuplicadas_GDT As String = "Guardata_GetFacturasDuplicadas"
    Public Const GetReporteGetFacturasDuplicadas_AUD As String = "AuditaNET_GetFacturasDuplicadas"
    ''' <summary>
    ''' From here on, the Guardata variant is marked by a _Guardata suffix on the value and the
    ''' AuditaNET variant carries no marker, unlike the prefix form used above.
    ''' </summary>
    Public Const GetVentasAnualAuditaNET As String = "GetVentasAnual"
    Public Const GetVentasAnualGuardata As String = "GetVentasAnual_Guardata"
    Public Const GetComprasAnualAuditaNET As String = "GetComprasAnual"
    Public Const GetComprasAnualGuardata As String = "GetComprasAnual_Guardata"
    Public Const GetClientes8020Guardata As String = "GetVentasCliente80-20_Guardata"
    Public Const GetClientes8020AuditaNET As String = "GetVentasCliente80-20"
    Public Const GetProveedores8020Guardata As String = "GetComprasProveedor80-20_Guardata"
    Public Const GetProveedores8020AuditaNET As String = "GetComprasProveedor80-20"
    Public Const GetComprasProductos8020Guardata As String = "GetComprasProducto80-20_Guardata"
    Public Const GetComprasProductos8020AuditaNET As String = "GetComprasProducto80-20"
    Public Const GetIngresoVsEgresoAnualGuardata As String = "IngresoVsEgresoAnual_Guardata"
    Public Const GetIngresoVsEgresoAnualAuditaNET As String = "IngresoVsEgresoAnual"
    Public Const GetVentasProductos8020Guardata As String = "GetVentasProducto80-20_Guardata"
    Public Const GetVentasProductos8020AuditaNET As String = "GetVentasProducto80-20"
    Public Const GetProductosAnual2Guardata As String = "GetProductosAnual2_Guardata"
    Public Const GetProductosAnual2AuditaNET As String = "GetProductosAnual2"
    Public Const GetClientSupplierRepCubeGuardata As String = "GetResumenClientSuplier_Guardata"
    Public Const GetClientSupplierRepCubeAuditaNET As String = "GetResumenClientSuplier"
    Public Const GetClientSupplierCubeGuardata As String = "ResumenAnualClientSupplier_Guardata"
    Public Const GetClientSupplierCubeAuditaNET As String = "ResumenAnualClientSupplier"

    ''' <summary>
    ''' Unpaired name with its own eDash prefix, outside the Guardata and AuditaNET naming scheme.
    ''' </summary>
    Public Const EmpresaVsSATAnual As String = "eDash_EmpresaVsSATAnual"


    Public Const GetGenericFacturasPagosProveedores_GDT As String = "Guardata_Facturas_ComplementosPagosRecibidos"
    Public Const GetGenericFacturasPagosProveedores_AUD As String = "AuditaNET_Facturas_ComplementosPagosRecibidos"



    Public Const GetGenericFacturasPagosClientes_GDT As String = "Guardata_Facturas_ComplementosPagosEmitidos"

    Public Const GetGenericFacturasPagosClientes_AUD As String = "AuditaNET_Facturas_ComplementosPagosEmitidos"


    Public Const GetGenericNomiExcelRFCName_GDT As String = "Guardata_NomiExcelRFC"

    Public Const GetGenericNomiExcelRFCName_AUD As String = "AuditaNET_NomiExcelRFC"

    Public Const GetGenericNomiName_GDT As String = "Guardata_Nomi"
    Public Const GetGenericNomiName_AUD As String = "AuditaNET_Nomi"


    ''' <summary>
    ''' Creates one DAL and assigns it to both fp and the gMaestraDAL property. Right after
    ''' construction, both routes therefore reach the same object and the same connection string.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        fp = New CLS_gMaestraDAL
        Me.gMaestraDAL = fp
    End Sub

    Private _gMaestraDAL As CLS_gMaestraDAL
    ''' <summary>
    ''' Replaceable DAL used by every forwarding method not listed at fp. Assigning a different
    ''' instance here does not change fp or the ConnectionString property.
    ''' </summary>
    Public Property gMaestraDAL() As CLS_gMaestraDAL
        Get
            Return Me._gMaestraDAL
        End Get
        Set(ByVal Value As CLS_gMaestraDAL)
            Me._gMaestraDAL = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Overload chosen for an Integer ID. A String argument, even one holding only digits, binds to
    ''' the UUID overload further down instead.
    ''' </summary>
    Public Function GetXML(ByVal gMaestraID As Integer) As String
        Return gMaestraDAL.GetXML(gMaestraID)
    End Function 'GetXML

    ''' <summary>
    ''' Returns one page of at most 1000 gMaestra records for a year and month, together with their
    ''' file paths, parse errors and CFDI complements, as four named tables. The whole query goes to
    ''' the server as a single batch so the table variables declared in it live across all its
    ''' statements. Any exception is caught by the outer handler, after which the function returns
    ''' Nothing, so callers must test for Nothing rather than catch.
    ''' </summary>
    Public Function GetDTbySP_ComprobantesConPagosSAT(ByVal Mes As String, ByVal MesNumero As Integer, ByVal Anio As Integer, ByVal IncludeCancelled As Boolean, Origen As String, ByVal FieldName As CLS_gMaestraInfo.FieldNames, ByVal pagina As Integer, ByRef Connection As SqlConnection) As DataSet
        Try
            Dim opBD As New DataTable
            Dim opBussinessMaestra As New CLS_MAESTRA
            Dim opIncludeCancelado As Integer = 0
            ' Turns the flag into 0 or 1 so it can be compared against the Cancelado column inside
            ' the SQL text.
            If IncludeCancelled Then
                opIncludeCancelado = 1
            Else
                opIncludeCancelado = 0
            End If
            ' Strips single quotes, so a quoted list such as 'Clientes','Proveedores' and a plain
            ' list Clientes,Proveedores yield the same items. A Nothing Origen fails here and ends
            ' in the outer handler.
            Origen = Origen.Replace("'", String.Empty)
            ' Each comma-separated piece is trimmed, so " Proveedores" becomes "Proveedores" and
            ' can match TipoOrigen exactly.
            Dim origenItems As String() = Origen.Split(","c).Select(Function(item) item.Trim()).ToArray()
            ' Builds one placeholder per item by position: three origins give
            ' @Origen0,@Origen1,@Origen2. The loop before Fill binds each name to the item with
            ' the same index, so both must read the same array.
            Dim origenList As String = String.Join(",", origenItems.Select(Function(item, index) "@Origen" & index.ToString()))
            Dim command As New StringBuilder

            ' Table variable whose column order matches the column list of the insert further
            ' down, so adding a column means changing both. Its gMaestraID values later restrict
            ' the file path, parse error and complement selects.
            command.AppendLine($"declare @gMaestraDetail as table (     
		                          [gMaestraID] bigint not null
                                  ,[Version] nvarchar(128) null
                                  ,[TipoComprobante] nvarchar(1) null
                                  ,[Timbre] nvarchar(1200) null
                                  ,[Serie] nvarchar(256) null
                                  ,[Folio] nvarchar(256) null
                                  ,[FechaEmision] nvarchar(256) null
                                  ,[FechaTimbrado] nvarchar(256) null
                                  ,[SubTotal] nvarchar(256) null
                                  ,[Descuento] nvarchar(256) null
                                  ,[TipoCambio] nvarchar(256) null
                                  ,[Moneda] nvarchar(256) null
                                  ,[Total] nvarchar(256) null
                                  ,[Condiciones] nvarchar(256) null
                                  ,[LugarExpedicion] nvarchar(256) null
                                  ,[MetodoPago] nvarchar(256) null
                                  ,[RFCEmisor] nvarchar(256) null
                                  ,[NombreEmisor] nvarchar(256) null
                                  ,[DomicilioEmisor] nvarchar(256) null
                                  ,[RFCReceptor] nvarchar(256) null
                                  ,[NombreReceptor] nvarchar(256) null
                                  ,[DomicilioReceptor] nvarchar(256) null
                                  ,[UsoCFDIReceptor] nvarchar(256) null
                                  ,[UUID] nvarchar(256) null
                                  ,[FechaCancelacion] nvarchar(256) null
                                  ,[FechaCertificacionSAT] nvarchar(256) null
                                  ,[Impuesto1] float null
                                  ,[EstatusVigencia] nvarchar(20) null
                                  ,[NumeroCertificadoSAT] nvarchar(256) null
                                  ,[NumeroCertificadoCFD] nvarchar(256) null
                                  ,[CadenaOriginalComplementoSAT] nvarchar(4000) null
                                  ,[LastUpdate] bigint null
                                  ,[ExpiringDate] bigint null
                                  ,[TotalImpuestosRetenidos] nvarchar(256) null
                                  ,[TotalImpuestosTrasladados] nvarchar(256) null
                                  ,[SelloCFD] nvarchar(4000) null
                                  ,[SelloSAT] nvarchar(4000) null
                                  ,[TipoOrigen] nvarchar(256) null
                                  ,[Canceled] int null
                                  ,[Cancelado] int null
                                  ,[ComentariosAdicionales] nvarchar(2000) null)")


            ' Both the substring taken after the ID select and the later truncation depend on this
            ' offset, so nothing may be appended between here and the ID select.
            Dim idSelectStart As Integer = command.Length

            ' Selects the candidate IDs. It filters on the year and month of FechaEmision, Status
            ' below 1000 and the origin list, and accepts Cancelado 0, plus 1 when
            ' IncludeCancelled is set. Anio and MesNumero are Integers formatted into the text,
            ' while the origins go through parameters.
            command.AppendLine($"
                                SELECT
                                gMaestraID
                              FROM
                                gMaestra
                              WHERE
                              YEAR(gMaestra.FechaEmision) = '{Anio}'
                              AND MONTH(gMaestra.FechaEmision) = '{MesNumero}'
                              AND CAST(gMaestra.[Status] AS INT) < 1000
                              AND ([gMaestra].[Cancelado] = '0' OR [gMaestra].[Cancelado] = '{opIncludeCancelado}')
                              AND gMaestra.TipoOrigen IN({origenList})
                              Order by gMaestraID")

            ' Captures the ID select so it can be reused as the paging subquery. The same
            ' builder is then cut back to the table declaration and the rest of the batch is appended.
            Dim gMaestraIDAux As String = command.ToString(idSelectStart, command.Length - idSelectStart)

            ' Without this, the ID select would be sent again ahead of the final
            ' batch.
            command.Length = idSelectStart

            ' Page size is fixed at 1000 and pagina is 1-based: pagina 3 gives skip 2000, so rows
            ' 2001 to 3000 in ID order are taken. A pagina below 1 gives a negative offset, which
            ' SQL Server rejects, and the function then returns Nothing.
            Dim Number As Integer = 1000
            Dim skip As Integer = Number * (pagina - 1)
            ' Appending OFFSET and FETCH to the captured text works only because that text ends
            ' with its Order by clause, which SQL Server requires before OFFSET.
            Dim Select2Strings As String = gMaestraIDAux & " OFFSET " & skip & " ROWS FETCH NEXT " & Number & " ROWS ONLY"

            ' Holds only the IDs of the requested page. The detail insert and the main select
            ' filter on it, so neither returns more than 1000 rows.
            command.AppendLine($"Declare @gMaestraIDAux as table ([gMaestraID] bigint not null) ")

            ' Carriage returns and line feeds are dropped and tabs become spaces, so the
            ' multi-line subquery is inlined on a single line inside the INSERT statement.
            command.AppendLine($"INSERT INTO @gMaestraIDAux " + Select2Strings.Replace(Chr(13), "").Replace(Chr(10), "").Replace(Chr(9), " ") + ";")

            ' Copies the page's rows into @gMaestraDetail, repeating the date, status and origin
            ' filters and limiting the rows to the page IDs. This insert returns no result set, so
            ' it does not shift the table indexes used after Fill.
            command.AppendLine($"
                                delete from @gMaestraDetail
                                                          
                                insert into @gMaestraDetail
                              SELECT
                                gMaestra.gMaestraID,
                                gMaestra.Version ,
                                gMaestra.TipoComprobante,
                                gMaestra.Timbre,
                                gMaestra.Serie ,
                                gMaestra.Folio ,
                                gMaestra.FechaEmision ,
                                gMaestra.FechaTimbrado ,
                                gMaestra.SubTotal ,
                                gMaestra.Descuento ,
                                gMaestra.TipoCambio ,
                                gMaestra.Moneda ,
                                gMaestra.Total ,
                                gMaestra.Condiciones ,
                                gMaestra.LugarExpedicion ,
                                gMaestra.MetodoPago ,
                                gMaestra.RFCEmisor ,
                                gMaestra.NombreEmisor ,
                                gMaestra.DomicilioEmisor ,
                                gMaestra.RFCReceptor ,
                                gMaestra.NombreReceptor ,
                                gMaestra.DomicilioReceptor ,
                                gMaestra.UsoCFDIReceptor ,
                                gMaestra.UUID ,
                                gMaestra.FechaCancelacion ,
                                gMaestra.FechaCertificacionSAT ,
                                gMaestra.Impuesto1 ,
                                gMaestra.EstatusVigencia ,
                                gMaestra.NumeroCertificadoSAT ,
                                gMaestra.NumeroCertificadoCFD ,
                                gMaestra.CadenaOriginalComplementoSAT ,
                                gMaestra.LastUpdate ,
                                gMaestra.ExpiringDate ,
                                gMaestra.TotalImpuestosRetenidos ,
                                gMaestra.TotalImpuestosTrasladados ,
                                gMaestra.SelloCFD ,
                                gMaestra.SelloSAT ,
                                gMaestra.TipoOrigen ,
                                gMaestra.Canceled ,
                                gMaestra.Cancelado,
                                gMaestra.ComentariosAdicionales
                              FROM
                                gMaestra
                              WHERE
                              YEAR(gMaestra.FechaEmision) = '{Anio}'
                              AND MONTH(gMaestra.FechaEmision) = '{MesNumero}'
                              AND CAST(gMaestra.[Status] AS INT) < 1000
                              AND ([gMaestra].[Cancelado] = '{opIncludeCancelado}' OR [gMaestra].[Cancelado] = '1')
                              AND gMaestra.TipoOrigen IN ({origenList})
                              and gMaestraId in(select gMaestraID from @gMaestraIDAux)
                              order by gMaestra.gMaestraID ")

            ' Tables(0): every gMaestra column for the page. The declare, insert and delete
            ' statements before it return no rows, so this is the first select that Fill turns
            ' into a table.
            command.AppendLine($"
                                SELECT
                                gMaestra.*
                              FROM
                                gMaestra
                              WHERE
                              YEAR(gMaestra.FechaEmision) = '{Anio}'
                              AND MONTH(gMaestra.FechaEmision) = '{MesNumero}'
                              AND CAST(gMaestra.[Status] AS INT) < 1000
                              AND ([gMaestra].[Cancelado] = '{opIncludeCancelado}' OR [gMaestra].[Cancelado] = '1')
                              AND gMaestra.TipoOrigen IN ({origenList})
                              and gMaestraId in(select gMaestraID from @gMaestraIDAux)
                              order by gMaestra.gMaestraID")

            ' Tables(1): file path rows for the IDs held in @gMaestraDetail.
            command.AppendLine($"
                                Select * from  gMaestraFilePath
			                    where gMaestraID in(Select gMaestraID from @gMaestraDetail)
                                order by gMaestraID
                            ")

            ' Tables(2): parse error rows for the same IDs.
            command.AppendLine($"
                                Select * from gMaestraParseErrors
			                    where gMaestraID in(Select gMaestraID from @gMaestraDetail)
                                order by gMaestraID
                                 ")

            ' Tables(3): complement rows for the page's IDs. The text around the $split-query$
            ' markers is sent exactly as written, with a TaxKeyWords value interpolated into it.
            command.AppendLine($"
                                SELECT $split-query$
                              CFDIComplements%gMaestraID%18%ComplementMark%gMaestraID%1%gMaestraID%'{gDATA.BusinessLayer.Knowledge.TaxKeyWords.Complemento_Pagos_10}'%0%0%$split-query$
                                  CFDIComplements.*
                              FROM
                                CFDIComplements
                              WHERE
                                CFDIComplements.gMaestraID in
                                (
                                  select gMaestraID from @gMaestraDetail gMaestra
                                )
                                $split-query$")

            ' The adapter gets a connection string rather than an open connection, so Fill opens a
            ' connection for the batch and closes it afterwards.
            Dim adapter As New SqlClient.SqlDataAdapter(command.ToString, ConnectionString)
            Dim DataSet As New DataSet("gMaestra")
            Try
                ' The timeout is in seconds; this value lets a large month run far beyond the
                ' default of 30 seconds.
                adapter.SelectCommand.CommandTimeout = 999999
                ' Binds @Origen0 onward in the same order used to build origenList. AddWithValue
                ' sends each item as a string parameter.
                For index As Integer = 0 To origenItems.Length - 1
                    adapter.SelectCommand.Parameters.AddWithValue("@Origen" & index.ToString(), origenItems(index))
                Next
                adapter.Fill(DataSet)
            Finally
                ' Disposed in Finally so the adapter is released even when Fill throws; the
                ' exception still reaches the outer handler.
                adapter.Dispose()
            End Try

            ' Tables are named by position, so the four selects above must keep their order.
            ' Inserting another statement that returns rows earlier would misname them. Tables(0)
            ' is named gMaestraDetail although it comes from the gMaestra.* select. If fewer than
            ' four result sets come back, indexing throws and the function returns Nothing.
            DataSet.Tables(0).TableName = "gMaestraDetail"
            DataSet.Tables(1).TableName = "gMaestraFilePath"
            DataSet.Tables(2).TableName = "gMaestraParseErrors"
            DataSet.Tables(3).TableName = "CFDIComplements"

            Return DataSet
        Catch ex As Exception

        End Try

    End Function


    ''' <summary>
    ''' Forwards to the DAL and rethrows any failure as a plain Exception. Its text is the DAL
    ''' message behind a Spanish prefix, and the original exception is not attached.
    ''' </summary>
    Public Function GetComprobantesSAT(ByVal DateDay As Date, ByVal Origenes As String, ByVal Sellos As String) As DataTable
        Try
            Dim DTDescargas As DataTable = gMaestraDAL.GetComprobantesSAT(DateDay, Origenes, Sellos)
            Return DTDescargas
        Catch ex As Exception
            Throw New System.Exception(String.Format("El mensaje obtenido fue : {0}", ex.Message))
        End Try
    End Function


    ''' <summary>
    ''' Runs the GetEntradasSalidas template only when Me.IsExist returns False for the prefixed
    ''' name. It is declared without an As clause and has no Return, so it yields Nothing as Object.
    ''' Every exception is swallowed, so callers cannot tell whether the procedure was created or
    ''' the attempt failed.
    ''' </summary>
    Public Function ValidExistProcedures()
        Try


            Dim opMaestraBAL As New CLS_MAESTRA

            ' The three names come from CLS_MAESTRA by key and are written into the procedure
            ' template below.
            Dim FromTable As String = opMaestraBAL.GetHeaderTableName("From")
            Dim TourTable As String = opMaestraBAL.GetHeaderTableName("To")
            Dim WherePrefix As String = opMaestraBAL.GetHeaderTableName("WherePrefix")
            If Not Me.IsExist(ApplicationDef.LinkedServerPrefix & "GetEntradasSalidas") Then
                ' Replacements are case-sensitive and run in order. #FROMTABLE gets the From name,
                ' #WHEREPREFIX gets the To name, then any remaining WherePrefix text gets the
                ' WherePrefix name. Because #WHEREPREFIX is uppercase, the third call does not
                ' touch it.
                Dim DTCreateText As String = PublicFunc.gSQLStores.GetEntradasSalidas.Replace("#FROMTABLE", FromTable).Replace("#WHEREPREFIX", TourTable).Replace("WherePrefix", WherePrefix)
                ' Runs the completed template as a single non-query against this object's
                ' connection string.
                SqlHelper.ExecuteNonQuery(DTCreateText, Me.ConnectionString)
            End If
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Lookup by UUID string. It is a pure pass-through with no exception wrapping, so DAL
    ''' exceptions reach the caller unchanged.
    ''' </summary>
    Public Function GetGenericXML(ByVal gMaestraUUID As String) As String
        Return gMaestraDAL.GetGenericXML(gMaestraUUID)
    End Function 'GetGenericXML

    ''' <summary>
    ''' String overload of GetXML. It takes a UUID where the Integer overload takes a numeric ID.
    ''' </summary>
    Public Function GetXML(ByVal UUID As String) As String

        Return gMaestraDAL.GetXML(UUID)
    End Function 'GetXML


    ''' <summary>
    ''' Passes the ID as a String to GetUUIDByID on the DAL. Exceptions are not wrapped.
    ''' </summary>
    Public Function GetUUIDLByID(ByVal ID As String) As String
        Return gMaestraDAL.GetUUIDByID(ID)
    End Function 'GetUUIDLByID


    ''' <summary>
    ''' Acuse lookup by numeric ID. The String overload below takes a UUID, and overload resolution
    ''' chooses between them by argument type.
    ''' </summary>
    Public Function GetAcuseCancelado(ByVal gMaestraID As Integer) As String
        Return gMaestraDAL.GetAcuseCancelado(gMaestraID)

    End Function 'GetAcuseCancelado


    Public Function GetAcuseCancelado(ByVal UUID As String) As String
        Return gMaestraDAL.GetAcuseCancelado(UUID)
    End Function 'GetAcuseCancelado


    ''' <summary>
    ''' Lee un registro del Data layer y regresa los valores a un entityobjet, gmaestraInfo
    ''' </summary>
    ''' <param name="Row">Fila del Data Table que se pasa el Data Access</param>
    ''' <returns>Un objeto CLS_gMaestraInfo</returns>
    ''' <remarks>Se usa para obtener los datos de la fila del DT
    ''' Como parametro este funciona con el PK unico
    ''' </remarks>
    Public Function GetEntityObjects(ByVal Row As DataRow) As CLS_gMaestraInfo

        ' Reads through fp rather than gMaestraDAL. The rethrow keeps only the message, so callers
        ' see System.Exception whatever the original type was.
        Try
            Dim opGMaestraInfo As CLS_gMaestraInfo
            opGMaestraInfo = fp.GetEntityObjects(Row)
            Return opGMaestraInfo
        Catch ex As Exception
            Throw New System.Exception(ex.Message)
        End Try


    End Function 'GetEntityObjects

    ''' <summary>
    ''' Lee un registro del Data layer y regresa los valores a un entityobjet, gmaestraInfo
    ''' </summary>
    ''' <param name="Row">Fila del Data Table que se pasa el Data Access</param>
    ''' <returns>Un objeto CLS_gMaestraInfo</returns>
    ''' <remarks>Se usa para obtener los datos de la fila del DT
    ''' Como parametro este funciona con el PK unico
    ''' </remarks>
    Public Function GetEntityObjects(ByVal Row As DataRow, ByVal FieldName As CLS_gMaestraInfo.FieldNames) As CLS_gMaestraInfo

        ' Same mapping, but through gMaestraDAL and with the FieldName selector passed on
        ' unchanged.
        Try
            Dim opGMaestraInfo As CLS_gMaestraInfo
            opGMaestraInfo = gMaestraDAL.GetEntityObjects(Row, FieldName)
            Return opGMaestraInfo
        Catch ex As Exception
            Throw New System.Exception(ex.Message)
        End Try


    End Function 'GetEntityObjects


    ''' <summary>
    ''' Overridable, so a derived class can replace the lookup by Id; the base version reads through
    ''' fp.
    ''' </summary>
    Public Overridable Function GetEntityObjects(ByVal Id As Integer) As CLS_gMaestraInfo

        Try
            Dim opGMaestraInfo As CLS_gMaestraInfo
            opGMaestraInfo = fp.GetEntityObjects(Id)
            Return opGMaestraInfo
        Catch ex As Exception
            Throw New System.Exception(ex.Message)
        End Try

    End Function ' GetEntityObjects

    ''' <summary>
    ''' A String argument binds here and an Integer binds to the Id overload above. A number passed
    ''' as text therefore returns a list rather than a single object.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Origen As String) As List(Of CLS_gMaestraInfo)
        Try
            Dim oplist As List(Of CLS_gMaestraInfo)
            oplist = fp.GetEntityObjects(Origen)
            Return oplist
        Catch ex As Exception
            Throw New System.Exception(ex.Message)
        End Try
    End Function ' GetEntityObjects

    ''' <summary>
    ''' FieldName variant of the origin lookup, read through gMaestraDAL instead of fp.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Origen As String, ByVal FieldName As CLS_gMaestraInfo.FieldNames) As List(Of CLS_gMaestraInfo)
        Try
            Dim oplist As List(Of CLS_gMaestraInfo)
            oplist = gMaestraDAL.GetEntityObjects(Origen, FieldName)
            Return oplist
        Catch ex As Exception
            Throw New System.Exception(ex.Message)
        End Try
    End Function ' GetEntityObjects


    ''' <summary>
    ''' The date range is passed on as given. Failures are rethrown with the same Spanish prefix as
    ''' GetComprobantesSAT.
    ''' </summary>
    Public Function GetTaxes(ByVal FechaInicial As Date, ByVal FechaFinal As Date) As DataTable
        Try
            Return gMaestraDAL.GetTaxes(FechaInicial, FechaFinal)
        Catch ex As Exception
            Throw New System.Exception(String.Format("El mensaje obtenido fue : {0}", ex.Message))
        End Try
    End Function 'GetTaxes

    ''' <summary>
    ''' This two-argument form reads through fp. The three-argument form with FieldName further down
    ''' reads through gMaestraDAL.
    ''' </summary>
    Public Function GetEntityObjectsByFechas(ByVal FechaInicial As Date, ByVal FechaFinal As Date) As List(Of CLS_gMaestraInfo)

        Try
            Dim opGMaestraInfo As List(Of CLS_gMaestraInfo)
            opGMaestraInfo = fp.GetEntityObjectsByFechas(FechaInicial, FechaFinal)
            Return opGMaestraInfo
        Catch ex As Exception
            Throw New System.Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Although it takes a FieldName, this method reads through fp. Its default origin list is
    ''' comma-separated without quotes, and a caller-supplied value is passed through unchanged.
    ''' </summary>
    Public Function GetEntityObjectsByFechas2(ByVal FechaInicial As Date, ByVal FechaFinal As Date, ByVal FieldName As CLS_gMaestraInfo.FieldNames, Optional Origen As String = "Clientes,Proveedores,Recibos de Nómina") As List(Of CLS_gMaestraInfo)

        Try
            Dim opGMaestraInfo As List(Of CLS_gMaestraInfo)
            opGMaestraInfo = fp.GetEntityObjectsbyFechas2(FechaInicial, FechaFinal, FieldName, Origen)
            Return opGMaestraInfo
        Catch ex As Exception
            Throw New System.Exception(ex.Message)
        End Try

    End Function

    Public Function GetEntityObjectsByFechas(ByVal FechaInicial As Date, ByVal FechaFinal As Date, ByVal FieldName As CLS_gMaestraInfo.FieldNames) As List(Of CLS_gMaestraInfo)

        Try
            Dim opGMaestraInfo As List(Of CLS_gMaestraInfo)
            opGMaestraInfo = gMaestraDAL.GetEntityObjectsByFechas(FechaInicial, FechaFinal, FieldName)
            Return opGMaestraInfo
        Catch ex As Exception
            Throw New System.Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Reads through fp. Its default origin list wraps each name in single quotes, unlike the
    ''' unquoted default of the FieldName overload below; either value reaches the DAL unchanged.
    ''' </summary>
    Public Function GetEntityObjectsbyMesAño(ByVal Mes As String, ByVal Anio As Integer, ByVal IncludeXML As Boolean, Optional Origen As String = "'Clientes','Proveedores','Recibos de Nómina'") As List(Of CLS_gMaestraInfo)

        Try
            Dim opGMaestraInfo As List(Of CLS_gMaestraInfo)
            opGMaestraInfo = fp.GetEntityObjectsbyMesAño(Mes, Anio, IncludeXML, Origen)
            Return opGMaestraInfo
        Catch ex As Exception
            Throw New System.Exception(ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' FieldName overload through gMaestraDAL. Its default origins are unquoted and passed on
    ''' unchanged.
    ''' </summary>
    Public Function GetEntityObjectsbyMesAño(ByVal Mes As String, ByVal Anio As Integer, ByVal IncludeXML As Boolean, ByVal FieldName As CLS_gMaestraInfo.FieldNames, Optional Origen As String = "Clientes,Proveedores,Recibos de Nómina") As List(Of CLS_gMaestraInfo)

        Try
            Dim opGMaestraInfo As List(Of CLS_gMaestraInfo)
            opGMaestraInfo = gMaestraDAL.GetEntityObjectsbyMesAño(Mes, Anio, IncludeXML, FieldName, Origen)
            Return opGMaestraInfo
        Catch ex As Exception
            Throw New System.Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Declared without an As clause, so the List it builds is returned as Object and callers must
    ''' cast it. BackgroundCallBack is ByRef and handed to the DAL in the same call. The paging,
    ''' date, origin, grouping, cancellation and RFC/UUID filters all pass through unchanged.
    ''' </summary>
    Public Function GetEntityObjectsbyMesAñoNewSP(ByVal Mes As String, ByVal Anio As Integer, ByVal IncludeXML As Boolean, ByVal USUARIO As String,
                                                  ByVal pFrom As Date, ByVal pTo As Date, ByVal pPorFechas As Boolean, ByVal pPagina As Integer,
                                                  ByVal pRows As Integer, Origen As String, ByVal AgrupacionIdList As List(Of Integer), ByVal IsCancelledVisible As Boolean, ByRef BackgroundCallBack As CLS_BackgroundCallBack, ByVal pRFCReceptor As String, ByVal pRFCEmisor As String,
                                                  ByVal pUUID As String)
        Try
            Dim opGMaestraInfo As List(Of CLS_gMaestraInfo)
            opGMaestraInfo = gMaestraDAL.GetEntityObjectsbyMesAñoNewSP(Mes, Anio, IncludeXML, USUARIO, pFrom, pTo, pPorFechas, pPagina, pRows, Origen, AgrupacionIdList, IsCancelledVisible, BackgroundCallBack, pRFCReceptor, pRFCEmisor, pUUID)
            Return opGMaestraInfo
        Catch ex As Exception
            Throw New System.Exception(ex.Message)
        End Try
    End Function
End Class 'gMaestraBAL
End Namespace
