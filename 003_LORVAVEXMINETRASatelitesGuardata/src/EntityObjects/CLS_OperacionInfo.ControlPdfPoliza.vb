Namespace EntityObjects
    ''' <summary>Campos de la operación que lee y escribe CLS_OperacionDAO.</summary>
    Partial Public Class CLS_OperacionInfo
        Public Property NumeroControl As String = String.Empty
        Public Property PDFFile As String = String.Empty
        Public Property FolioPolizaCXC As String = String.Empty
    End Class
End Namespace
