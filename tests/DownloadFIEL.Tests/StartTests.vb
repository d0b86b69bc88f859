Imports System.Data.SqlClient

''' <summary>DownloadFIEL's start (My/MyApplication.vb) as a person runs it: mono DownloadFIEL.exe USER PASS FIEL under Xvfb.</summary>
Public Class StartTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly oDb As SqlServerFixture

    Public Sub New(ByVal Db As SqlServerFixture)
        oDb = Db
    End Sub

    ''' <summary>Starts the program and returns the title of the first window among Titles that it shows.</summary>
    Private Shared Function StartAndWaitForWindow(ByVal Arguments As String, ByVal ParamArray Titles() As String) As String
        Using oProgram As Process = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" {1}", IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DownloadFIEL.exe"), Arguments)) With {.UseShellExecute = False})
            Try
                Dim dLimit As Date = Now.AddSeconds(60)
                Do While Now < dLimit AndAlso Not oProgram.HasExited
                    For Each sTitle As String In Titles
                        Using oSearch As Process = Process.Start(New ProcessStartInfo("xdotool", String.Format("search --onlyvisible --name ""^{0}$""", sTitle)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
                            Dim sFound As String = oSearch.StandardOutput.ReadToEnd()
                            oSearch.WaitForExit()
                            If sFound.Trim <> "" Then Return sTitle
                        End Using
                    Next
                    Threading.Thread.Sleep(300)
                Loop
                Return Nothing
            Finally
                If Not oProgram.HasExited Then oProgram.Kill()
            End Try
        End Using
    End Function

    <Fact>
    Public Sub Start_KnownUserOpensTheFielDialog_UnknownUserIsRefused()
        oDb.Execute("INSERT INTO Usuarios (Login, Password, Nombre, Iniciales) VALUES (@Login, @Password, 'Ana Pérez', 'AP')",
                    New SqlParameter("@Login", "ana"), New SqlParameter("@Password", "clave"))

        Assert.Equal("DownloadKeys", StartAndWaitForWindow("ana clave FIEL", "DownloadKeys", "Aviso"))
        Assert.Equal("Aviso", StartAndWaitForWindow("ana otra FIEL", "DownloadKeys", "Aviso"))
    End Sub
End Class
