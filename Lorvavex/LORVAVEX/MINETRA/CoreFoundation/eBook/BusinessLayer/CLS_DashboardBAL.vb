Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
    ''' <summary>
    ''' Reads and writes dashboards in eBook_Dashboards and their filter questions in
    ''' eBook_DashboardQuestions. Each call runs its own SqlHelper command against ConnectionString.
    ''' </summary>
    Public Class CLS_DashboardBAL
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>Id del tablero con ese nombre; 0 si no existe.</summary>
        Public Function GetId(ByVal Name As String) As Integer
            ' ExecuteScalar returns the first column of the first row, so a missing name gives
            ' Nothing, and a DBNull would also reach this line; both map to 0. With no ORDER BY, a
            ' name shared by several rows yields whichever row the server returns first.
            Dim o As Object = SqlHelper.ExecuteScalar("SELECT Id FROM eBook_Dashboards WHERE Name = @Name", ConnectionString, New SqlParameter("@Name", Name))
            Return If(o Is Nothing OrElse IsDBNull(o), 0, CInt(o))
        End Function

        ''' <summary>El tablero por Id; Nothing si no existe.</summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_DashboardInfo
            ' A missing Id gives an empty table, so the caller gets Nothing here, not an empty
            ' object as CLS_FileAttach does.
            Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT Id, Name, Description, XMLName, XMLContent, DashboardType, UpdateByChk FROM eBook_Dashboards WHERE Id = @Id", ConnectionString, New SqlParameter("@Id", Id))
            If dt.Rows.Count = 0 Then Return Nothing
            Dim dr As DataRow = dt.Rows(0)
            ' A DBNull text column becomes "" through ToString. DashboardType is cast from its
            ' stored number without a range check, so a value outside eDashboardType is kept as
            ' that number.
            Return New CLS_DashboardInfo With {.Id = CInt(dr("Id")), .Name = dr("Name").ToString, .Description = dr("Description").ToString, .XMLName = dr("XMLName").ToString,
                                               .XMLContent = dr("XMLContent").ToString, .DashboardType = CType(CInt(dr("DashboardType")), CLS_DashboardInfo.eDashboardType), .UpdateByChk = CBool(dr("UpdateByChk"))}
        End Function

        ''' <summary>Guarda el tablero (nuevo si Id &lt;= 0) y reemplaza sus filtros; devuelve y fija su Id.</summary>
        Public Function Save(ByVal Dashboard As CLS_DashboardInfo, ByVal Questions As List(Of CLS_DashboardQuestionInfo)) As Integer
            ' Only one of the two statements below receives this array. A Nothing text becomes ""
            ' and so is stored as an empty string, not NULL. The INSERT never uses @Id.
            Dim Params = {New SqlParameter("@Id", Dashboard.Id), New SqlParameter("@Name", Dashboard.Name), New SqlParameter("@Description", If(Dashboard.Description, "")), New SqlParameter("@XMLName", If(Dashboard.XMLName, "")),
                          New SqlParameter("@XMLContent", If(Dashboard.XMLContent, "")), New SqlParameter("@DashboardType", CInt(Dashboard.DashboardType)), New SqlParameter("@Chk", Dashboard.UpdateByChk)}
            ' An Id of 0 or below means a new dashboard, so a freshly created CLS_DashboardInfo is
            ' inserted.
            If Dashboard.Id > 0 Then
                SqlHelper.ExecuteNonQuery("UPDATE eBook_Dashboards SET Name = @Name, Description = @Description, XMLName = @XMLName, XMLContent = @XMLContent, DashboardType = @DashboardType, UpdateByChk = @Chk WHERE Id = @Id", ConnectionString, Params)
            Else
                ' SCOPE_IDENTITY returns the identity created by this batch's INSERT. Writing it
                ' back into Dashboard.Id lets the question inserts below, and the caller, use the
                ' new key.
                Dashboard.Id = CInt(SqlHelper.ExecuteScalar("INSERT INTO eBook_Dashboards (Name, Description, XMLName, XMLContent, DashboardType, UpdateByChk) VALUES (@Name, @Description, @XMLName, @XMLContent, @DashboardType, @Chk); SELECT CAST(SCOPE_IDENTITY() AS INT)", ConnectionString, Params))
            End If
            ' Questions are replaced as a whole: all existing ones for this dashboard are deleted
            ' first. An empty list therefore leaves the dashboard with no filters.
            SqlHelper.ExecuteNonQuery("DELETE FROM eBook_DashboardQuestions WHERE DashboardId = @Id", ConnectionString, New SqlParameter("@Id", Dashboard.Id))
            ' Questions must not be Nothing, since For Each over Nothing throws. Rows are inserted
            ' in list order, and Nothing texts become "".
            For Each q In Questions
                SqlHelper.ExecuteNonQuery("INSERT INTO eBook_DashboardQuestions (DashboardId, FilterName, FilterPrompt, FieldType, CompareOperator, Obligatorio) VALUES (@Id, @FilterName, @FilterPrompt, @FieldType, @CompareOperator, @Obligatorio)", ConnectionString,
                                          New SqlParameter("@Id", Dashboard.Id), New SqlParameter("@FilterName", If(q.FilterName, "")), New SqlParameter("@FilterPrompt", If(q.FilterPrompt, "")),
                                          New SqlParameter("@FieldType", If(q.FieldType, "")), New SqlParameter("@CompareOperator", If(q.CompareOperator, "")), New SqlParameter("@Obligatorio", q.Obligatorio))
            Next
            Return Dashboard.Id
        End Function
    End Class
End Namespace
