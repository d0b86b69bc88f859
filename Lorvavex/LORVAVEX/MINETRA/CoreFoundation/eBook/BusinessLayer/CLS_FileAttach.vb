Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
    ''' <summary>Archivos adjuntos por programa y registro (tabla eBook_FileAttach).</summary>
    Public Class CLS_FileAttach
        ''' <summary>
        ''' Defaults to the system connection string; assign another before calling to work on a
        ''' different database.
        ''' </summary>
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>El adjunto del programa y registro; sin él, un CLS_FileAttachInfo vacío. WithData trae también FileData.</summary>
        Public Function GetFileAttach(ByVal ProgramSec As String, ByVal IdSec As Integer, ByVal WithData As Boolean) As CLS_FileAttachInfo
            ' FileData is added to the column list only when WithData is set, so the binary is
            ' fetched only on request. For example, WithData False gives "SELECT Id, ProgramSec,
            ' IdSec, AttachDate, FileName FROM ...".
            Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT Id, ProgramSec, IdSec, AttachDate, FileName" & If(WithData, ", FileData", "") & " FROM eBook_FileAttach WHERE ProgramSec = @ProgramSec AND IdSec = @IdSec",
                                                             ConnectionString, New SqlParameter("@ProgramSec", ProgramSec), New SqlParameter("@IdSec", IdSec))
            If dt.Rows.Count = 0 Then Return New CLS_FileAttachInfo
            Dim dr As DataRow = dt.Rows(0)
            ' The WithData test short-circuits before dr("FileData") is read, because that column
            ' is absent from the table when WithData is False.
            Return New CLS_FileAttachInfo With {.Id = CInt(dr("Id")), .ProgramSec = dr("ProgramSec").ToString, .IdSec = CInt(dr("IdSec")), .AttachDate = CDate(dr("AttachDate")),
                                                .FileName = dr("FileName").ToString, .FileData = If(WithData AndAlso Not IsDBNull(dr("FileData")), DirectCast(dr("FileData"), Byte()), Nothing)}
        End Function

        ''' <summary>Guarda el adjunto: sustituye al del mismo programa y registro o lo agrega; devuelve su Id.</summary>
        Public Function Save(ByVal Info As CLS_FileAttachInfo) As Integer
            ' FileData is declared VarBinary with size -1 (max length), so a Nothing array goes as
            ' a typed DBNull. The same array serves the UPDATE, the INSERT and the Id lookup.
            Dim Parameters() As SqlParameter = {New SqlParameter("@ProgramSec", Info.ProgramSec), New SqlParameter("@IdSec", Info.IdSec), New SqlParameter("@AttachDate", Info.AttachDate),
                                                New SqlParameter("@FileName", Info.FileName), New SqlParameter("@FileData", SqlDbType.VarBinary, -1) With {.Value = If(Info.FileData, DBNull.Value)}}
            ' The update-or-insert and the Id read run in one transaction, so the Id read back
            ' belongs to the row just written.
            Using Transaction As New CLS_SqlCommandWithTransaction(ConnectionString)
                ' ExecuteNonQuery returns the affected row count; 0 means no attachment exists yet
                ' for this ProgramSec and IdSec, so one is inserted.
                If Transaction.ExecuteNonQuery("UPDATE eBook_FileAttach SET AttachDate = @AttachDate, FileName = @FileName, FileData = @FileData WHERE ProgramSec = @ProgramSec AND IdSec = @IdSec", Parameters) = 0 Then
                    Transaction.ExecuteNonQuery("INSERT INTO eBook_FileAttach (ProgramSec, IdSec, AttachDate, FileName, FileData) VALUES (@ProgramSec, @IdSec, @AttachDate, @FileName, @FileData)", Parameters)
                End If
                ' The Id is looked up by the ProgramSec/IdSec pair rather than through
                ' SCOPE_IDENTITY, because the update path creates no identity. Assigning to Save
                ' sets the return value and still lets the commit run.
                Save = CInt(Transaction.ExecuteScalar("SELECT Id FROM eBook_FileAttach WHERE ProgramSec = @ProgramSec AND IdSec = @IdSec", Parameters))
                Transaction.CommitTransaction()
            End Using
        End Function
    End Class
End Namespace
