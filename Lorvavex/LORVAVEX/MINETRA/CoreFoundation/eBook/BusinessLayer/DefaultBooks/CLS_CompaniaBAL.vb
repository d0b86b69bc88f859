Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
    ''' <summary>La empresa, guardada en el libro predeterminado CompanyInfo del catálogo.</summary>
    Public Class CLS_CompaniaBAL
        Public Const BookName As String = "CompanyInfo"
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>El primer registro del libro; Nothing si el libro no está en el catálogo o no tiene registros.</summary>
        Public Function GetCompaniaInfo() As CLS_CompaniaInfo
            Dim sTable As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            If sTable = "" Then Return Nothing
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT TOP 1 * FROM [{0}]", sTable), ConnectionString)
            If dt.Rows.Count = 0 Then Return Nothing
            Dim oInfo As New CLS_CompaniaInfo With {.Id = CInt(dt.Rows(0)("Id")), .Rfc = dt.Rows(0)("Rfc").ToString}
            For Each oProperty In GetType(CLS_DomicilioInfo).GetProperties()
                oProperty.SetValue(oInfo.DomicilioFical, dt.Rows(0)(oProperty.Name).ToString)
            Next
            Return oInfo
        End Function
    End Class
End Namespace
