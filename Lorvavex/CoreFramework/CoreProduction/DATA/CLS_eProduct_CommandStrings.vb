Namespace CoreFramework.CoreProduction.DATA
    ''' <summary>Textos del libro de productos.</summary>
    Public Class CLS_eProduct_CommandStrings
        ''' <summary>Título con que se muestra el libro de productos; no está en el repositorio.</summary>
        Public Const Constraint_eProduct As String = ""
    End Class
End Namespace
