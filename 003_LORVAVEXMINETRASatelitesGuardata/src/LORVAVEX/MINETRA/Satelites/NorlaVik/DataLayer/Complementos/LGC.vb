Namespace Global.LORVAVEX.MINETRA.Satelites.NorlaVik.DataLayer.Complementos
    ''' <summary>
    ''' Scripts de los cobros acumulados de Zalrevik por año ({ANO}) y mes ({MES}).
    ''' Sus textos no están en el repositorio y quedan vacíos (el README los lista).
    ''' </summary>
    Public Class LGC
        Public Const ProcedimientoCobrosAcumuladosZalrevik As String = ""
        Public Const ProcedimientoCobrosAcumuladosZalrevikCONRIVA As String = ""
    End Class
End Namespace
