Namespace Global.LORVAVEX.MINETRA.Satelites.NorlaVik.EntityObjects
    ''' <summary>Mensajes de los procesos; sus textos no están en el repositorio.</summary>
    Public Class CLS_Errors
        Public Const Fill_Success As String = ""
    End Class
End Namespace
