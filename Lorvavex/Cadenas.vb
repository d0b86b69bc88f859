''' <summary>Tabla de cadenas ocultas del ofuscador: sus textos no están en el repositorio y no se descifran.</summary>
Public Class Cadenas
    Public Shared Function Obtener(ByVal Id As Integer) As String
        Throw New NotSupportedException("Cadena oculta Cadenas.Obtener(" & Id & ") no disponible")
    End Function
End Class
