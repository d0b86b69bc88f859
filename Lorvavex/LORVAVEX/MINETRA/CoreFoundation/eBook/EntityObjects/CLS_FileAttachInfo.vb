Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
    ''' <summary>Archivo adjunto a un registro de un programa (tabla eBook_FileAttach).</summary>
    Public Class CLS_FileAttachInfo
        Public Property Id As Integer
        Public Property ProgramSec As String = ""
        Public Property IdSec As Integer
        Public Property AttachDate As Date
        Public Property FileName As String = ""
        Public Property FileData As Byte()
        Public Property ContentType As String = ""
    End Class
End Namespace
