Imports System.Data.SqlClient

''' <summary>The FIEL job through DownloadKeys' own code, as its Descargar button runs it, on the SQL Server stand-in.</summary>
Public Class DownloadKeysTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' One database server and CONFIG shared by every test in this class through IClassFixture.
    ''' </summary>
    Private ReadOnly oDb As SqlServerFixture

    Public Sub New(ByVal Db As SqlServerFixture)
        oDb = Db
    End Sub

    ''' <summary>Types the folder, clicks Descargar and closes the message box it shows; returns the box's caption or Nothing.</summary>
    Private Shared Function ClickDescargar(ByVal Folder As String) As String
        ' Stays Nothing when no second form opens before the form is disposed.
        Dim sCaption As String = Nothing
        Using oForm As New DownloadFIEL.DownloadKeys, oTimer As New Timer With {.Interval = 100}
            oForm.Show()
            oForm.Controls("PathTextBox").Text = Folder
            ' The WinForms timer ticks on this thread, while the click handler's modal box runs
            ' its own message loop. Closing every other open form there ends that box and records
            ' its caption.
            AddHandler oTimer.Tick, Sub()
                                        For Each oBox As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f IsNot oForm).ToList
                                            sCaption = oBox.Text
                                            oBox.Close()
                                        Next
                                    End Sub
            oTimer.Start()
            ' PerformClick runs the Descargar handler synchronously, so the assertions after the
            ' call see its finished work.
            CType(oForm.Controls("OKButton"), Button).PerformClick()
        End Using
        Application.DoEvents()
        Return sCaption
    End Function

    <Fact>
    Public Sub Descargar_WritesCertificateKeyAndPasswordFiles()
        ' SCOPE_IDENTITY returns a decimal, and CInt turns it into the new FIEL row's Id.
        Dim iFiel As Integer = CInt(oDb.Execute("INSERT INTO Aud_FielTemporal (RFC, ClavePrivada) VALUES (@RFC, @Clave); SELECT SCOPE_IDENTITY()",
                                                New SqlParameter("@RFC", "AAA010101AAA"), New SqlParameter("@Clave", "s3cr3t")))
        ' Depends on the schema scripts having created an eBooks row named Aud_FielTemporal.
        Dim iBook As Integer = CInt(oDb.Execute("SELECT Id FROM eBooks WHERE Name = 'Aud_FielTemporal'"))
        ' 3000 bytes cycling through 0 to 250 (i Mod 251), so any change to the bytes during the
        ' round trip fails the comparison.
        Dim aCer As Byte() = Enumerable.Range(0, 3000).Select(Function(i) CByte(i Mod 251)).ToArray
        Dim aKey As Byte() = {1, 2, 3, 0, 255}
        ' Each attachment is tied to the FIEL row through BookId, section 'E', RecordId and
        ' FieldName, and carries the file name it is expected under.
        For Each oFile In {Tuple.Create("RutaCertificado", "aaa010101aaa.cer", aCer), Tuple.Create("RutaKey", "Claveprivada_FIEL.key", aKey)}
            oDb.Execute("INSERT INTO eBook_FileAttachments (BookId, SectionType, RecordId, FieldName, FileName, FileData) VALUES (@Book, 'E', @Id, @Field, @Name, @Data)",
                        New SqlParameter("@Book", iBook), New SqlParameter("@Id", iFiel), New SqlParameter("@Field", oFile.Item1),
                        New SqlParameter("@Name", oFile.Item2), New SqlParameter("@Data", oFile.Item3))
        Next
        ' A new GUID folder whose FIEL subfolder does not exist yet; the reads below succeed only
        ' if Descargar created it.
        Dim sFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N"), "FIEL")

        Assert.Equal("Información", ClickDescargar(sFolder))

        Assert.Equal(aCer, IO.File.ReadAllBytes(IO.Path.Combine(sFolder, "aaa010101aaa.cer")))
        Assert.Equal(aKey, IO.File.ReadAllBytes(IO.Path.Combine(sFolder, "Claveprivada_FIEL.key")))
        ' The password file is named after the RFC as inserted, while the certificate keeps its
        ' stored lower-case FileName.
        Assert.Equal("s3cr3t", IO.File.ReadAllText(IO.Path.Combine(sFolder, "AAA010101AAA.txt")))
        ' Deletes the GUID parent folder, which also removes the FIEL folder.
        IO.Directory.Delete(IO.Path.GetDirectoryName(sFolder), True)
    End Sub

    <Fact>
    Public Sub Descargar_WithEmptyFolderDoesNothing()
        ' An empty folder path is expected to show no box at all, so the caption stays Nothing.
        Assert.Null(ClickDescargar(""))
    End Sub
End Class
