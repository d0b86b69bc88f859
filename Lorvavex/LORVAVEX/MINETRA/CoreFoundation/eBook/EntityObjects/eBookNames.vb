Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
    ''' <summary>Nombres de libro (tras CLS_VersionBooks); sus valores no están en el repositorio.</summary>
    Public Class eBookNames
        Public Const eProductSupplier As String = ""
    End Class
End Namespace
