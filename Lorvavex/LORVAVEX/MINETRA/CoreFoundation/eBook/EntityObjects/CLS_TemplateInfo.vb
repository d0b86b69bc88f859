Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
    Public Class CLS_TemplateInfo
        ''' <summary>Tipo de plantilla (numeración de sus registros).</summary>
        Public Enum eType
            Consecutivo = 0
        End Enum
    End Class
End Namespace
