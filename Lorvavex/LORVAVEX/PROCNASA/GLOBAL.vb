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
    End Module
End Namespace
