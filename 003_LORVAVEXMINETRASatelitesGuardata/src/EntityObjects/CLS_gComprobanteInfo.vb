Namespace EntityObjects
    ''' <summary>
    ''' Header of a comprobante: identifiers and stamp data, amounts, issuer and receiver names and
    ''' addresses in flat text fields, one related document, and its lines in Detalle.
    ''' </summary>
    Public Class CLS_gComprobanteInfo

#Region "Propiedades"

        Public Property Id As Integer = 0
        Public Property IdgMaestra As Integer = 0
        Public Property UUID As String = String.Empty
        Public Property Serie As String = String.Empty
        Public Property Folio As String = String.Empty
        ''' <summary>
        ''' InvoiceDate has no FieldNames constant, unlike FechaTimbrado; both dates hold
        ''' Date.MinValue until set.
        ''' </summary>
        Public Property InvoiceDate As Date
        Public Property FechaTimbrado As Date
        Public Property NoCertificadoSAT As String = String.Empty
        Public Property SelloCFD As String = String.Empty
        Public Property SelloSAT As String = String.Empty
        Public Property Confirmacion As String = String.Empty
        Public Property FormaDePago As String = String.Empty
        Public Property CondicionesDePago As String = String.Empty
        ''' <summary>
        ''' Subtotal, Descuento, Iva and Total are set independently; nothing here checks that, say,
        ''' 100 − 10 + 14.4 matches a Total of 104.4. They are Double while the tax amounts of
        ''' CLS_gComprobanteDetalleInfo are Decimal, so summing lines into these converts to Double.
        ''' </summary>
        Public Property Subtotal As Double = 0
        Public Property Descuento As Double = 0
        Public Property Iva As Double = 0
        Public Property Total As Double = 0
        ''' <summary>
        ''' Stored text with no link to Total here; a caller that changes Total must also set this
        ''' field or the two disagree.
        ''' </summary>
        Public Property CantidadConLetra As String = String.Empty
        Public Property EmisorRFC As String = String.Empty
        Public Property EmisorRazonSocial As String = String.Empty
        ''' <summary>
        ''' Each party's address is split into single fields, and neither party has an interior
        ''' number field, only NoExterior.
        ''' </summary>
        Public Property EmisorCalle As String = String.Empty
        Public Property EmisorNoExterior As String = String.Empty
        Public Property EmisorColonia As String = String.Empty
        Public Property EmisorMunicipio As String = String.Empty
        Public Property EmisorEstado As String = String.Empty
        Public Property EmisorPais As String = String.Empty
        Public Property EmisorCodigoPostal As String = String.Empty
        ''' <summary>
        ''' ReceptorRFC and EmisorRFC are free text; no format check is made here.
        ''' </summary>
        Public Property ReceptorRFC As String = String.Empty
        Public Property ReceptorRazonSocial As String = String.Empty
        Public Property ReceptorCalle As String = String.Empty
        Public Property ReceptorNoExterior As String = String.Empty
        Public Property ReceptorColonia As String = String.Empty
        Public Property ReceptorMunicipio As String = String.Empty
        Public Property ReceptorEstado As String = String.Empty
        Public Property ReceptorPais As String = String.Empty
        Public Property ReceptorCodigoPostal As String = String.Empty
        ''' <summary>
        ''' Only the receiver carries ResidenciaFiscal, NumRegIdTrib and UsoCFDI; the issuer has no
        ''' counterparts.
        ''' </summary>
        Public Property ReceptorResidenciafiscal As String = String.Empty
        Public Property ReceptorNumRegIdTrib As String = String.Empty
        Public Property ReceptorUsoCFDI As String = String.Empty
        ''' <summary>
        ''' One TipoRelacion and one UUID, so the header carries a single related-document pair.
        ''' </summary>
        Public Property CfdiRelacionadoTipoRelacion As String = String.Empty
        Public Property CfdiRelacionadoUUID As String = String.Empty
        ''' <summary>
        ''' Created empty for each header and absent from FieldNames; each element is a
        ''' CLS_gComprobanteDetalleInfo.
        ''' </summary>
        Public Property Detalle As New List(Of CLS_gComprobanteDetalleInfo)

#End Region

#Region "Constantes"

        ''' <summary>
        ''' Column names whose text matches the property names exactly; InvoiceDate and Detalle have
        ''' none, so a query built from these constants cannot name an invoice date column.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Id"
            Public Const IdgMaestra As String = "IdgMaestra"
            Public Const UUID As String = "UUID"
            Public Const Serie As String = "Serie"
            Public Const Folio As String = "Folio"
            Public Const FechaTimbrado As String = "FechaTimbrado"
            Public Const NoCertificadoSAT As String = "NoCertificadoSAT"
            Public Const SelloCFD As String = "SelloCFD"
            Public Const SelloSAT As String = "SelloSAT"
            Public Const Confirmacion As String = "Confirmacion"
            Public Const FormaDePago As String = "FormaDePago"
            Public Const CondicionesDePago As String = "CondicionesDePago"
            Public Const Subtotal As String = "Subtotal"
            Public Const Descuento As String = "Descuento"
            Public Const Iva As String = "Iva"
            Public Const Total As String = "Total"
            Public Const CantidadConLetra As String = "CantidadConLetra"
            Public Const EmisorRFC As String = "EmisorRFC"
            Public Const EmisorRazonSocial As String = "EmisorRazonSocial"
            Public Const EmisorCalle As String = "EmisorCalle"
            Public Const EmisorNoExterior As String = "EmisorNoExterior"
            Public Const EmisorColonia As String = "EmisorColonia"
            Public Const EmisorMunicipio As String = "EmisorMunicipio"
            Public Const EmisorEstado As String = "EmisorEstado"
            Public Const EmisorPais As String = "EmisorPais"
            Public Const EmisorCodigoPostal As String = "EmisorCodigoPostal"
            Public Const ReceptorRFC As String = "ReceptorRFC"
            Public Const ReceptorRazonSocial As String = "ReceptorRazonSocial"
            Public Const ReceptorCalle As String = "ReceptorCalle"
            Public Const ReceptorNoExterior As String = "ReceptorNoExterior"
            Public Const ReceptorColonia As String = "ReceptorColonia"
            Public Const ReceptorMunicipio As String = "ReceptorMunicipio"
            Public Const ReceptorEstado As String = "ReceptorEstado"
            Public Const ReceptorPais As String = "ReceptorPais"
            Public Const ReceptorCodigoPostal As String = "ReceptorCodigoPostal"
            Public Const ReceptorResidenciafiscal As String = "ReceptorResidenciafiscal"
            Public Const ReceptorNumRegIdTrib As String = "ReceptorNumRegIdTrib"
            Public Const ReceptorUsoCFDI As String = "ReceptorUsoCFDI"
            Public Const CfdiRelacionadoTipoRelacion As String = "CfdiRelacionadoTipoRelacion"
            Public Const CfdiRelacionadoUUID As String = "CfdiRelacionadoUUID"
        End Class

#End Region

    End Class
End Namespace
