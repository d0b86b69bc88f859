Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace BusinessLayer
    Partial Public Class CLS_gMaestraBAL

        ''' <summary>Indica si el procedimiento almacenado existe en la base de la maestra (ConnectionString).</summary>
        Public Function IsExist(ByVal ProcedureName As String) As Boolean
            Return CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM INFORMATION_SCHEMA.ROUTINES WHERE ROUTINE_TYPE = 'PROCEDURE' AND ROUTINE_NAME = @Name", ConnectionString, New SqlParameter("@Name", ProcedureName))) > 0
        End Function

    End Class
End Namespace
