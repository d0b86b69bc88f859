Namespace Global.LORVAVEX.MINETRA.Satelites.NorlaVik.EntityObjects
    ''' <summary>Marca de cada versión de CFDI en su texto: el atributo de versión (cfdv3_2/cfdv3_3.Comprobante.VersionCfd), pues 3.2 y 3.3 comparten el espacio de nombres http://www.sat.gob.mx/cfd/3.</summary>
    Public Class CLS_cfdConstants
        Public Class eDocCFDVersion32
            Public Const [Namespace] As String = Global.LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv3_2.Comprobante.VersionCfd
        End Class
        Public Class eDocCFDVersion33
            Public Const [Namespace] As String = Global.LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv3_3.Comprobante.VersionCfd
        End Class
    End Class
End Namespace
