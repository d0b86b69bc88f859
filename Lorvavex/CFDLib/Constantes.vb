Namespace CFDLib
    ''' <summary>Constantes de la importación de CFDI.</summary>
    Public Class Constantes
        Public Class cfd
            ''' <summary>Origen (gMaestra.Origen) de los comprobantes emitidos, los únicos que llevan recibo de nómina.</summary>
            Public Const TIPOORIGEN As String = "Emitido"
            ''' <summary>Estatus del detalle de bitácora de un archivo que no se importó.</summary>
            Public Const ESTATUSERROR As String = "Error"
        End Class
    End Class
End Namespace
