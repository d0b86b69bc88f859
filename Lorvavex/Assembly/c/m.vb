Namespace Assembly.c
    ''' <summary>Valor oculto del ofuscador (Assembly.c.m.ps, el módulo de los libros): no está en el repositorio y no se descifra.</summary>
    Public Class m
        Public Shared Function ps() As String
            Throw New NotSupportedException("Valor oculto Assembly.c.m.ps() no disponible")
        End Function
    End Class
End Namespace
