Namespace LORVAVEX.MINETRA.CoreFoundation
    Public Module ResourceValues
        ''' <summary>Texto del mensaje con esa clave en LORVAVEX.MINETRA.Resources.Messages; una clave desconocida se devuelve tal cual.</summary>
        Public Function GetResourceValue(ByVal Key As String) As String
            Dim oField As System.Reflection.FieldInfo = GetType(LORVAVEX.MINETRA.Resources.Messages).GetField(Key)
            Return If(oField Is Nothing, Key, CStr(oField.GetValue(Nothing)))
        End Function
    End Module
End Namespace
