Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
    ''' <summary>Ayuda de selección (renglón de TAB_EST): título, consulta, tabla y sus columnas con encabezados.</summary>
    Public Class CLS_TabEstInfo
        Public Property Id As Integer
        Public Property Description As String = ""
        Public Property Code As String = ""
        Public Property TableName As String = ""
        Public Property Field1 As String = ""
        Public Property Field2 As String = ""
        Public Property Header1 As String = ""
        Public Property Header2 As String = ""
    End Class
End Namespace
