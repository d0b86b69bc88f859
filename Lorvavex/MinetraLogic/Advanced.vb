Namespace MinetraLogic
    ''' <summary>Marcas de versión que se buscan en el texto de un CFDI; sus valores no están en el repositorio.</summary>
    Public Class Advanced
        Public Const Constant38 As String = ""
        Public Const Constant40 As String = ""
        Public Const Constant42 As String = ""
        Public Const Constant44 As String = ""
    End Class
End Namespace
