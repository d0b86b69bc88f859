Namespace EntityObjects
    ''' <summary>
    ''' One withheld-tax row keyed by IdComprobante; unlike CLS_gTrasladosInfo it has no TipoFactor
    ''' or tasa, only the tax key, its text and the amount.
    ''' </summary>
    Public Class CLS_gRetencionesInfo

#Region "Propiedades"

        Public Property Id As Integer = 0
        Public Property IdComprobante As Integer = 0
        Public Property Clave_Impuesto As String = String.Empty
        Public Property impuesto As String = String.Empty
        Public Property importe As Decimal = 0

#End Region

#Region "Constantes"

        ''' <summary>
        ''' Texts match the property names exactly, lower-case impuesto and importe included.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Id"
            Public Const IdComprobante As String = "IdComprobante"
            Public Const Clave_Impuesto As String = "Clave_Impuesto"
            Public Const impuesto As String = "impuesto"
            Public Const importe As String = "importe"
        End Class

#End Region

    End Class
End Namespace
