Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer

''' <summary>The jobs of CLS_OperacionBAL over the book templates kept in the database and over a book's documents.</summary>
Public Class CLS_OperacionBALTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' Fixture shared by every test in this class; the tests seed rows through it and then query
    ''' them back.
    ''' </summary>
    Private ReadOnly oDb As SqlServerFixture

    Public Sub New(ByVal Db As SqlServerFixture)
        oDb = Db
    End Sub

    ''' <summary>A book whose template holds the fields given as (name, section); gives the book's Id.</summary>
    Private Function BookWithTemplate(ByVal Name As String, ByVal ParamArray Fields() As String) As Integer
        ' SCOPE_IDENTITY() comes back as a decimal, so the batch casts it to INT for CInt to read
        ' the new template's Id.
        Dim iTemplate As Integer = CInt(oDb.Execute("INSERT INTO eBook_Templates (Description, Version) VALUES (@N, '1'); SELECT CAST(SCOPE_IDENTITY() AS INT)", New SqlParameter("@N", Name)))
        ' Each field is given as "Name:Section", for example "Pedido:E". Part 0 is the name and
        ' part 1 the section. A string without a colon fails at index 1.
        For Each f In Fields
            ' Every seeded field gets TabIndex 1, so the test can later count rows with any other
            ' TabIndex to see whether the database was written.
            oDb.Execute("INSERT INTO eBook_TemplateFields (TemplateId, FieldName, SectionType, TabIndex) VALUES (@T, @F, @S, 1)", New SqlParameter("@T", iTemplate), New SqlParameter("@F", f.Split(":"c)(0)), New SqlParameter("@S", f.Split(":"c)(1)))
        Next
        ' The book points at header table gMaestra with key ID and at the new template; its
        ' identity is the Id that callers pass on.
        Return CInt(oDb.Execute("INSERT INTO eBooks (Name, HeaderTable, PrimaryKey, TemplateId) VALUES (@N, 'gMaestra', 'ID', @T); SELECT CAST(SCOPE_IDENTITY() AS INT)", New SqlParameter("@N", Name), New SqlParameter("@T", iTemplate)))
    End Function

    <Fact>
    Public Sub GetConfigurationIvaEnDetalle_ChangesOrdenVentaAndPedidoInTheStructureOnly_NoBookIsAnError()
        ' OrdenVenta and Pedido both sit in section D. Pedido is also in section E, to check that
        ' only the D copy is changed.
        Dim iBook As Integer = BookWithTemplate("LibroIva", "OrdenVenta:D", "Pedido:D", "Pedido:E")
        Dim oStructure As CLS_BookStructure = New CLS_OperacionBAL().GetConfigurationIvaEnDetalle(iBook)

        Assert.Equal({"Guardata", "LibroIva"}, {oStructure.AssemblyName, oStructure.Book.Name})
        ' The lowercase "ordenventa" still finds the field seeded as OrdenVenta.
        Dim oOrden As CLS_Template_Fields = oStructure.Template.Fields.GetField("ordenventa", "D"c)
        Dim oPedido As CLS_Template_Fields = oStructure.Template.Fields.GetField("Pedido", "D"c)
        ' VB turns True into -1, so {56, 0, 0} means OrdenVenta is moved to TabIndex 56 and is
        ' neither mandatory nor read-only.
        Assert.Equal({56, 0, 0}, {oOrden.TabIndex, CInt(oOrden.isMandatory), CInt(oOrden.Read_Only)})
        ' Pedido in section D becomes TabIndex 64, mandatory and read-only (-1, -1).
        Assert.Equal({64, -1, -1}, {oPedido.TabIndex, CInt(oPedido.isMandatory), CInt(oPedido.Read_Only)})
        ' The section E copy of Pedido keeps its seeded TabIndex 1.
        Assert.Equal(1, oStructure.Template.Fields.GetField("Pedido", "E"c).TabIndex)
        ' No stored field moved off TabIndex 1, so the changes live only in the returned
        ' structure.
        Assert.Equal(0L, CLng(oDb.Execute("SELECT COUNT(*) FROM eBook_TemplateFields WHERE TabIndex <> 1")))

        ' Book Id 0 is rejected. The message in the next step is a fixed prefix wrapped around the
        ' inner reason.
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Function() New CLS_OperacionBAL().GetConfigurationIvaEnDetalle(0))
        Assert.Equal("Error al obtener la estructura del libro: No se indicó el Id del libro.", ex.Message)
    End Sub

    <Fact>
    Public Sub cxcCampo_StatusSemaforo_SavesTheHelpOnTheHeaderFEmisionField()
        ' FEmision exists in both the detail (D) and header (E) sections.
        BookWithTemplate("LibroCxc", "FEmision:D", "FEmision:E")
        ' No TAB_EST row named 'SEMÁFORO DE PAGOS' exists yet, so this call changes no field.
        Call New CLS_OperacionBAL().cxcCampo_StatusSemaforo("LibroCxc")
        Assert.Equal(0L, CLng(oDb.Execute("SELECT COUNT(*) FROM eBook_TemplateFields WHERE HelpId <> 0 OR Hide <> 0")))

        ' The N prefix keeps the accented Á in the description that the method looks up.
        Dim iHelp As Integer = CInt(oDb.Execute("INSERT INTO TAB_EST (Description) VALUES (N'SEMÁFORO DE PAGOS'); SELECT CAST(SCOPE_IDENTITY() AS INT)"))
        Call New CLS_OperacionBAL().cxcCampo_StatusSemaforo("LibroCxc")
        ' Once the help row exists, the header copy gets that HelpId and Hide = 1.
        Assert.Equal("E", CStr(oDb.Execute("SELECT SectionType FROM eBook_TemplateFields WHERE HelpId = @H AND Hide = 1", New SqlParameter("@H", iHelp))))
        ' Exactly one row changed, so the detail copy of FEmision stays untouched.
        Assert.Equal(1L, CLng(oDb.Execute("SELECT COUNT(*) FROM eBook_TemplateFields WHERE HelpId <> 0 OR Hide <> 0")))
    End Sub

    <Fact>
    Public Sub Delete_RemovesTheDocumentAndItsLines_UnknownBookIsAnError()
        ' The book is looked up by its name, gComprobanteENC, rather than created.
        Dim iBook As Integer = New CLS_Book().GetId("gComprobanteENC")
        Dim iDoc As Integer = CInt(oDb.Execute("INSERT INTO gComprobanteENC (Serie) VALUES ('A'); SELECT CAST(SCOPE_IDENTITY() AS INT)"))
        Dim iOther As Integer = CInt(oDb.Execute("INSERT INTO gComprobanteENC (Serie) VALUES ('B'); SELECT CAST(SCOPE_IDENTITY() AS INT)"))
        ' iDoc gets two detail lines and iOther one, so the deletion has to take several lines of
        ' one document and leave the other's.
        For Each i In {iDoc, iDoc, iOther}
            oDb.Execute("INSERT INTO gComprobanteDET (ComprobanteId) VALUES (@Id)", New SqlParameter("@Id", i))
        Next

        ' Delete reports success with True.
        Assert.True(New CLS_OperacionBAL().Delete(iBook, iDoc))
        ' Of the two headers only Serie 'B' (iOther) is left.
        Assert.Equal("B", CStr(oDb.Execute("SELECT Serie FROM gComprobanteENC WHERE Id IN (@A, @B)", New SqlParameter("@A", iDoc), New SqlParameter("@B", iOther))))
        Assert.Equal(iOther.ToString, oDb.Execute("SELECT ComprobanteId FROM gComprobanteDET").ToString)
        ' Together with the previous check, the single remaining line is the one belonging to
        ' iOther.
        Assert.Equal(1L, CLng(oDb.Execute("SELECT COUNT(*) FROM gComprobanteDET")))

        ' Book -1 matches no book, and the failure comes out under the "Error al borrar el
        ' documento: " prefix.
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Function() New CLS_OperacionBAL().Delete(-1, iOther))
        Assert.StartsWith("Error al borrar el documento: ", ex.Message)
    End Sub
End Class
