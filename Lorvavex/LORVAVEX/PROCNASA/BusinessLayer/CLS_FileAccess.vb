Namespace LORVAVEX.PROCNASA.BusinessLayer
    ''' <summary>
    ''' Wrappers over System.IO.File: each write replaces any existing file, and I/O exceptions
    ''' reach the caller unchanged.
    ''' </summary>
    Public Class CLS_FileAccess
        Public Shared Sub WriteFile(ByVal FileName As String, ByVal Data As Byte())
            IO.File.WriteAllBytes(FileName, Data)
        End Sub

        Public Shared Function GetFileAsByteArray(ByVal FileName As String) As Byte()
            Return IO.File.ReadAllBytes(FileName)
        End Function

        ''' <summary>
        ''' WriteAllText writes UTF-8 without a byte order mark.
        ''' </summary>
        Public Shared Sub WriteTextFile(ByVal FileName As String, ByVal Text As String)
            IO.File.WriteAllText(FileName, Text)
        End Sub
    End Class
End Namespace
