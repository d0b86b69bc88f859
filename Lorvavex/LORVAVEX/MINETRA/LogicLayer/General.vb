Namespace LORVAVEX.MINETRA.LogicLayer
    ''' <summary>Fragmentos SQL generales del marco.</summary>
    Public Class General
        Public Const CONST_SQL_UNION As String = "UNION"
    End Class
End Namespace
