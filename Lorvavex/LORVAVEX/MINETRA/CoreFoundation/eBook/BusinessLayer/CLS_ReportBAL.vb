Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
    Public Class CLS_ReportBAL
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>El reporte por nombre; Nothing si no existe.</summary>
        Public Function GetReport(ByVal Name As String) As CLS_ReportInfo
            Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT Id, Name, SQLStatement FROM eBook_Reports WHERE Name = @Name", ConnectionString, New SqlParameter("@Name", Name))
            If dt.Rows.Count = 0 Then Return Nothing
            Dim dr As DataRow = dt.Rows(0)
            Return New CLS_ReportInfo With {.Id = CInt(dr("Id")), .Name = dr("Name").ToString, .SQLStatement = dr("SQLStatement").ToString}
        End Function
    End Class
End Namespace
