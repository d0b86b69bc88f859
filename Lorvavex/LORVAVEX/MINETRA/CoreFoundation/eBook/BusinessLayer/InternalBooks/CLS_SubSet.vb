Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
    ''' <summary>Subconjuntos guardados en eBook_Subsets.</summary>
    Public Class CLS_SubSet
        ''' <summary>
        ''' Initialized from the system connection string when the instance is created; set it
        ''' before calling either method to read or write another database.
        ''' </summary>
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>
        ''' Used by both the SELECT and the INSERT. The VALUES list in Save and the row mapping in
        ''' GetSubSetConfiguration depend on these names, so a column added here must be added in
        ''' both places.
        ''' </summary>
        Private Const Columns As String = "Code, Title, SourceId, SourceType, AllowEdit, AllowDelete, AllowEditOnGrid, DisplayEmailButton, DisplayExcelButton, DisplayPreviewButton"

        ''' <summary>El subconjunto con ese código; Nothing si no está guardado.</summary>
        Public Function GetSubSetConfiguration(ByVal Code As String) As CLS_SubsetInfo
            ' A Nothing code is sent as an empty string rather than DBNull, so it matches only
            ' rows whose Code is empty.
            Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT Id, " & Columns & " FROM eBook_Subsets WHERE Code = @Code", ConnectionString, New SqlParameter("@Code", If(Code, "")))
            If dt.Rows.Count = 0 Then Return Nothing
            ' When several rows share the code, only the first row returned is mapped.
            Dim dr As DataRow = dt.Rows(0)
            ' SourceType is stored as an integer and cast back to the enum. A NULL in any of these
            ' columns makes CInt or CBool throw.
            Return New CLS_SubsetInfo With {.Id = CInt(dr("Id")), .Code = dr("Code").ToString, .Title = dr("Title").ToString, .SourceId = CInt(dr("SourceId")), .SourceType = CType(CInt(dr("SourceType")), CLS_SubsetInfo.eSubSetSourceType),
                                            .AllowEdit = CBool(dr("AllowEdit")), .AllowDelete = CBool(dr("AllowDelete")), .AllowEditOnGrid = CBool(dr("AllowEditOnGrid")),
                                            .DisplayEmailButton = CBool(dr("DisplayEmailButton")), .DisplayExcelButton = CBool(dr("DisplayExcelButton")), .DisplayPreviewButton = CBool(dr("DisplayPreviewButton"))}
        End Function

        ''' <summary>Guarda un subconjunto nuevo; devuelve su Id.</summary>
        Public Function Save(ByVal Subset As CLS_SubsetInfo) As Integer
            With Subset
                ' The insert and SCOPE_IDENTITY run in one batch, so the Id returned is the
                ' identity created by this insert. A Nothing Title is stored as an empty string,
                ' while the other values are passed as they are.
                Return CInt(SqlHelper.ExecuteScalar("INSERT INTO eBook_Subsets (" & Columns & ") VALUES (@Code, @Title, @SourceId, @SourceType, @AllowEdit, @AllowDelete, @AllowEditOnGrid, @DisplayEmailButton, @DisplayExcelButton, @DisplayPreviewButton); SELECT CAST(SCOPE_IDENTITY() AS INT)", ConnectionString,
                                                    New SqlParameter("@Code", .Code), New SqlParameter("@Title", If(.Title, "")), New SqlParameter("@SourceId", .SourceId), New SqlParameter("@SourceType", CInt(.SourceType)),
                                                    New SqlParameter("@AllowEdit", .AllowEdit), New SqlParameter("@AllowDelete", .AllowDelete), New SqlParameter("@AllowEditOnGrid", .AllowEditOnGrid),
                                                    New SqlParameter("@DisplayEmailButton", .DisplayEmailButton), New SqlParameter("@DisplayExcelButton", .DisplayExcelButton), New SqlParameter("@DisplayPreviewButton", .DisplayPreviewButton)))
            End With
        End Function
    End Class
End Namespace
