Namespace EntityObjects
    ''' <summary>
    ''' Holds one addenda configuration; numbers start at 0, strings at String.Empty and
    ''' IsAddendaGeneral at False, so an unset instance has no Nothing strings.
    ''' </summary>
    Public Class CLS_AddendaInfo

#Region "Propiedades"

        Public Property Id As Integer = 0
        Public Property Rfc As String = String.Empty
        Public Property NombreComercial As String = String.Empty
        Public Property TipoComprobante As String = String.Empty
        Public Property AddendaXmlFile As String = String.Empty
        Public Property AddendaType As Integer = 0
        Public Property AddendaBookId As Integer = 0
        Public Property AdddendaViewId As Integer = 0
        Public Property AddendaComplemento As String = String.Empty
        Public Property IsAddendaGeneral As Boolean

#End Region

    End Class
End Namespace
