Namespace DataLayer
    ''' <summary>Literales del XML de los comprobantes.</summary>
    Public Class Lit
        Public Const XMLDeclaration As String = "<?xml"
    End Class
End Namespace
