Namespace EntityObjects
    ''' <summary>
    ''' Pairs an order number with a UUID; both start as String.Empty.
    ''' </summary>
    Public Class CLS_AddendaNumOrden_Info

        Public Property numOrden As String = String.Empty
        Public Property UUID As String = String.Empty

    End Class
End Namespace
