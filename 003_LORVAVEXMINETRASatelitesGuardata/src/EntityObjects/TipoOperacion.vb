Namespace EntityObjects
    ''' <summary>
    ''' Starts at 1, so 0, the default of a new variable, matches no member.
    ''' </summary>
    Public Enum TipoOperacion
        Factura = 1
        NotaCredito = 2
        Traslado = 3
        Pago = 4
        Anticipos = 5
    End Enum
End Namespace
