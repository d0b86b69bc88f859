Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the SQL Server stand-in (stubs/SqlServer) on a free loopback port with a fresh database made from
''' every schema script (*/Database/*.sql, the framework's first), writes lorvavex.sys beside the program pointing at it and loads it into CONFIG.
''' </summary>
Public Class SqlServerFixture
    Implements IDisposable

    ''' <summary>
    ''' Walks up from the binary folder to the one holding Enterprise.sln. If none is found,
    ''' GetDirectoryName eventually returns Nothing and Path.Combine throws.
    ''' </summary>
    Public Shared ReadOnly Property RepositoryRoot As String
        Get
            Dim sDir As String = AppDomain.CurrentDomain.BaseDirectory
            Do Until IO.File.Exists(IO.Path.Combine(sDir, "Enterprise.sln"))
                ' The trailing separator is trimmed because GetDirectoryName("/a/b/") returns
                ' "/a/b", the same folder, which would loop forever. With the trim, "/a/b" gives
                ' "/a".
                sDir = IO.Path.GetDirectoryName(sDir.TrimEnd(IO.Path.DirectorySeparatorChar))
            Loop
            Return sDir
        End Get
    End Property

    Private ReadOnly oServer As Process
    ''' <summary>
    ''' Per-run data folder for the server; Dispose deletes it.
    ''' </summary>
    Private ReadOnly sDataFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N"))

    Public Sub New()
        ' Port 0 lets the OS choose a free port. The listener is stopped so that the server
        ' process can bind that port.
        Dim oListener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        oListener.Start()
        Dim iPort As Integer = CType(oListener.LocalEndpoint, Net.IPEndPoint).Port
        oListener.Stop()

        Dim sRoot As String = RepositoryRoot
        ' Lorvavex/Database scripts come first, then the Guardata src/Database ones, each folder
        ' in file-name order. Missing folders are skipped, and every script is passed as --script
        ' Lorvavex="path".
        Dim sScripts As String = String.Join(" ", {"Lorvavex", "003_LORVAVEXMINETRASatelitesGuardata/src"}.Select(Function(s) IO.Path.Combine(sRoot, s, "Database")).
                                             Where(AddressOf IO.Directory.Exists).SelectMany(Function(s) IO.Directory.GetFiles(s, "*.sql").OrderBy(Function(f) f)).
                                             Select(Function(s) String.Format("--script Lorvavex=""{0}""", s)))
        oServer = Process.Start(New ProcessStartInfo("dotnet", String.Format("""{0}"" --port {1} --data ""{2}"" {3}",
                                    IO.Path.Combine(sRoot, "stubs", "SqlServer", "bin", "Debug", "SqlServer.dll"), iPort, sDataFolder, sScripts)) With {
                                    .UseShellExecute = False, .RedirectStandardOutput = True})
        ' Blocks until the server prints "ready". A Nothing line means its output ended before
        ' that, so startup failed.
        Do
            Dim sLine As String = oServer.StandardOutput.ReadLine()
            If sLine Is Nothing Then Throw New Exception("The SQL Server stand-in did not start")
            If sLine.Trim = "ready" Then Exit Do
        Loop

        ' Uses the key=value format that ConfigTests checks, with all three databases set to the
        ' same Lorvavex database on the chosen port.
        IO.File.WriteAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, CLS_Config99.FileName),
                             String.Format("Server=127.0.0.1,{0}{1}Username=sa{1}Password=x{1}DbSystem=Lorvavex{1}DbPass=Lorvavex{1}DbEstuder=Lorvavex{1}", iPort, vbLf))
        [GLOBAL].CONFIG = New CLS_Config99("Lorvavex")
        [GLOBAL].CONFIG.Read()
    End Sub

    ''' <summary>
    ''' Runs on the system connection and returns the first column of the first row, which the tests
    ''' use both for SCOPE_IDENTITY and for plain statements.
    ''' </summary>
    Public Function Execute(ByVal Query As String, ByVal ParamArray Parameters() As SqlParameter) As Object
        Return SqlHelper.ExecuteScalar(Query, [GLOBAL].CONFIG.SystemConnectionString, Parameters)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closes pooled connections before the server is killed, so later pool use does not hit
        ' dead sockets.
        SqlConnection.ClearAllPools()
        If Not oServer.HasExited Then oServer.Kill()
        ' Waits for exit before deleting the data folder, which the server process may still hold
        ' open.
        oServer.WaitForExit()
        IO.File.Delete(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, CLS_Config99.FileName))
        IO.Directory.Delete(sDataFolder, True)
    End Sub
End Class
