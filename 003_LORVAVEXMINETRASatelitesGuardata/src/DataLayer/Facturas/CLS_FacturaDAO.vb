Namespace DataLayer.Facturas
    ''' <summary>Facturas recibidas (Guardata 3.0): el libro de sus encabezados.</summary>
    Public Class CLS_FacturaDAO
        Public Shared ReadOnly Property BookName As String
            Get
                Return CLS_ComprobanteDAO.CASE_OrdenCompraDAO.Guardata30_ComprobanteRecibido & "Header"
            End Get
        End Property
    End Class
End Namespace
