Namespace EntityObjects
    Partial Public Class CLS_OperacionInfo

#Region "Propiedades"

        ''' <summary>
        ''' Numbers start at 0 except Paridad, and texts start empty; the two dates have no
        ''' initializer and hold Date.MinValue until set.
        ''' </summary>
        Public Property Id As Integer = 0
        Public Property BookId As Integer = 0
        Public Property TipoComprobante As Integer = 0
        Public Property CfdId As Integer = 0
        Public Property CfdBookId As Integer = 0
        Public Property UUID As String = String.Empty
        Public Property FolioSerie As String = String.Empty
        Public Property FolioNumber As String = String.Empty
        Public Property FechaFactura As Date
        Public Property FormaPago As String = String.Empty
        Public Property MetodoPago As String = String.Empty
        Public Property Moneda As String = String.Empty
        ''' <summary>
        ''' Paridad alone starts at 1, so multiplying an amount by an unset rate leaves it
        ''' unchanged: 250 × 1 = 250.
        ''' </summary>
        Public Property Paridad As Decimal = 1
        Public Property TotalImporte As Decimal = 0
        ''' <summary>
        ''' Created with every instance, so Receptor.RFC can be read at once and gives an empty
        ''' string until set.
        ''' </summary>
        Public Property Receptor As New ReceptorInfo
        Public Property IsGenerated As Boolean
        Public Property IsCancelled As Boolean
        Public Property IsProgramado As Boolean
        Public Property IsPaid As Boolean
        Public Property PaidOn As Date
        Public Property EstadoPagado As String = String.Empty

#End Region

        Public Class ReceptorInfo
            Public Property RFC As String = String.Empty
        End Class

    End Class
End Namespace
