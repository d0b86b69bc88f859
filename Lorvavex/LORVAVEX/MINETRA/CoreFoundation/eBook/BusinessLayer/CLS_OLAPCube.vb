Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
    ''' <summary>
    ''' Reads and writes OLAP cube definitions in eBook_OLAPCubes.
    ''' </summary>
    Public Class CLS_OLAPCube
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>Los cubos con el nombre dado.</summary>
        Public Function FindBy(ByVal Cube As CLS_OLAPCubeInfo) As List(Of CLS_OLAPCubeInfo)
            ' Exact name match, with Nothing treated as "". Ordering by Id returns duplicates
            ' oldest first.
            Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT Id, Name, Description, ReportSourceId, AllowExportExcel, AllowPrintPreview FROM eBook_OLAPCubes WHERE Name = @Name ORDER BY Id", ConnectionString, New SqlParameter("@Name", If(Cube.Name, "")))
            ' ReportSourceId and the two flags are converted with CInt and CBool, so a NULL in any
            ' of them throws here.
            Return (From dr As DataRow In dt.Rows Select New CLS_OLAPCubeInfo With {.Id = CInt(dr("Id")), .Name = dr("Name").ToString, .Description = dr("Description").ToString,
                                                                                   .ReportSourceId = CInt(dr("ReportSourceId")), .AllowExportExcel = CBool(dr("AllowExportExcel")), .AllowPrintPreview = CBool(dr("AllowPrintPreview"))}).ToList
        End Function

        ''' <summary>Guarda el cubo (nuevo si Id &lt;= 0); devuelve su Id.</summary>
        Public Function Save(ByVal Cube As CLS_OLAPCubeInfo) As Integer
            ' Only one of the two statements below receives this array. A Nothing Description is
            ' stored as "", and the INSERT ignores @Id.
            Dim Params = {New SqlParameter("@Id", Cube.Id), New SqlParameter("@Name", Cube.Name), New SqlParameter("@Description", If(Cube.Description, "")), New SqlParameter("@ReportSourceId", Cube.ReportSourceId),
                          New SqlParameter("@Excel", Cube.AllowExportExcel), New SqlParameter("@Preview", Cube.AllowPrintPreview)}
            ' An Id above 0 always takes the update path. The affected row count is not checked,
            ' so an Id with no row changes nothing and is still returned.
            If Cube.Id > 0 Then
                SqlHelper.ExecuteNonQuery("UPDATE eBook_OLAPCubes SET Name = @Name, Description = @Description, ReportSourceId = @ReportSourceId, AllowExportExcel = @Excel, AllowPrintPreview = @Preview WHERE Id = @Id", ConnectionString, Params)
                Return Cube.Id
            End If
            ' Unlike the dashboard and report Save, Cube.Id is not set here; the caller gets the
            ' new Id only from this return value.
            Return CInt(SqlHelper.ExecuteScalar("INSERT INTO eBook_OLAPCubes (Name, Description, ReportSourceId, AllowExportExcel, AllowPrintPreview) VALUES (@Name, @Description, @ReportSourceId, @Excel, @Preview); SELECT CAST(SCOPE_IDENTITY() AS INT)", ConnectionString, Params))
        End Function
    End Class
End Namespace
