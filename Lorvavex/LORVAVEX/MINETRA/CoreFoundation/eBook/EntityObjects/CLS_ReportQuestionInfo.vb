Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
    ''' <summary>Pregunta (filtro) de un reporte del catálogo: eBook_ReportQuestions.</summary>
    Public Class CLS_ReportQuestionInfo
        Public Enum eFieldType
            Texto
            Numerico
            NumberInteger
            [Date]
        End Enum

        Public Enum eCompareOperator
            Igual_A
            Mayor_Que_Or_Igual_A
            Menor_Que_Or_Igual_A
            Equal
        End Enum

        Public Property Id As Integer
        Public Property FilterName As String = ""
        Public Property FilterPrompt As String = ""
        ''' <summary>Tipo del filtro: un nombre de tipo SQL ("Varchar") o un valor de eFieldType/CLS_ReportInfo.eReportFieldType; se guarda su nombre.</summary>
        Public Property FieldType As Object = ""
        ''' <summary>Operador: "-" o un valor de eCompareOperator; se guarda su nombre.</summary>
        Public Property CompareOperator As Object = ""
        Public Property Obligatorio As Boolean
        Public Property DefaultValue As String = ""
        Public Property HelpId As Integer
    End Class
End Namespace
