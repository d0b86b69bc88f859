Imports LORVAVEX.PROCNASA.BusinessLayer

Public Class ConfigTests
    <Fact>
    Public Sub Read_BuildsConnectionStringsFromLorvavexSys()
        Dim sPath As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, CLS_Config99.FileName)
        ' Keeps any existing lorvavex.sys in the test binary folder so the Finally block can
        ' restore it.
        Dim sOld As String = If(IO.File.Exists(sPath), IO.File.ReadAllText(sPath), Nothing)
        Try
            ' A "#" line and a password containing "=". The expected strings show the comment is
            ' skipped, "x=y" is kept whole, and the three databases share the server and
            ' credentials.
            IO.File.WriteAllText(sPath, "# prueba" & vbCrLf & "Server=127.0.0.1,1500" & vbCrLf & "Username=sa" & vbCrLf & "Password=x=y" & vbCrLf &
                                 "DbSystem=Sist" & vbCrLf & "DbPass=Pass" & vbCrLf & "DbEstuder=Est" & vbCrLf)
            Dim oConfig As New CLS_Config99("Lorvavex")
            oConfig.Read()
            Assert.Equal("server=127.0.0.1,1500;uid=sa;pwd=x=y;database=Sist", oConfig.SystemConnectionString)
            Assert.Equal("server=127.0.0.1,1500;uid=sa;pwd=x=y;database=Pass", oConfig.PassConnectionString)
            Assert.Equal("server=127.0.0.1,1500;uid=sa;pwd=x=y;database=Est", oConfig.EstuderConnectionString)

            ' With no Username or Password, the expected string switches to integrated security
            ' with Server and Initial Catalog.
            IO.File.WriteAllText(sPath, "Server=srv" & vbCrLf & "DbSystem=Sist" & vbCrLf)
            oConfig = New CLS_Config99("Lorvavex")
            oConfig.Read()
            Assert.Equal("Persist Security Info=False; Integrated Security=True; Initial Catalog=Sist; Server=srv", oConfig.SystemConnectionString)
        Finally
            ' Restores the earlier file, or deletes it if there was none, so other tests see the
            ' original configuration.
            If sOld Is Nothing Then IO.File.Delete(sPath) Else IO.File.WriteAllText(sPath, sOld)
        End Try
    End Sub
End Class
