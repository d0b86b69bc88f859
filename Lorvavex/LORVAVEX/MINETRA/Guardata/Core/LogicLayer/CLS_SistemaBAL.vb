Namespace LORVAVEX.MINETRA.Guardata.Core.LogicLayer
    ''' <summary>Textos SQL del sistema Guardata que usan los reportes. Los que sus llamadas no muestran no están en el repositorio y quedan vacíos (el README los lista).</summary>
    Public Class CLS_SistemaBAL
        ''' <summary>Consulta del reporte "Resumen Mensual" sobre gMaestraView (filtros Mes, Año, Sel, OrigenBDD, Origen).</summary>
        Public Const gMaestraPolizasSelect As String = ""
    End Class
End Namespace
