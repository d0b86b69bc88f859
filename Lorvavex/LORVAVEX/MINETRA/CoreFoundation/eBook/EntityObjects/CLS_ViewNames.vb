Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
    ''' <summary>Nombres de vistas (los de las constantes *_View de sus clases).</summary>
    Public Class CLS_ViewNames
        Public Const eProductSupplier_GuardataView As String = "eProductSupplier_Guardata_View"
    End Class
End Namespace
