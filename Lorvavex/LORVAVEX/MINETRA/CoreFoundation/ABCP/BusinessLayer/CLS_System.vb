Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.ABCP.BusinessLayer
    ''' <summary>Catálogo de sistemas (tabla ABCP_Sistemas de la base del sistema).</summary>
    Public Class CLS_System
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>El sistema de la clave dada, o Nothing si no está registrado.</summary>
        Public Function GetEntityObject(ByVal Code As String) As CLS_SystemInfo
            Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT Id, Code, Description FROM ABCP_Sistemas WHERE Code = @Code", ConnectionString, New SqlParameter("@Code", Code))
            If dt.Rows.Count = 0 Then Return Nothing
            Return New CLS_SystemInfo With {.Id = CInt(dt.Rows(0)("Id")), .Code = dt.Rows(0)("Code").ToString, .Description = dt.Rows(0)("Description").ToString}
        End Function

        ''' <summary>Registra el sistema y devuelve su Id.</summary>
        Public Function Save(ByVal Info As CLS_SystemInfo) As Integer
            Info.Id = CInt(SqlHelper.ExecuteScalar("INSERT INTO ABCP_Sistemas (Code, Description) VALUES (@Code, @Description); SELECT SCOPE_IDENTITY()", ConnectionString,
                                                   New SqlParameter("@Code", Info.Code), New SqlParameter("@Description", Info.Description)))
            Return Info.Id
        End Function
    End Class
End Namespace
