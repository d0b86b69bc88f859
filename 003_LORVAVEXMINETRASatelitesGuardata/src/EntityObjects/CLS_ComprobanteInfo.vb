Namespace EntityObjects
    ''' <summary>
    ''' Plain data holder for one comprobante; nothing in the class checks or links its properties,
    ''' so callers keep related values consistent.
    ''' </summary>
    Public Class CLS_ComprobanteInfo

        ''' <summary>
        ''' Explicit numbers keep each member's value fixed if the members are reordered;
        ''' FacturasEmitidas, 0, is the value of an unset variable of this type.
        ''' </summary>
        Public Enum eCFDDirection
            FacturasEmitidas = 0
            FacturasRecibidas = 1
            RecibosEmitidos = 2
        End Enum

#Region "Propiedades"

        Public Property Id As Integer = 0
        Public Property ComprobanteBookId As Integer = 0
        Public Property Version As String = String.Empty
        Public Property FolioApprovalNumber As Integer = 0
        Public Property FolioApprovalYear As Integer = 0
        Public Property FolioSeries As String = String.Empty
        Public Property FolioNumber As String = String.Empty
        Public Property CertificateSerialNumber As String = String.Empty
        Public Property OriginalString As String = String.Empty
        Public Property DigitalSeal As String = String.Empty
        Public Property CFDXML As String = String.Empty
        ''' <summary>
        ''' Every Date property starts at Date.MinValue, so an unset date reads as that value.
        ''' </summary>
        Public Property InvoiceDate As Date
        Public Property CreatedOn As Date
        Public Property OperationType As Integer = 0
        Public Property SerieId As Integer = 0
        Public Property OperationBookId As Integer = 0
        Public Property OperationId As Integer = 0
        Public Property IsSent As Boolean
        Public Property Email As String = String.Empty
        ''' <summary>
        ''' IsCancelled, isCancelledSAT and IsCancelledInGuardata are independent flags, each
        ''' starting False, with their own dates; setting one changes none of the others.
        ''' </summary>
        Public Property IsCancelled As Boolean
        Public Property CancelledOn As Date
        Public Property isCancelledSAT As Boolean
        Public Property CancelledOnSAT As Date
        Public Property FechaActualizacionSAT As Date
        Public Property EstatusSAT As String = String.Empty
        Public Property EstatusCancelacion As Integer = 0
        Public Property PSECFDICAN As Integer = 0
        Public Property FolioCancelacion As String = String.Empty
        Public Property AcuseCancelado As String = String.Empty
        Public Property IsProgramado As Boolean
        Public Property IsPaid As Boolean
        Public Property PaidOn As Date
        Public Property EstadoPagado As String = String.Empty
        Public Property NumeroControl As String = String.Empty
        Public Property NumeroOrden As String = String.Empty
        Public Property NumeroRemision As String = String.Empty
        Public Property Pedimento As String = String.Empty
        ''' <summary>
        ''' FechaPedimento is a String, not a Date, so it holds whatever text the caller gives.
        ''' </summary>
        Public Property FechaPedimento As String = String.Empty
        Public Property Aduana As String = String.Empty
        Public Property ReceptorRfc As String = String.Empty
        Public Property ReceptorName As String = String.Empty
        Public Property ReceptorResponse As String = String.Empty
        Public Property IDCliente As Integer = 0
        Public Property ClaveCliente As String = String.Empty
        Public Property EmisorClave As String = String.Empty
        Public Property EmisorRFC As String = String.Empty
        Public Property EmisorName As String = String.Empty
        ''' <summary>
        ''' Money amounts are Decimal and start at 0, keeping cents exact rather than rounded as
        ''' binary floating point would.
        ''' </summary>
        Public Property SubTotal As Decimal = 0
        Public Property Descuento As Decimal = 0
        Public Property TasaIVA As Decimal = 0
        Public Property Iva As Decimal = 0
        Public Property IvaRetenido As Decimal = 0
        Public Property IsrRetenido As Decimal = 0
        Public Property Total As Decimal = 0
        Public Property TotalEnLetras As String = String.Empty
        Public Property Moneda As String = String.Empty
        ''' <summary>
        ''' Paridad starts at 1 rather than 0, unlike every other Decimal here.
        ''' </summary>
        Public Property Paridad As Decimal = 1
        Public Property UUID As String = String.Empty
        Public Property FechaTimbrado As Date
        Public Property CertificadoSAT As String = String.Empty
        Public Property TimbreDigital As String = String.Empty
        ''' <summary>
        ''' PSECFDI and PSECFDICAN are separate integers, each starting at 0.
        ''' </summary>
        Public Property PSECFDI As Integer = 0
        Public Property LugarExpedicion As String = String.Empty
        Public Property Departamento As String = String.Empty
        Public Property Sucursal As String = String.Empty
        Public Property AgrupacionId As Integer = 0
        Public Property EstatusRelacion As Boolean
        Public Property IsInGuardata As Boolean
        Public Property IsValid As Boolean
        Public Property IsCancelledInGuardata As Boolean
        Public Property SendToHub As Boolean
        ''' <summary>
        ''' PDFFile holds text, starting as String.Empty like every other String property of the
        ''' class.
        ''' </summary>
        Public Property PDFFile As String = String.Empty

#End Region

    End Class
End Namespace
