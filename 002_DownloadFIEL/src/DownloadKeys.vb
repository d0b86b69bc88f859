Imports System.Windows.Forms
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects
Imports LORVAVEX.PROCNASA.BusinessLayer

Public Class DownloadKeys
    ''' <summary>
    ''' LoadData runs only when a folder path has been typed, so an empty path does nothing. Any
    ''' exception is only shown in a message box, and the dialog stays open.
    ''' </summary>
    Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click
        Try
            If Not String.IsNullOrEmpty(PathTextBox.Text) Then
                LoadData()
                MessageBox.Show("Proceso finalizado", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the temporal record and hands it to DownloadCerKey. Every failure is rethrown with a
    ''' "LoadData: " prefix and without the original stack, so the user sees e.g. "LoadData: No fue
    ''' posible obtener la FIEL".
    ''' </summary>
    Private Sub LoadData()
        Try

            Dim Fiel As CLS_FielTemporalInfo = Nothing

            '//Obtiene la información de la FIEL
            Try
                ' Any error from the lookup is replaced by this generic message, so its actual
                ' reason is not shown.
                Fiel = New CLS_FielTemporal_BAL().GetFIELInfo
            Catch
                Throw New Exception("No fue posible obtener la FIEL")
            End Try

            If Fiel IsNot Nothing Then

                Dim strKeyPass As String = Fiel.ClavePrivada
                Dim strUsuario As String = Fiel.RFC

                ' DownloadCerKey reports failure by throwing, and its message then gets the
                ' LoadData prefix in the outer catch.
                If Not DownloadCerKey(Fiel) Then
                    Throw New Exception("No fue posible obtener los archivos necesarios para el inicio de sesión (.cer, .key)")
                End If

            Else
                Throw New Exception("No fue posible obtener la FIEL")
            End If

        Catch ex As Exception
            Throw New Exception(String.Format("LoadData: {0}", ex.Message))
        End Try
    End Sub



    ''' <summary>
    ''' Writes three files into the folder from PathTextBox: the certificate and key attachments
    ''' under their stored names, and a text file named after the RFC holding ClavePrivada. It
    ''' returns True on success; on failure it removes those of the three files that were reached
    ''' and rethrows with the original as inner exception.
    ''' </summary>
    Private Function DownloadCerKey(ByVal Fiel As CLS_FielTemporalInfo) As Boolean
        ' These are declared before the Try so the catch block can tell which paths were assigned;
        ' Nothing means that step was never reached.
        Dim pathCer As String = Nothing
        Dim pathKey As String = Nothing
        Dim strFileNamePass As String = Nothing
        Try

            Dim RutaArchivos As String = PathTextBox.Text


            ' CreateDirectory also creates missing parent folders, so a new nested path typed by
            ' the user works.
            If Not IO.Directory.Exists(RutaArchivos) Then
                IO.Directory.CreateDirectory(RutaArchivos)
            End If

            '/Obtiene los archivos de la certificación
            Dim BookBAL As New CLS_Book
            Dim BookInfo As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo

            '//Obtiene la información del cuaderno
            BookInfo = BookBAL.GetBook("Aud_FielTemporal")

            Dim FileFieldAttachmentBAL As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_FileFieldAttachmentBAL()

            '//Descargar la información del certificado
            Dim nombreCertificado As String
            Dim dataCertificado As Byte()
            ' The name and the bytes come from separate calls with the same key: the book Id, "E",
            ' the record Id and the field name, here "RutaCertificado".
            nombreCertificado = FileFieldAttachmentBAL.GetFileName(BookInfo.Id, "E", Fiel.Id, "RutaCertificado")

            dataCertificado = FileFieldAttachmentBAL.GetFileData(BookInfo.Id, "E", Fiel.Id, "RutaCertificado")

            pathCer = IO.Path.Combine(RutaArchivos, nombreCertificado)

            ' Once pathCer is set, a later failure in this method makes the catch delete this
            ' file, whether it was just written or already existed.
            If IO.File.Exists(pathCer) Then
                IO.File.Delete(pathCer)
            End If

            CLS_FileAccess.WriteFile(pathCer, dataCertificado)

            '//Descargar la información de la llave
            Dim nombreKey As String
            Dim dataKey As Byte()
            nombreKey = FileFieldAttachmentBAL.GetFileName(BookInfo.Id, "E", Fiel.Id, "RutaKey")
            dataKey = FileFieldAttachmentBAL.GetFileData(BookInfo.Id, "E", Fiel.Id, "RutaKey")

            pathKey = IO.Path.Combine(RutaArchivos, nombreKey)

            If IO.File.Exists(pathKey) Then
                IO.File.Delete(pathKey)
            End If

            CLS_FileAccess.WriteFile(pathKey, dataKey)

            '//Descargar el archivo con la clave
            strFileNamePass = IO.Path.Combine(RutaArchivos, String.Format("{0}.txt", Fiel.RFC))

            If IO.File.Exists(strFileNamePass) Then
                IO.File.Delete(strFileNamePass)
            End If

            LORVAVEX.PROCNASA.BusinessLayer.CLS_FileAccess.WriteTextFile(strFileNamePass, Fiel.ClavePrivada)

            Return True
        Catch ex As Exception
            ' Example: if the key download fails, pathCer holds the written certificate and is
            ' deleted, while strFileNamePass is still Nothing and is skipped. Delete errors are
            ' swallowed so the original error is the one reported.
            For Each ruta As String In {pathCer, pathKey, strFileNamePass}
                Try
                    If ruta IsNot Nothing AndAlso IO.File.Exists(ruta) Then IO.File.Delete(ruta)
                Catch
                End Try
            Next
            Throw New Exception(String.Format("No fue posible obtener los archivos necesarios para el inicio de sesión (.cer, .key): {0}", ex.Message), ex)
        End Try
    End Function
End Class 'DownloadKeys
