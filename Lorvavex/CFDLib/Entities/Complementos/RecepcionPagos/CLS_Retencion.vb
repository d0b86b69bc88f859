Namespace CFDLib.Entities.Complementos.RecepcionPagos
    ''' <summary>Retención de los impuestos de un pago (pago10:Retencion).</summary>
    Public Class CLS_Retencion
        Public Property Impuesto As String = ""
        Public Property Importe As String = ""
    End Class
End Namespace
