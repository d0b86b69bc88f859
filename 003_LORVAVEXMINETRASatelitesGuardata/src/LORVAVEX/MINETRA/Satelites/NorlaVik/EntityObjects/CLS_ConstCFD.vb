Namespace Global.LORVAVEX.MINETRA.Satelites.NorlaVik.EntityObjects
    Public Class CLS_ConstCFD
        ''' <summary>Origen de un comprobante de gMaestra (los de CLS_gMaestraBAL: 'Clientes','Proveedores','Recibos de Nómina').</summary>
        Public Class enumCodTable
            Public Const KeyClient As String = "Clientes"
            Public Const KeySuppliers As String = "Proveedores"
            Public Const KeyTrabajadores As String = "Recibos de Nómina"
        End Class
    End Class
End Namespace
