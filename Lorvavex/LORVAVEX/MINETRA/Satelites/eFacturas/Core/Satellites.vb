Namespace LORVAVEX.MINETRA.Satelites.eFacturas.Core
    ''' <summary>Satélite dueño de un reporte: 0 GuarData, 1 Facturak (CFDVE).</summary>
    Public Enum Satellites
        Guardata = 0
        Facturak = 1
    End Enum
End Namespace
