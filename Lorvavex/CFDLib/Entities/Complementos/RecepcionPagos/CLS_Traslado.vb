Namespace CFDLib.Entities.Complementos.RecepcionPagos
    ''' <summary>Traslado de los impuestos de un pago (pago10:Traslado).</summary>
    Public Class CLS_Traslado
        Public Property Impuesto As String = ""
        Public Property TipoFactor As String = ""
        Public Property TasaOCuota As String = ""
        Public Property Importe As String = ""
    End Class
End Namespace
