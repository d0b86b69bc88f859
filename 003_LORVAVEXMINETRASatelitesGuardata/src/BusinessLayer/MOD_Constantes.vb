Namespace BusinessLayer
    ''' <summary>Tipos de campo y sección de las plantillas de libro (los de CLS_Book) y versión de la plantilla del libro de certificados.</summary>
    Public Module MOD_Constantes
        Public Const TYP_STRING As String = "Texto"
        Public Const TYP_DATETIME As String = "Fecha"
        Public Const TYP_BOOLEAN As String = "Logico"
        Public Const SEC_ENCABEZADO As Char = "E"c
        Public Const BookTemplateVersion As String = CLS_CertificadoBAL.TemplateVersion
    End Module
End Namespace
