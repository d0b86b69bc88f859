Namespace EntityObjects
    ''' <summary>Constantes de la importación de comprobantes desde las otras aplicaciones (CLS_IoXMLBAL.CLS_Interface2GuardataCore).</summary>
    Public Class gConstantes
        ''' <summary>Orígenes (gMaestra.Origen) de los comprobantes que llegan de otra aplicación. Ningún llamador muestra sus valores: quedan vacíos (el README lo lista).</summary>
        Public Class Origen
            Public Const GuardataDevoluciones As String = ""
            Public Const GuardataConta As String = ""
            Public Const GuardataTimbrar As String = ""
        End Class

        Public Class TipoComprobante
            ''' <summary>gMaestra.TipoComprobante de un complemento de pago en mayúsculas (TypeCFD.Pago).</summary>
            Public Const ComprobantePagos As String = "PAGO"
            ''' <summary>Lo que CreategComprobanteObject recibe para un recibo de pago; ningún llamador muestra su valor: queda vacío.</summary>
            Public Const ComprobanteRecibo As String = ""
        End Class
    End Class
End Namespace
