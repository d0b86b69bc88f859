Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
    ''' <summary>Libro (cuaderno) del catálogo eBooks.</summary>
    Public Class CLS_BookInfo
        Public Property Id As Integer
        Public Property Name As String = ""
        Public Property HeaderTable As String = ""
        Public Property DetailTable As String = ""
        Public Property PrimaryKey As String = ""
        Public Property LinkColumn As String = ""
    End Class
End Namespace
