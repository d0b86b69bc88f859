Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer

Namespace BusinessLayer
    ''' <summary>Orígenes de los comprobantes de la maestra (Clientes, Proveedores, ...).</summary>
    Public Class CLS_gOrigen
        ''' <summary>Id de la ayuda de orígenes en TAB_EST; la crea si no existe.</summary>
        Public Function GetOrCreateHelp() As Integer
            Dim Help As New CLS_HELP
            Dim TabEst As New CLS_TabEstInfo With {.Description = "Origen"}
            Dim Found As List(Of CLS_TabEstInfo) = Help.FindBy(TabEst)
            If Found.Count > 0 Then Return Found(0).Id
            TabEst.Code = "SELECT DISTINCT a.Origen AS CODIGO, a.Origen AS DESCRIPCION"
            TabEst.TableName = New CLS_MAESTRA().GetHeaderTableName(New CLS_gMaestraDAL().BookName)
            TabEst.Field1 = "Origen"
            TabEst.Header1 = "Origen"
            Return Help.Insert(TabEst)
        End Function
    End Class
End Namespace
