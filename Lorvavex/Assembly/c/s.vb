Namespace Assembly.c
    ''' <summary>Tabla de cadenas ocultas del ofuscador (Assembly.c.s.a): sus textos no están en el repositorio y no se descifran.</summary>
    Public Class s
        Public Shared Function a(ByVal Id As Integer) As String
            Throw New NotSupportedException("Cadena oculta Assembly.c.s.a(" & Id & ") no disponible")
        End Function
    End Class
End Namespace
