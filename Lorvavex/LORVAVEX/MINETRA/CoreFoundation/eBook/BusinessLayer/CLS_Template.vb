Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
    ''' <summary>Plantilla de un libro: su versión y sus campos.</summary>
    Public Class CLS_Template
        Public Property Id As Integer
        Public Property Description As String = ""
        Public Property Version As String = ""
        Public Property Fields As CLS_Template_Field_Collection = New CLS_Template_Field_Collection
    End Class
End Namespace
