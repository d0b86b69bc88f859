Namespace EntityObjects
    ''' <summary>
    ''' Clase que almacena la informacion de un folio
    ''' </summary>
    ''' <remarks>2013/09/16</remarks>
    Public Class CLS_FoliosInfo

        ''' <summary>
        ''' Numbers start at 0 and strings at String.Empty, so a new instance holds no Nothing
        ''' values.
        ''' </summary>
        Public Property Id As Integer = 0
        Public Property ApprovalNumber As Integer = 0
        Public Property ApprovalYear As Integer = 0
        Public Property FirstFolio As Long = 0
        Public Property LastFolio As Long = 0
        Public Property SerialKey As String = String.Empty
        Public Property XmlFolios As String = String.Empty

    End Class


End Namespace
