Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
    ''' <summary>Columnas del libro de clientes.</summary>
    Public Class CLS_acgClientesFields
        ''' <summary>
        ''' Client.FindBy both filters on this column and reads it back, and FindRows puts it in
        ''' brackets.
        ''' </summary>
        Public Const rfc As String = "RFC"
        Public Const nombre As String = "Razons social"
    End Class
End Namespace
