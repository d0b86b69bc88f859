Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace BusinessLayer
    ''' <summary>Bitácora de importación (libro gBitacora) a través de CLS_BitacoraDAL.</summary>
    Public Class CLS_BitacoraBAL
        ''' <summary>
        ''' Created with the object. ConnectionString below keeps no copy and forwards to this DAL.
        ''' </summary>
        Private _BitacoraDAL As New CLS_BitacoraDAL

        Public Property ConnectionString() As String
            Get
                Return _BitacoraDAL.ConnectionString
            End Get
            Set(ByVal value As String)
                _BitacoraDAL.ConnectionString = value
            End Set
        End Property

        ''' <summary>Una entrada nueva (Id 0) se inserta; otra se actualiza.</summary>
        Public Function Save(ByVal BitacoraInfo As CLS_BitacoraInfo) As Integer
            Try
                ' Id 0 marks an unsaved entry, and the DAL's Insert result is returned. Updates
                ' return the caller's existing Id.
                If BitacoraInfo.Id = 0 Then Return _BitacoraDAL.Insert(BitacoraInfo)
                _BitacoraDAL.Update(BitacoraInfo)
                Return BitacoraInfo.Id
            Catch ex As Exception
                ' Rethrows a new plain Exception carrying only the message, so the original type,
                ' stack trace and inner exception are dropped.
                Throw New Exception(ex.Message)
            End Try
        End Function
    End Class
End Namespace
