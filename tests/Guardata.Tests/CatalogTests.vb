Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer

''' <summary>The books catalog that every data-layer class resolves its tables through, with Guardata's books registered.</summary>
Public Class CatalogTests
    Implements IClassFixture(Of SqlServerFixture)

    Public Sub New(ByVal Db As SqlServerFixture)
    End Sub

    <Fact>
    Public Sub GetHeaderTableName_KnownBookGivesItsTables_UnknownGivesEmpty()
        Dim oCatalog As New CLS_MAESTRA
        Assert.Equal("gComprobanteENC", oCatalog.GetHeaderTableName("gComprobanteENC"))
        Assert.Equal("gComprobanteDET", oCatalog.GetDetailTableName("gComprobanteENC"))
        Assert.Equal("", oCatalog.GetHeaderTableName("NoExiste"))
        Assert.Equal("", oCatalog.GetDetailTableName(-1))
    End Sub
End Class
