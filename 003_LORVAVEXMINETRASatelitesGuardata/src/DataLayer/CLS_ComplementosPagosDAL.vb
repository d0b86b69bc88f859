Namespace DataLayer
    ''' <summary>Libros de los complementos de pago.</summary>
    Public Class CLS_ComplementosPagosDAL
        ''' <summary>Libro de los documentos relacionados de los pagos.</summary>
        Public ReadOnly Property BookName2 As String
            Get
                Return "ComplementosPagosDoctoRelacionado"
            End Get
        End Property

        ''' <summary>Libro de los pagos.</summary>
        Public ReadOnly Property BookName3 As String
            Get
                Return "ComplementosPagosPago"
            End Get
        End Property
    End Class
End Namespace
