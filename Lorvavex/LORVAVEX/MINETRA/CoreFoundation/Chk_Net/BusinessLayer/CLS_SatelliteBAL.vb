Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
    ''' <summary>
    ''' Looks up satellite programs registered in the Chk_Satellites table of the system database.
    ''' </summary>
    Public Class CLS_SatelliteBAL
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>El programa satélite registrado con ese código, o Nothing si no está.</summary>
        Public Function GetSatellite(ByVal ProgramCode As String) As CLS_SatelliteInfo
            ' A Nothing code is replaced before the query, since a parameter whose value is
            ' Nothing would be reported as not supplied.
            Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT Id, ProgramCode, IsActive FROM Chk_Satellites WHERE ProgramCode = @ProgramCode", ConnectionString, New SqlParameter("@ProgramCode", If(ProgramCode, "")))
            If dt.Rows.Count = 0 Then Return Nothing
            ' Only the first matching row is read, and IsActive comes straight from its column.
            Return New CLS_SatelliteInfo With {.Id = CInt(dt.Rows(0)("Id")), .ProgramCode = dt.Rows(0)("ProgramCode").ToString, .IsActive = CBool(dt.Rows(0)("IsActive"))}
        End Function
    End Class
End Namespace
