Namespace CFDLib.Entities.Complementos.RecepcionPagos
    ''' <summary>Impuestos de un pago (pago10:Impuestos) con sus retenciones y traslados.</summary>
    Public Class CLS_Impuestos
        Public Property TotalImpuestosRetenidos As String = ""
        Public Property TotalImpuestosTrasladados As String = ""
        Public Property Retenciones As New List(Of CLS_Retencion)
        Public Property Traslados As New List(Of CLS_Traslado)
    End Class
End Namespace
