Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
    ''' <summary>
    ''' Miembros de CLS_gMaestraDAL que llaman las demás partes de la clase: libro y campos de la maestra,
    ''' nombres de columnas, contadores de la carga por lotes (BooksList) y sus escrituras.
    ''' </summary>
    Partial Public Class CLS_gMaestraDAL

#Region "Libro y campos"
        Public Const m_BookName As String = "gMaestra"
        Private m_FieldName As New CLS_gMaestraInfo.FieldNames

        Public Overridable ReadOnly Property BookName As String
            Get
                Return m_BookName
            End Get
        End Property

        Public Overridable ReadOnly Property FieldName As CLS_gMaestraInfo.FieldNames
            Get
                Return m_FieldName
            End Get
        End Property

        ''' <summary>Nombres de las columnas de la maestra con el nombre de la propiedad de CLS_gMaestraInfo.</summary>
        Public Class PropertyNames
            Inherits CLS_gMaestraInfo.FieldNames
        End Class

        ''' <summary>Columnas de la maestra que escribe Insert(gMaestraInfo, Transaction).</summary>
        Public Const G_MAESTRA As String = m_BookName
        Public Const G_FECHA_TIMBRADO As String = CLS_gMaestraInfo.FieldNames.FechaTimbrado
        Public Const G_FOLIO As String = CLS_gMaestraInfo.FieldNames.Folio
        Public Const G_IVA As String = CLS_gMaestraInfo.FieldNames.Iva
        Public Const G_ORIGEN As String = CLS_gMaestraInfo.FieldNames.Origen
        Public Const G_ID_PDF As String = CLS_gMaestraInfo.FieldNames.IdPDF
        Public Const G_RAZON_SOCIAL_EMISOR As String = CLS_gMaestraInfo.FieldNames.RazonSocialEmisor
        Public Const G_RAZON_SOCIAL_RECEPTOR As String = CLS_gMaestraInfo.FieldNames.RazonSocialReceptor
        Public Const G_RFC_EMISOR As String = CLS_gMaestraInfo.FieldNames.RFCEmisor
        Public Const G_RFC_RECEPTOR As String = CLS_gMaestraInfo.FieldNames.RFCReceptor
        Public Const G_SERIE As String = CLS_gMaestraInfo.FieldNames.Serie
        Public Const G_SUBTOTAL As String = CLS_gMaestraInfo.FieldNames.Subtotal
        Public Const G_TOTAL As String = CLS_gMaestraInfo.FieldNames.Total
        Public Const G_UUID As String = CLS_gMaestraInfo.FieldNames.uuid
        Public Const G_XML As String = CLS_gMaestraInfo.FieldNames.XML
        Public Const G_TIPO_COMPROBANTE As String = CLS_gMaestraInfo.FieldNames.TipoComprobante
        Public Const G_AGRUPACION_ID As String = CLS_gMaestraInfo.FieldNames.AgrupacionId
        Public Const G_AÑO As String = CLS_gMaestraInfo.FieldNames.Año
        Public Const G_MES As String = CLS_gMaestraInfo.FieldNames.Mes
        Public Const G_CANCELADO As String = CLS_gMaestraInfo.FieldNames.Cancelado
        Public Const G_MONEDA As String = CLS_gMaestraInfo.FieldNames.Moneda
        Public Const G_TIPO_DE_CAMBIO As String = CLS_gMaestraInfo.FieldNames.TipoDeCambio
        Public Const G_INFORMACION As String = CLS_gMaestraInfo.FieldNames.Informacion
        Public Const G_IS_VALID As String = CLS_gMaestraInfo.FieldNames.IsValid
        Public Const G_CLAVE_NOMINA As String = CLS_gMaestraInfo.FieldNames.ClaveNomina
        Public Const G_TIPO_DE_NOMINA As String = CLS_gMaestraInfo.FieldNames.TipoNomina
        Public Const G_PERIODICIDAD_PAGO As String = CLS_gMaestraInfo.FieldNames.PeriodicidadPago
        Public Const G_FECHA_PAGO_NOMINA As String = CLS_gMaestraInfo.FieldNames.FechaPago
        Public Const G_FECHA_FACTURACION_NOMINA As String = CLS_gMaestraInfo.FieldNames.FechaFacturacion
        Public Const G_CANCELADO_CONTABILIZADO As String = CLS_gMaestraInfo.FieldNames.CanceladoContabilizado
        Public Const G_ACUSE_DE_CANCELACION As String = CLS_gMaestraInfo.FieldNames.AcuseCancelado
        Public Const G_ISH_PORCENTAJE As String = CLS_gMaestraInfo.FieldNames.ISHPorcentaje
        Public Const G_ISH_IMPORTE As String = CLS_gMaestraInfo.FieldNames.ISHImporte
        Public Const G_DESC_IMPORTE As String = CLS_gMaestraInfo.FieldNames.Descuento
        Public Const G_SUCURSAL As String = CLS_gMaestraInfo.FieldNames.Sucursal
        Public Const G_VERSION_CFDI As String = CLS_gMaestraInfo.FieldNames.VersionCFDI
        Public Const G_FORMA_PAGO As String = CLS_gMaestraInfo.FieldNames.FormaDePago
        Public Const G_METODO_DE_PAGO As String = CLS_gMaestraInfo.FieldNames.MetodoDePago
        Public Const G_MONTO_PAGO As String = CLS_gMaestraInfo.FieldNames.MontoPago
        Public Const G_LUGAR_EXPEDICION As String = CLS_gMaestraInfo.FieldNames.LugarExpedicion
        Public Const G_FECHA_HORA_GENERACION_POLIZA As String = CLS_gMaestraInfo.FieldNames.FechaGeneracionPoliza
        Public Const G_POLIZA_GENERADA As String = CLS_gMaestraInfo.FieldNames.PolizaGenerada

        ''' <summary>Libros de pagos y conciliación que leen los reportes de recepción de pagos.</summary>
        Public Class gBook
            Public Const RecepcionPagos As String = "RecepcionPagos"
            Public Const Pagos As String = "Pagos"
            Public Const Pagos_FacturasRelacionadas As String = "Pagos_FacturasRelacionadas"
            Public Const Bancos_Operaciones As String = "Bancos_Operaciones"
        End Class

        ''' <summary>Tablas en memoria de la conciliación de comprobantes y sus columnas.</summary>
        Public Class gBookFields
            Public Const TableMain As String = "TableMain"
            Public Const TableResult As String = "TableResult"
            Public Const ID As String = CLS_gMaestraInfo.FieldNames.ID
            Public Const UUID As String = CLS_gMaestraInfo.FieldNames.uuid
            Public Const RazonSocialEmisor As String = CLS_gMaestraInfo.FieldNames.RazonSocialEmisor
            Public Const RFCEmisor As String = CLS_gMaestraInfo.FieldNames.RFCEmisor
            Public Const FechaFacturacion As String = CLS_gMaestraInfo.FieldNames.FechaFacturacion
            Public Const FechaTimbrado As String = CLS_gMaestraInfo.FieldNames.FechaTimbrado
            Public Const TipoComprobante As String = CLS_gMaestraInfo.FieldNames.TipoComprobante
            Public Const Total As String = CLS_gMaestraInfo.FieldNames.Total
            Public Const ErrorCode As String = "ErrorCode"
            Public Const Conciliado As String = "Conciliado"
            Public Const Description As String = "Description"
            Public Const ConciliadoEnOracle As String = "ConciliadoEnOracle"
        End Class

        ''' <summary>Libros de los reportes de impuestos por mes (GuardataBooks.Ing.ToString() es el nombre del libro).</summary>
        Partial Public Structure GuardataBooks
            Public Const Ing As String = "Ing"
            Public Const Egr As String = "Egr"
            Public Const Iva As String = "Iva"
            Public Const Ieps As String = "Ieps"
        End Structure
#End Region

        ''' <summary>La cadena de conexión es la del sistema mientras el llamador no fije otra (la clase de negocio crea la DAL sin fijarla).</summary>
        Public Sub New()
            ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        End Sub

        Public Function GetEntityObjects(ByVal Row As DataRow) As CLS_gMaestraInfo
            Return GetEntityObjects(Row, Me.FieldName)
        End Function

        ''' <summary>Satélite general (sin número o negativo, p. ej. "-1") frente a un satélite de cliente.</summary>
        Private Function a(ByVal Satelite As String) As Boolean
            Return String.IsNullOrWhiteSpace(Satelite) OrElse CInt(Satelite) < 0
        End Function

        ''' <summary>Indica si la tabla del satélite existe en la base de la maestra.</summary>
        Private Function Satelity(ByVal TableName As String) As Boolean
            Return Not String.IsNullOrEmpty(TableName) AndAlso SqlHelper.TableExists(TableName, ConnectionString)
        End Function

        ''' <summary>Indica si el objeto es una vista de la base de la maestra (no una tabla).</summary>
        Private Function EsVistaFinalGen(ByVal Nombre As String) As Boolean
            Return CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM INFORMATION_SCHEMA.VIEWS WHERE TABLE_NAME = @Name", ConnectionString, New SqlParameter("@Name", If(Nombre, "")))) > 0
        End Function

        ''' <summary>Si la suma (p. ej. "SumaDeIVA") se convierte por moneda: clave activa AplicaConversion_Suma con valor 1 en CONFIGS del sistema.</summary>
        Private Function AplicaConversion(ByVal Suma As String) As Boolean
            Return CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM CONFIGS WHERE Active = 1 AND SystemKey = @Key AND Value = '1'", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString,
                                                New SqlParameter("@Key", "AplicaConversion_" & Suma))) > 0
        End Function

        ''' <summary>Script que pasa la tabla de trabajo de FenreVik a la maestra; su texto (SQL_IMPORTAR_MAESTRA_FENREVIK) no está en el repositorio.</summary>
        Private Function ImportarMaestraFenreVik(ByVal TablaActiva As String, ByVal Origen As String, ByVal Conexion As String, ByVal RFC_Empresa As String) As String
            Dim sMaestra As String = New CLS_MAESTRA With {.ConnectionString = Conexion}.GetHeaderTableName(tMaestra)
            Return String.Format(SQL_IMPORTAR_MAESTRA_FENREVIK, TablaActiva, sMaestra, Funciones.sqlEscape(Origen), Funciones.sqlEscape(RFC_Empresa))
        End Function
        Private Const SQL_IMPORTAR_MAESTRA_FENREVIK As String = ""

#Region "Carga por lotes (BooksList)"
        Public Const tMaestra As String = "Maestra"
        Public Const tComprobante As String = "gComprobante"
        Public Const tMovimientos As String = "tMovimientos"
        Public Const tCadenas As String = "tCadenas"
        Public Const tPagos As String = "tPagos"
        Public Const tRecibo As String = "tRecibo"

        ''' <summary>Contadores de la carga: mientras se arman las filas, cuántas lleva cada tabla (su Id local); en InsertBooksG, el primer folio del libro.</summary>
        Public IdMaestra, IdComprobante, IdImpuestoTras, IdImpuestoRet, IdPago, IdPagoDocto, IdPagoImpuesto, IdPagoTras, IdPagoRet,
               IdRecibo, IdComercioExterior, IdComercioExteriorMercancia, IdMercanciaDescripcionEspecifica, IdDetalleComprobante,
               IdImpuestoProducto, IdAddendanumOrden, IdValesDeDespensa, IdValesDeDespensaDET, IdFileAttach As Integer

        ''' <summary>La carga incluye la addenda de número de orden (gAddendaOrden).</summary>
        Public Property IsMisatix As Boolean

        ''' <summary>Aparta Cantidad folios del libro y bloquea su contador hasta UpdbloqG; devuelve el primero.</summary>
        Private Function GetFolioG(ByVal Book As String, ByVal Cantidad As Integer) As Integer
            Return New CLS_Conf_Bloq With {.ConnectionString = ConnectionString}.GetFolio(Book, Cantidad)
        End Function

        ''' <summary>Libera el contador del libro que bloqueó GetFolioG; Seccion es la parte de la carga que termina.</summary>
        Private Sub UpdbloqG(ByVal Book As String, ByVal Seccion As String)
            Call New CLS_Conf_Bloq With {.ConnectionString = ConnectionString}.Desbloquear(Book)
        End Sub

        ''' <summary>Siguiente Id de la tabla (1 si está vacía).</summary>
        Private Function GetNextId(ByVal TableName As String) As Integer
            Return CInt(SqlHelper.ExecuteScalar(String.Format("SELECT ISNULL(MAX(Id), 0) + 1 FROM [{0}]", TableName), ConnectionString))
        End Function

        ''' <summary>
        ''' Copia las filas con sus Id ya numerados a la tabla del libro: la de detalle si el libro la tiene y las filas
        ''' llevan su columna de enlace, si no la de encabezado. Seccion es la parte de la carga (la que libera UpdbloqG).
        ''' </summary>
        Private Sub BulkInsG(ByVal Book As String, ByVal Seccion As String, ByVal Data As DataTable)
            If Data Is Nothing OrElse Data.Rows.Count = 0 Then Return
            Dim oBook = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetBook(Book)
            Dim sTable As String = If(oBook.DetailTable <> "" AndAlso Data.Columns.Contains(oBook.LinkColumn), oBook.DetailTable, oBook.HeaderTable)
            If sTable = "" Then Throw New Exception(String.Format("El libro {0} no está en el catálogo", Book))
            Using Bulk As New SqlBulkCopy(ConnectionString, SqlBulkCopyOptions.KeepIdentity) With {.DestinationTableName = "[" & sTable & "]"}
                For Each Column As DataColumn In Data.Columns
                    Bulk.ColumnMappings.Add(Column.ColumnName, Column.ColumnName)
                Next
                Bulk.WriteToServer(Data)
            End Using
        End Sub
#End Region

    End Class
End Namespace
