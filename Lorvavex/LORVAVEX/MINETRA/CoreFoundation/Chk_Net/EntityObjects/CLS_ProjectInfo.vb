Namespace LORVAVEX.MINETRA.CoreFoundation.Chk_Net.EntityObjects
    ''' <summary>Proyecto (licencia) de un cliente: su Id y el servidor y la base de sus libros.</summary>
    Public Class CLS_ProjectInfo
        Public Property Id As Integer
        Public Property EbookServer As String = ""
        Public Property EbookUser As String = ""
        Public Property EbookPassword As String = ""
        Public Property EbookDatabase As String = ""
    End Class
End Namespace
