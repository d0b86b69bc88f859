Imports System.IO
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer

''' <summary>A pipe-separated text file of CFDI read into gMaestra records through CLS_ImportTxtFileBAL, then archived.</summary>
Public Class CLS_ImportTxtFileBALTests
    ' The BAL takes its connection from CONFIG, which the fixture loads.
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test writes into its own GUID-named temp
    ''' folder and its files and processed folders never meet another test's.
    ''' </summary>
    Private ReadOnly m_Dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' A 3.3 line with a leading and trailing pipe; the amounts carry a $ that the import strips
    ''' ("$1000.50" becomes 1000.5), and the Cancelado field "1" becomes True.
    ''' </summary>
    Private Const Linea33 As String = "|3.3|I|15|A|UUID-1|Ingreso|2021-03-04T10:25:00|Emisora SA|Receptora SA|EMI010101AAA|REC020202BBB|2021-03-04|03|PUE|MXN|1|$1000.50|160|$1160.50|1|N01|O|04|x|"

    ''' <summary>Writes the lines to a file in a fresh folder; gives its path.</summary>
    Private Function Archivo(ByVal ParamArray Lineas() As String) As String
        ' CreateDirectory does nothing when the folder exists, so a later call in the same test
        ' overwrites cfdi.txt in place.
        Directory.CreateDirectory(m_Dir)
        File.WriteAllLines(Path.Combine(m_Dir, "cfdi.txt"), Lineas)
        Return Path.Combine(m_Dir, "cfdi.txt")
    End Function

    <Fact>
    Public Sub ImportTxtFile_Reads33And32Lines_SkipsOthers_MovesTheFileToTodaysFolder()
        ' The second line is the same except for version 4.0, which this import skips, so only one
        ' record comes back.
        Dim sFile As String = Archivo(Linea33, Linea33.Replace("|3.3|", "|4.0|"))
        Dim sProc As String = Path.Combine(m_Dir, "proc")
        Dim oRows = New CLS_ImportTxtFileBAL().ImportTxtFile(sFile, sProc, "")

        Dim r = Assert.Single(oRows)
        Assert.Equal({"3.3", "UUID-1", "EMI010101AAA", "REC020202BBB", "PUE", "04"}, {r.Version, r.uuid, r.RFCEmisor, r.RFCReceptor, r.MetodoDePago, r.PeriodicidadPago})
        Assert.Equal({1000.5, 160.0, 1160.5}, {r.Subtotal, r.Iva, r.Total})
        Assert.Equal({New Date(2021, 3, 4, 10, 25, 0), New Date(2021, 3, 4)}, {r.FechaTimbrado, r.FechaFacturacion})
        Assert.True(r.Cancelado)
        Assert.False(File.Exists(sFile))
        ' After a good read the file is moved, under its own name, into a subfolder of sProc named
        ' by today's date as yyyy-MM-dd and joined with a backslash.
        Assert.True(File.Exists(Path.Combine(sProc & "\" & Now.ToString("yyyy-MM-dd"), "cfdi.txt")))
    End Sub

    <Fact>
    Public Sub ImportTxtFile_AShortLineOrABadDateStopsTheFile_WhichStaysInPlace()
        Dim oBal As New CLS_ImportTxtFileBAL
        ' A line with only three fields raises the format error, and the whole file fails even
        ' though its first line is valid.
        Dim sFile As String = Archivo(Linea33, "|3.3|I|15|")
        Assert.Equal("El formato del archivo especificado no es correcto.", Assert.Throws(Of Exception)(Function() oBal.ImportTxtFile(sFile, Path.Combine(m_Dir, "proc"), "")).Message)
        ' A failed file is not moved to the processed folder.
        Assert.True(File.Exists(sFile))
        ' A day/month/year date in place of the ISO stamp time raises the date conversion error
        ' instead.
        sFile = Archivo(Linea33.Replace("2021-03-04T10:25:00", "04/03/2021"))
        Assert.Equal("Error al tratar de convertir la fecha.", Assert.Throws(Of Exception)(Function() oBal.ImportTxtFile(sFile, Path.Combine(m_Dir, "proc"), "")).Message)
        Assert.True(File.Exists(sFile))
    End Sub

    ' The second layout adds two discount fields (25, 26); a line without them is a format error.
    <Fact>
    Public Sub ImportTxtFile2_ReadsTheDiscounts_ALineWithoutThemIsAFormatError()
        Dim oBal As New CLS_ImportTxtFileBAL
        ' Appending "$25.50|12|" fills the two extra fields: the first becomes Descuento 25.5
        ' without its $, and the second goes to Observaciones1 after "Descuentos: ".
        Dim r = Assert.Single(oBal.ImportTxtFile2(Archivo(Linea33 & "$25.50|12|"), Path.Combine(m_Dir, "proc"), ""))
        Assert.Equal({"UUID-1", "25.5", "Descuentos: 12"}, {r.uuid, r.Descuento.ToString(), r.Observaciones1})
        ' With only one of the two extra fields, the line is a format error.
        Dim sFile As String = Archivo(Linea33 & "$25.50|")
        Assert.Equal("El formato del archivo especificado no es correcto.", Assert.Throws(Of Exception)(Function() oBal.ImportTxtFile2(sFile, Path.Combine(m_Dir, "proc"), "")).Message)
    End Sub
End Class
