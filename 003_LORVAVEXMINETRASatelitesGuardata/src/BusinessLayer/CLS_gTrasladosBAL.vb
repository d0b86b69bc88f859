Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer

Namespace BusinessLayer
    ''' <summary>Impuestos trasladados de los comprobantes (libro gTraslados) a través de CLS_gTrasladosDAL.</summary>
    Public Class CLS_gTrasladosBAL
        Private _gTrasladosDAL As New CLS_gTrasladosDAL

        ''' <summary>Agrega el impuesto del comprobante al libro de la base ConnectionString; devuelve su Id.</summary>
        Public Function Save(ByVal gTrasladosInfo As CLS_gTrasladosInfo, ByVal ConnectionString As String) As Integer
            Return _gTrasladosDAL.Insert(gTrasladosInfo, ConnectionString)
        End Function
    End Class
End Namespace
