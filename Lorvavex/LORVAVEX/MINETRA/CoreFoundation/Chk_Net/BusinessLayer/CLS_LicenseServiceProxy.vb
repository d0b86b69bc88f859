Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.EntityObjects

Namespace LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
    ''' <summary>
    ''' Stands in for the maker's licence service (Chk_Net), which can't be had here: like a licence
    ''' server that knows no licence of this machine, it always refuses. There is no key and no bypass.
    ''' </summary>
    Public Class CLS_LicenseServiceProxy
        ''' <summary>Si el servicio de licencias atiende: nunca.</summary>
        Public Function LicenseServiceActive() As Boolean
            Return False
        End Function

        ''' <summary>El proyecto con licencia: el servicio lo rechaza siempre.</summary>
        Public Function GetProject(ByVal ProjectId As Integer) As CLS_ProjectInfo
            Throw New Exception(String.Format("El servicio de licencias rechazó el proyecto {0}", ProjectId))
        End Function
    End Class
End Namespace
