Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace BusinessLayer
    ''' <summary>Comprobantes del libro gComprobante a través de CLS_gComprobanteDAL.</summary>
    Partial Public Class CLS_gComprobanteBAL
        Private _gComprobanteDAL As New CLS_gComprobanteDAL

        ''' <summary>Las partidas del comprobante.</summary>
        Public Function GetDetalle(ByVal gComprobanteId As Integer) As List(Of CLS_gComprobanteDetalleInfo)
            Return _gComprobanteDAL.GetDetalle(gComprobanteId)
        End Function
    End Class
End Namespace
