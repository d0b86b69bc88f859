Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
    ''' <summary>Datos de la empresa (libro CompanyInfo).</summary>
    Public Class CLS_CompaniaInfo
        Public Property Id As Integer
        Public Property Rfc As String = ""
        ''' <summary>
        ''' Created with each CLS_CompaniaInfo, so callers can set address fields without first
        ''' assigning a CLS_DomicilioInfo.
        ''' </summary>
        Public Property DomicilioFical As New CLS_DomicilioInfo
    End Class
End Namespace
