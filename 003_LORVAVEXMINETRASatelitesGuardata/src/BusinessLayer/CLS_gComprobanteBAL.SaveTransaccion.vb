Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace BusinessLayer
    Partial Public Class CLS_gComprobanteBAL

        ''' <summary>Inserta el comprobante (Id 0) o lo actualiza dentro de la transacción; devuelve su Id.</summary>
        Public Function Save(ByVal gComprobanteInfo As CLS_gComprobanteInfo, ByVal Transaction As CLS_SqlCommandWithTransaction) As Integer
            If gComprobanteInfo.Id > 0 Then
                _gComprobanteDAL.Update(gComprobanteInfo, Transaction)
            Else
                gComprobanteInfo.Id = _gComprobanteDAL.Insert(gComprobanteInfo, Transaction)
            End If
            Return gComprobanteInfo.Id
        End Function
    End Class
End Namespace
