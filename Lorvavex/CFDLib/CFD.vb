Namespace CFDLib
    ''' <summary>Tipos de campo y operadores de comparación de las preguntas de reportes y tableros.</summary>
    Public Class CFD
        Public Const fEqual As String = "="
        Public Const fInteger As String = "Number"
    End Class
End Namespace
