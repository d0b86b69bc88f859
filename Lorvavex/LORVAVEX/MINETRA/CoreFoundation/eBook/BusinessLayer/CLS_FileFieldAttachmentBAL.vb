Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
    ''' <summary>Archivos adjuntos a campos de un registro de libro (tabla eBook_FileAttachments).</summary>
    Public Class CLS_FileFieldAttachmentBAL
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>
        ''' Returns Nothing when there is no attachment for the key or its FileName is NULL.
        ''' </summary>
        Public Function GetFileName(ByVal BookId As Integer, ByVal SectionType As String, ByVal RecordId As Integer, ByVal FieldName As String) As String
            Dim oValue As Object = GetField("FileName", BookId, SectionType, RecordId, FieldName)
            Return If(oValue Is Nothing OrElse IsDBNull(oValue), Nothing, oValue.ToString)
        End Function

        ''' <summary>
        ''' Returns Nothing when there is no attachment for the key or its FileData is NULL;
        ''' otherwise the stored bytes.
        ''' </summary>
        Public Function GetFileData(ByVal BookId As Integer, ByVal SectionType As String, ByVal RecordId As Integer, ByVal FieldName As String) As Byte()
            Dim oValue As Object = GetField("FileData", BookId, SectionType, RecordId, FieldName)
            Return If(oValue Is Nothing OrElse IsDBNull(oValue), Nothing, DirectCast(oValue, Byte()))
        End Function

        ''' <summary>
        ''' Column goes into the SQL text as is, and both callers pass a fixed name. The four key
        ''' values go as parameters. When no row matches, ExecuteScalar gives Nothing, which the
        ''' callers treat as "no file".
        ''' </summary>
        Private Function GetField(ByVal Column As String, ByVal BookId As Integer, ByVal SectionType As String, ByVal RecordId As Integer, ByVal FieldName As String) As Object
            Return SqlHelper.ExecuteScalar("SELECT " & Column & " FROM eBook_FileAttachments WHERE BookId = @BookId AND SectionType = @SectionType AND RecordId = @RecordId AND FieldName = @FieldName",
                                           ConnectionString, New SqlParameter("@BookId", BookId), New SqlParameter("@SectionType", SectionType),
                                           New SqlParameter("@RecordId", RecordId), New SqlParameter("@FieldName", FieldName))
        End Function
    End Class
End Namespace
