Namespace Global.LORVAVEX.MINETRA.Satelites.NorlaVik.EntityObjects
    ''' <summary>Espacios de nombres XML de los CFDI por versión (los de cfdv3_2/cfdv3_3.Comprobante).</summary>
    Public Class CODI_cfdConstants
        Public Class eDocCFDVersion32
            Public Const [Namespace] As String = "http://www.sat.gob.mx/cfd/3"
        End Class
        Public Class eDocCFDVersion33
            Public Const [Namespace] As String = "http://www.sat.gob.mx/cfd/3"
        End Class
    End Class
End Namespace
