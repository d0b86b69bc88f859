Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

''' <summary>CLS_AddendaBAL taking the addenda out of a voucher's XML, and the client RFC help of its book's field.</summary>
Public Class CLS_AddendaBALTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly oDb As SqlServerFixture

    ''' <summary>
    ''' xUnit hands in the one shared database fixture for this class; only the client-help test
    ''' uses it, to seed the book tables and to read them back.
    ''' </summary>
    Public Sub New(ByVal Db As SqlServerFixture)
        oDb = Db
    End Sub

    ''' <summary>
    ''' This is the smallest voucher the tests need: an Emisor plus an Addenda that holds one Pedido
    ''' node. The Emisor RFC marks that the rest of the document survives the removal.
    ''' </summary>
    Private Const Cfdi As String = "<?xml version=""1.0""?><cfdi:Comprobante xmlns:cfdi=""http://www.sat.gob.mx/cfd/3"" Total=""116.00"">" &
        "<cfdi:Emisor Rfc=""AAA010101AAA"" /><cfdi:Addenda><Pedido Numero=""77"" /></cfdi:Addenda></cfdi:Comprobante>"

    <Fact>
    Public Sub RemoveAddendaNode_TakesTheAddendaOutAndKeepsTheRest()
        Dim oInfo As New CLS_ComprobanteInfo With {.CFDXML = Cfdi}
        Dim oBal As New CLS_AddendaBAL()

        ' The detector is checked before and after the removal, so it and the remover must agree
        ' on the same text.
        Assert.True(oBal.CFDXMLAlreadyHasAddenda(oInfo.CFDXML))
        Assert.True(oBal.RemoveAddendaNode(oInfo))
        Assert.DoesNotContain("Addenda", oInfo.CFDXML)
        Assert.DoesNotContain("Pedido", oInfo.CFDXML)
        Assert.Contains("Rfc=""AAA010101AAA""", oInfo.CFDXML)
        Assert.False(oBal.CFDXMLAlreadyHasAddenda(oInfo.CFDXML))
    End Sub

    <Fact>
    Public Sub RemoveAddendaNode_KeepsTheSchemaLocation()
        ' A schemaLocation on the root is spliced in ahead of Total. Removing the addenda must
        ' therefore leave the root's attributes as they were, and not just its other children.
        Dim oInfo As New CLS_ComprobanteInfo With {.CFDXML = Cfdi.Replace("Total=", "xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://www.sat.gob.mx/cfd/3 cfdv33.xsd"" Total=")}
        Assert.True(New CLS_AddendaBAL().RemoveAddendaNode(oInfo))
        Assert.Contains("xsi:schemaLocation=""http://www.sat.gob.mx/cfd/3 cfdv33.xsd""", oInfo.CFDXML)
    End Sub

    <Fact>
    Public Sub RemoveAddendaNode_NoAddendaGivesFalse_EmptyAddendaCountsAsNone_BlankXmlFails()
        Dim oBal As New CLS_AddendaBAL()
        ' Dropping the Pedido leaves an empty Addenda element. The remover treats that as no
        ' addenda: it returns False and leaves the XML text unchanged.
        Dim sEmpty As String = Cfdi.Replace("<Pedido Numero=""77"" />", "")
        Dim oInfo As New CLS_ComprobanteInfo With {.CFDXML = sEmpty}

        Assert.False(oBal.RemoveAddendaNode(oInfo))
        Assert.Equal(sEmpty, oInfo.CFDXML)
        ' Blank XML throws instead of returning False, and the whole Spanish message is matched.
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Function() oBal.RemoveAddendaNode(New CLS_ComprobanteInfo With {.CFDXML = ""}))
        Assert.Equal("Error al quitar el nodo Addenda. El XML del comprobante está en blanco.", ex.Message)
        ' A root with no children makes the detector throw too; here only part of the message is
        ' matched.
        ex = Assert.ThrowsAny(Of Exception)(Function() oBal.CFDXMLAlreadyHasAddenda("<Comprobante/>"))
        Assert.Contains("El nodo raíz del XML no tiene nodos hijos.", ex.Message)
    End Sub

    <Fact>
    Public Sub VerifyClientHelpInFieldAddenda_GivesTheBooksClientRfcFieldTheClientsRfcHelp()
        ' This book has Receptor as its header table. The HelpId checked at the end must be the Id
        ' of the TAB_EST row for that table.
        oDb.Execute("INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'egR_CLIENTES', N'Receptor', N'Id')")
        ' SCOPE_IDENTITY in the same batch returns the new template's Id as the command's scalar
        ' result.
        Dim iTemplate As Integer = CInt(oDb.Execute("INSERT INTO eBook_Templates (Description) VALUES (N'eFact_Addendas'); SELECT CAST(SCOPE_IDENTITY() AS INT)"))
        ' The header-section field ClienteRfc is inserted with no HelpId, which is the value the
        ' method must fill.
        oDb.Execute("INSERT INTO eBook_TemplateFields (TemplateId, FieldName, SectionType) VALUES (@T, N'ClienteRfc', N'E')", New SqlClient.SqlParameter("@T", iTemplate))
        ' This attaches the template to the eFact_Addendas book row, so the method reaches
        ' ClienteRfc through that book.
        oDb.Execute("UPDATE eBooks SET TemplateId = @T WHERE Name = N'eFact_Addendas'", New SqlClient.SqlParameter("@T", iTemplate))

        Call New CLS_AddendaBAL().VerifyClientHelpInFieldAddenda()

        ' The field's HelpId must equal the Id of the TAB_EST entry whose TableName is Receptor.
        Assert.Equal(CInt(oDb.Execute("SELECT Id FROM TAB_EST WHERE TableName = N'Receptor'")), CInt(oDb.Execute("SELECT HelpId FROM eBook_TemplateFields WHERE FieldName = N'ClienteRfc'")))
    End Sub
End Class
