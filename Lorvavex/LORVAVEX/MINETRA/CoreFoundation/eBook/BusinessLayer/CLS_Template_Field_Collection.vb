Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
    ''' <summary>Campos de la plantilla de un libro, en su orden de captura.</summary>
    Public Class CLS_Template_Field_Collection
        Inherits List(Of CLS_Template_Fields)
    End Class
End Namespace
