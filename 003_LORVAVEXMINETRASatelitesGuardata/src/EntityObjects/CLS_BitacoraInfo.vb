Namespace EntityObjects
    ''' <summary>
    ''' Plain data holder: integers start at 0, strings at String.Empty, and both dates at
    ''' Date.MinValue until assigned.
    ''' </summary>
    Public Class CLS_BitacoraInfo

#Region "Propiedades"

        Public Property Id As Integer = 0
        ''' <summary>
        ''' FechaImportacion and FechaDeEvento are separate dates; nothing in the class ties one to
        ''' the other.
        ''' </summary>
        Public Property FechaImportacion As Date
        Public Property FileName As String = String.Empty
        Public Property FullFileName As String = String.Empty
        Public Property IdgMaestra As Integer = 0
        Public Property Message As String = String.Empty
        Public Property XML As String = String.Empty
        Public Property Origen As String = String.Empty
        Public Property Usuario As String = String.Empty
        Public Property Evento As String = String.Empty
        Public Property FechaDeEvento As Date
        Public Property SolicitudId As Integer = 0

#End Region

#Region "Constantes"

        ''' <summary>
        ''' Each constant spells its property name, except Id, whose text is IdgBitacora.
        ''' </summary>
        Public Class FieldNames
            ''' <summary>
            ''' A lookup by FieldNames.Id therefore uses IdgBitacora, not Id, as the field name.
            ''' </summary>
            Public Const Id As String = "IdgBitacora"
            Public Const FechaImportacion As String = "FechaImportacion"
            Public Const FileName As String = "FileName"
            Public Const FullFileName As String = "FullFileName"
            Public Const IdgMaestra As String = "IdgMaestra"
            Public Const Message As String = "Message"
            Public Const XML As String = "XML"
            Public Const Origen As String = "Origen"
            Public Const Usuario As String = "Usuario"
            Public Const Evento As String = "Evento"
            Public Const FechaDeEvento As String = "FechaDeEvento"
            Public Const SolicitudId As String = "SolicitudId"
        End Class

#End Region

    End Class
End Namespace
