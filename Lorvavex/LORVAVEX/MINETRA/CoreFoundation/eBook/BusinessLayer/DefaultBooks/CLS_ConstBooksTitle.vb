Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
    ''' <summary>Títulos de los libros predeterminados.</summary>
    Public Class CLS_ConstBooksTitle
        Public Const TitleClient As String = "Cliente"
    End Class
End Namespace
