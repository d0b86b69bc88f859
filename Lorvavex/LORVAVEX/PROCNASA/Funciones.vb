Namespace LORVAVEX.PROCNASA
    Public Module Funciones
        ''' <summary>Dobla las comillas simples para poner el valor dentro de un literal SQL; Nothing da "".</summary>
        Public Function sqlEscape(ByVal Value As String) As String
            Return If(Value, String.Empty).Replace("'", "''")
        End Function

        ''' <summary>El texto recortado a MaxLength caracteres; Nothing da DefaultValue.</summary>
        Public Function StringLimit(ByVal Value As String, ByVal MaxLength As Integer, ByVal DefaultValue As String) As String
            If Value Is Nothing Then Return DefaultValue
            Return If(Value.Length > MaxLength, Value.Substring(0, MaxLength), Value)
        End Function
    End Module
End Namespace
