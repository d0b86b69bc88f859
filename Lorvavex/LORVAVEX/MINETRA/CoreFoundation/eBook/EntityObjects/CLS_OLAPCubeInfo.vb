Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
    ''' <summary>Cubo OLAP del catálogo eBook_OLAPCubes sobre un reporte.</summary>
    Public Class CLS_OLAPCubeInfo
        Public Property Id As Integer
        Public Property Name As String = ""
        Public Property Description As String = ""
        ''' <summary>
        ''' Only the integer Id of the source report is held, with no reference to the report
        ''' itself.
        ''' </summary>
        Public Property ReportSourceId As Integer
        ''' <summary>
        ''' Export and preview flags, both False unless set.
        ''' </summary>
        Public Property AllowExportExcel As Boolean
        Public Property AllowPrintPreview As Boolean
    End Class
End Namespace
