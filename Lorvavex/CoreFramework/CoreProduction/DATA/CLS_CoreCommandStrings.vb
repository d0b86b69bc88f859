Namespace CoreFramework.CoreProduction.DATA
    ''' <summary>Libros del módulo de producción.</summary>
    Public Class CLS_CoreCommandStrings
        ''' <summary>Libro de productos; su nombre no está en el repositorio.</summary>
        Public Const TABLE_eProduct As String = ""
    End Class
End Namespace
