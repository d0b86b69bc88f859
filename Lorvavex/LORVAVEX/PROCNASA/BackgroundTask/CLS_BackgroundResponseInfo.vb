Namespace LORVAVEX.PROCNASA.BackgroundTask
    ''' <summary>Un aviso de avance de una tarea en segundo plano.</summary>
    Public Class CLS_BackgroundResponseInfo
        Public Property StepCustom As String = ""
        Public Property MssgGral As String = ""
        Public Property MssgDet As String = ""
        Public Property StrValue As String = ""
        Public Property IntValue As Integer
        Public Property Obj As Object
    End Class
End Namespace
