Imports System.Data.SqlClient

''' <summary>DownloadFIEL's start (My/MyApplication.vb) as a person runs it: mono DownloadFIEL.exe USER PASS FIEL under Xvfb.</summary>
Public Class StartTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' Same shared fixture as DownloadKeysTests, so users inserted here stay in the database for
    ''' the whole class.
    ''' </summary>
    Private ReadOnly oDb As SqlServerFixture

    Public Sub New(ByVal Db As SqlServerFixture)
        oDb = Db
    End Sub

    ''' <summary>The first of Titles that names a visible window, or Nothing.</summary>
    Private Shared Function FindWindow(ByVal Titles() As String) As String
        For Each sTitle As String In Titles
            ' The ^ and $ anchors make xdotool match the whole window name; any window id printed
            ' means the window is visible.
            Using oSearch As Process = Process.Start(New ProcessStartInfo("xdotool", String.Format("search --onlyvisible --name ""^{0}$""", sTitle)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
                Dim sFound As String = oSearch.StandardOutput.ReadToEnd()
                oSearch.WaitForExit()
                If sFound.Trim <> "" Then Return sTitle
            End Using
        Next
        Return Nothing
    End Function

    ''' <summary>Starts the program, returns the first of Titles that it shows; ends it and waits until its windows are gone.</summary>
    Private Shared Function StartAndWaitForWindow(ByVal Arguments As String, ByVal ParamArray Titles() As String) As String
        ' One 60-second deadline covers both waiting for a window and waiting for windows to
        ' disappear.
        Using oProgram As Process = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" {1}", IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DownloadFIEL.exe"), Arguments)) With {.UseShellExecute = False})
            Dim sFound As String = Nothing
            Dim dLimit As Date = Now.AddSeconds(60)
            ' Polls every 300 ms and stops on a match, on timeout or when the program exits by
            ' itself.
            Do While sFound Is Nothing AndAlso Now < dLimit AndAlso Not oProgram.HasExited
                Threading.Thread.Sleep(300)
                sFound = FindWindow(Titles)
            Loop
            ' The program is killed in every case, so no process is left behind whatever the
            ' outcome.
            If Not oProgram.HasExited Then oProgram.Kill()
            oProgram.WaitForExit()
            ' Waits until the titles are gone so that the next start does not find this run's
            ' windows.
            Do While FindWindow(Titles) IsNot Nothing AndAlso Now < dLimit
                Threading.Thread.Sleep(100)
            Loop
            Return sFound
        End Using
    End Function

    <Fact>
    Public Sub Start_KnownUserOpensTheFielDialog_UnknownUserIsRefused()
        ' Password is stored exactly as given and matched against the program's second argument.
        oDb.Execute("INSERT INTO Usuarios (Login, Password, Nombre, Iniciales) VALUES (@Login, @Password, 'Ana Pérez', 'AP')",
                    New SqlParameter("@Login", "ana"), New SqlParameter("@Password", "clave"))

        ' A matching password is expected to open DownloadKeys, and a wrong one to show "Aviso".
        ' Titles are checked in the order given.
        Assert.Equal("DownloadKeys", StartAndWaitForWindow("ana clave FIEL", "DownloadKeys", "Aviso"))
        Assert.Equal("Aviso", StartAndWaitForWindow("ana otra FIEL", "DownloadKeys", "Aviso"))
    End Sub

    <Fact>
    Public Sub Start_UserWithoutPasswordIsRefused()
        ' "ana" may already exist from the other test, since the database is shared. What this
        ' test varies is the missing password argument, which is expected to bring "Aviso".
        Assert.Equal("Aviso", StartAndWaitForWindow("ana", "DownloadKeys", "Aviso"))
    End Sub
End Class
