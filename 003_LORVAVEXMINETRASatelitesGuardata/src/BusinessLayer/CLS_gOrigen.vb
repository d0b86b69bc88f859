Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer

Namespace BusinessLayer
    ''' <summary>Orígenes de los comprobantes de la maestra (Clientes, Proveedores, ...).</summary>
    Public Class CLS_gOrigen
        ''' <summary>Id de la ayuda de orígenes en TAB_EST; la crea si no existe.</summary>
        Public Function GetOrCreateHelp() As Integer
            Return New CLS_HELP().GetOrCreate(New CLS_TabEstInfo With {.Description = "Origen", .Code = "SELECT DISTINCT a.Origen AS CODIGO, a.Origen AS DESCRIPCION",
                                                                       .TableName = New CLS_MAESTRA().GetHeaderTableName(New CLS_gMaestraDAL().BookName), .Field1 = "Origen", .Header1 = "Origen"})
        End Function
    End Class
End Namespace
