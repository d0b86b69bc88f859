Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
    ''' <summary>Filtro que pide un tablero (eBook_DashboardQuestions).</summary>
    Public Class CLS_DashboardQuestionInfo
        Public Property FilterName As String = ""
        Public Property FilterPrompt As String = ""
        ''' <summary>
        ''' Held as free text, not as a ModEnums.FieldType value, so nothing is converted or checked
        ''' when it is assigned.
        ''' </summary>
        Public Property FieldType As String = ""
        Public Property CompareOperator As String = ""
        Public Property Obligatorio As Boolean
    End Class
End Namespace
