Namespace LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects
    ''' <summary>FIEL registrada en el libro Aud_FielTemporal.</summary>
    Public Class CLS_FielTemporalInfo
        ''' <summary>
        ''' Filled by CLS_FielTemporal_BAL.GetFIELInfo from one row of Aud_FielTemporal.
        ''' </summary>
        Public Property Id As Integer
        Public Property RFC As String = ""
        Public Property ClavePrivada As String = ""
    End Class
End Namespace
