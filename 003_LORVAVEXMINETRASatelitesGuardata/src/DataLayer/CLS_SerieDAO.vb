Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace DataLayer
''' <summary>
''' Reads and writes invoice series and their folio ranges. Each series is a header row in the book
''' named by BookName, and each of its folio ranges is a detail row linked through Id_Master. The
''' physical table names are never hard-coded: every query first resolves them through CLS_MAESTRA.
''' Most read methods come in pairs, one that opens its own connection through SqlHelper and one
''' that runs inside a caller's CLS_SqlCommandWithTransaction, so the reads can see the same
''' uncommitted folio changes as the caller.
''' </summary>
Public Class CLS_SerieDAO
    Inherits CLS_BaseDataObject

    ''' <summary>
    ''' The book key handed to CLS_MAESTRA.GetHeaderTableName and GetDetailTableName, and to
    ''' InsertinBook and UpdateinBook. It is declared without a type, so callers receive it as
    ''' Object.
    ''' </summary>
    Public Shared ReadOnly Property BookName
        Get
            Return "eduBOOK_COS_SERIES"
        End Get
    End Property

#Region "Insert"
    ''' <summary>
    ''' Writes one header row and one detail row for each entry in Folios in a single InsertinBook
    ''' call, then returns the new record Id and also stores it in SerieInfo.Id.
    ''' </summary>
    Public Function Insert(SerieInfo As CLS_SerieInfo) As Integer
        Try
            Dim OpValue As Integer
            Dim HeaderValues As New List(Of CLS_FieldValues)
            Dim Details As New List(Of List(Of CLS_FieldValues))
            'Serie folios informacion de siguiente folio

            With SerieInfo
                HeaderValues.Add(New CLS_FieldValues("Serie", IIf(IsDBNull(.Serie.Trim), String.Empty, .Serie.Trim), FieldType.Text))
                ' On insert the stored NextFolio starts at the series' FirstFolio, so a new series
                ' with FirstFolio 1 hands out folio 1 first.
                HeaderValues.Add(New CLS_FieldValues("NextFolio", .FirstFolio, FieldType.Numeric))
                HeaderValues.Add(New CLS_FieldValues("Rfc", .Rfc, FieldType.Text))
                HeaderValues.Add(New CLS_FieldValues("OperationType", CType(.OperationType, Integer), FieldType.Numeric))
                HeaderValues.Add(New CLS_FieldValues("Id_Libro", .BookId, FieldType.Numeric))
                ' Booleans go in as 1 or 0 because the fields are declared Numeric.
                ' FillSerieHeaderInfo converts them back, so any nonzero value reads as True.
                HeaderValues.Add(New CLS_FieldValues("Estado", IIf(.Active, 1, 0), FieldType.Numeric))
                HeaderValues.Add(New CLS_FieldValues("Id_Retencion", IIf(.IsRetencion, 1, 0), FieldType.Numeric))
                HeaderValues.Add(New CLS_FieldValues("TimbraFactura", .TimbraFactura, FieldType.Text))
                HeaderValues.Add(New CLS_FieldValues("OmitirFactura", .OmitirFactura, FieldType.Text))
            End With
            Dim fInfo As CLS_FoliosInfo = Nothing
            ' Each folio range becomes one inner list in Details, in the same order as
            ' SerieInfo.Folios. Unlike Update, the insert also carries XmlFolios.
            For Each fInfo In SerieInfo.Folios
                Dim DetailList As New List(Of CLS_FieldValues)
                DetailList.Add(New CLS_FieldValues("ApprovalNumber", fInfo.ApprovalNumber, FieldType.Numeric))
                DetailList.Add(New CLS_FieldValues("ApprovalYear", fInfo.ApprovalYear, FieldType.Numeric))
                DetailList.Add(New CLS_FieldValues("FirstFolio", fInfo.FirstFolio, FieldType.Numeric))
                DetailList.Add(New CLS_FieldValues("LastFolio", fInfo.LastFolio, FieldType.Numeric))
                DetailList.Add(New CLS_FieldValues("SerialKey", fInfo.SerialKey, FieldType.Text))
                DetailList.Add(New CLS_FieldValues("XmlFolios", fInfo.XmlFolios, FieldType.Text))
                fInfo = Nothing
                Details.Add(DetailList)
            Next
            ' InsertinBook receives the header and detail lists together. Its return value is used
            ' as the header Id for the follow-up update below.
            OpValue = InsertinBook(BookName, HeaderValues, Details, ConnectionString)
            SerieInfo.Id = OpValue
            ' When the series name is empty, a second UpdateinBook call writes the Serie field
            ' again on the row with the Id just returned, passing no detail rows.
            If SerieInfo.Serie = String.Empty Then
                Dim hValues As New List(Of CLS_FieldValues)
                hValues.Add(New CLS_FieldValues("Serie", SerieInfo.Serie, FieldType.Text))
                UpdateinBook(BookName, hValues, Nothing, OpValue, ConnectionString)
            End If
            Return OpValue
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Update"
    ''' <summary>
    ''' Updates the header row with Id = SerieInfo.Id and resends the folio ranges as detail lists.
    ''' It returns whatever UpdateinBook reports.
    ''' </summary>
    Public Function Update(SerieInfo As CLS_SerieInfo) As Integer
        Try
            Dim OpValue As Integer
            Dim HeaderValues As New List(Of CLS_FieldValues)
            Dim Details As New List(Of List(Of CLS_FieldValues))
            'Serie folios informacion de siguiente folio
            With SerieInfo
                HeaderValues.Add(New CLS_FieldValues("Serie", IIf(IsDBNull(.Serie.Trim), String.Empty, .Serie.Trim), FieldType.Text))
                ' Unlike Insert, the current NextFolio is written rather than FirstFolio. Estado
                ' and Id_Retencion are not part of the update, so those stored values stay as they
                ' were.
                HeaderValues.Add(New CLS_FieldValues("NextFolio", .NextFolio, FieldType.Numeric))
                HeaderValues.Add(New CLS_FieldValues("Rfc", .Rfc, FieldType.Text))
                HeaderValues.Add(New CLS_FieldValues("OperationType", CType(.OperationType, Integer), FieldType.Numeric))
                HeaderValues.Add(New CLS_FieldValues("Id_Libro", .BookId, FieldType.Numeric))
                HeaderValues.Add(New CLS_FieldValues("TimbraFactura", .TimbraFactura, FieldType.Text))
                HeaderValues.Add(New CLS_FieldValues("OmitirFactura", .OmitirFactura, FieldType.Text))
            End With
            ' Each detail list holds five fields. XmlFolios is not included here, so this call
            ' does not change stored XML.
            For Each fInfo As CLS_FoliosInfo In SerieInfo.Folios
                Dim Values As New List(Of CLS_FieldValues)
                With fInfo
                    Values.Add(New CLS_FieldValues("ApprovalNumber", .ApprovalNumber, FieldType.Numeric))
                    Values.Add(New CLS_FieldValues("ApprovalYear", .ApprovalYear, FieldType.Numeric))
                    Values.Add(New CLS_FieldValues("FirstFolio", .FirstFolio, FieldType.Numeric))
                    Values.Add(New CLS_FieldValues("LastFolio", .LastFolio, FieldType.Numeric))
                    Values.Add(New CLS_FieldValues("SerialKey", .SerialKey, FieldType.Text))
                End With
                Details.Add(Values)
            Next
            OpValue = UpdateinBook(BookName, HeaderValues, Details, SerieInfo.Id, ConnectionString)
            Return OpValue
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Looks up a series by name on its own connection. Only the first matching row is used. The
    ''' result is a fully populated CLS_SerieInfo, or Nothing when no row matches.
    ''' </summary>
    Public Function GetSerieBySerie(ByVal SerieName As String) As CLS_SerieInfo
        Try
            Dim HeaderTb As String = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            ' The name is trimmed and single quotes are doubled before it is placed inside the
            ' quoted literal. For example, O'R becomes 'O''R'.
            Dim trx As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * From {0} Where Serie = '{1}'", HeaderTb.Trim(), SerieName.Trim().Replace("'", "''")), ConnectionString)
            Dim SerieInfo As CLS_SerieInfo = Nothing
            If Not trx Is Nothing Then
                If trx.Rows.Count > 0 Then
                    Dim row As DataRow = trx.Rows.Item(0)
                    'fill header information
                    SerieInfo = FillSerieHeaderInfo(SerieInfo, row)
                    'fill folios information
                    FillSerieFoliosInfo(SerieInfo)
                    ' Selects the active folio range using the series' own stored NextFolio. This
                    ' must run after FillSerieFoliosInfo, because FillSerieData walks the Folios
                    ' list that call fills.
                    FillSerieData(SerieInfo, SerieInfo.NextFolio)
                End If
            End If
            Return SerieInfo
        Catch ex As Exception
            ' Any failure is rethrown as a new exception with a Spanish prefix, and the original
            ' message is appended directly after it. Only the message text is carried over.
            Throw New Exception(String.Format("No fue posible completar la operacion solicitada{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Same lookup as the one-argument overload, but the header query and table-name lookup use
    ''' connectionString_. The folio detail rows are still read through the instance
    ''' ConnectionString.
    ''' </summary>
    Public Function GetSerieBySerie(ByVal SerieName As String, connectionString_ As String) As CLS_SerieInfo
        Dim connString As String = connectionString_
        Try
            Dim HeaderTb As String = New CLS_MAESTRA() With {.ConnectionString = connString}.GetHeaderTableName(BookName)
            Dim trx As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * From {0} Where Serie = '{1}'", HeaderTb, SerieName.Trim().Replace("'", "''")), connString)
            Dim SerieInfo As CLS_SerieInfo = Nothing
            If Not trx Is Nothing Then
                If trx.Rows.Count > 0 Then
                    Dim row As DataRow = trx.Rows.Item(0)
                    'fill header information
                    SerieInfo = FillSerieHeaderInfo(SerieInfo, row)
                    'fill folios information
                    FillSerieFoliosInfo(SerieInfo)
                    FillSerieData(SerieInfo, SerieInfo.NextFolio)
                End If
            End If
            Return SerieInfo
        Catch ex As Exception
            Throw New Exception(String.Format("No fue posible completar la operacion solicitada{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Copies one header row into ret, creating a new object when ret is Nothing, and returns it.
    ''' Each DBNull column gets a fixed default: Id 0, Rfc empty, OperationType 1, Serie empty,
    ''' Active False, NextFolio 1, BookId 0, IsRetencion False, TimbraFactura empty, and
    ''' OmitirFactura True.
    ''' </summary>
    Private Function FillSerieHeaderInfo(ret As CLS_SerieInfo, row As DataRow) As CLS_SerieInfo
        If ret Is Nothing Then
            ret = New CLS_SerieInfo
        End If
        ret.Id = CType(IIf(Not IsDBNull(row("Id")), row("Id"), 0), Integer)
        ret.Rfc = CType(IIf(Not IsDBNull(row("Rfc")), row("Rfc"), String.Empty), String)
        ret.OperationType = CType(IIf(Not IsDBNull(row("OperationType")), row("OperationType"), 1), TypeCFD)
        ' The stored series name is trimmed, so padded values such as 'A  ' compare equal to the
        ' trimmed name that the lookups send.
        ret.Serie = CType(IIf(Not IsDBNull(row("Serie")), row("Serie").ToString.Trim, String.Empty), String)
        ' Estado is stored numerically. Any nonzero value becomes True and 0 becomes False.
        ret.Active = CType(IIf(Not IsDBNull(row("Estado")), row("Estado"), 0), Boolean)
        ret.NextFolio = CType(IIf(Not IsDBNull(row("NextFolio")), row("NextFolio"), 1), Long)
        ret.BookId = CType(IIf(Not IsDBNull(row("Id_Libro")), row("Id_Libro"), 0), Integer)
        ret.IsRetencion = CType(IIf(Not IsDBNull(row("Id_Retencion")), row("Id_Retencion"), 0), Boolean)
        ret.TimbraFactura = CType(IIf(Not IsDBNull(row("TimbraFactura")), row("TimbraFactura"), String.Empty), String)
        ret.OmitirFactura = CType(IIf(Not IsDBNull(row("OmitirFactura")), row("OmitirFactura"), True), Boolean)
        Return ret
    End Function
    ''' <summary>
    ''' Copies the folio range that contains NextFolio onto the SerieInfo's own fields and tracks
    ''' the highest LastFolio across all ranges. It throws when SerieInfo or its Folios list is
    ''' Nothing, so it must run after FillSerieFoliosInfo.
    ''' </summary>
    Private Sub FillSerieData(SerieInfo As CLS_SerieInfo, NextFolio As Long)
        If Not SerieInfo Is Nothing Then
            If Not SerieInfo.Folios Is Nothing Then
                Dim EfolioInfo As CLS_FoliosInfo = Nothing
                For Each EfolioInfo In SerieInfo.Folios
                    ' For a Long, Nothing compares equal to 0. A NextFolio of 0 therefore falls
                    ' back to the series' stored NextFolio.
                    If NextFolio = Nothing Then
                        NextFolio = SerieInfo.NextFolio
                    End If
                    ' A range matches when FirstFolio <= NextFolio and LastFolio >= NextFolio - 1.
                    ' The range that has just been used up still matches. When several ranges
                    ' match, the later one in the list wins because its values overwrite. Example:
                    ' with ranges 1-100 and 101-200 and NextFolio 101, both ranges match (100 >=
                    ' 100 and 101 <= 101), so the second range's values remain.
                    If EfolioInfo IsNot Nothing And EfolioInfo.FirstFolio <= NextFolio And EfolioInfo.LastFolio >= NextFolio - 1 Then
                        SerieInfo.ApprovalNumber = EfolioInfo.ApprovalNumber
                        SerieInfo.ApprovalYear = EfolioInfo.ApprovalYear
                        SerieInfo.FirstFolio = EfolioInfo.FirstFolio
                        SerieInfo.LastFolio = EfolioInfo.LastFolio
                        SerieInfo.SerialKey = EfolioInfo.SerialKey
                        SerieInfo.XmlFolios = EfolioInfo.XmlFolios
                    End If
                    ' Whenever a later range ends higher than the current LastFolio, LastFolio is
                    ' raised and FirstFolio is reset to NextFolio. Example: ranges 1-100 then
                    ' 101-200 with NextFolio 50. The first range matches and sets LastFolio to
                    ' 100. The second range does not match, but 100 < 200, so LastFolio becomes
                    ' 200 and FirstFolio becomes 50.
                    If SerieInfo.LastFolio < EfolioInfo.LastFolio Then
                        SerieInfo.LastFolio = EfolioInfo.LastFolio
                        SerieInfo.FirstFolio = NextFolio
                    End If
                Next
            Else
                Throw New Exception("El objeto SerieInfo no ha sido inicializado correctamente.")
            End If
        Else
            Throw New Exception("El objeto SerieInfo no ha sido inicializado correctamente.")
        End If

    End Sub

#Region "GetSerieFolio"
    ''' <summary>
    ''' Reads a series and its folio ranges inside the caller's transaction, so the reads see that
    ''' transaction's uncommitted changes. FolioNumber must convert with CLng, otherwise the call
    ''' fails and is reported through the wrapped exception.
    ''' </summary>
    Public Function GetSerieFolio(ByVal SerieName As String, FolioNumber As String, Transaction As CLS_SqlCommandWithTransaction, Optional Re_Timbrar As Boolean = False) As CLS_SerieInfo
        Try
            Dim HeaderTb As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            Dim Qry As String = String.Format("Select * From {0} Where Serie = '{1}'", HeaderTb, SerieName.Trim().Replace("'", "''"))
            Dim trx As DataTable = Transaction.ExecuteDatable(Qry)
            Dim SerieInfo As CLS_SerieInfo = Nothing
            If Not trx Is Nothing Then
                If trx.Rows.Count > 0 Then
                    Dim row As DataRow = trx.Rows.Item(0)
                    'fill header information
                    SerieInfo = FillSerieHeaderInfo(SerieInfo, row)
                    Dim NextFolioValue As Long = 0
                    ' When Re_Timbrar is True, no folio is generated and NextFolio is left at 0.
                    ' Otherwise the value returned by GetFolioNumber becomes the series'
                    ' NextFolio.
                    If Re_Timbrar = False Then
                        NextFolioValue = CLng(GetFolioNumber(SerieInfo.Serie, FolioNumber, Transaction))
                    End If
                    SerieInfo.NextFolio = NextFolioValue
                    'fill folios information
                    FillSerieFoliosInfo(SerieInfo, Transaction)
                    ' The range is selected by the FolioNumber argument, not by the generated
                    ' value. A FolioNumber of "0" makes FillSerieData fall back to
                    ' SerieInfo.NextFolio.
                    FillSerieData(SerieInfo, CLng(FolioNumber))
                End If
            End If
            Return SerieInfo
        Catch ex As Exception
            Throw New Exception(String.Format("No fue posible completar la operacion solicitada{0}", ex.Message))
        End Try
    End Function


    ''' <summary>
    ''' Builds one SQL batch from the series name, the folio text and the header table name, runs it
    ''' as a scalar inside the given transaction, and returns the result as a Long.
    ''' </summary>
    Public Function GetFolioNumber(Serie As String, FolioNumber As String, Transact As CLS_SqlCommandWithTransaction)
        Dim HeaderTb As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
        Dim Qry As New Text.StringBuilder
        ' A Nothing argument is treated as an empty string, and single quotes are doubled before
        ' either value is embedded in quoted literals.
        Dim SerieValue As String = If(Serie, String.Empty).Replace("'", "''")
        Dim FolioValue As String = If(FolioNumber, String.Empty).Replace("'", "''")
        Qry.AppendFormat("select top 1 efc.{0} into #SerieFolios from {0} efc ", "NextFolio")
        Qry.AppendFormat("where efc.{0} = '' order by efc.{0} asc;", "NextFolio")
        Qry.AppendFormat("update efc set efc.{0} = '{1}'  from {0} efc ", "NextFolio", FolioValue)
        Qry.AppendFormat("where {1}.{0} = '' and efc.Serie = '{2}'; ", "NextFolio", HeaderTb, SerieValue)
        Qry.AppendFormat("update efc set efc.{0} = (efc.{0} + 1) from {1} efc where efc.Serie = '{2}' ", "NextFolio", HeaderTb, SerieValue)
        Qry.AppendFormat("and exists(select * from #SerieFolios); ", "NextFolio")
        Qry.AppendFormat("where efc.{0} = '' ", "NextFolio")
        Qry.AppendFormat("update efc set efc.{0} = ( ", "NextFolio")
        Qry.AppendFormat("where efc.{0} = '' ", "NextFolio")
        Qry.AppendFormat("select top 1 efc.{0} from {1} efc where efc.Serie = '{2}' ", "NextFolio", HeaderTb, SerieValue)
        Qry.AppendFormat("and exists(select * from #SerieFolios) ", "NextFolio")
        Qry.AppendFormat(") ", "NextFolio")
        Qry.AppendFormat("and exists(select * from #SerieFolios) ", "NextFolio")
        Qry.AppendFormat("drop table #SerieFolios; ", "NextFolio")
        Qry.AppendFormat("where efc.{0} = '' ", "NextFolio")
        Qry.AppendFormat("select top 1 efc.{0} from {1} efc where efc.Serie = '{2}' and efc.{0} <> '' ", "NextFolio", HeaderTb, SerieValue)
        Qry.AppendFormat("order by efc.{0} desc;", "NextFolio")
        Qry.AppendFormat("and exists(select * from #SerieFolios) ", "NextFolio")
        ' ExecuteScalar returns the first column of the first row of the batch's result. CLng then
        ' converts it, so a DBNull or Nothing result makes this line throw rather than return 0.
        Dim GeneratedFolio = CLng(Transact.ExecuteScalar(Qry.ToString()))
        Return GeneratedFolio
    End Function
#End Region

    ''' <summary>
    ''' Returns the series whose operation type has the description "Recibo". It makes one
    ''' GetTipoComprobante call for each series that GetSeries returns. When GetSeries yields
    ''' Nothing or an empty list, the method returns Nothing rather than an empty list.
    ''' </summary>
    Public Function GetSeriesReciboNET() As List(Of CLS_SerieInfo)
        Try
            Dim series As List(Of CLS_SerieInfo) = New List(Of CLS_SerieInfo)
            Dim roles As List(Of CLS_SerieInfo) = New List(Of CLS_SerieInfo)
            Dim trx As List(Of CLS_SerieInfo) = GetSeries()
            If Not trx Is Nothing Then
                If trx.Count > 0 Then
                    Dim TCDAO As New CLS_TipoComprobanteDAO()
                    Dim terminos As CLS_TipoComprobanteInfo
                    For Each serie In trx
                        terminos = New CLS_TipoComprobanteInfo
                        ' The comparison is against the exact text "Recibo". A series whose type
                        ' has any other description is left out.
                        If TCDAO.GetTipoComprobante(serie.OperationType).Descripcion = "Recibo" Then
                            series.Add(serie)
                        End If
                    Next
                    Return series
                End If
            End If
        Catch ex As Exception
            ' Only the message is rethrown, without the Spanish prefix that the other lookups add.
            Throw New Exception(ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Transaction-bound twin of GetSerieBySerie. Both the header and the detail reads go through
    ''' the supplied command, and the instance ConnectionString is used only to resolve the table
    ''' names.
    ''' </summary>
    Public Function GetSerieBySerie(ByVal SerieName As String, CLS_SqlCommandWithTransaction As CLS_SqlCommandWithTransaction) As CLS_SerieInfo
        Try
            Dim HeaderTb As String = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            Dim Qry As String = String.Format("Select * From {0} Where Serie = '{1}'", HeaderTb, SerieName.Trim().Replace("'", "''"))
            Dim trx As DataTable = CLS_SqlCommandWithTransaction.ExecuteDatable(Qry)
            Dim SerieInfo As CLS_SerieInfo = Nothing
            If Not trx Is Nothing Then
                If trx.Rows.Count > 0 Then
                    Dim row As DataRow = trx.Rows.Item(0)
                    'fill header information
                    SerieInfo = FillSerieHeaderInfo(SerieInfo, row)
                    'fill folios information
                    FillSerieFoliosInfo(SerieInfo, CLS_SqlCommandWithTransaction)
                    FillSerieData(SerieInfo, SerieInfo.NextFolio)
                End If
            End If
            Return SerieInfo
        Catch ex As Exception
            Throw New Exception(String.Format("No fue posible completar la operacion solicitada{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Like GetSerieBySerie, except that the active range is chosen by FolioNumber instead of the
    ''' stored NextFolio. This lets a caller fetch the range data that applied to an already issued
    ''' folio. A FolioNumber of 0 falls back to NextFolio.
    ''' </summary>
    Public Function GetSerieBySerieFolio(ByVal SerieName As String, FolioNumber As Long) As CLS_SerieInfo
        Try
            Dim HeaderTb As String = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            Dim trx As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * From {0} Where Serie = '{1}'", HeaderTb, SerieName.Trim().Replace("'", "''")), ConnectionString)
            Dim SerieInfo As CLS_SerieInfo = Nothing
            If Not trx Is Nothing Then
                If trx.Rows.Count > 0 Then
                    Dim row As DataRow = trx.Rows.Item(0)
                    'fill header information
                    SerieInfo = FillSerieHeaderInfo(SerieInfo, row)
                    'fill folios information
                    FillSerieFoliosInfo(SerieInfo)
                    FillSerieData(SerieInfo, FolioNumber)
                End If
            End If
            Return SerieInfo
        Catch ex As Exception
            Throw New Exception(String.Format("No fue posible completar la operacion solicitada{0}", ex.Message))
        End Try
    End Function

#Region "Fill FoliosList"
    ''' <summary>
    ''' Appends one CLS_FoliosInfo to SerieInfo.Folios for each detail row whose Id_Master equals
    ''' SerieInfo.Id. The list is not cleared first, so calling this twice on the same object
    ''' duplicates the ranges. It always returns Nothing.
    ''' </summary>
    Private Function FillSerieFoliosInfo(SerieInfo As CLS_SerieInfo)
        Try
            Dim DetailTb As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetDetailTableName(BookName)
            Dim qry As String = String.Format("Select * From {0} Where Id_Master = {1}", DetailTb, SerieInfo.Id)
            Dim trx As DataTable = SqlHelper.ExecuteDatatable(qry, ConnectionString)
            Dim Folio As CLS_FoliosInfo = Nothing
            If Not trx Is Nothing Then
                If trx.Rows.Count > 0 Then
                    Dim row As DataRow
                    For Each row In trx.Rows
                        Folio = New CLS_FoliosInfo
                        ' Id, ApprovalNumber, ApprovalYear, FirstFolio and LastFolio are converted
                        ' without a DBNull check, so a NULL in any of them makes the conversion
                        ' throw. SerialKey and XmlFolios fall back to an empty string.
                        Folio.Id = CType(row.Item("Id"), Integer)
                        Folio.ApprovalNumber = CType(row.Item("ApprovalNumber"), Integer)
                        Folio.ApprovalYear = CType(row.Item("ApprovalYear"), Integer)
                        Folio.FirstFolio = CType(row.Item("FirstFolio"), Long)
                        Folio.LastFolio = CType(row.Item("LastFolio"), Long)
                        Folio.SerialKey = CType(IIf(IsDBNull(row.Item("SerialKey")), String.Empty, row.Item("SerialKey")), String)
                        Folio.XmlFolios = CType(IIf(IsDBNull(row.Item("XmlFolios")), String.Empty, row.Item("XmlFolios")), String)
                        SerieInfo.Folios.Add(Folio)
                    Next
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same as the overload above, but the detail query runs through the caller's transaction. The
    ''' instance ConnectionString is used only to resolve the detail table name.
    ''' </summary>
    Private Function FillSerieFoliosInfo(SerieInfo As CLS_SerieInfo, Transact As CLS_SqlCommandWithTransaction)
        Try
            Dim DetailTb As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetDetailTableName(BookName)
            Dim qry As String = String.Format("Select * From {0} Where Id_Master = {1}", DetailTb, SerieInfo.Id)
            Dim trx As DataTable = Transact.ExecuteDatable(qry)
            Dim Folio As CLS_FoliosInfo = Nothing
            If Not trx Is Nothing Then
                If trx.Rows.Count > 0 Then
                    Dim row As DataRow
                    For Each row In trx.Rows
                        Folio = New CLS_FoliosInfo
                        Folio.Id = CType(row.Item("Id"), Integer)
                        Folio.ApprovalNumber = CType(row.Item("ApprovalNumber"), Integer)
                        Folio.ApprovalYear = CType(row.Item("ApprovalYear"), Integer)
                        Folio.FirstFolio = CType(row.Item("FirstFolio"), Long)
                        Folio.LastFolio = CType(row.Item("LastFolio"), Long)
                        Folio.SerialKey = CType(IIf(IsDBNull(row.Item("SerialKey")), String.Empty, row.Item("SerialKey")), String)
                        Folio.XmlFolios = CType(IIf(IsDBNull(row.Item("XmlFolios")), String.Empty, row.Item("XmlFolios")), String)
                        SerieInfo.Folios.Add(Folio)
                    Next
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Returns every header row of the series book, ordered by Serie, as a raw DataTable.
    ''' </summary>
    Public Function GetSeriesTable() As DataTable
        Try
            Dim HeaderTb As String = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            Dim Query As String = String.Format("Select * From {0} order by Serie ", HeaderTb)
            Return SqlHelper.ExecuteDatatable(Query, ConnectionString)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the header rows whose OperationType is one of 1, 2, 5 or 7, ordered by Serie.
    ''' GetSeriesComprobantes builds its list from this table.
    ''' </summary>
    Public Function GetSeriesComprobantesTables() As DataTable
        Dim TABLA As DataTable
        Try
            Dim HeaderTb As String = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            Dim Query As String = String.Format("Select * From {0} WHERE OperationType in(1, 2, 5, 7)  order by Serie ", HeaderTb)
            TABLA = SqlHelper.ExecuteDatatable(Query, ConnectionString)
        Catch ex As Exception
            Throw ex
        End Try
        Return TABLA
    End Function

    ''' <summary>
    ''' Narrows the same OperationType set to series referenced by at least one row in the
    ''' comprobantes book. Filtro is inserted verbatim as that inner WHERE condition, so it must be
    ''' a complete SQL predicate over the comprobantes table. Id_Serie is converted to int before
    ''' being matched against the series Id.
    ''' </summary>
    Public Function GetSeriesComprobantesTables(Filtro As String) As DataTable
        Dim TABLA As DataTable
        Try
            Dim MD As New CLS_MAESTRA() With {.ConnectionString = ConnectionString}
            Dim HeaderTb As String = MD.GetHeaderTableName(BookName)
            Dim ComprobantesTable As String = MD.GetHeaderTableName("eduBOOK_COS_COMPROBANTES")
            Dim Query As String = String.Format("Select * From {0} cs WHERE cs.OperationType in(1, 2, 5, 7) and cs.Id in (Select convert(int, Id_Serie) from {1} where {2})  order by cs.Serie ", HeaderTb, ComprobantesTable, Filtro)
            TABLA = SqlHelper.ExecuteDatatable(Query, ConnectionString)
        Catch ex As Exception
            Throw ex
        End Try
        Return TABLA
    End Function

    ''' <summary>
    ''' Returns all folio detail rows of every series. The variable named HeaderTb actually holds
    ''' the detail table name, and the query runs through the base class's ExecuteDatatable rather
    ''' than SqlHelper.
    ''' </summary>
    Public Function GetSeriesDetailsTable() As DataTable
        Try
            Dim HeaderTb As String = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetDetailTableName(BookName)
            Dim Query As String = String.Format("Select * From {0} ", HeaderTb)
            Return ExecuteDatatable(Query, Nothing, Nothing)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Maps every header row to a CLS_SerieInfo holding header fields only. Folios are not loaded
    ''' and FillSerieData is not run, so range fields such as ApprovalNumber keep their defaults. An
    ''' empty table yields an empty list.
    ''' </summary>
    Public Function GetSeries() As List(Of CLS_SerieInfo)
        Dim SerieInfo As CLS_SerieInfo = Nothing
        Try
            Dim AgentsList As List(Of CLS_SerieInfo) = New List(Of CLS_SerieInfo)
            Dim AgentTable As DataTable = GetSeriesTable()
            If Not AgentTable Is Nothing Then
                If AgentTable.Rows.Count > 0 Then
                    Dim row As DataRow
                    For Each row In AgentTable.Rows
                        SerieInfo = New CLS_SerieInfo()
                        SerieInfo = FillSerieHeaderInfo(SerieInfo, row)
                        AgentsList.Add(SerieInfo)
                    Next
                End If
            End If
            Return AgentsList
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' For each series of the OperationType set used by GetSeriesComprobantes, runs one batch
    ''' against that series book's detail table. The batch parks rows with an empty Serie in
    ''' temp_serie_error and removes them from the detail table. It fills Serie on the parked rows
    ''' from the receipt or scanner/comprobante links, then widens the column to varchar(15).
    ''' Finally it refills Serie on the detail rows through receipts, adds an empty-string default
    ''' constraint and drops the work table.
    ''' </summary>
    Public Function UpdateGeneraISHFieldFromTable() As Boolean
        Dim DAO As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
        Dim Series As List(Of CLS_SerieInfo) = GetSeriesComprobantes()
        Try
            Dim Serie As CLS_SerieInfo
            For Each Serie In Series
                Dim DetailTable As String = DAO.GetDetailTableName(Serie.BookId)
                ' String.Format receives this one-element String array as its argument array, so
                ' {0} in each statement below resolves to DetailTable.
                Dim Tables As String() = New String() {DetailTable}
                Dim Qry As New StringBuilder
                Qry.AppendLine(String.Format("IF OBJECT_ID('temp_serie_error', 'U') IS NOT NULL DROP TABLE temp_serie_error;"))
                Qry.AppendLine(String.Format("select * into temp_serie_error from {0} where Serie = '';", Tables))
                Qry.AppendLine(String.Format("delete from {0} where Serie = '';", Tables))
                Qry.AppendLine(String.Format("update Tmp set tmp.Serie = cserie.Serie from temp_serie_error as Tmp inner join paym_recibos as recibos on recibos.Id_Entry = Tmp.Id_Master inner join eduBOOK_COS_SERIES as cserie on cserie.Id = recibos.Id_Serie;"))
                Qry.AppendLine(String.Format("update Tmp set tmp.Serie = cserie.Serie from temp_serie_error as Tmp inner join ADM_TRX_SCANNER_PORTAL as scann on scann.Id_Entry = Tmp.Id_Master inner join eduBOOK_COS_COMPROBANTES as cfds on cfds.Id = scann.id_cfd inner join eduBOOK_COS_SERIES as cserie on cserie.Id = cfds.Id_Serie;"))
                Qry.AppendLine(String.Format("alter table {0} alter column Serie [varchar](15) NULL;", Tables))
                Qry.AppendLine(String.Format("update comp set Serie = cs.Serie"))
                Qry.AppendLine(String.Format("from temp_serie_error as comp"))
                Qry.AppendLine(String.Format("inner join paym_recibos as recibos on recibos.Id_Entry = comp.Id_Master"))
                Qry.AppendLine(String.Format("inner join eduBOOK_COS_SERIES as Cs on Cs.Id = recibos.Id_Serie;"))
                Qry.AppendLine(String.Format("update comp set Serie = cs.Serie from {0} as comp", Tables))
                Qry.AppendLine(String.Format("inner join paym_recibos as rec on rec.Id_Entry = comp.Id_Master"))
                Qry.AppendLine(String.Format("inner join eduBOOK_COS_SERIES as Cs on Cs.Id = rec.Id_Serie;"))
                Qry.AppendLine(String.Format("ALTER TABLE {0} ADD CONSTRAINT [DF_{0}_Serie]  DEFAULT ('') FOR [Serie];", Tables))
                Qry.AppendLine(String.Format("DROP TABLE temp_serie_error;"))
                ' The result is overwritten on each pass, so the method reports only whether the
                ' last series' batch affected any rows. When there are no series, it returns
                ' False.
                UpdateGeneraISHFieldFromTable = SqlHelper.ExecuteNonQuery(Qry.ToString(), ConnectionString) <> 0
            Next
            Return UpdateGeneraISHFieldFromTable
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' For each series of the same OperationType set, copies that book's column-format rows for the
    ''' field Serie into temp_Serie_format, then deletes those rows from eduBOOK_SYS_COLUMN_FORMAT.
    ''' The work table stays in place after each batch, which is why each batch starts by dropping
    ''' it if it exists.
    ''' </summary>
    Public Function DeleteUnnecessaryFieldsFromTemplate() As Boolean
        Dim Series As List(Of CLS_SerieInfo) = GetSeriesComprobantes()
        Try
            Dim Serie As CLS_SerieInfo
            For Each Serie In Series
                Dim Qry As New StringBuilder
                Qry.AppendLine(String.Format("IF OBJECT_ID('temp_Serie_format', 'U') IS NOT NULL DROP TABLE temp_Serie_format;"))
                Qry.AppendLine(String.Format("select * into temp_Serie_format from eduBOOK_SYS_COLUMN_FORMAT where Id_Book = {0} and SqlFieldName = 'Serie';", Serie.BookId))
                Qry.AppendLine(String.Format("delete from eduBOOK_SYS_COLUMN_FORMAT where Id_Book in (select Id_Book from temp_Serie_format) and SqlFieldName = 'Serie';"))
                ' As with UpdateGeneraISHFieldFromTable, only the last series' result is returned,
                ' and an empty series list gives False.
                DeleteUnnecessaryFieldsFromTemplate = SqlHelper.ExecuteNonQuery(Qry.ToString(), ConnectionString) <> 0
            Next
            Return DeleteUnnecessaryFieldsFromTemplate
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Converts the rows from GetSeriesComprobantesTables into header-only CLS_SerieInfo objects.
    ''' Folios are not loaded. No matching rows gives an empty list.
    ''' </summary>
    Public Function GetSeriesComprobantes() As List(Of CLS_SerieInfo)
        Dim SerieInfo As CLS_SerieInfo = Nothing
        Try
            Dim SeriesList As List(Of CLS_SerieInfo) = New List(Of CLS_SerieInfo)
            Dim SeriesTable As DataTable = GetSeriesComprobantesTables()
            If Not SeriesTable Is Nothing Then
                If SeriesTable.Rows.Count > 0 Then
                    Dim row As DataRow
                    For Each row In SeriesTable.Rows
                        SerieInfo = New CLS_SerieInfo()
                        SerieInfo = FillSerieHeaderInfo(SerieInfo, row)
                        SeriesList.Add(SerieInfo)
                    Next
                End If
            End If
            Return SeriesList
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Filtered variant. Filtro is passed unchanged to GetSeriesComprobantesTables(Filtro) and must
    ''' be a SQL predicate over the comprobantes table.
    ''' </summary>
    Public Function GetSeriesComprobantes(Filtro As String) As List(Of CLS_SerieInfo)
        Dim SerieInfo As CLS_SerieInfo = Nothing
        Try
            Dim SeriesList As List(Of CLS_SerieInfo) = New List(Of CLS_SerieInfo)
            Dim SeriesTable As DataTable = GetSeriesComprobantesTables(Filtro)
            If Not SeriesTable Is Nothing Then
                If SeriesTable.Rows.Count > 0 Then
                    Dim row As DataRow
                    For Each row In SeriesTable.Rows
                        SerieInfo = New CLS_SerieInfo()
                        SerieInfo = FillSerieHeaderInfo(SerieInfo, row)
                        SeriesList.Add(SerieInfo)
                    Next
                End If
            End If
            Return SeriesList
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Loads a series by numeric Id, with its folio ranges and the range that contains its stored
    ''' NextFolio. It returns Nothing when no row has that Id.
    ''' </summary>
    Public Function GetSerie(ID As Integer) As CLS_SerieInfo
        Try
            Dim HeaderTb As String = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            Dim trx As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * From {0} Where Id = {1}", HeaderTb, ID), ConnectionString)
            Dim SerieInfo As CLS_SerieInfo = Nothing
            If Not trx Is Nothing Then
                If trx.Rows.Count > 0 Then
                    Dim Row As DataRow = trx.Rows.Item(0)
                    SerieInfo = FillSerieHeaderInfo(SerieInfo, Row)
                    FillSerieFoliosInfo(SerieInfo)
                    FillSerieData(SerieInfo, SerieInfo.NextFolio)
                End If
            End If
            Return SerieInfo
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Increments NextFolio by one inside a single UPDATE, so the new value is computed by the
    ''' database from the stored value rather than from SerieInfo. It returns the affected row
    ''' count, which is 0 when the Id does not exist. SerieInfo.NextFolio itself is not changed.
    ''' </summary>
    Public Function SetNextFolio(SerieInfo As CLS_SerieInfo) As Integer
        Try
            Dim HeaderTb As String = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            Dim Qry As String = "Update {0} Set NextFolio = NextFolio + 1 WHERE Id = {1}"
            Return SqlHelper.ExecuteNonQuery(String.Format(Qry, HeaderTb, SerieInfo.Id.ToString()), ConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("No fue posible completar la operacion solicitada: {0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Same increment, run inside the caller's transaction, so it commits or rolls back together
    ''' with the caller's other statements.
    ''' </summary>
    Public Function SetNextFolio(SerieInfo As CLS_SerieInfo, CLS_SQLCommandWithTransaction As CLS_SqlCommandWithTransaction) As Integer
        Try
            Dim HeaderTb As String = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            Dim Qry As String = "Update {0} Set NextFolio = NextFolio + 1 WHERE Id = {1}"
            Return CLS_SQLCommandWithTransaction.ExecuteNonQuery(String.Format(Qry, HeaderTb, SerieInfo.Id.ToString()))
        Catch ex As Exception
            Throw New Exception(String.Format("No fue posible completar la operacion solicitada: {0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Overwrites NextFolio with an absolute value. Placeholder {1} is the Id and {2} the new
    ''' folio. For Id 7 and NextFolio 150, the statement becomes Update &lt;table&gt; Set NextFolio
    ''' = 150 WHERE Id = 7.
    ''' </summary>
    Public Function SetNextFolioTo(SerieInfo As CLS_SerieInfo, NextFolio As Long) As Integer
        Try
            Dim HeaderTb As String = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            Dim Qry As String = "Update {0} Set NextFolio = {2} WHERE Id = {1}"
            Return SqlHelper.ExecuteNonQuery(String.Format(Qry, HeaderTb, SerieInfo.Id.ToString(), NextFolio), ConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("No fue posible completar la operacion solicitada: {0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Transaction-bound version of SetNextFolioTo. The value is written as given, with no check
    ''' against the series' folio ranges.
    ''' </summary>
    Public Function SetNextFolioTo(SerieInfo As CLS_SerieInfo, NextFolio As Long, CLS_SQLComandWithTransact As CLS_SqlCommandWithTransaction) As Integer
        Try
            Dim HeaderTb As String = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            Dim Qry As String = "Update {0} Set NextFolio = {2} WHERE Id = {1}"
            Return CLS_SQLComandWithTransact.ExecuteNonQuery(String.Format(Qry, HeaderTb, SerieInfo.Id.ToString(), NextFolio))
        Catch ex As Exception
            Throw New Exception(String.Format("No fue posible completar la operacion solicitada: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Reads the rows of ADM_TRX_FACT_FOLIOS for one issuer RFC, ordered by SERIE. The SELECT runs
    ''' only when that table exists. A Nothing RFC is treated as empty and single quotes are
    ''' doubled.
    ''' </summary>
    Public Function GetFoliosSATbyRFC(ByVal emisorRFC As String) As DataTable

        Dim lsTABLE_NAME As String = "ADM_TRX_FACT_FOLIOS"
        Try
            Dim Query As String = "IF OBJECT_ID('" + lsTABLE_NAME + "', 'U') IS NOT NULL Select * From " + lsTABLE_NAME + " WHERE RFC_EMISOR='" + If(emisorRFC, String.Empty).Replace("'", "''") + "' ORDER BY SERIE ASC"
            Return ExecuteDatatable(Query, Nothing, Nothing)
        Catch ex As Exception
            Throw New Exception(String.Format("No se pudo obtener la informacion solicitada: {0}", ex.Message))
        End Try

    End Function

    ''' <summary>
    ''' Returns every row of efole_listado through the base class's ExecuteDatatable. Any failure is
    ''' rethrown with a Spanish prefix.
    ''' </summary>
    Public Function GetFoliosListadoSAT() As DataTable
        Try
            Return ExecuteDatatable("select * from efole_listado", Nothing, Nothing)
        Catch ex As Exception
            Throw New Exception(String.Format("No se pudo obtener la informacion solicitada: {0}", ex.Message))
        End Try

    End Function

    ''' <summary>
    ''' Checks for ADM_TRX_FACT_FOLIOS using the global system connection string, not this
    ''' instance's ConnectionString, so the answer can differ from the database that
    ''' GetFoliosSATbyRFC queries. On failure it writes the message to the console before rethrowing
    ''' it.
    ''' </summary>
    Public Function SatFoliosTableExists() As Boolean
        Try
            Dim extExists As Boolean = SqlHelper.TableExists("ADM_TRX_FACT_FOLIOS", Global.LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)
            Return extExists
        Catch ex As Exception
            Dim msg As String = String.Format("An error occurred: '{0}'", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
    ''' <summary>
    ''' Returns the ApprovalNumber column of every folio detail row. The SerialKey argument is not
    ''' used in the query.
    ''' </summary>
    Public Function VerifyIfExistSerialKey(ByVal SerialKey As String) As DataTable
        Try
            Dim DetailTb As String = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetDetailTableName(BookName)
            Dim Query As String = String.Format("Select ApprovalNumber From {0} ", DetailTb)
            Return SqlHelper.ExecuteDatatable(Query, ConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("No fue posible completar la operacion solicitada: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' TOP 0 returns no rows, so the result is an empty DataTable whose three text columns give
    ''' only the schema.
    ''' </summary>
    Public Function GetSimpleSeriesTemplateTable() As DataTable
        Try
            Dim sTemplateSql As New Text.StringBuilder("SELECT TOP 0 CAST('000' as Text) AS PF_COS_SERIES_IdTipoFacturas, CAST('0' as Text) AS PF_COS_SERIES_SERIE, CAST('0' as Text) AS PF_COS_SERIES_ApprovalNumber")
            sTemplateSql.AppendLine()
            Dim rawSerieData As DataTable = SqlHelper.ExecuteDatatable(sTemplateSql.ToString, ConnectionString)
            Return rawSerieData
        Catch ex As Exception
            Throw New Exception(String.Format("No fue posible completar la operacion solicitada: {0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Builds a parenthesised, comma-separated list of quoted Serie values, such as ('A','B'),
    ''' taken from comprobantes whose series has OperationType 2. It can be placed after IN in
    ''' another query. Values repeat if several comprobantes share a series.
    ''' </summary>
    Public Function GetSeriesNotasCreditoQueryPart() As String
        Dim MD As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
        Dim SerieTb As String = MD.GetHeaderTableName(BookName)
        Dim EntryTb As String = MD.GetHeaderTableName("eduBOOK_COS_COMPROBANTES")
        Dim BRows As String = String.Empty
        Try
            Dim BTable As DataTable = SqlHelper.ExecuteDatatable(String.Format("select Serie From {0} where Id_Serie in (Select Id from {1} Where OperationType = {2})", EntryTb, SerieTb, 2), ConnectionString)
            Dim Row As DataRow
            If BTable IsNot Nothing Then
                For Each Row In BTable.Rows
                    If String.IsNullOrEmpty(BRows) Then
                        BRows = String.Format("'{0}'", Row("Serie").ToString)
                    Else
                        BRows += String.Format(",'{0}'", Row("Serie").ToString)
                    End If
                Next
                ' Parentheses are added only when at least one value was found, so no rows gives
                ' an empty string rather than ().
                If Not String.IsNullOrEmpty(BRows) Then
                    BRows = String.Format("({0})", BRows)
                End If
                Return BRows
            End If
        Catch ex As Exception
        End Try
        ' Reached when the query throws, since the exception is swallowed, or when
        ' ExecuteDatatable returns Nothing. Both cases yield an empty string.
        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns the series with OperationType 4 that are referenced by at least one comprobante
    ''' whose Id_Cta is '000'. The variable named DetailTable actually holds the comprobantes book's
    ''' header table name.
    ''' </summary>
    Public Function GetSeriesPAG() As DataTable
        With New CLS_MAESTRA
            .ConnectionString = ConnectionString
            Dim HeaderTable As String = .GetHeaderTableName(BookName)
            Dim DetailTable As String = .GetHeaderTableName("eduBOOK_COS_COMPROBANTES")
            Return SqlHelper.ExecuteDatatable(String.Format("select * from {0} cs where cs.OperationType = 4 and cs.id in (select distinct Id_serie from {1} where Id_Cta = '000')", HeaderTable, DetailTable), ConnectionString)
        End With
    End Function
End Class
End Namespace
