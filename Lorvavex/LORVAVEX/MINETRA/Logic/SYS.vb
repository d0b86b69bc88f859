Namespace LORVAVEX.MINETRA.Logic
    ''' <summary>Nombres de libros del sistema.</summary>
    Public Class SYS
        Public Const INFONAVIT As String = "INFONAVIT"
        Public Const gPOL_AREA As String = "gPOL_AREA"
    End Class
End Namespace
