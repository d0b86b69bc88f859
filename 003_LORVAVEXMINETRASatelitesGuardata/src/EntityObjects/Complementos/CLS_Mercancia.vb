Namespace EntityObjects.Complementos
    ''' <summary>
    ''' An element of CLS_ComercioExteriorInfo.Mercancias.
    ''' </summary>
    Public Class CLS_Mercancia

#Region "Propiedades"

        Public Property NoIdentificacion As String = String.Empty
        Public Property FraccionArancelaria As String = String.Empty
        ''' <summary>
        ''' Quantity, unit value and ValorDolares are stored apart; nothing here checks that 2 × 50
        ''' gives a ValorDolares of 100.
        ''' </summary>
        Public Property CantidadAduana As Decimal = 0
        Public Property UnidadAduana As String = String.Empty
        Public Property ValorUnitarioAduana As Decimal = 0
        Public Property ValorDolares As Decimal = 0
        Public Property DescripcionesEspecificas As New List(Of CLS_DescripcionEspecifica)

#End Region

    End Class
End Namespace
