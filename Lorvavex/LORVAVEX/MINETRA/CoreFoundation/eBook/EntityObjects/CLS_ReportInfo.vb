Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
    ''' <summary>Reporte del catálogo eBook_Reports: su consulta SQL.</summary>
    Public Class CLS_ReportInfo
        Public Property Id As Integer
        Public Property Name As String = ""
        Public Property SQLStatement As String = ""
    End Class
End Namespace
