Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
    ''' <summary>Libro interno de meses (tabla eBook_Meses).</summary>
    Public Class CLS_MesesBAL
        ''' <summary>Id de la ayuda de meses en TAB_EST; la crea si no existe.</summary>
        Public Shared Function GetHelp_Meses() As Integer
            Dim Help As New CLS_HELP
            Dim TabEst As New CLS_TabEstInfo With {.Description = "Meses"}
            Dim Found As List(Of CLS_TabEstInfo) = Help.FindBy(TabEst)
            If Found.Count > 0 Then Return Found(0).Id
            TabEst.Code = "SELECT a.Mes AS CODIGO, a.Nombre AS DESCRIPCION"
            TabEst.TableName = "eBook_Meses"
            TabEst.Field1 = "Mes"
            TabEst.Field2 = "Nombre"
            TabEst.Header1 = "Mes"
            TabEst.Header2 = "Nombre"
            Return Help.Insert(TabEst)
        End Function
    End Class
End Namespace
