Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
    ''' <summary>Vista de un libro: una plantilla (eBook_Templates) derivada de la plantilla del libro, con sus propios campos.</summary>
    Public Class CLS_View
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        Public Property Id As Integer
        Public Property Description As String = ""
        Public Property BookId As Integer
        Public Property ParentTemplate As Integer
        Public Property Fields As CLS_Template_Field_Collection = New CLS_Template_Field_Collection

        ''' <summary>Guarda la vista (nueva si Id es 0) y sus campos en lugar de los que tenía; devuelve su Id.</summary>
        Public Function Save() As Integer
            Dim lParameters() As SqlParameter = {New SqlParameter("@Id", Id), New SqlParameter("@Description", Description), New SqlParameter("@BookId", BookId), New SqlParameter("@ParentTemplate", ParentTemplate)}
            If Id > 0 Then
                SqlHelper.ExecuteNonQuery("UPDATE eBook_Templates SET Description = @Description, BookId = @BookId, ParentTemplate = @ParentTemplate WHERE Id = @Id; DELETE FROM eBook_TemplateFields WHERE TemplateId = @Id", ConnectionString, lParameters)
            Else
                Id = CInt(SqlHelper.ExecuteScalar("INSERT INTO eBook_Templates (Description, Version, BookId, ParentTemplate) VALUES (@Description, '', @BookId, @ParentTemplate); SELECT CAST(SCOPE_IDENTITY() AS INT)", ConnectionString, lParameters))
            End If
            For Each oField As CLS_Template_Fields In Fields
                oField.Id = 0
                oField.TemplateId = Id
                oField.Save()
            Next
            Return Id
        End Function
    End Class
End Namespace
