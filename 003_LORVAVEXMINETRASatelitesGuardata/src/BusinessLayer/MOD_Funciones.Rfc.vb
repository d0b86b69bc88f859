Namespace BusinessLayer
    Partial Public Module MOD_Funciones

        ''' <summary>
        ''' Recibe un texto que se supone debe ser un RFC y lo valida
        ''' </summary>
        ''' <param name="Rfc">String con el RFC</param>
        ''' <returns>Regresa el RFC parseado</returns>
        Public Function ParseRfcString(ByVal Rfc As String) As String
            ' Null or empty input comes back unchanged. Otherwise only surrounding whitespace,
            ' spaces and dashes are removed, and case is kept: "ABC-010101 XY1" becomes
            ' "ABC010101XY1".
            Dim Result As String = Rfc

            If Not String.IsNullOrEmpty(Rfc) Then
                Result = Rfc.Trim()
                Result = Replace(Result, " ", String.Empty)
                Result = Replace(Result, "-", String.Empty)
            End If

            Return Result
        End Function

    End Module
End Namespace
