Namespace BusinessLayer

    ''' <summary>
    ''' Nombres que usan las partes de lectura de CLS_IoXMLBAL: tablas y columnas del DataSet que
    ''' ReadXml infiere del CFDI (nombradas como sus nodos y atributos), columnas del renglón de
    ''' importación que CreategMaestraObject lee, y claves del catálogo c_Impuesto del SAT.
    ''' </summary>
    Partial Public Class CLS_IoXMLBAL

        Public Const STRING_WHITE_SPACE As String = " "
        ''' <summary>Nombre local de la raíz de un CFDI de retenciones, en mayúsculas.</summary>
        Public Const EtiquetaRetenciones As String = "RETENCIONES"
        ''' <summary>TipoFecha que toma el periodo de la fecha de timbrado (como en FillgMaestraObject).</summary>
        Public Const TablaFecha As String = "Facturación"
        Public Const SAT_Column_ID_MAESTRA As String = "ID"
        ''' <summary>Ningún llamador muestra el atributo del código de cancelación.</summary>
        Public Const SAT_Column_NOMBRE_CAMPO_CODIGOCANCELACION As String = ""

        Public Class TableNames
            Public Const ComprobanteTable As String = "Comprobante"
            Public Const ComplementoFlatTable As String = "TimbreFiscalDigital"
            Public Const EtiquetaRetenciones As String = "Retenciones"
        End Class

        Public Class cfdv3_3Comprobante
            Public Const VERSION_32 As String = "3.2"
            Public Const VERSION_33 As String = "3.3"
        End Class

        ''' <summary>La rama que lo compara lee el archivo como CFD 2.2 y guarda la versión 2.2.</summary>
        Public Class cfdv2_2Comprobante
            Public Const VERSION_19 As String = "2.2"
        End Class

        ''' <summary>
        ''' Columnas del renglón que arma GetXmlFileInfo: las que CreategMaestraObject y la
        ''' importación leen de él, y los atributos que se leen del CFDI (Fecha, Version, timbre).
        ''' </summary>
        Public Class ColumnasComprobante
            Public Const ARCHIVO As String = "RutaXML"
            Public Const NOMBRE As String = "FileName"
            Public Const VERSION As String = "Version"
            Public Const FECHA As String = "Fecha"
            Public Const FECHA_TIMBRADO As String = "FechaTimbrado"
            Public Const CERTIFICADO_SAT As String = "NoCertificadoSAT"
            Public Const FECHA_FACTURA As String = "FechaFacturacion"
            Public Const ORIGEN As String = "origen"
            Public Const TIPO_COMPROBANTE As String = "tipo_comprobante"
            Public Const SERIE As String = "serie"
            Public Const FOLIO As String = "Folio"
            Public Const FISCAL_EMISOR As String = "rfc_emisor"
            Public Const FISCAL_RECEPTOR As String = "rfc_receptor"
            Public Const NOMBRE_EMISOR As String = "razon_social_emisor"
            Public Const NOMBRE_RECEPTOR As String = "razon_social_receptor"
            Public Const SUBTOTAL As String = "subtotal"
            Public Const TOTAL As String = "total"
            Public Const IVA As String = "iva"
            Public Const IMPUESTO_RETENIDO As String = "ImpuestoRetenido"
            Public Const XML As String = "xml"
            Public Const PERIODO As String = "fiscal_year"
            Public Const MES As String = "fiscal_period_s"
            Public Const MONEDA As String = "moneda"
            Public Const TIPO_DE_CAMBIO As String = "tipo_de_cambio"
            Public Const FORMA_PAGO As String = "FormaDePago"
            Public Const METODOPAGO As String = "MetodoDePago"
            Public Const STATUS As String = "Estatus"
            Public Const MESSAGE_ERROR As String = "Mensaje"
            Public Const EXIST_EN_BASE As String = "ExisteEnBase"
            Public Const BITACORA As String = "Bitacora"
        End Class

        ''' <summary>Claves y nombres del catálogo c_Impuesto del SAT.</summary>
        Public Class ImpuestosTraslados
            Public Const ISR As String = "001"
            Public Const IVA As String = "002"
            Public Const IEPS As String = "003"
            Public Const ISR_NOMBRE As String = "ISR"
            Public Const IVA_NOMBRE As String = "IVA"
            Public Const IEPS_NOMBRE As String = "IEPS"
        End Class

        ''' <summary>
        ''' Columnas de las tablas de conceptos que ReadXml infiere del CFDI 3.3: atributos del
        ''' nodo, y las llaves "Nodo_Id" que enlazan cada nivel con el de abajo.
        ''' </summary>
        Public Class CurrentInvoice
            Public Const NoIdentificacion As String = "NoIdentificacion"
            Public Const Cantidad As String = "Cantidad"
            Public Const Descripcion As String = "Descripcion"
            ' GetConceptos3_3 llena Importe con ValorUnitario y valorUnitario con UnitarioValor.
            Public Const ValorUnitario As String = "Importe"
            Public Const UnitarioValor As String = "ValorUnitario"
            Public Const Unidad As String = "Unidad"
            Public Const ClaveProdServ As String = "ClaveProdServ"
            Public Const ClaveUnidad As String = "ClaveUnidad"
            Public Const concepDescuento As String = "Descuento"
            Public Const ConceptoId As String = "Concepto_Id"
            Public Const ImpuestoId As String = "Impuestos_Id"
            Public Const TrasladoId As String = "Traslados_Id"
            Public Const RetencionId As String = "Retenciones_Id"
            Public Const Filtro As String = "Concepto_Id = {0}"
            Public Const Filtro1 As String = "Impuestos_Id = {0}"
            Public Const Filtro3 As String = "Traslados_Id = {0}"
            Public Const Filtro4 As String = "Retenciones_Id = {0}"
            Public Const Base As String = "Base"
            Public Const Impuesto As String = "Impuesto"
            Public Const TipoFactor As String = "TipoFactor"
            Public Const Tasaocuota As String = "TasaOCuota"
            Public Const RetTasaoCuota As String = "TasaOCuota"
            Public Const Importe As String = "Importe"
        End Class

    End Class

End Namespace
