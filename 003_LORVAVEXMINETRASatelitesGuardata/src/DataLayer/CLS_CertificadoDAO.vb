Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace DataLayer
    ''' <summary>
    ''' Libro de los certificados de sello (CSD) de la compañía: número de serie, vigencia y si está activo; el archivo .cer va
    ''' adjunto al campo CertName del registro. La tabla CertificadosSAT guarda la lista de certificados del SAT por RFC.
    ''' </summary>
    Public Class CLS_CertificadoDAO
        Inherits CLS_BaseDataObject

        Public Const BookName As String = "eFact_Certificados"
        Public Const SatTableName As String = "eFact_CertificadosSAT"
        Public Const FileFieldName As String = "CertName"

        Public Function Insert(ByVal CertificadoInfo As CLS_CertificadoInfo) As Integer
            Try
                CertificadoInfo.Id = InsertinBook(BookName, Values(CertificadoInfo), Nothing, ConnectionString)
                Return CertificadoInfo.Id
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>Actualiza el registro; un Id negativo (el de Delete) señala el mismo registro.</summary>
        Public Function Update(ByVal CertificadoInfo As CLS_CertificadoInfo) As Integer
            Try
                Return UpdateinBook(BookName, Values(CertificadoInfo), Nothing, Math.Abs(CertificadoInfo.Id), ConnectionString)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        Private Function Values(ByVal CertificadoInfo As CLS_CertificadoInfo) As List(Of CLS_FieldValues)
            With CertificadoInfo
                Return New List(Of CLS_FieldValues) From {New CLS_FieldValues("SerialNumber", .SerialNumber, ModEnums.FieldType.Texto),
                                                          New CLS_FieldValues("ValidTo", .ValidTo, ModEnums.FieldType.Fecha),
                                                          New CLS_FieldValues("Active", .Active, ModEnums.FieldType.Logico)}
            End With
        End Function

        ''' <summary>El certificado activo que sigue vigente en la fecha de la factura (el que vence primero).</summary>
        Public Function GetCertificadoActivo(ByVal InvoiceDate As Date) As CLS_CertificadoInfo
            Return GetInfo("Active = 1 AND ValidTo >= @Fecha ORDER BY ValidTo", New SqlParameter("@Fecha", InvoiceDate))
        End Function

        Public Function GetCertificado(ByVal IdCertificado As Integer) As CLS_CertificadoInfo
            Return GetInfo("Id = @Id", New SqlParameter("@Id", IdCertificado))
        End Function

        Public Function GetCertificadoBySerial(ByVal SerialNumber As String) As CLS_CertificadoInfo
            Return GetInfo("SerialNumber = @Serial", New SqlParameter("@Serial", SerialNumber))
        End Function

        Private Function GetInfo(ByVal Filter As String, ByVal Parameter As SqlParameter) As CLS_CertificadoInfo
            Try
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT TOP 1 * FROM [{0}] WHERE {1}", GetHeaderTableName(BookName, ConnectionString), Filter), ConnectionString, Parameter)
                If dt.Rows.Count = 0 Then Return Nothing
                Dim row As DataRow = dt.Rows(0)
                Return New CLS_CertificadoInfo With {.Id = CInt(row("Id")), .SerialNumber = row("SerialNumber").ToString, .Active = CBool(row("Active")),
                                                     .ValidTo = If(IsDBNull(row("ValidTo")), Nothing, CDate(row("ValidTo")))}
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        Public Function GetCetificadosTable() As DataTable
            Return SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}]", GetHeaderTableName(BookName, ConnectionString)), ConnectionString)
        End Function

        ''' <summary>El archivo .cer adjunto al registro; Nothing si no tiene.</summary>
        Public Function GetCertificadoFileFromDb(ByVal CertificadoInfo As CLS_CertificadoInfo) As Byte()
            Dim BookId As Integer = New CLS_Book With {.ConnectionString = ConnectionString}.GetBookId(BookName)
            Return New CLS_FileFieldAttachmentBAL With {.ConnectionString = ConnectionString}.GetFileData(BookId, "E", CertificadoInfo.Id, FileFieldName)
        End Function

        Public Function SatCertificateTableExists() As Boolean
            Return CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM information_schema.Columns WHERE TABLE_NAME = @Table", ConnectionString, New SqlParameter("@Table", SatTableName))) > 0
        End Function

        Public Function GetListadoCertificatesSAT() As DataTable
            Return SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}]", SatTableName), ConnectionString)
        End Function

        ''' <summary>Los certificados del SAT del RFC (Certificado_No, VigenciaDel y VigenciaAl como texto yyyy-MM-dd HH:mm:ss, Sta).</summary>
        Public Function GetCertificatesSATbyRFC(ByVal RFC As String) As DataTable
            Return SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}] WHERE RFC = @RFC", SatTableName), ConnectionString, New SqlParameter("@RFC", RFC))
        End Function

        ''' <summary>Añade la columna Active a la tabla del libro creada desde su plantilla, que no la lleva.</summary>
        Public Sub AlterTableCertificateTable()
            Dim sTable As String = GetHeaderTableName(BookName, ConnectionString)
            If CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM information_schema.Columns WHERE TABLE_NAME = @Table AND COLUMN_NAME = 'Active'", ConnectionString, New SqlParameter("@Table", sTable))) = 0 Then
                SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE [{0}] ADD [Active] BIT NOT NULL DEFAULT 1", sTable), ConnectionString)
            End If
        End Sub
    End Class
End Namespace
