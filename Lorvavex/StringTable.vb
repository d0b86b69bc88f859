''' <summary>Tabla de cadenas ocultas del ofuscador: sus textos no están en el repositorio y no se descifran.</summary>
Public Class StringTable
    Public Shared Function GetText(ByVal Id As Integer) As String
        Throw New NotSupportedException("Cadena oculta StringTable.GetText(" & Id & ") no disponible")
    End Function
End Class
