Namespace EntityObjects
    Partial Public Class CLS_DoctoRelacionado

        ''' <summary>
        ''' All four values are kept as text and start as empty strings rather than Nothing on a new
        ''' instance.
        ''' </summary>
        Public Property PropinaAnt As String = String.Empty
        Public Property PropinaPagada As String = String.Empty
        Public Property PropinaInsoluto As String = String.Empty
        Public Property GranTotal As String = String.Empty

    End Class
End Namespace
