Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
    ''' <summary>Libro interno de años (tabla eBook_Anios).</summary>
    Public Class CLS_AniosBAL
        ''' <summary>Id de la ayuda de años en TAB_EST; la crea si no existe.</summary>
        Public Shared Function GetHelp_Anios() As Integer
            Dim Help As New CLS_HELP
            Dim TabEst As New CLS_TabEstInfo With {.Description = "Años"}
            Dim Found As List(Of CLS_TabEstInfo) = Help.FindBy(TabEst)
            If Found.Count > 0 Then Return Found(0).Id
            TabEst.Code = "SELECT a.Anio AS CODIGO, a.Anio AS DESCRIPCION"
            TabEst.TableName = "eBook_Anios"
            TabEst.Field1 = "Anio"
            TabEst.Header1 = "Año"
            Return Help.Insert(TabEst)
        End Function
    End Class
End Namespace
