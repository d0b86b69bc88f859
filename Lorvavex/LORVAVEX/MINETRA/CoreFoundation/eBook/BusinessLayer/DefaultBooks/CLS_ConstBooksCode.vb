Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
    ''' <summary>Nombres (códigos) de los libros predeterminados en el catálogo.</summary>
    Public Class CLS_ConstBooksCode
        Public Const CodeClient As String = "Receptor"
    End Class
End Namespace
