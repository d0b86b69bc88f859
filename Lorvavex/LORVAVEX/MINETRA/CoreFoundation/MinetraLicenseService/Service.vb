Namespace LORVAVEX.MINETRA.CoreFoundation.MinetraLicenseService
    ''' <summary>
    ''' Stands in for the client of the maker's licence web service (MinetraLicenseService), which can't be had here:
    ''' like a licence server that knows no licence of this machine, it always refuses. There is no key and no bypass;
    ''' a project listed in the local Projects.sys never reaches it.
    ''' </summary>
    Public Class Service
        Implements IDisposable

        ''' <summary>Cabecera SOAP con el usuario y la contraseña (cifrados) del servicio.</summary>
        Public Property AuthSoapHdValue As AuthSoapHd

        ''' <summary>El proyecto con licencia: el servicio lo rechaza siempre.</summary>
        Public Function GetProject(ByVal ProjectId As Integer) As CLS_ProjectInfo
            Throw New Exception(String.Format("El servicio de licencias rechazó el proyecto {0}", ProjectId))
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class AuthSoapHd
        Public Property UserName As String
        Public Property Password As String
    End Class

    ''' <summary>Proyecto tal como lo da el servicio de licencias.</summary>
    Public Class CLS_ProjectInfo
        Public Property Id As Integer
        Public Property ConfigurationName As String
        Public Property PasswordServer As String
        Public Property PasswordUser As String
        Public Property PasswordPassword As String
        Public Property EbookDatabase As String
        Public Property PasswordDatabase As String
        Public Property EstuderDatabsase As String
        Public Property LicenseObjectId As String
    End Class
End Namespace
