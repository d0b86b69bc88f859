Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.ABCP.BusinessLayer
    ''' <summary>Permisos que declara cada sistema (tabla ABCP_Permisos de la base del sistema).</summary>
    Public Class CLS_Permission
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>Declara el permiso Numero del sistema si aún no existe; Defecto dice si se otorga a quien no tiene asignación propia.</summary>
        Public Sub CreateSystemPermission(ByVal SystemId As Integer, ByVal Numero As Integer, ByVal Descripcion As String, ByVal Defecto As Boolean)
            SqlHelper.ExecuteNonQuery("INSERT INTO ABCP_Permisos (SystemId, Numero, Descripcion, Defecto) SELECT @SystemId, @Numero, @Descripcion, @Defecto " &
                                      "WHERE NOT EXISTS (SELECT 1 FROM ABCP_Permisos WHERE SystemId = @SystemId AND Numero = @Numero)", ConnectionString,
                                      New SqlParameter("@SystemId", SystemId), New SqlParameter("@Numero", Numero), New SqlParameter("@Descripcion", Descripcion), New SqlParameter("@Defecto", Defecto))
        End Sub
    End Class
End Namespace
