Namespace Facturak.Data
    ''' <summary>Maestra de comprobantes de Facturak: el libro donde guarda sus comprobantes.</summary>
    Public Class CLS_gMaestraDAL
        Public ReadOnly Property BookName As String
            Get
                Return "gMaestra"
            End Get
        End Property
    End Class
End Namespace
