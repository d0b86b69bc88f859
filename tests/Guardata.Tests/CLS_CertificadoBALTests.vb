Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

''' <summary>CLS_CertificadoBAL over the certificates book (eFact_Certificados) and the SAT's certificates list.</summary>
Public Class CLS_CertificadoBALTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly oDb As SqlServerFixture

    Public Sub New(ByVal Db As SqlServerFixture)
        oDb = Db
    End Sub

    <Fact>
    Public Sub Save_ThenRestoreCertificadoFileFromDb_GivesBackTheCer_DeleteDeactivatesIt()
        ' X509Certificate2.SerialNumber gives the hex form of the serial bytes, and that form is
        ' what gets saved and compared.
        Dim oCert As New X509Certificate2(CreateCer("AAA010101AAA", Text.Encoding.ASCII.GetBytes("30001000000500003416"), New Date(2023, 1, 1), New Date(2027, 1, 1)))
        ' A unique TempPath is where the restore step writes the .cer file.
        Dim oBal As New CLS_CertificadoBAL With {.TempPath = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())}
        Dim Id As Integer = oBal.Save(New CLS_CertificadoInfo With {.SerialNumber = oCert.SerialNumber, .ValidTo = oCert.NotAfter})
        ' A company row has to exist before the restore step will run, as the refusal test shows.
        oDb.Execute("INSERT INTO CompanyInfo (Rfc) VALUES (N'AAA010101AAA')")
        ' The DER bytes are attached as CertName on the certificate's header record, with the book
        ' found by name.
        oDb.Execute("INSERT INTO eBook_FileAttachments (BookId, SectionType, RecordId, FieldName, FileName, FileData) SELECT Id, N'E', @Id, N'CertName', N'csd.cer', @Data FROM eBooks WHERE Name = N'eFact_Certificados'",
                    New SqlParameter("@Id", Id), New SqlParameter("@Data", oCert.RawData))

        Dim oActivo As CLS_CertificadoInfo = oBal.GetCertificadoActivo(New Date(2025, 6, 1))
        ' The restore step returns the path of the file it wrote, and the certificate is loaded
        ' from there.
        Dim oRead As New X509Certificate2(oBal.RestoreCertificadoFileFromDb(oActivo))
        ' Both validity values are compared to the second in sortable format.
        Assert.Equal({oCert.SerialNumber, oCert.NotAfter.ToString("s")}, {oRead.SerialNumber, oActivo.ValidTo.ToString("s")})
        Assert.Contains("AAA010101AAA", oRead.Subject)

        ' Saving the same serial without an Id returns 1, and the next line shows the existing
        ' record received the new ValidTo.
        Assert.Equal(1, oBal.Save(New CLS_CertificadoInfo With {.SerialNumber = oCert.SerialNumber, .ValidTo = New Date(2028, 1, 1)}))
        Assert.Equal(New Date(2028, 1, 1), oBal.GetCertificado(Id).ValidTo)
        oBal.Delete(oBal.GetCertificado(Id))
        ' After Delete, no certificate is active on a date that was inside the validity window.
        Assert.Null(oBal.GetCertificadoActivo(New Date(2025, 6, 1)))
        ' Removing the company row keeps the refusal test's precondition true.
        oDb.Execute("DELETE FROM CompanyInfo")
    End Sub

    <Fact>
    Public Sub CertificateIsValidForSATEx_ChecksTheSATListOfTheRfc()
        ' Both rows share the RFC and the validity window and differ only in Sta, which is 1 or 2.
        oDb.Execute("INSERT INTO eFact_CertificadosSAT (RFC, Certificado_No, VigenciaDel, VigenciaAl, Sta) VALUES (N'BBB010101BBB', N'00001000000500000001', N'2023-01-01 00:00:00', N'2027-01-01 00:00:00', 1), (N'BBB010101BBB', N'00001000000500000002', N'2023-01-01 00:00:00', N'2027-01-01 00:00:00', 2)")
        Dim oBal As New CLS_CertificadoBAL
        ' An empty string means the serial is valid for that RFC on that date.
        Assert.Equal("", oBal.CertificateIsValidForSATEx("BBB010101BBB", "00001000000500000001", New Date(2025, 6, 1)))
        Assert.StartsWith("El Número de serie especificado", oBal.CertificateIsValidForSATEx("BBB010101BBB", "00001000000500000001", New Date(2028, 6, 1)))
        ' The Sta 2 row is rejected even on a date inside its window.
        Assert.Equal("No se especificó número de serie válido.", oBal.CertificateIsValidForSATEx("BBB010101BBB", "00001000000500000002", New Date(2025, 6, 1)))
        ' An RFC with no rows gives a different message, about the validity query.
        Assert.StartsWith("La consulta de vigencia", oBal.CertificateIsValidForSATEx("CCC010101CCC", "00001000000500000001", New Date(2025, 6, 1)))
    End Sub

    ' The certificates book by the name MOD_Mensajes formats, and its template fields' labels.
    <Fact>
    Public Sub CheckIfBookExists_CreateBook_BookStructure_NameTheCertificatesBook()
        Dim oBal As New CLS_CertificadoBAL
        Assert.True(oBal.CheckIfBookExists())
        ' With the book already present, CreateBook gives 0.
        Assert.Equal(0, oBal.CreateBook())
        ' The global user's login is set before the structure is built.
        LORVAVEX.PROCNASA.GLOBAL.gUsuario = New LORVAVEX.PROCNASA.BusinessLayer.CLS_USUARIO With {.Login = "ana"}
        Dim oStructure = oBal.GetCertificateBookStructure("Guardata")
        Assert.Equal({"eFact_Certificados", "eFact_Certificados", "Certificados de sello digital de la compañía"}, {oStructure.BookName, oStructure.Book.Name, oStructure.Book.Description})
        ' The field at index 1 must be SerialNumber. ValidTo is checked for both its label and its
        ' documentation.
        Assert.Equal({"SerialNumber: Número de serie", "ValidTo: Vigente hasta: Fecha de fin de la vigencia del certificado."},
                     {oStructure.Template.Fields.Select(Function(f) f.FieldName & ": " & f.Description).ElementAt(1),
                      oStructure.Template.Fields.Where(Function(f) f.FieldName = "ValidTo").Select(Function(f) f.FieldName & ": " & f.Description & ": " & f.Documentation).Single})
        ' No field may have an empty description or empty documentation.
        Assert.DoesNotContain(oStructure.Template.Fields, Function(f) f.Description = "" OrElse f.Documentation = "")
        Assert.Equal("4.0.8.3", oStructure.Template.Version)
    End Sub

    <Fact>
    Public Sub RestoreCertificadoFileFromDb_WithoutCompanyRefuses_WithoutCerNamesTheRevokedFile()
        Dim oBal As New CLS_CertificadoBAL With {.TempPath = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())}
        Dim oInfo As New CLS_CertificadoInfo With {.Id = 99, .SerialNumber = "SINCER"}
        ' Assert.Throws needs the exact type, so the refusal is a plain Exception.
        Assert.Equal("No se ha capturado la información de la compañía.", Assert.Throws(Of Exception)(Function() oBal.RestoreCertificadoFileFromDb(oInfo)).Message)
        oDb.Execute("INSERT INTO CompanyInfo (Rfc) VALUES (N'AAA010101AAA')")
        ' Record 99 has no attachment, so the path returned names CertificadoRevocado.cer under
        ' TempPath.
        Assert.Equal(Path.Combine(oBal.TempPath, "CertificadoRevocado.cer"), oBal.RestoreCertificadoFileFromDb(oInfo))
        oDb.Execute("DELETE FROM CompanyInfo")
    End Sub

    ' The expiry notice goes to the administrator by mail (a one-message SMTP listener here) once a day.
    <Fact>
    Public Sub NotifyCertificateExpiration_MailsTheAdministratorOnceADay()
        ' Port 0 makes the OS pick a free port, which is read back from LocalEndpoint.
        Dim oListener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        oListener.Start()
        ' A one-message SMTP server: it greets with 220, answers 250 to each command and 354 to
        ' DATA, and collects body lines. It stops at QUIT or when the stream ends.
        Dim oMail = Task.Run(Function()
                                 Using oClient = oListener.AcceptTcpClient(), oReader As New StreamReader(oClient.GetStream()), oWriter As New StreamWriter(oClient.GetStream()) With {.AutoFlush = True, .NewLine = vbCrLf}
                                     Dim sData As New Text.StringBuilder, sLine As String = "", bData As Boolean = False
                                     oWriter.WriteLine("220 listo")
                                     Do Until sLine Is Nothing OrElse sLine.StartsWith("QUIT")
                                         sLine = oReader.ReadLine()
                                         ' While in DATA, lines are only collected and get no
                                         ' reply. The lone dot falls through, gets 250 and ends
                                         ' the body.
                                         If bData AndAlso sLine <> "." Then sData.AppendLine(sLine) : Continue Do
                                         oWriter.WriteLine(If(sLine = "DATA", "354 datos", "250 ok"))
                                         bData = (sLine = "DATA")
                                     Loop
                                     Return sData.ToString
                                 End Using
                             End Function)
        Dim oCfg As New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_EstuderConfigurationInfo With {
            .AdministratorEmail = "admin@empresa.mx", .SmtpServer = "127.0.0.1", .SmtpPort = CType(oListener.LocalEndpoint, Net.IPEndPoint).Port, .SmtpLogin = "avisos@empresa.mx"}
        ' ValidTo is 30.5 days ahead, so dropping the fraction still gives 30 days even after the
        ' seconds the test takes.
        Dim oCert As New CLS_CertificadoInfo With {.SerialNumber = "30001000000500003416", .ValidTo = Now.AddDays(30.5)}

        Assert.True(New CLS_CertificadoBAL().NotifyCertificateExpiration(oCert, oCfg))
        Dim sMail As String = oMail.Result
        oListener.Stop()
        Assert.Contains("Subject: Vencimiento del certificado de sello digital", sMail)
        ' The body follows the first "base64" marker; it is decoded and its ending checked.
        Assert.EndsWith("<br/>El certificado con número de serie 30001000000500003416 vence en 30 días.", Text.Encoding.UTF8.GetString(Convert.FromBase64String(sMail.Substring(sMail.IndexOf("base64") + 6))))
        ' Exactly one project variable records that the notice was sent.
        Assert.Equal(1L, CLng(oDb.Execute("SELECT COUNT(*) FROM eBook_ProjectVariables WHERE ProgramName = N'GuarData' AND SectionName = N'Certificados' AND VariableName = N'AvisoVencimientoCertificado'")))
        ' A second call on the same day sends nothing and returns False.
        Assert.False(New CLS_CertificadoBAL().NotifyCertificateExpiration(oCert, oCfg))
    End Sub

    ''' <summary>A self-signed X.509 v1 certificate (DER) with the RFC in its subject (OID 2.5.4.45), as the SAT's CSDs carry it.</summary>
    Private Shared Function CreateCer(ByVal Rfc As String, ByVal Serial As Byte(), ByVal Desde As Date, ByVal Hasta As Date) As Byte()
        Using oKey As New RSACryptoServiceProvider(1024)
            ' Only the public modulus and exponent are exported, for the key field.
            Dim p As RSAParameters = oKey.ExportParameters(False)
            Dim aSha256Rsa As Byte() = Der(&H30, New Byte() {&H6, &H9, &H2A, &H86, &H48, &H86, &HF7, &HD, &H1, &H1, &HB, &H5, &H0})
            ' RDN wrapping follows X.509: SEQUENCE, SET, then SEQUENCE holding the attribute and
            ' the RFC as PrintableString (tag 13 hex). The same name serves as issuer and subject.
            Dim aName As Byte() = Der(&H30, Der(&H31, Der(&H30, New Byte() {&H6, &H3, &H55, &H4, &H2D}, Der(&H13, Text.Encoding.ASCII.GetBytes(Rfc)))))
            ' Two UTCTime values (tag 17 hex) written as yyMMddHHmmss plus Z, taken from the Date
            ' values with no time-zone conversion.
            Dim aValidity As Byte() = Der(&H30, Der(&H17, Text.Encoding.ASCII.GetBytes(Desde.ToString("yyMMddHHmmss") & "Z")), Der(&H17, Text.Encoding.ASCII.GetBytes(Hasta.ToString("yyMMddHHmmss") & "Z")))
            ' DER INTEGER is signed, so the leading zero keeps the modulus positive.
            Dim aRsaKey As Byte() = Der(&H30, Der(&H2, New Byte() {0}.Concat(p.Modulus)), Der(&H2, p.Exponent))
            ' The zero byte in front of a BIT STRING's content is its count of unused bits.
            Dim aKey As Byte() = Der(&H30, Der(&H30, New Byte() {&H6, &H9, &H2A, &H86, &H48, &H86, &HF7, &HD, &H1, &H1, &H1, &H5, &H0}), Der(&H3, New Byte() {0}.Concat(aRsaKey)))
            ' The TBS has no version field, so the certificate is v1. Its order is serial,
            ' algorithm, issuer, validity, subject and key.
            Dim aTbs As Byte() = Der(&H30, Der(&H2, Serial), aSha256Rsa, aName, aValidity, aName, aKey)
            ' The TBS bytes are signed with the same key, and the result is wrapped with the
            ' algorithm and signature bit string.
            Return Der(&H30, aTbs, aSha256Rsa, Der(&H3, New Byte() {0}.Concat(oKey.SignData(aTbs, "SHA256"))))
        End Using
    End Function

    Private Shared Function Der(ByVal Tag As Byte, ByVal ParamArray Parts As IEnumerable(Of Byte)()) As Byte()
        ' The parts are concatenated in argument order to form the content.
        Dim aBody As Byte() = Parts.SelectMany(Function(b) b).ToArray
        ' Worked DER lengths: a 100-byte body gives {100}, a 200-byte body gives {81h, 200}, and a
        ' 300-byte body gives {82h, 1, 44}.
        Dim aLength As Byte() = If(aBody.Length < 128, New Byte() {CByte(aBody.Length)}, If(aBody.Length < 256, New Byte() {&H81, CByte(aBody.Length)}, New Byte() {&H82, CByte(aBody.Length >> 8), CByte(aBody.Length And 255)}))
        Return New Byte() {Tag}.Concat(aLength).Concat(aBody).ToArray
    End Function
End Class
