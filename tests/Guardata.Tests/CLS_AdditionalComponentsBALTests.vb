Imports System.Data.SqlClient
Imports System.IO
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer

''' <summary>The capture books that CLS_AdditionalComponentsBAL fills from a CFDI.</summary>
Public Class CLS_AdditionalComponentsBALTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' The fixture is used to count and read Receptor rows and to seed templates.
    ''' </summary>
    Private ReadOnly oDb As SqlServerFixture

    Public Sub New(ByVal Db As SqlServerFixture)
        oDb = Db
    End Sub

    <Fact>
    Public Sub FillAdditionalBooks_SavesTheReceptorOfAClientCfdiInTheClientBookOnce()
        ' A GUID file name keeps each test's XML apart in the shared temp folder.
        Dim sXml As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".xml")
        ' CFDI 3.2 spells attributes in lower case (rfc, nombre) and carries the address in a
        ' Domicilio child.
        File.WriteAllText(sXml, "<?xml version=""1.0"" encoding=""UTF-8""?><cfdi:Comprobante xmlns:cfdi=""http://www.sat.gob.mx/cfd/3"" version=""3.2"">" &
                          "<cfdi:Emisor rfc=""EMI010101AAA"" nombre=""Emisora""/><cfdi:Receptor rfc=""REC020202BBB"" nombre=""Receptora SA"">" &
                          "<cfdi:Domicilio calle=""Reforma"" noExterior=""10"" colonia=""Centro"" municipio=""Cuauhtémoc"" estado=""CDMX"" pais=""México"" codigoPostal=""06000""/></cfdi:Receptor></cfdi:Comprobante>")
        ' Only the first of the four flags is set, and the assertions read only the client table
        ' Receptor.
        Dim lAutoImport As New List(Of Boolean) From {True, False, False, False}

        Call New CLS_AdditionalComponentsBAL().FillAdditionalBooks("Clientes", sXml, lAutoImport)
        ' Importing the same file a second time must not add a second row for the same RFC; the
        ' count below stays 1.
        Call New CLS_AdditionalComponentsBAL().FillAdditionalBooks("Clientes", sXml, lAutoImport)

        Assert.Equal(1L, CLng(oDb.Execute("SELECT COUNT(*) FROM Receptor")))
        ' The column names appear as they stand in Receptor. Worked mapping: nombre fills both
        ' [Organización] and [Razons social], noExterior fills [Número externo], municipio fills
        ' [Municipio o delegación] and codigoPostal fills [Codigo postal].
        Assert.Equal({"REC020202BBB", "Receptora SA", "Receptora SA", "Reforma", "10", "Cuauhtémoc", "06000"},
                     {"RFC", "[Organización]", "[Razons social]", "Calle", "[Número externo]", "[Municipio o delegación]", "[Codigo postal]"}.Select(Function(c) CStr(oDb.Execute("SELECT " & c & " FROM Receptor"))))
        File.Delete(sXml)
    End Sub

    <Fact>
    Public Sub eClientSaveClient_ReturnsTheRowsSaved()
        Dim sXml As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".xml")
        File.WriteAllText(sXml, "<cfdi:Comprobante xmlns:cfdi=""http://www.sat.gob.mx/cfd/3"" version=""3.2""><cfdi:Receptor rfc=""SAV060606FFF"" nombre=""Guardada SA""><cfdi:Domicilio pais=""México""/></cfdi:Receptor></cfdi:Comprobante>")
        ' The file-based SaveClient returns the rows it saved: 1 the first time, then 0 for the
        ' same RFC.
        Assert.Equal({1, 0}, {New CLS_AdditionalComponentsBAL.eClient().SaveClient(sXml), New CLS_AdditionalComponentsBAL.eClient().SaveClient(sXml)})
        ' Clearing Receptor keeps the single-row count in the other tests correct.
        oDb.Execute("DELETE FROM Receptor")
        File.Delete(sXml)
    End Sub

    ' Clients gathered into a book in memory (FillAdditionalBooks with datasets): each receptor once, by its RFC.
    <Fact>
    Public Sub eClientSaveClient_AddsTheReceptorToTheBookInMemoryOnce()
        Dim sXml As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".xml")
        File.WriteAllText(sXml, "<cfdi:Comprobante xmlns:cfdi=""http://www.sat.gob.mx/cfd/3"" version=""3.2""><cfdi:Receptor rfc=""RCP030303CCC"" nombre=""Otra SA""><cfdi:Domicilio pais=""México""/></cfdi:Receptor></cfdi:Comprobante>")
        ' This builds a book dataset in memory whose header table is Receptor, with no database
        ' write involved.
        Dim oBook As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookDataset("Receptor", "Cliente")
        Dim oRow As DataRow = oBook.HeaderTable.NewRow()
        ' A row already in the book with a different RFC; it has to stay first.
        oRow("RFC") = "OTR040404DDD"
        oBook.HeaderTable.Rows.Add(oRow)
        Dim oBal As New CLS_AdditionalComponentsBAL.eClient()
        Assert.True(oBal.SaveClient(sXml, oBook))
        ' The dataset overload returns True both times, even though the second call adds no row.
        Assert.True(oBal.SaveClient(sXml, oBook))
        ' Worked result: the existing OTR row stays first and the receptor's RFC is appended
        ' exactly once.
        Assert.Equal({"OTR040404DDD", "RCP030303CCC"}, oBook.HeaderTable.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("RFC"))))
        File.Delete(sXml)
    End Sub

    <Fact>
    Public Sub eClientGetOrCreateDefaultSubset_SavesTheViewWithTheListedFieldsShownOnceForTheClientBook()
        ' This template plays the Receptor book's template, with Description Clientes.
        Dim iTemplate As Integer = CInt(oDb.Execute("INSERT INTO eBook_Templates (Description, Version) VALUES (N'Clientes', '1'); SELECT CAST(SCOPE_IDENTITY() AS INT)"))
        ' All three fields start at Coord_Y 300 and Width 50, so any other value in the view comes
        ' from the method.
        For Each f In {"RFC", "Organización", "Calle"}
            oDb.Execute("INSERT INTO eBook_TemplateFields (TemplateId, FieldName, SectionType, Coord_Y, Width) VALUES (@T, @F, 'E', 300, 50)", New SqlParameter("@T", iTemplate), New SqlParameter("@F", f))
        Next
        oDb.Execute("UPDATE eBooks SET TemplateId = @T WHERE Name = N'Receptor'", New SqlParameter("@T", iTemplate))

        ' The first call creates the subset and its view template.
        Dim oSubset = New CLS_AdditionalComponentsBAL.eClient().GetOrCreateDefaultSubset()
        ' The view is loaded by its code name so its fields can be read back.
        Dim oView As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template("eClient_Zalrevik_View")

        ' The subset's SourceId must be the Id of the view that was just created.
        Assert.Equal({"eClient_Zalrevik_Subset", "Clientes", CStr(oView.Id)}, {oSubset.Code, oSubset.Title, CStr(oSubset.SourceId)})
        ' Worked layout: RFC moves to Y 5, tab 1, width 50, read-only. Organización moves to Y 25,
        ' tab 2, width 112. Calle keeps Y 300 and width 50 but gets tab 0 and is hidden.
        Assert.Equal({"RFC 5 1 50 True False", "Organización 25 2 112 True False", "Calle 300 0 50 False True"},
                     oView.Fields.Select(Function(f) String.Join(" ", f.FieldName, f.Coord_Y, f.TabIndex, f.Width, f.Read_Only, f.Hide)))
        ' A second call finds the saved subset and returns the same Id.
        Assert.Equal(oSubset.Id, New CLS_AdditionalComponentsBAL.eClient().GetOrCreateDefaultSubset().Id)
        ' It also adds no second subset row.
        Assert.Equal(1L, CLng(oDb.Execute("SELECT COUNT(*) FROM eBook_Subsets")))
    End Sub

    <Fact>
    Public Sub Cfdi33_FillsTheClientBookAndTheWorkersDataset()
        Dim sXml As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".xml")
        ' CFDI 3.3 uses capitalised Rfc and Nombre and has no Domicilio, so the import has to
        ' handle both spellings.
        File.WriteAllText(sXml, "<?xml version=""1.0"" encoding=""UTF-8""?><cfdi:Comprobante xmlns:cfdi=""http://www.sat.gob.mx/cfd/3"" Version=""3.3"">" &
                          "<cfdi:Emisor Rfc=""EMI010101AAA"" Nombre=""Emisora""/><cfdi:Receptor Rfc=""TRA030303CCC"" Nombre=""Trabajadora Tres"" UsoCFDI=""P01""/></cfdi:Comprobante>")

        Call New CLS_AdditionalComponentsBAL().FillAdditionalBooks("Clientes", sXml, New List(Of Boolean) From {True, False, False, False})
        ' In 3.3 the Nombre attribute lands in [Organización].
        Assert.Equal("Trabajadora Tres", CStr(oDb.Execute("SELECT [Organización] FROM Receptor WHERE RFC = N'TRA030303CCC'")))
        oDb.Execute("DELETE FROM Receptor")

        ' The same file is read again as a worker: the returned dataset's first header row holds
        ' RFC and RAZON_SOCIAL.
        Dim oRow As DataRow = New CLS_AdditionalComponentsBAL.eTrabajador().GetTrabajadorFromXML(sXml).HeaderTable.Rows(0)
        Assert.Equal({"TRA030303CCC", "Trabajadora Tres"}, {CStr(oRow("RFC")), CStr(oRow("RAZON_SOCIAL"))})
        File.Delete(sXml)
    End Sub

    <Fact>
    Public Sub eTrabajadorGetTrabajadorFromXML_ReadsA32ReceptorWithoutDomicilio()
        Dim sXml As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".xml")
        ' This 3.2 receptor has no Domicilio child, and reading it must still fill the header row.
        File.WriteAllText(sXml, "<cfdi:Comprobante xmlns:cfdi=""http://www.sat.gob.mx/cfd/3"" version=""3.2""><cfdi:Receptor rfc=""TRA050505EEE"" nombre=""Trabajador Cinco""/></cfdi:Comprobante>")
        Dim oRow As DataRow = New CLS_AdditionalComponentsBAL.eTrabajador().GetTrabajadorFromXML(sXml).HeaderTable.Rows(0)
        Assert.Equal({"TRA050505EEE", "Trabajador Cinco"}, {CStr(oRow("RFC")), CStr(oRow("RAZON_SOCIAL"))})
        File.Delete(sXml)
    End Sub
End Class
