Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
    ''' <summary>Lo común a todos los libros.</summary>
    Public Class GenericBook
        ''' <summary>Llave de un libro que no declara otra (eBooks.PrimaryKey vacía).</summary>
        Public Const PrimaryKeyField As String = "Id"
    End Class
End Namespace
