Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.DefaultBooks
    ''' <summary>Libro de clientes (egR_CLIENTES).</summary>
    Partial Public Class Client
        ''' <summary>Id de la ayuda (TAB_EST) de RFCs del libro de clientes; la crea si no existe. 0 si el libro no está en el catálogo.</summary>
        Public Shared Function GetOrCreateRFCHelp() As Integer
            Dim TableName As String = New CLS_MAESTRA().GetHeaderTableName(ENUM_RecordType.egR_CLIENTES)
            If TableName = "" Then Return 0
            Return New CLS_HELP().GetOrCreate(New CLS_TabEstInfo With {.Description = "RFC DE CLIENTES", .Code = String.Format("SELECT * FROM [{0}] ORDER BY RFC", TableName),
                                                                       .TableName = TableName, .Field1 = "RFC", .Header1 = "RFC"})
        End Function
    End Class
End Namespace
