''' <summary>Tabla de cadenas ocultas del ofuscador: sus textos no están en el repositorio y no se descifran.</summary>
Public Class r
    Public Shared Function e(ByVal Id As Integer) As String
        Throw New NotSupportedException("Cadena oculta r.e(" & Id & ") no disponible")
    End Function
End Class
