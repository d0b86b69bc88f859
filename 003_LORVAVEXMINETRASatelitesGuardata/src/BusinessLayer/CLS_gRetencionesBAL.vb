Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer

Namespace BusinessLayer
    ''' <summary>Impuestos retenidos de los comprobantes (libro gRetenciones) a través de CLS_gRetencionesDAL.</summary>
    Public Class CLS_gRetencionesBAL
        Private _gRetencionesDAL As New CLS_gRetencionesDAL

        ''' <summary>Agrega la retención del comprobante al libro de la base ConnectionString; devuelve su Id.</summary>
        Public Function Save(ByVal gRetencionesInfo As CLS_gRetencionesInfo, ByVal ConnectionString As String) As Integer
            Return _gRetencionesDAL.Insert(gRetencionesInfo, ConnectionString)
        End Function
    End Class
End Namespace
