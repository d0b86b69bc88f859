Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
    ''' <summary>Prefijo de versión de los nombres de libro; su valor no está en el repositorio.</summary>
    Public Class CLS_VersionBooks
        Public Const GuardataV1 As String = ""
    End Class
End Namespace
