Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer

Namespace BusinessLayer
    Public Class CLS_SerieBAL
        Protected m_SerieDAO As New CLS_SerieDAO()

        ''' <summary>La serie con ese nombre, con sus folios; Nothing si no existe.</summary>
        Public Function GetSeriesBySerie(ByVal SerieName As String) As CLS_SerieInfo
            Return Me.m_SerieDAO.GetSerieBySerie(SerieName)
        End Function
    End Class
End Namespace
