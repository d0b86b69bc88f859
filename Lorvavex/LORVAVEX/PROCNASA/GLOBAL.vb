Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace LORVAVEX.PROCNASA
    ''' <summary>Estado global del sistema: configuración de conexión y usuario en sesión.</summary>
    Public Module [GLOBAL]
        Public CONFIG As CLS_Config99
        Public gUsuario As CLS_USUARIO
    End Module
End Namespace
