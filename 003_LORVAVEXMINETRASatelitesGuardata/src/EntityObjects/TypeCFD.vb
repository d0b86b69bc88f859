Namespace EntityObjects
    ''' <summary>
    ''' Also starts at 1; TipoOperacion's Anticipos value 5 has no counterpart here.
    ''' </summary>
    Public Enum TypeCFD
        Ingreso = 1
        Egreso = 2
        Traslado = 3
        Pago = 4
    End Enum
End Namespace
