Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace LORVAVEX.PROCNASA
    ''' <summary>Estado global del sistema: configuración de conexión y usuario en sesión.</summary>
    Public Module [GLOBAL]
        Public CONFIG As CLS_Config99
        Public gUsuario As CLS_USUARIO
        ''' <summary>Licencia (CONFIG.CONN_STRING_LICENSE) del complemento de vales de despensa.</summary>
        Public Const CONN_STRING_COMP_ADD_VAL_DESP As String = "COMP_ADD_VAL_DESP"
        ''' <summary>Nombre del ensamblado (programa) en curso, dueño de las estructuras de libros.</summary>
        Public gPs As String
        ''' <summary>Textos que se quitan o se juntan al leer un XML.</summary>
        Public Class GLOBAL_STRING_ENTITIES
            Public Const STRING_EOL As String = vbCrLf
            Public Const WHITE_SPACE As String = " "
            Public Const WHITE_SPACE2 As String = "  "
        End Class
        Public Class CONSTANT_ENTITIES
            ''' <summary>Claves del catálogo c_Impuesto del SAT.</summary>
            Public Class TAX_NAMES
                Public Const TAX_IVA As String = "002"
            End Class
        End Class
    End Module
End Namespace
