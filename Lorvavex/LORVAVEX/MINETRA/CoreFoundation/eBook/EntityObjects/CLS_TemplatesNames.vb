Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
    ''' <summary>Nombres de plantillas de vista (los de las constantes *_View de sus clases).</summary>
    Public Class CLS_TemplatesNames
        Public Const eProductSupplier_GuardataView As String = "eProductSupplier_Guardata_View"
    End Class
End Namespace
