Namespace LORVAVEX.MINETRA.CoreFoundation.eBook
    ''' <summary>Nombres de libros del catálogo que comparten los satélites.</summary>
    Public Class Book
        Public Const gGruposNombres As String = "gGruposNombres"
        Public Const gGruposTiposComprobantes As String = "gGruposTiposComprobantes"
    End Class
End Namespace
