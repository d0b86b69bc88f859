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

        ''' <summary>Carga la plantilla guardada con esa descripción (nombre); una desconocida queda con Id 0.</summary>
        Public Sub New(ByVal Name As String)
            Me.New(CInt(If(SqlHelper.ExecuteScalar("SELECT ISNULL(MIN(Id), 0) FROM eBook_Templates WHERE Description = @Description", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, New SqlParameter("@Description", If(Name, ""))), 0)))
        End Sub

        Public Property TemplateType As EntityObjects.CLS_TemplateInfo.eType
        Public Property PnlHeight As Short

        ''' <summary>Guarda la plantilla nueva y devuelve su Id.</summary>
        Public Function Save() As Integer
            Id = CInt(SqlHelper.ExecuteScalar("INSERT INTO eBook_Templates (Description, Version, TemplateType, PnlHeight) VALUES (@Description, @Version, @TemplateType, @PnlHeight); SELECT CAST(SCOPE_IDENTITY() AS INT)",
                                              LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, New SqlParameter("@Description", Description), New SqlParameter("@Version", Version),
                                              New SqlParameter("@TemplateType", CInt(TemplateType)), New SqlParameter("@PnlHeight", PnlHeight)))
            Return Id
        End Function
    End Class
End Namespace
