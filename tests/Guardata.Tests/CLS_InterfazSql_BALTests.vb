Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

''' <summary>An outside table of CFDI read through its layout's binding fields with CLS_InterfazSql_BAL.</summary>
Public Class CLS_InterfazSql_BALTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' The fixture is kept so each test can create and fill its own outside table.
    ''' </summary>
    Private ReadOnly oDb As SqlServerFixture

    Public Sub New(ByVal Db As SqlServerFixture)
        oDb = Db
    End Sub

    ''' <summary>The outside table: each CFDI's folio, total and series.</summary>
    Private Sub Tabla(ByVal sName As String)
        ' The table name is placed into the SQL text with String.Format, so each test passes a
        ' name of its own and the tables do not collide.
        oDb.Execute(String.Format("CREATE TABLE {0} (FolioFiscal NVARCHAR(60) NULL, Total DECIMAL(18,2) NULL, serie NVARCHAR(10) NULL)", sName))
        ' The three rows have totals 10, 20 and 30, so a filter of Total > 15 keeps B and C.
        oDb.Execute(String.Format("INSERT INTO {0} VALUES ('UUID-A', 10, 'A'); INSERT INTO {0} VALUES ('UUID-B', 20, 'B'); INSERT INTO {0} VALUES ('UUID-C', 30, 'C')", sName))
    End Sub

    ''' <summary>Layout fields given as "field=table column".</summary>
    Private Function Campos(ByVal ParamArray Pares() As String) As CLS_ExternalTable_InfoBindingFields
        ' Each "field=column" pair is split on '=' into a binding field; "serie=" gives an empty
        ' column name for the serie field.
        Return New CLS_ExternalTable_InfoBindingFields With {.Field = Pares.Select(Function(p) New CLS_ExternalTable_InfoBindingFieldsField With {.FieldName = p.Split("="c)(0), .BindingFieldName = p.Split("="c)(1)}).ToList()}
    End Function

    <Fact>
    Public Sub GetComprobantes_NamesTheTableColumnsAsTheLayoutFields_TopAndFilter()
        Tabla("ExtLayout")
        ' With the filter Total > 15 and a top of 1, one row of B or C comes back; the serie field
        ' with no bound column still appears as a column of that name.
        Dim dt As DataTable = New CLS_InterfazSql_BAL().GetComprobantes("ExtLayout", Campos("UUID=FolioFiscal", "importe=Total", "serie="), "Total > 15", 1)
        Assert.Equal({"UUID", "importe", "serie"}, dt.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Equal(1, dt.Rows.Count)
        ' The query has no order, so either of the two matching rows is accepted.
        Assert.Contains(CStr(dt.Rows(0)("UUID")), {"UUID-B", "UUID-C"})
        ' With a Nothing filter and no top argument, all three rows come back.
        Assert.Equal(3, New CLS_InterfazSql_BAL().GetComprobantes("ExtLayout", Campos("UUID=FolioFiscal"), Nothing).Rows.Count)
    End Sub

    <Fact>
    Public Sub CheckColumns_NamesTheLayoutColumnsTheTableLacks_NoFieldsIsAnError()
        Tabla("ExtLayoutCols")
        Dim oBal As New CLS_InterfazSql_BAL
        ' The check returns True when every bound column exists in the table.
        Assert.True(oBal.CheckColumns("ExtLayoutCols", Campos("UUID=FolioFiscal", "importe=Total")))
        ' The error lists the missing columns by their table names, Fecha and rfc, in the layout's
        ' order, and not by the layout field names.
        Assert.Equal("The 'ExtLayoutCols' table is missing columns (Fecha, rfc), please verify the columns of the table.",
                     Assert.Throws(Of Exception)(Function() oBal.CheckColumns("ExtLayoutCols", Campos("UUID=FolioFiscal", "feccom=Fecha", "rfc=rfc"))).Message)
        ' An empty field list is rejected with this message.
        Assert.Equal("No fields to query, they have not been specified.", Assert.Throws(Of Exception)(Function() oBal.GetComprobantes("ExtLayoutCols", Campos(), "")).Message)
    End Sub

    ' The outside table's import status by the layout's UUID and status columns, and its first CFDI date.
    <Fact>
    Public Sub UpdateExternalImportationStatus_ByTheLayoutsUuidAndStatus_GetCfdFirstDate()
        ' The first row has no date, so only the dates of B and C can count.
        oDb.Execute("CREATE TABLE ExtStatus (FolioFiscal NVARCHAR(60) NULL, serie NVARCHAR(10) NULL, folio NVARCHAR(10) NULL, Estado NVARCHAR(10) NULL, feccom DATETIME NULL)")
        oDb.Execute("INSERT INTO ExtStatus VALUES ('UUID-A', 'A', '1', NULL, NULL); INSERT INTO ExtStatus VALUES ('UUID-B', 'B', '2', NULL, '2021-01-05'); INSERT INTO ExtStatus VALUES ('UUID-C', 'C', '3', NULL, '2021-03-01')")
        Dim oBal As New CLS_InterfazSql_BAL
        ' The earliest date, 5 January 2021, comes back; the row with a NULL date does not count.
        Assert.Equal(New Date(2021, 1, 5), oBal.GetCfdFirstDate("ExtStatus", "feccom"))
        ' The layout's UUID and status bindings point the update at FolioFiscal and Estado, so
        ' "OK" is set on the UUID-B row only.
        Assert.Equal(1, oBal.UpdateExternalImportationStatus("ExtStatus", Campos("UUID=FolioFiscal", "serie=serie", "folio=folio", "status=Estado"), "UUID-B", "OK"))
        ' Only the row whose Estado was set is removed.
        Assert.Equal(1, oBal.DeleteProcessed("ExtStatus", "Estado"))
        oDb.Execute("DELETE FROM ExtStatus")
        ' On an empty table the first date is Date.MinValue.
        Assert.Equal(Date.MinValue, oBal.GetCfdFirstDate("ExtStatus", "feccom"))
    End Sub
End Class
