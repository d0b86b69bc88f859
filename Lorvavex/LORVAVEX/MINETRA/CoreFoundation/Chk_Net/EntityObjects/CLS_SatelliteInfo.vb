Namespace LORVAVEX.MINETRA.CoreFoundation.Chk_Net.EntityObjects
    ''' <summary>
    ''' One Chk_Satellites row, as CLS_SatelliteBAL.GetSatellite builds it from the Id, ProgramCode
    ''' and IsActive columns.
    ''' </summary>
    Public Class CLS_SatelliteInfo
        Public Property Id As Integer
        Public Property ProgramCode As String = ""
        Public Property IsActive As Boolean
    End Class
End Namespace
