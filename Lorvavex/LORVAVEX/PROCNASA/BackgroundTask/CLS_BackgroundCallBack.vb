Namespace LORVAVEX.PROCNASA.BackgroundTask
    ''' <summary>Canal por el que una tarea en segundo plano avisa de su avance a quien la lanzó.</summary>
    Public Class CLS_BackgroundCallBack
        Public Event Fired(ByVal Response As CLS_BackgroundResponseInfo)

        Public Sub FireEvent(ByVal Response As CLS_BackgroundResponseInfo)
            RaiseEvent Fired(Response)
        End Sub
    End Class
End Namespace
