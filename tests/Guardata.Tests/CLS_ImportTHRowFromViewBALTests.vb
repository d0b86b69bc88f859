Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

''' <summary>A row of the issued or received invoices views mapped into a gMaestra record through CLS_ImportTHRowFromViewBAL.</summary>
Public Class CLS_ImportTHRowFromViewBALTests
    ' The BAL takes its connection from CONFIG, which the fixture loads.
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>The views' columns, all empty.</summary>
    Private Function Vista(ByVal ParamArray Sin() As String) As DataTable
        ' Builds a table with every column either view may carry, all untyped so they hold
        ' strings; the names passed in Sin are left out so a test can drop a column.
        Dim dt As New DataTable
        ' Both the issued and the received variants of the periodicity and XML columns exist, and
        ' the view passed to ImportRowFromView decides which of each pair is read.
        For Each c In {"Version", "Tipo De Comprobante", "Folio", "Serie", "UUID", "Origen", "Fecha Timbrado", "Razon Social Emisor", "Razon Social Receptor", "RFC Emisor",
                       "RFC Receptor", "Fecha de Facturación", "Forma De Pago", "Método de Pago", "Moneda", "Tipo de Cambio", "SubTotal", "IVA", "Total", "Cancelado",
                       "Clave de Nomina", "Tipo Nomina", "Periodicidad Pago Emitidos", "Periodicidad Pago Recibidos", "XML", "XML Recibidos"}.Except(Sin)
            dt.Columns.Add(c)
        Next
        Return dt
    End Function

    <Fact>
    Public Sub ImportRowFromView_MapsACfdi33_WithTheColumnsOfItsView()
        ' Values are given in column order as text; the date and amount strings must be parsed
        ' into the record's typed fields.
        Dim oRow As DataRow = Vista().Rows.Add("3.3", "I", "15", "A", "UUID-1", "Gasto", "2021-03-04T10:25:00", "Emisora SA", "Receptora SA", "EMI010101AAA",
                                               "REC020202BBB", "2021-03-04", "03", "PUE", "USD", "20.5", "1000", "160", "1160", "True", "N01", "O", "02", "04", "<emitido/>", "<recibido/>")
        ' With the Recibidos view the record takes "Periodicidad Pago Recibidos" (04) and "XML
        ' Recibidos", not the issued pair.
        Dim r As CLS_gMaestraInfo = Assert.Single(New CLS_ImportTHRowFromViewBAL().ImportRowFromView(oRow, CLS_ImportTHFromView_Info.Vistas.Recibidos))
        Assert.Equal({"3.3", "I", "UUID-1", "Gasto", "EMI010101AAA", "REC020202BBB", "USD", "04", "<recibido/>"},
                     {r.Version, r.TipoComprobante, r.uuid, r.Origen, r.RFCEmisor, r.RFCReceptor, r.Moneda, r.PeriodicidadPago, r.XML})
        ' The text amounts come back as doubles, for example "20.5" becomes 20.5 and "1000"
        ' becomes 1000.0.
        Assert.Equal({20.5, 1000.0, 160.0, 1160.0}, {r.TipoDeCambio, r.Subtotal, r.Iva, r.Total})
        Assert.Equal({New Date(2021, 3, 4, 10, 25, 0), New Date(2021, 3, 4)}, {r.FechaTimbrado, r.FechaFacturacion})
        ' The text "True" in Cancelado maps to True.
        Assert.True(r.Cancelado)
        ' Other views (Recibos) read the issued columns, whatever the version.
        For Each sVersion In {"3.3", "2.2"}
            ' Changing only the version on the same row leaves the Recibos mapping on the issued
            ' columns, "02" and "<emitido/>".
            oRow("Version") = sVersion
            r = Assert.Single(New CLS_ImportTHRowFromViewBAL().ImportRowFromView(oRow, CLS_ImportTHFromView_Info.Vistas.Recibos))
            Assert.Equal({"02", "<emitido/>"}, {r.PeriodicidadPago, r.XML})
        Next
    End Sub

    <Fact>
    Public Sub ImportRowFromView_EmptyRowGivesDefaults_MissingColumnGivesNothing_NoRowGivesEmpty()
        Dim oBal As New CLS_ImportTHRowFromViewBAL
        ' A row added with no values, which reads back as an empty string for Version.
        Dim oRow As DataRow = Vista().Rows.Add()
        ' Empty text does not raise an error: it gives empty strings, Date.MinValue for both
        ' dates, 0 for the amounts and False for Cancelado.
        Dim r As CLS_gMaestraInfo = Assert.Single(oBal.ImportRowFromView(oRow, CLS_ImportTHFromView_Info.Vistas.Emitidos))
        Assert.Equal("", CStr(oRow("Version")))
        Assert.Equal({"", "", "", ""}, {r.Version, r.uuid, r.RFCEmisor, r.XML})
        Assert.Equal({Date.MinValue, Date.MinValue}, {r.FechaTimbrado, r.FechaFacturacion})
        Assert.Equal({0.0, 0.0}, {r.Subtotal, r.Total})
        Assert.False(r.Cancelado)

        ' When the view's own XML column is absent the result is Nothing, not an empty list.
        Assert.Null(oBal.ImportRowFromView(Vista("XML Recibidos").Rows.Add("3.3"), CLS_ImportTHFromView_Info.Vistas.Recibidos))
        ' A Nothing row gives an empty list rather than Nothing.
        Assert.Empty(oBal.ImportRowFromView(Nothing, CLS_ImportTHFromView_Info.Vistas.Emitidos))
    End Sub
End Class
