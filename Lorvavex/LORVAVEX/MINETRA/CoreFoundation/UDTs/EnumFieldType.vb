Namespace LORVAVEX.MINETRA.CoreFoundation.UDTs
    ''' <summary>Tipo de dato de un campo de plantilla: texto, número, lista, entero.</summary>
    Public Enum EnumFieldType
        FTypeS
        FTypeN
        FTypeL
        FTypeI
    End Enum
End Namespace
