Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer

Namespace BusinessLayer
    ''' <summary>
    ''' Nombres que usa la importación masiva de la parte .13: columnas del renglón de importación (las mismas que leen las
    ''' partes .11 y .12), nombres de libros y de catálogos como enumeraciones cuyo ToString es el nombre, y las versiones.
    ''' </summary>
    Partial Public Class CLS_IoXMLBAL

        Public Const CampoMensaje As String = ColumnasComprobante.MESSAGE_ERROR
        Public Const CampoVersion As String = ColumnasComprobante.VERSION
        Public Const CampoUUID As String = "uuid"
        ''' <summary>La estructura de libros adicionales del archivo (ImportarXMLBULK la lee como "Estructura").</summary>
        Public Const CampoMensajeEstatus As String = "Estructura"
        ''' <summary>La ruta del XML: la que se borra y la que se pasa a FillAdditionalBooks.</summary>
        Public Const CadenaOriginal As String = ColumnasComprobante.ARCHIVO
        Public Const Popular_XMLFile As String = ColumnasComprobante.ARCHIVO
        Public Const Popular_Estatus As String = ColumnasComprobante.STATUS
        ''' <summary>El RFC de la empresa que importa.</summary>
        Public Const Popular_XML As String = "RFCEmpresa"
        ''' <summary>Columnas de la tabla de archivos por importar: la ruta y si es emitido o recibido.</summary>
        Public Const NombreArchivo As String = "Archivo"
        Public Const EmitidoRecibido As String = "EmitidoRecibido"
        ''' <summary>Columnas del recibo de nómina que se leen del CLS_BookDataset de CLS_ReciboBAL.</summary>
        Public Const CampoReceptorCURP As String = "Curp"
        Public Const CampoNumEmpleado As String = "NumEmpleado"
        Public Const CampoFormaDePago As String = "FormaDePago"
        ''' <summary>Columnas del libro de nómina de la carga que ningún llamador muestra: quedan vacías (el README lo lista).</summary>
        Public Const CampoFechaEmision As String = ""
        Public Const CampoRegistroPatronal As String = ""
        Public Const CampoEstado As String = ""
        Public Const TipoVersion As String = ""
        ''' <summary>Formato de las fechas de la nómina, como en la parte .11.</summary>
        Public Const Formato_Fecha As String = "dd/MM/yyyy"
        ''' <summary>Tipo que GetTableSchemaG recibe: encabezado ("E") o detalle ("D") del libro; "E" es también la marca de emitido.</summary>
        Public Const COLUMNAS_Global_cargos As String = "E"
        Public Const COLUMNAS_Global_abonos As String = "E"
        Public Const COLUMNAS_Global_abonosDetail As String = "D"

        Public Class Nomenclatura
            Public Const Cfd32 As String = "3.2"
            Public Const Cfd33 As String = "3.3"
        End Class

        Public Class Enumeraciones
            Public Const CatalogoCFDI As String = "CatalogoCFDI"
            Public Enum OrigenMaestra
                Nomina
            End Enum
        End Class

        Public Enum TipoMaestra
            CFDI
            Pago
            Nomina
            Anticipos
            AnticiposAplicados
            ComercioExterior
            ComercioExteriorMercancia
            ComMercDescEspecifica
            FiscalesAdicionales
            PagoImpuestoRetenido
            PagoImpuestoTraslado
            Descripcion
            XMLImportBitacora
            SUB1
        End Enum

        Public Enum CatalogoNombres
            ImportesTrasladados
            ImportesRetenidos
            PagoDocto
            PagoImpuesto
        End Enum

        Public Enum TipoNombresFacturas
            UUID
            Tim
        End Enum

        Public Enum TipoLicencia
            V1
        End Enum

        Public Enum EstatusInfo
            Success
            [Error]
        End Enum

        Public Enum BitacoraColumns
            Usuario
        End Enum

        ''' <summary>El renglón de importación que llena GetXmlFileInfo (GetTableSchema).</summary>
        Public Function GetBooks_BitacoraSchema() As DataTable
            Return GetTableSchema()
        End Function

        ''' <summary>Lo mismo que RevisarQRCode.</summary>
        Public Sub VerificaStatusSAT(ByVal Row As DataRow)
            RevisarQRCode(Row)
        End Sub

        Public Function obtenerImporteTotalDescuentos(ByVal Comprobante As cfdv3_3.Comprobante) As Decimal
            Return GetDescuentoZalrevik(Comprobante)
        End Function

        Public Function obtenerImporteTotalDescuentosNom11(ByVal Comprobante As cfdv3_2.Comprobante) As Decimal
            Return GetDescuentoZalrevik(Comprobante)
        End Function
    End Class
End Namespace
