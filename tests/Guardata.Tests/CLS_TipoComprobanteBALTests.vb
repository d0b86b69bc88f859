Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

''' <summary>Document kinds by key and their selection help through CLS_TipoComprobanteBAL.</summary>
Public Class CLS_TipoComprobanteBALTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' xUnit passes the class's shared SqlServerFixture here; the tests below reach the database
    ''' through the business and data classes and do not keep the fixture.
    ''' </summary>
    Public Sub New(ByVal Db As SqlServerFixture)
    End Sub

    <Fact>
    Public Sub GetTipoComprobanteByClave_MapsKeysToOperationKinds_UnknownKeyGivesFactura()
        Dim oDao As New CLS_TipoComprobanteDAO
        ' Three kinds with distinct descriptions, one per operation kind, so the description read
        ' back shows which row a key resolved to.
        For Each t In {New CLS_TipoComprobanteInfo With {.Descripcion = "Factura", .TipoOperacion = TipoOperacion.Factura},
                       New CLS_TipoComprobanteInfo With {.Descripcion = "Nota", .TipoOperacion = TipoOperacion.NotaCredito},
                       New CLS_TipoComprobanteInfo With {.Descripcion = "Traslado", .TipoOperacion = TipoOperacion.Traslado}}
            oDao.Insert(t)
        Next
        Dim oBal As New CLS_TipoComprobanteBAL
        ' Keys map to rows as " notc " → "Nota", "NOT" → "Traslado", "NOTD" → "Factura" and "XYZ"
        ' → "Factura". Padding and lower case do not stop the credit-note key from matching, and a
        ' near miss falls back to the invoice kind just as an unknown key does.
        Assert.Equal({"Nota", "Traslado", "Factura", "Factura"}, {" notc ", "NOT", "NOTD", "XYZ"}.Select(Function(k) oBal.GetTipoComprobanteByClave(k).Descripcion))
    End Sub

    <Fact>
    Public Sub GetOrCreateTipoComprobanteHelp_CreatesTheHelpOnce_OverTheBookTable()
        ' The help's id comes back positive, so a row was created or found.
        Dim iHelp As Integer = New CLS_TipoComprobanteBAL().GetOrCreateTipoComprobanteHelp()
        Assert.True(iHelp > 0)
        ' A second, fresh instance gets the same id. The help is therefore found in the database
        ' on the later call rather than created again.
        Assert.Equal(iHelp, New CLS_TipoComprobanteBAL().GetOrCreateTipoComprobanteHelp())

        ' Assert.Single on a search by the help's name shows that the two calls left exactly one
        ' help row.
        Dim oHelp As CLS_TabEstInfo = Assert.Single(New CLS_HELP().FindBy(New CLS_TabEstInfo With {.Description = CLS_TipoComprobanteBAL.TipoComprobanteHelpName}))
        ' The help's code is a SELECT over the table named "B" plus the eFact_OperType book's id,
        ' ordered by F1. Its table name and first field must match that query.
        Assert.Equal({iHelp.ToString, String.Format("SELECT * FROM B{0} ORDER BY F1", New CLS_Book().GetId("eFact_OperType")), "eFact_OperType", "F1"},
                     {oHelp.Id.ToString, oHelp.Code, oHelp.TableName, oHelp.Field1})
    End Sub
End Class
