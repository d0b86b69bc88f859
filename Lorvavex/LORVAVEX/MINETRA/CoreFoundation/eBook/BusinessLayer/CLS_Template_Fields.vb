Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
    ''' <summary>Campo de la plantilla de un libro: dónde y cómo se captura.</summary>
    Public Class CLS_Template_Fields
        Public Property FieldName As String = ""
        Public Property FieldType As String = ""
        Public Property Description As String = ""
        Public Property Documentation As String = ""
        Public Property Letter As String = ""
        Public Property DefaultValue As String = ""
        Public Property SectionType As Char = "E"c
        Public Property Coord_X As Integer
        Public Property Coord_Y As Integer
        Public Property Width As Integer
        Public Property Length As Integer
        Public Property TabIndex As Integer
        Public Property BaseField As Integer
        Public Property isMandatory As Boolean
        Public Property Read_Only As Boolean
        Public Property Hide As Boolean
        Public Property MultiLine As Boolean
        Public Property ActualizaChecka As Boolean
    End Class
End Namespace
