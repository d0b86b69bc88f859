Namespace EntityObjects
    ''' <summary>Tipo de operación (columna N2110 de eFact_OperType) que se busca por clave de comprobante.</summary>
    Public Enum eOperacionesTablaTipoComprobante
        Factura = TipoOperacion.Factura
        NotaDeCredito = TipoOperacion.NotaCredito
        Traslado = TipoOperacion.Traslado
        CFDI = 6
    End Enum
End Namespace
