Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.ModEnums
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

''' <summary>Template fields, book tables and satellite alerts through MOD_Funciones.</summary>
Public Class MOD_FuncionesTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' The shared fixture sets up the database for every test in the class; the constructor does
    ''' not keep it.
    ''' </summary>
    Public Sub New(ByVal Db As SqlServerFixture)
    End Sub

    <Fact>
    Public Sub CheckFieldinTemplate_AddsEachFieldOnce_AndTheBookTablesHoldThem()
        ' Save returns the new template's id, which the fields and the book below refer to.
        Dim iTemplate As Integer = New CLS_Template With {.Description = "LibroMF", .PnlHeight = 80}.Save()
        ' The first call for a field name adds it and returns a positive id; repeating the same
        ' name returns 0 and adds nothing.
        Assert.True(MOD_Funciones.CheckFieldinTemplate(1, FieldType.Texto, "Nombre", iTemplate, "", 40) > 0)
        Assert.Equal(0, MOD_Funciones.CheckFieldinTemplate(1, FieldType.Texto, "Nombre", iTemplate, "", 40))
        Assert.True(MOD_Funciones.CheckFieldinTemplate(2, FieldType.Numero, "Importe", iTemplate, "", 0) > 0)

        Dim oBook As New CLS_Book
        ' IsForModule is set, and the table names expected below follow from the book name.
        Dim oInfo As New CLS_BookInfo With {.Name = "LibroMF", .TemplateId = iTemplate, .IsForModule = True}
        Dim iBook As Integer = oBook.Save(oInfo)
        ' CreateNormalBookTables reports 2, one header table and one detail table.
        Assert.Equal(2, oBook.CreateNormalBookTables(oInfo))
        ' The header table takes the book name, the detail table adds "_Det", and IdEnc links
        ' them.
        Assert.Equal({"LibroMF", "LibroMF_Det", "IdEnc"}, {oBook.GetBook(iBook).HeaderTable, oBook.GetBook(iBook).DetailTable, oBook.GetBook(iBook).LinkColumn})

        Dim sCon As String = CONFIG.SystemConnectionString
        ' Inserting into Nombre and Importe shows that the template fields became columns; reading
        ' 2.5 back shows that Importe keeps decimals.
        SqlHelper.ExecuteNonQuery("INSERT INTO LibroMF (Nombre, Importe) VALUES (@Nombre, @Importe)", sCon, New SqlParameter("@Nombre", "uno"), New SqlParameter("@Importe", 2.5D))
        ' The detail table has an IdEnc column that can take the header's id.
        SqlHelper.ExecuteNonQuery("INSERT INTO LibroMF_Det (IdEnc) VALUES (1)", sCon)
        Assert.Equal(2.5D, Convert.ToDecimal(SqlHelper.ExecuteScalar("SELECT Importe FROM LibroMF WHERE Nombre = @Nombre", sCon, New SqlParameter("@Nombre", "uno"))))
        Assert.Equal(1, Convert.ToInt32(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM LibroMF_Det", sCon)))
    End Sub

    <Fact>
    Public Sub CheckFieldinTemplate_LongOverloadAddsAYesNoField()
        Dim iTemplate As Integer = New CLS_Template With {.Description = "LibroSN", .PnlHeight = 80}.Save()
        ' The long overload takes a label and display settings as well; the next line checks that
        ' a SINO field is stored with the field type "Logico".
        Assert.True(MOD_Funciones.CheckFieldinTemplate(1, FieldType.SINO, "Activo", "Activo", iTemplate, "", 1, 50, True, 0, "") > 0)
        Assert.Equal("Logico", SqlHelper.ExecuteScalar("SELECT FieldType FROM eBook_TemplateFields WHERE TemplateId = @T AND FieldName = 'Activo'", CONFIG.SystemConnectionString, New SqlParameter("@T", iTemplate)))
    End Sub

    ' CreateBook checks the name through CLS_Book.ChkifBookExists, which CLS_TipoComprobanteBAL calls with SQL over TAB_EST.
    <Fact>
    Public Sub CreateBook_RegistersTheBookWhereTheNameAndSqlChecksLook_ASecondIsRefused()
        ' CreateBook returns the new book's id, which GetId must find again by name.
        Dim iBook As Integer = MOD_Funciones.CreateBook("LibroCB", "Libro de prueba", False, False, 80, CONFIG.SystemConnectionString)
        Assert.Equal(iBook, New CLS_Book().GetId("LibroCB"))
        ' ChkifBookExists runs the SQL text it is given and reports whether any row comes back.
        Assert.True(New CLS_Book().ChkifBookExists("SELECT [NAME]  FROM TAB_EST WHERE  Tab_Tipo = 3 AND [NAME] = 'LibroCB' "))
        Assert.False(New CLS_Book().ChkifBookExists("SELECT [NAME]  FROM TAB_EST WHERE  Tab_Tipo = 3 AND [NAME] = 'OtroLibro' "))
        ' A second book with the same name is refused with an Exception carrying this Spanish
        ' message; the empty description plays no part.
        Assert.Equal("Ya existe una libro con el mismo nombre", Assert.Throws(Of Exception)(Function() MOD_Funciones.CreateBook("LibroCB", "", False, False, 80, CONFIG.SystemConnectionString)).Message)
        ' With LibroCB registered, the voucher-type check finds a book.
        Assert.True(New CLS_TipoComprobanteBAL().CheckIfBookExists())
    End Sub

    <Fact>
    Public Sub GetSatelliteAlert_NamesAMissingOrInactiveProgram_AndIsNothingForAnActiveOne()
        Dim sCon As String = CONFIG.SystemConnectionString
        ' One program is active (GDA) and one is inactive (OFF); XYZ is not stored at all.
        SqlHelper.ExecuteNonQuery("INSERT INTO Chk_Satellites (ProgramCode, IsActive) VALUES ('GDA', 1), ('OFF', 0)", sCon)
        ' An active program gives Nothing, while an inactive or missing one gives a message that
        ' names its code.
        Assert.Null(MOD_Funciones.GetSatelliteAlert(sCon, "GDA"))
        Assert.Equal("El programa esta desactivado: OFF", MOD_Funciones.GetSatelliteAlert(sCon, "OFF"))
        Assert.Equal("Programa no encontrado: XYZ", MOD_Funciones.GetSatelliteAlert(sCon, "XYZ"))
    End Sub

    <Fact>
    Public Sub AlterColumnVarchar_WidensAColumn_AMissingColumnFails()
        ' Widening an existing column to 5000 must finish without an exception.
        MOD_Funciones.AlterColumnVarchar("eFact_Addendas", "NombreComercial", 5000)
        ' A missing column makes the call fail with an Exception whose message starts with the
        ' method's name.
        Assert.StartsWith("MOD_Funciones.AlterColumnVarchar: ", Assert.Throws(Of Exception)(Sub() MOD_Funciones.AlterColumnVarchar("eFact_Addendas", "NoExiste", 250)).Message)
    End Sub
End Class
