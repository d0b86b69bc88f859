Namespace LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects
    ''' <summary>Sistema registrado en el catálogo de permisos (tabla ABCP_Sistemas).</summary>
    Public Class CLS_SystemInfo
        Public Property Id As Integer
        Public Property Code As String = ""
        Public Property Description As String = ""
    End Class
End Namespace
