Namespace LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
    ''' <summary>Proyecto (licencia) de un cliente: su Id y el servidor y la base de sus libros.</summary>
    Public Class CLS_ProjectInfo
        Public Property Id As Integer
        Public Property EbookServer As String = ""
        Public Property EbookUser As String = ""
        Public Property EbookPassword As String = ""
        Public Property EbookDatabase As String = ""
        ''' <summary>Nombre del proyecto.</summary>
        Public Property ConfigurationName As String = ""
        ''' <summary>Servidor, usuario y contraseña de SQL Server con que el programa abre las tres bases del proyecto (libros, Pass y Estuder).</summary>
        Public Property PasswordServer As String = ""
        Public Property PasswordUser As String = ""
        Public Property PasswordPassword As String = ""
        Public Property PasswordDatabase As String = ""
        Public Property EstuderDatabase As String = ""
        ''' <summary>Serie de licencia local del proyecto.</summary>
        Public Property IdSerial As Integer
        Public Property LicenseObjectId As String = ""
        Public Property LicenseSerial As String = ""
    End Class
End Namespace
