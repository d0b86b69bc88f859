Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer
    ''' <summary>
    ''' Reads the Aud_FielTemporal table through SqlHelper and returns its values as a
    ''' CLS_FielTemporalInfo.
    ''' </summary>
    Public Class CLS_FielTemporal_BAL
        ''' <summary>
        ''' Defaults to the system connection string from the global configuration; assign it before
        ''' calling GetFIELInfo to read another database.
        ''' </summary>
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>La FIEL registrada en el libro Aud_FielTemporal (la primera); Nothing si no hay ninguna.</summary>
        Public Function GetFIELInfo() As CLS_FielTemporalInfo
            ' TOP 1 with ORDER BY Id returns the row with the lowest Id, so with several rows the
            ' same one comes back on every call.
            Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT TOP 1 Id, RFC, ClavePrivada FROM Aud_FielTemporal ORDER BY Id", ConnectionString)
            If dt.Rows.Count = 0 Then Return Nothing
            Dim dr As DataRow = dt.Rows(0)
            ' ToString turns a null RFC or ClavePrivada into empty text.
            Return New CLS_FielTemporalInfo With {.Id = CInt(dr("Id")), .RFC = dr("RFC").ToString, .ClavePrivada = dr("ClavePrivada").ToString}
        End Function
    End Class
End Namespace
