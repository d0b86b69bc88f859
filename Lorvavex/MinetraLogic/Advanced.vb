Namespace MinetraLogic
    ''' <summary>Marcas de versión que se buscan en el texto de un CFDI: 38 y 40 las del 3.2, 42 y 44 las del 3.3 (las de cfdv3_2/cfdv3_3.Comprobante.VersionCfd/VersionCfdi).</summary>
    Public Class Advanced
        Public Const Constant38 As String = "version=""3.2"""
        Public Const Constant40 As String = "version='3.2'"
        Public Const Constant42 As String = "Version=""3.3"""
        Public Const Constant44 As String = "Version='3.3'"
    End Class
End Namespace
