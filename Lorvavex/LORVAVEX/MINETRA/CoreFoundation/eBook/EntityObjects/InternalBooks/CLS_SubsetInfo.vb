Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
    ''' <summary>Subconjunto (pantalla de consulta) de un libro: su fuente (sublibro o vista) y lo que permite.</summary>
    Public Class CLS_SubsetInfo
        Public Property Id As Integer
        Public Property Code As String = ""
        Public Property Title As String = ""
        Public Property SourceId As Integer
        Public Property SourceType As eSubSetSourceType
        Public Property AllowEdit As Boolean
        Public Property AllowDelete As Boolean
        Public Property AllowEditOnGrid As Boolean
        Public Property DisplayEmailButton As Boolean
        Public Property DisplayExcelButton As Boolean
        Public Property DisplayPreviewButton As Boolean

        ''' <summary>La fuente es un sublibro o una vista (CLS_View); Vista, uView y eView son otros nombres de View.</summary>
        Public Enum eSubSetSourceType
            SubBook = 0
            View = 1
            Vista = View
            uView = View
            eView = View
        End Enum
    End Class
End Namespace
