' Groups a table name, its DataTable and three integer document numbers into one structure.
Namespace DataLayer
Partial Public Class CLS_gMaestraDAL

    ''' <summary>
    ''' Copying this structure copies the numbers, but both copies keep the same DataTable object.
    ''' </summary>
    Public Structure GuardataBooks
        Public TableName As String
        Public DataContent As DataTable
        Public GenericNumDoc As Integer
        Public CurrentNumDoc As Integer
        Public NextNumDoc As Integer
    End Structure

End Class
End Namespace
