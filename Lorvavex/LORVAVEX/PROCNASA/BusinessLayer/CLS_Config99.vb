Namespace LORVAVEX.PROCNASA.BusinessLayer
    ''' <summary>
    ''' Configuración del sistema leída de lorvavex.sys (junto al programa): líneas Clave=Valor con
    ''' Server, Username, Password, DbSystem, DbPass y DbEstuder. Sin Username se usa seguridad integrada.
    ''' </summary>
    Public Class CLS_Config99
        ''' <summary>
        ''' Read looks for this file in the application's base directory, not in the current working
        ''' directory.
        ''' </summary>
        Public Const FileName As String = "lorvavex.sys"

        ''' <summary>
        ''' Only the constructor sets this; Read does not use it.
        ''' </summary>
        Public Property SystemName As String
        Public Property Server As String = ""
        Public Property Username As String = ""
        Public Property Password As String = ""
        Public Property DbSystem As String = ""
        Public Property DbPass As String = ""
        Public Property DbEstuder As String = ""
        ''' <summary>
        ''' Built by Read from Server, the credentials and DbSystem; it stays empty until Read runs,
        ''' and also when the file does not exist.
        ''' </summary>
        Public Property SystemConnectionString As String = ""
        Public Property PassConnectionString As String = ""
        Public Property EstuderConnectionString As String = ""
        ''' <summary>
        ''' Read leaves these untouched, so they stay Nothing unless something assigns them.
        ''' </summary>
        Public Property CONN_STRING_SIST As String
        Public Property CONN_STRING_PASS As String
        Public Property CONN_STRING_BOOK As String
        Public Property CONN_STRING_LICENSE As String
        Public Property CLAVE_SISTEMA As String
        ''' <summary>Proyecto en curso (Id y nombre) y su licencia; los fija el programa al elegir un proyecto.</summary>
        Public Property ProjectCode As String = ""
        Public Property ProjectName As String = ""
        Public Property LicenseCode As String = ""
        Public Property LicenseObjectId As String = ""
        Public Property LicenseSerial As String = ""

        Public Sub New(ByVal SystemName As String)
            Me.SystemName = SystemName
        End Sub

        Public Sub Read()
            ' BaseDirectory makes the path the same whatever the working folder is when the
            ' program starts.
            Dim sPath As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, FileName)
            ' With no file, Read returns before building anything, so the server, database and
            ' connection-string properties keep their empty defaults.
            If Not IO.File.Exists(sPath) Then Return

            For Each sLine As String In IO.File.ReadAllLines(sPath)
                Dim iPos As Integer = sLine.IndexOf("="c)
                ' Ignores lines with no '=' and lines that start with '=' (empty key); '#' after
                ' leading spaces marks a comment, so "  # Server=x" is skipped.
                If iPos <= 0 OrElse sLine.TrimStart.StartsWith("#") Then Continue For
                ' Everything after the first '=' is the value, so "Password=a=b" gives "a=b".
                Dim sValue As String = sLine.Substring(iPos + 1).Trim
                ' Keys are trimmed and compared in upper case, so "server = X" and "Server=X" both
                ' set Server; unknown keys are ignored, and a repeated key keeps its last value.
                Select Case sLine.Substring(0, iPos).Trim.ToUpper
                    Case "SERVER" : Server = sValue
                    Case "USERNAME" : Username = sValue
                    Case "PASSWORD" : Password = sValue
                    Case "DBSYSTEM" : DbSystem = sValue
                    Case "DBPASS" : DbPass = sValue
                    Case "DBESTUDER" : DbEstuder = sValue
                End Select
            Next

            ' The strings are built only after the whole file is read, so the order of keys in the
            ' file does not matter.
            SystemConnectionString = BuildConnectionString(DbSystem)
            PassConnectionString = BuildConnectionString(DbPass)
            EstuderConnectionString = BuildConnectionString(DbEstuder)
        End Sub

        Private Function BuildConnectionString(ByVal Database As String) As String
            ' Any non-empty Username selects SQL login with uid and pwd. Example: Server SRV,
            ' Username u, DbSystem Sis gives "server=SRV;uid=u;pwd=...;database=Sis". Otherwise
            ' integrated security is used and Password is ignored.
            If Username <> "" Then
                Return String.Format("server={0};uid={1};pwd={2};database={3}", Server, Username, Password, Database)
            End If
            Return String.Format("Persist Security Info=False; Integrated Security=True; Initial Catalog={0}; Server={1}", Database, Server)
        End Function
    End Class
End Namespace
