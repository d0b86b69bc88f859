Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
    ''' <summary>Libro (cuaderno) del catálogo eBooks.</summary>
    Public Class CLS_BookInfo
        Public Property Id As Integer
        Public Property Name As String = ""
        Public Property HeaderTable As String = ""
        Public Property DetailTable As String = ""
        Public Property PrimaryKey As String = ""
        Public Property LinkColumn As String = ""
        Public Property Description As String = ""
        ''' <summary>El libro lleva detalle (renglones) además del encabezado.</summary>
        Public Property IsForModule As Boolean
    End Class
End Namespace
