Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
    ''' <summary>Plantilla de un libro: su versión y sus campos.</summary>
    Public Class CLS_Template
        Public Property Id As Integer
        Public Property Description As String = ""
        Public Property Version As String = ""
        Public Property Fields As CLS_Template_Field_Collection = New CLS_Template_Field_Collection

        Public Sub New()
        End Sub

        ''' <summary>Carga la plantilla guardada (eBook_Templates) con sus campos; una desconocida queda con Id 0.</summary>
        Public Sub New(ByVal Id As Integer)
            Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT Description, Version FROM eBook_Templates WHERE Id = @Id", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, New SqlParameter("@Id", Id))
            If dt.Rows.Count = 0 Then Return
            Me.Id = Id
            Description = dt.Rows(0)("Description").ToString
            Version = dt.Rows(0)("Version").ToString
            Fields = CLS_Template_Fields.Load("TemplateId = @TemplateId", New SqlParameter("@TemplateId", Id))
        End Sub
    End Class
End Namespace
