Namespace LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
    ''' <summary>El mismo acceso desconectado de PROCNASA bajo el nombre que usa CoreFoundation.</summary>
    Public Class SQLDisconectedSchema
        Inherits LORVAVEX.PROCNASA.DataAccess.SQL.SQLDisconectedSchema
    End Class
End Namespace
