''' <summary>Definiciones de la aplicación que comparten las capas de Guardata.</summary>
Public Class ApplicationDef
    ''' <summary>Prefijo (servidor vinculado y base, p. ej. "[SERVIDOR].[Base].dbo.") de los objetos de la base; vacío si están en la base de la conexión.</summary>
    Public Shared Property LinkedServerPrefix As String = ""
End Class
