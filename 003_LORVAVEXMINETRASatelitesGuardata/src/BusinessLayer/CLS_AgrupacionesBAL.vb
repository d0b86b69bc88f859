Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace BusinessLayer
Public Class CLS_AgrupacionesBAL

    ''' <summary>
    ''' Public and created with this object. ConnectionString below reads and writes this DAL's
    ''' value, so setting it on either object affects both.
    ''' </summary>
    Public m_AgrupacionesDAL As New CLS_AgrupacionesDAL

    Public Property ConnectionString As String
        Get
            Return m_AgrupacionesDAL.ConnectionString
        End Get
        Set(value As String)
            m_AgrupacionesDAL.ConnectionString = value
        End Set
    End Property

    Public Function GetAgrupacionSinClasificar(ByVal Origen As String, ByVal TipoComprobante As String) As CLS_AgrupacionesInfo
        ' Arguments pass through unchecked, and DAL exceptions reach the caller unwrapped.
        Return m_AgrupacionesDAL.GetAgrupacionSinClasificar(Origen, TipoComprobante)
    End Function

End Class
End Namespace
