Namespace LORVAVEX.MINETRA.Satelites.eFacturas.Core
    ''' <summary>Nombres de los reportes de Facturak y las marcas de tabla de sus plantillas SQL.</summary>
    Public Class DictionaryFacturak
        Public Const PagosClientes As String = "REPORTE.FACTURAK.PAGOS.CLIENTES"
        Public Const PagosProveedores As String = "REPORTE.FACTURAK.PAGOS.PROVEEDORES"
        Public Const Gen_SCOMPLEMENTO_PAGO As String = "[Gen_SCOMPLEMENTO_PAGO]"
        Public Const Gen_SCOMPDOCTO_REL As String = "[Gen_SCOMPDOCTO_REL]"
        Public Const Gen_scomprobante As String = "[Gen_scomprobante]"
    End Class
End Namespace
