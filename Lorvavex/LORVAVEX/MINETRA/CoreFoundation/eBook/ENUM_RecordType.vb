Namespace LORVAVEX.MINETRA.CoreFoundation.eBook
    ''' <summary>Tipos de registro; CLS_MAESTRA busca el libro que lleva el nombre del miembro.</summary>
    Public Enum ENUM_RecordType
        egR_CLIENTES
        egR_PROVEEDORES
        egR_PAGOS
        egR_GASTOS
    End Enum
End Namespace
