Namespace EntityObjects
    ''' <summary>
    ''' Carries only the Id, UUID and five observation texts of a document, matching the same-named
    ''' properties of CLS_gMaestraInfo; it declares no FieldNames of its own.
    ''' </summary>
    Public Class CLS_gMaestraObservaciones_Info

        Public Property Id As Integer = 0
        Public Property UUID As String = String.Empty
        Public Property Observaciones1 As String = String.Empty
        Public Property Observaciones2 As String = String.Empty
        Public Property Observaciones3 As String = String.Empty
        Public Property Observaciones4 As String = String.Empty
        Public Property Observaciones5 As String = String.Empty

    End Class
End Namespace
