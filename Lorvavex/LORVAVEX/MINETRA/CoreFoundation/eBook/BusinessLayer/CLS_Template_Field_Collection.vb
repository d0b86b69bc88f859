Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
    ''' <summary>Campos de la plantilla de un libro, en su orden de captura.</summary>
    Public Class CLS_Template_Field_Collection
        Inherits List(Of CLS_Template_Fields)

        ''' <summary>El campo con ese nombre en esa sección (E encabezado, D detalle); Nothing si no está.</summary>
        Public Function GetField(ByVal FieldName As String, ByVal SectionType As Char) As CLS_Template_Fields
            Return Find(Function(f) String.Equals(f.FieldName, FieldName, StringComparison.OrdinalIgnoreCase) AndAlso f.SectionType = SectionType)
        End Function
    End Class
End Namespace
