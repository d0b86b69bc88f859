Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
    ''' <summary>Libro de clientes (egR_CLIENTES).</summary>
    Partial Public Class Client
        ''' <summary>Id de la ayuda (TAB_EST) de RFCs del libro de clientes; la crea si no existe. 0 si el libro no está en el catálogo.</summary>
        Public Shared Function GetOrCreateRFCHelp() As Integer
            Dim TableName As String = New CLS_MAESTRA().GetHeaderTableName(ENUM_RecordType.egR_CLIENTES)
            If TableName = "" Then Return 0
            Dim Help As New CLS_HELP
            Dim Tab As New CLS_TabEstInfo With {.Description = "RFC DE CLIENTES"}
            Dim lHelps As List(Of CLS_TabEstInfo) = Help.FindBy(Tab)
            If lHelps.Count > 0 Then Return lHelps(0).Id
            Tab.Code = String.Format("SELECT * FROM [{0}] ORDER BY RFC", TableName)
            Tab.TableName = TableName
            Tab.Field1 = "RFC"
            Tab.Header1 = "RFC"
            Return Help.Insert(Tab)
        End Function
    End Class
End Namespace
