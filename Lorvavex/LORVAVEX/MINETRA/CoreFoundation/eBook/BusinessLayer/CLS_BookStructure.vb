Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
    ''' <summary>Estructura de un libro que un ensamblado declara: el libro, su nombre y su plantilla.</summary>
    Public Class CLS_BookStructure
        Public Property AssemblyName As String
        Public Property Book As CLS_BookInfo
        Public Property BookName As String
        Public Property Template As CLS_Template

        Public Sub New(ByVal AssemblyName As String, ByVal Book As CLS_BookInfo, ByVal BookName As String, ByVal Template As CLS_Template)
            Me.AssemblyName = AssemblyName
            Me.Book = Book
            Me.BookName = BookName
            Me.Template = Template
        End Sub
    End Class
End Namespace
