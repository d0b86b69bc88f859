Namespace Global.LORVAVEX.MINETRA.Satelites.NorlaVik.EntityObjects
    ''' <summary>Mensajes de los procesos.</summary>
    Public Class CLS_Errors
        ''' <summary>
        ''' Success text returned by the process that completes the missing data of the capture
        ''' books.
        ''' </summary>
        Public Const Fill_Success As String = "Se actualizó la información faltante de los libros de captura."
    End Class
End Namespace
