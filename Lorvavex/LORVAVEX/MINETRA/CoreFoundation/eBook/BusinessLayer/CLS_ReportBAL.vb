Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
    ''' <summary>
    ''' Reads and writes reports in eBook_Reports and their filter questions in
    ''' eBook_ReportQuestions, one SqlHelper command per statement.
    ''' </summary>
    Public Class CLS_ReportBAL
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>El reporte por nombre; Nothing si no existe.</summary>
        Public Function GetReport(ByVal Name As String) As CLS_ReportInfo
            ' Lookup is by name only. Without ORDER BY, a name shared by several reports gives
            ' whichever row comes first.
            Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT Id, Name, SQLStatement, Description, ReportType, ActualizarPorChk FROM eBook_Reports WHERE Name = @Name", ConnectionString, New SqlParameter("@Name", Name))
            If dt.Rows.Count = 0 Then Return Nothing
            Dim dr As DataRow = dt.Rows(0)
            ' NULL text columns become "", while a NULL ReportType or ActualizarPorChk makes CInt
            ' or CBool throw.
            Return New CLS_ReportInfo With {.Id = CInt(dr("Id")), .Name = dr("Name").ToString, .SQLStatement = dr("SQLStatement").ToString,
                                            .Description = dr("Description").ToString, .ReportType = CInt(dr("ReportType")), .ActualizarPorChk = CBool(dr("ActualizarPorChk"))}
        End Function

        ''' <summary>Guarda el reporte (nuevo si Id &lt;= 0) y reemplaza sus preguntas; devuelve y fija su Id.</summary>
        Public Function Save(ByVal Report As CLS_ReportInfo, ByVal Questions As List(Of CLS_ReportQuestionInfo)) As Integer
            ' Only one of the two statements below receives this array. Nothing texts go in as "",
            ' and the INSERT ignores @Id.
            Dim Params = {New SqlParameter("@Id", Report.Id), New SqlParameter("@Name", Report.Name), New SqlParameter("@SQLStatement", If(Report.SQLStatement, "")),
                          New SqlParameter("@Description", If(Report.Description, "")), New SqlParameter("@ReportType", CInt(Report.ReportType)), New SqlParameter("@Chk", Report.ActualizarPorChk)}
            ' An Id of 0 or below inserts a new report; above 0 updates the row with that Id.
            If Report.Id > 0 Then
                SqlHelper.ExecuteNonQuery("UPDATE eBook_Reports SET Name = @Name, SQLStatement = @SQLStatement, Description = @Description, ReportType = @ReportType, ActualizarPorChk = @Chk WHERE Id = @Id", ConnectionString, Params)
            Else
                ' The new identity is written back into Report.Id, so the question rows below and
                ' the caller use the new key.
                Report.Id = CInt(SqlHelper.ExecuteScalar("INSERT INTO eBook_Reports (Name, SQLStatement, Description, ReportType, ActualizarPorChk) VALUES (@Name, @SQLStatement, @Description, @ReportType, @Chk); SELECT CAST(SCOPE_IDENTITY() AS INT)", ConnectionString, Params))
            End If
            ' The report's previous questions are all deleted before the list is reinserted. An
            ' empty list leaves the report with none.
            SqlHelper.ExecuteNonQuery("DELETE FROM eBook_ReportQuestions WHERE ReportId = @Id", ConnectionString, New SqlParameter("@Id", Report.Id))
            ' Questions must not be Nothing, since For Each over Nothing throws. Rows are inserted
            ' in list order.
            For Each q In Questions
                ' FieldType and CompareOperator are stored as text through Convert.ToString.
                ' Nothing FilterName, FilterPrompt and DefaultValue become "", and HelpId is
                ' passed unchanged.
                SqlHelper.ExecuteNonQuery("INSERT INTO eBook_ReportQuestions (ReportId, FilterName, FilterPrompt, FieldType, CompareOperator, Obligatorio, DefaultValue, HelpId) VALUES (@Id, @FilterName, @FilterPrompt, @FieldType, @CompareOperator, @Obligatorio, @DefaultValue, @HelpId)", ConnectionString,
                                          New SqlParameter("@Id", Report.Id), New SqlParameter("@FilterName", If(q.FilterName, "")), New SqlParameter("@FilterPrompt", If(q.FilterPrompt, "")),
                                          New SqlParameter("@FieldType", Convert.ToString(q.FieldType)), New SqlParameter("@CompareOperator", Convert.ToString(q.CompareOperator)),
                                          New SqlParameter("@Obligatorio", q.Obligatorio), New SqlParameter("@DefaultValue", If(q.DefaultValue, "")), New SqlParameter("@HelpId", q.HelpId))
            Next
            Return Report.Id
        End Function
    End Class
End Namespace
