Namespace EntityObjects
    ''' <summary>
    ''' A line of the Detalle list in CLS_gComprobanteInfo, holding one transferred tax (Tras_
    ''' fields) and one withheld tax (Ret_ fields) in flat fields beside an open list of taxes in
    ''' Impuesto.
    ''' </summary>
    Public Class CLS_gComprobanteDetalleInfo

#Region "Propiedades"

        Public Property Id As Integer = 0
        Public Property ComprobanteId As Integer = 0
        Public Property Clave As String = String.Empty
        Public Property NoIdentificacion As String = String.Empty
        Public Property ClaveProdServ As String = String.Empty
        Public Property ClaveUnidad As String = String.Empty
        Public Property Unidad As String = String.Empty
        Public Property Descripcion As String = String.Empty
        ''' <summary>
        ''' Cantidad, valorUnitario and Importe are Double while the discount and tax fields are
        ''' Decimal; in Visual Basic mixing the two yields Double arithmetic, so results can carry
        ''' binary rounding, as 0.1 + 0.2 giving 0.30000000000000004.
        ''' </summary>
        Public Property Cantidad As Double = 0
        Public Property valorUnitario As Double = 0
        ''' <summary>
        ''' Stored as given; nothing here checks that it equals Cantidad times valorUnitario, for
        ''' example 3 × 12.5 = 37.5.
        ''' </summary>
        Public Property Importe As Double = 0
        Public Property DescuentoC As Decimal = 0
        Public Property Tras_Base As Decimal = 0
        Public Property Tras_Impuesto As String = String.Empty
        Public Property Tras_TipoFactor As String = String.Empty
        Public Property Tras_TasaoCuota As Decimal = 0
        Public Property Tras_Importe As Decimal = 0
        Public Property Tras_Iva As Decimal = 0
        Public Property Tras_IEPS As Decimal = 0
        Public Property Ret_Base As Decimal = 0
        Public Property Ret_Impuesto As String = String.Empty
        Public Property Ret_TipoFactor As String = String.Empty
        Public Property Ret_TasaoCuota As Decimal = 0
        Public Property Ret_Importe As Decimal = 0
        ''' <summary>
        ''' Created empty for each instance and has no entry in FieldNames.
        ''' </summary>
        Public Property Impuesto As New List(Of CLS_ImpuestoProducto_Info)

#End Region

#Region "Constantes"

        ''' <summary>
        ''' Column names for each property except Impuesto; every text equals its property name, and
        ''' ValorUnitario differs from valorUnitario only in case, which Visual Basic names ignore
        ''' but a case-sensitive lookup of columns would not.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Id"
            Public Const ComprobanteId As String = "ComprobanteId"
            Public Const Clave As String = "Clave"
            Public Const NoIdentificacion As String = "NoIdentificacion"
            Public Const ClaveProdServ As String = "ClaveProdServ"
            Public Const ClaveUnidad As String = "ClaveUnidad"
            Public Const Unidad As String = "Unidad"
            Public Const Descripcion As String = "Descripcion"
            Public Const Cantidad As String = "Cantidad"
            Public Const ValorUnitario As String = "ValorUnitario"
            Public Const Importe As String = "Importe"
            Public Const DescuentoC As String = "DescuentoC"
            Public Const Tras_Base As String = "Tras_Base"
            Public Const Tras_Impuesto As String = "Tras_Impuesto"
            Public Const Tras_TipoFactor As String = "Tras_TipoFactor"
            Public Const Tras_TasaoCuota As String = "Tras_TasaoCuota"
            Public Const Tras_Importe As String = "Tras_Importe"
            Public Const Tras_Iva As String = "Tras_Iva"
            Public Const Tras_IEPS As String = "Tras_IEPS"
            Public Const Ret_Base As String = "Ret_Base"
            Public Const Ret_Impuesto As String = "Ret_Impuesto"
            Public Const Ret_TipoFactor As String = "Ret_TipoFactor"
            Public Const Ret_TasaoCuota As String = "Ret_TasaoCuota"
            Public Const Ret_Importe As String = "Ret_Importe"
        End Class

#End Region

    End Class
End Namespace
