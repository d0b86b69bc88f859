Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
    ''' <summary>Bitácora de Estuder: lo que los programas anotan, por usuario, en la tabla Est_Bitacora de la base de Estuder.</summary>
    Public Class CLS_Bitacora
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.EstuderConnectionString

        ''' <summary>
        ''' Writes one row stamped with the database server's clock. Type is stored by its name,
        ''' such as Informacion, and a Nothing message is replaced so the parameter is always
        ''' supplied.
        ''' </summary>
        Public Sub PushBitacora(ByVal UserId As Integer, ByVal Type As CLS_BitacoraInfo.eType, ByVal Message As String)
            Try
                SqlHelper.ExecuteNonQuery("INSERT INTO Est_Bitacora (Fecha, UserId, Tipo, Mensaje) VALUES (GETDATE(), @UserId, @Tipo, @Mensaje)", ConnectionString,
                                          New SqlParameter("@UserId", UserId), New SqlParameter("@Tipo", Type.ToString), New SqlParameter("@Mensaje", If(Message, "")))
            Catch ex As Exception
                ' Any failure is raised again as a new Exception carrying only the original
                ' message, so callers that catch SqlException will not see it.
                Throw New Exception(ex.Message)
            End Try
        End Sub
    End Class
End Namespace
