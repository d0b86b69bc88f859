Namespace CFDLib.Entities.Complementos.Nomina12
    ''' <summary>El complemento nomina12 como lo ve quien importa este espacio de nombres: el mismo NominaEntity de CFDLib.Entities.</summary>
    Public Class NominaEntity
        Inherits Global.CFDLib.Entities.NominaEntity
    End Class
End Namespace
