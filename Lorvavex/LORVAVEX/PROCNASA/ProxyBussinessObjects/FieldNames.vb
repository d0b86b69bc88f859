Namespace LORVAVEX.PROCNASA.ProxyBussinessObjects
    Public Class FieldNames
        ''' <summary>
        ''' Field name constant whose value matches its name, RFC.
        ''' </summary>
        Public Const RFC As String = "RFC"
    End Class
End Namespace
