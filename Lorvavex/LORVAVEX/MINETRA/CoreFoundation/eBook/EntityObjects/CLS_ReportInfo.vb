Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
    ''' <summary>Reporte del catálogo eBook_Reports: su consulta SQL.</summary>
    Public Class CLS_ReportInfo
        Public Property Id As Integer
        Public Property Name As String = ""
        Public Property SQLStatement As String = ""
        Public Property Description As String = ""
        Public Property ReportType As eReportType
        ''' <summary>Save guarda el reporte solo con la marca puesta; un reporte nuevo la lleva.</summary>
        Public Property ActualizarPorChk As Boolean = True

        Public Enum eReportType
            Query
            CrossTab
            Dynamic
            ADO
            Sql
        End Enum

        Public Enum eReportFieldType
            StringType
            DropDownList
            Origen
        End Enum
    End Class
End Namespace
