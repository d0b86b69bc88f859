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
        Dim oCert As New X509Certificate2(CreateCer("AAA010101AAA", Text.Encoding.ASCII.GetBytes("30001000000500003416"), New Date(2023, 1, 1), New Date(2027, 1, 1)))
        Dim oBal As New CLS_CertificadoBAL With {.TempPath = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())}
        Dim Id As Integer = oBal.Save(New CLS_CertificadoInfo With {.SerialNumber = oCert.SerialNumber, .ValidTo = oCert.NotAfter})
        oDb.Execute("INSERT INTO CompanyInfo (Rfc) VALUES (N'AAA010101AAA')")
        oDb.Execute("INSERT INTO eBook_FileAttachments (BookId, SectionType, RecordId, FieldName, FileName, FileData) SELECT Id, N'E', @Id, N'CertName', N'csd.cer', @Data FROM eBooks WHERE Name = N'eFact_Certificados'",
                    New SqlParameter("@Id", Id), New SqlParameter("@Data", oCert.RawData))

        Dim oActivo As CLS_CertificadoInfo = oBal.GetCertificadoActivo(New Date(2025, 6, 1))
        Dim oRead As New X509Certificate2(oBal.RestoreCertificadoFileFromDb(oActivo))
        Assert.Equal({oCert.SerialNumber, oCert.NotAfter.ToString("s")}, {oRead.SerialNumber, oActivo.ValidTo.ToString("s")})
        Assert.Contains("AAA010101AAA", oRead.Subject)

        Assert.Equal(1, oBal.Save(New CLS_CertificadoInfo With {.SerialNumber = oCert.SerialNumber, .ValidTo = New Date(2028, 1, 1)}))
        Assert.Equal(New Date(2028, 1, 1), oBal.GetCertificado(Id).ValidTo)
        oBal.Delete(oBal.GetCertificado(Id))
        Assert.Null(oBal.GetCertificadoActivo(New Date(2025, 6, 1)))
        oDb.Execute("DELETE FROM CompanyInfo")
    End Sub

    <Fact>
    Public Sub CertificateIsValidForSATEx_ChecksTheSATListOfTheRfc()
        oDb.Execute("INSERT INTO eFact_CertificadosSAT (RFC, Certificado_No, VigenciaDel, VigenciaAl, Sta) VALUES (N'BBB010101BBB', N'00001000000500000001', N'2023-01-01 00:00:00', N'2027-01-01 00:00:00', 1), (N'BBB010101BBB', N'00001000000500000002', N'2023-01-01 00:00:00', N'2027-01-01 00:00:00', 2)")
        Dim oBal As New CLS_CertificadoBAL
        Assert.Equal("", oBal.CertificateIsValidForSATEx("BBB010101BBB", "00001000000500000001", New Date(2025, 6, 1)))
        Assert.StartsWith("El Número de serie especificado", oBal.CertificateIsValidForSATEx("BBB010101BBB", "00001000000500000001", New Date(2028, 6, 1)))
        Assert.Equal("No se especificó número de serie válido.", oBal.CertificateIsValidForSATEx("BBB010101BBB", "00001000000500000002", New Date(2025, 6, 1)))
        Assert.StartsWith("La consulta de vigencia", oBal.CertificateIsValidForSATEx("CCC010101CCC", "00001000000500000001", New Date(2025, 6, 1)))
    End Sub

    <Fact>
    Public Sub GetCertificateBookStructure_TemplateCarriesTheBooksTemplateVersion()
        LORVAVEX.PROCNASA.GLOBAL.gUsuario = New LORVAVEX.PROCNASA.BusinessLayer.CLS_USUARIO With {.Login = "ana"}
        Assert.Equal("4.0.8.3", New CLS_CertificadoBAL().GetCertificateBookStructure("Guardata").Template.Version)
    End Sub

    ''' <summary>A self-signed X.509 v1 certificate (DER) with the RFC in its subject (OID 2.5.4.45), as the SAT's CSDs carry it.</summary>
    Private Shared Function CreateCer(ByVal Rfc As String, ByVal Serial As Byte(), ByVal Desde As Date, ByVal Hasta As Date) As Byte()
        Using oKey As New RSACryptoServiceProvider(1024)
            Dim p As RSAParameters = oKey.ExportParameters(False)
            Dim aSha256Rsa As Byte() = Der(&H30, New Byte() {&H6, &H9, &H2A, &H86, &H48, &H86, &HF7, &HD, &H1, &H1, &HB, &H5, &H0})
            Dim aName As Byte() = Der(&H30, Der(&H31, Der(&H30, New Byte() {&H6, &H3, &H55, &H4, &H2D}, Der(&H13, Text.Encoding.ASCII.GetBytes(Rfc)))))
            Dim aValidity As Byte() = Der(&H30, Der(&H17, Text.Encoding.ASCII.GetBytes(Desde.ToString("yyMMddHHmmss") & "Z")), Der(&H17, Text.Encoding.ASCII.GetBytes(Hasta.ToString("yyMMddHHmmss") & "Z")))
            Dim aRsaKey As Byte() = Der(&H30, Der(&H2, New Byte() {0}.Concat(p.Modulus)), Der(&H2, p.Exponent))
            Dim aKey As Byte() = Der(&H30, Der(&H30, New Byte() {&H6, &H9, &H2A, &H86, &H48, &H86, &HF7, &HD, &H1, &H1, &H1, &H5, &H0}), Der(&H3, New Byte() {0}.Concat(aRsaKey)))
            Dim aTbs As Byte() = Der(&H30, Der(&H2, Serial), aSha256Rsa, aName, aValidity, aName, aKey)
            Return Der(&H30, aTbs, aSha256Rsa, Der(&H3, New Byte() {0}.Concat(oKey.SignData(aTbs, "SHA256"))))
        End Using
    End Function

    Private Shared Function Der(ByVal Tag As Byte, ByVal ParamArray Parts As IEnumerable(Of Byte)()) As Byte()
        Dim aBody As Byte() = Parts.SelectMany(Function(b) b).ToArray
        Dim aLength As Byte() = If(aBody.Length < 128, New Byte() {CByte(aBody.Length)}, If(aBody.Length < 256, New Byte() {&H81, CByte(aBody.Length)}, New Byte() {&H82, CByte(aBody.Length >> 8), CByte(aBody.Length And 255)}))
        Return New Byte() {Tag}.Concat(aLength).Concat(aBody).ToArray
    End Function
End Class
