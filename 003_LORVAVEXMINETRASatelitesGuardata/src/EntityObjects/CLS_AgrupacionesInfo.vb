Namespace EntityObjects
    ''' <summary>
    ''' Plain data holder: integers start at 0, strings at String.Empty and IsDefault at False.
    ''' </summary>
    Public Class CLS_AgrupacionesInfo

#Region "Propiedades"

        Public Property Id As Integer = 0
        Public Property Nombre As String = String.Empty
        Public Property Descripcion As String = String.Empty
        Public Property ParentId As Integer = 0
        Public Property PrintFormaName As String = String.Empty
        Public Property Origen As String = String.Empty
        Public Property TipoComprobante As String = String.Empty
        Public Property IsDefault As Boolean

#End Region

#Region "Constantes"

        ''' <summary>
        ''' Names as text, each spelled exactly as its property, so code can refer to a field by
        ''' constant instead of a repeated literal.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Id"
            Public Const Nombre As String = "Nombre"
            Public Const Descripcion As String = "Descripcion"
            Public Const ParentId As String = "ParentId"
            Public Const PrintFormaName As String = "PrintFormaName"
            Public Const Origen As String = "Origen"
            Public Const TipoComprobante As String = "TipoComprobante"
            Public Const IsDefault As String = "IsDefault"
        End Class

#End Region

    End Class
End Namespace
