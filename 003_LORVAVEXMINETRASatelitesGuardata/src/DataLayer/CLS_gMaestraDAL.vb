' Reads master records from a table whose name is resolved at run time and turns each DataRow into
' a CLS_gMaestraInfo. Every query method first asks a CLS_MAESTRA instance for the header table
' name and stores it in Me.hm. It queries only when that name is non-empty, then maps each
' returned row with the GetEntityObjects row overloads. Because Me.hm is an instance field
' overwritten by each call, calls on one instance share it. Lookups that find nothing return
' Nothing rather than an empty list or object, and failures are rethrown as a plain Exception
' carrying only the original message.
Imports System.Text.RegularExpressions
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess.SqlHelper
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer.CLS_gMaestraDAL
Namespace DataLayer
Partial Public Class CLS_gMaestraDAL
#Region "Variables"
    Private hm As String
    Private ho As String

    Private s_ As Integer
#End Region

#Region "Funciones GET"
    ''' <summary>
    ''' Copies each non-null column into the matching property, so a DBNull leaves that property at
    ''' its default value. Column names come from fieldName. XML, LugarExpedicion and Observaciones1
    ''' to Observaciones5 are checked with Columns.Contains and may be absent. Every other named
    ''' column must exist in the row's table, or the DataRow indexer throws. Values are assigned
    ''' through implicit conversion, so a column whose value cannot convert to its property type
    ''' raises an error that lands in the Catch.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Row As DataRow, ByVal fieldName As CLS_gMaestraInfo.FieldNames) As CLS_gMaestraInfo
        Try
            Dim Info As New CLS_gMaestraInfo
            With Info
                If Not IsDBNull(Row(fieldName.FechaTimbrado)) Then .FechaTimbrado = Row(fieldName.FechaTimbrado)
                If Not IsDBNull(Row(fieldName.Folio)) Then .Folio = Row(fieldName.Folio)
                If Not IsDBNull(Row(fieldName.ID)) Then .ID = Row(fieldName.ID)
                If Not IsDBNull(Row(fieldName.Iva)) Then .Iva = Row(fieldName.Iva)
                If Not IsDBNull(Row(fieldName.Origen)) Then .Origen = Row(fieldName.Origen)
                If Not IsDBNull(Row(fieldName.RazonSocialEmisor)) Then .RazonSocialEmisor = Row(fieldName.RazonSocialEmisor)
                If Not IsDBNull(Row(fieldName.RazonSocialReceptor)) Then .RazonSocialReceptor = Row(fieldName.RazonSocialReceptor)
                If Not IsDBNull(Row(fieldName.RFCEmisor)) Then .RFCEmisor = Row(fieldName.RFCEmisor)
                If Not IsDBNull(Row(fieldName.RFCReceptor)) Then .RFCReceptor = Row(fieldName.RFCReceptor)
                If Not IsDBNull(Row(fieldName.Serie)) Then .Serie = Row(fieldName.Serie)
                If Not IsDBNull(Row(fieldName.Subtotal)) Then .Subtotal = Row(fieldName.Subtotal)
                If Not IsDBNull(Row(fieldName.Total)) Then .Total = Row(fieldName.Total)
                If Not IsDBNull(Row(fieldName.uuid)) Then .uuid = Row(fieldName.uuid)
                If Row.Table.Columns.Contains(fieldName.XML) Then
                    If Not IsDBNull(Row(fieldName.XML)) Then .XML = Row(fieldName.XML)
                End If
                If Not IsDBNull(Row(fieldName.IdPDF)) Then .IdPDF = Row(fieldName.IdPDF)
                If Not IsDBNull(Row(fieldName.TipoComprobante)) Then .TipoComprobante = Row(fieldName.TipoComprobante)
                If Not IsDBNull(Row(fieldName.AgrupacionId)) Then .AgrupacionId = Row(fieldName.AgrupacionId)
                If Not IsDBNull(Row(fieldName.Año)) Then .Año = Row(fieldName.Año)
                If Not IsDBNull(Row(fieldName.Mes)) Then .Mes = Row(fieldName.Mes)
                If Not IsDBNull(Row(fieldName.Cancelado)) Then .Cancelado = Row(fieldName.Cancelado)
                If Not IsDBNull(Row(fieldName.Moneda)) Then .Moneda = Row(fieldName.Moneda)
                If Not IsDBNull(Row(fieldName.TipoDeCambio)) Then .TipoDeCambio = Row(fieldName.TipoDeCambio)
                If Not IsDBNull(Row(fieldName.Informacion)) Then .Informacion = Row(fieldName.Informacion)
                If Not IsDBNull(Row(fieldName.IsValid)) Then .IsValid = Row(fieldName.IsValid)
                If Not IsDBNull(Row(fieldName.ClaveNomina)) Then .ClaveNomina = Row(fieldName.ClaveNomina)
                If Not IsDBNull(Row(fieldName.TipoNomina)) Then .TipoNomina = Row(fieldName.TipoNomina)
                If Not IsDBNull(Row(fieldName.PeriodicidadPago)) Then .PeriodicidadPago = Row(fieldName.PeriodicidadPago)
                If Not IsDBNull(Row(fieldName.FechaPago)) Then .FechaPago = Row(fieldName.FechaPago)
                If Not IsDBNull(Row(fieldName.PolizaGenerada)) Then .PolizaGenerada = Row(fieldName.PolizaGenerada)
                If Not IsDBNull(Row(fieldName.FechaGeneracionPoliza)) Then .FechaGeneracionPoliza = Row(fieldName.FechaGeneracionPoliza)
                If Not IsDBNull(Row(fieldName.FechaFacturacion)) Then .FechaFacturacion = Row(fieldName.FechaFacturacion)
                If Not IsDBNull(Row(fieldName.CanceladoContabilizado)) Then .CanceladoContabilizado = Row(fieldName.CanceladoContabilizado)
                If Not IsDBNull(Row(fieldName.ISHPorcentaje)) Then .ISHPorcentaje = Row(fieldName.ISHPorcentaje)
                If Not IsDBNull(Row(fieldName.ISHImporte)) Then .ISHImporte = Row(fieldName.ISHImporte)

                If Not IsDBNull(Row(fieldName.VersionCFDI)) Then .VersionCFDI = Row(fieldName.VersionCFDI)
                If Not IsDBNull(Row(fieldName.FormaDePago)) Then .FormaDePago = Row(fieldName.FormaDePago)
                If Not IsDBNull(Row(fieldName.MetodoDePago)) Then .MetodoDePago = Row(fieldName.MetodoDePago)


                ' This block and the four Observaciones blocks after it use the same two-step
                ' test: the column must exist in the result, and then its value must be non-null.
                If (Row.Table.Columns.Contains(fieldName.LugarExpedicion)) Then
                    If Not IsDBNull(Row(fieldName.LugarExpedicion)) Then
                        .LugarExpedicion = Row(fieldName.LugarExpedicion)
                    End If
                End If
                If (Row.Table.Columns.Contains(fieldName.Observaciones1)) Then
                    If Not IsDBNull(Row(fieldName.Observaciones1)) Then
                        .Observaciones1 = Row(fieldName.Observaciones1)
                    End If
                End If
                If (Row.Table.Columns.Contains(fieldName.Observaciones2)) Then
                    If Not IsDBNull(Row(fieldName.Observaciones2)) Then
                        .Observaciones2 = Row(fieldName.Observaciones2)
                    End If
                End If
                If (Row.Table.Columns.Contains(fieldName.Observaciones3)) Then
                    If Not IsDBNull(Row(fieldName.Observaciones3)) Then
                        .Observaciones3 = Row(fieldName.Observaciones3)
                    End If
                End If
                If (Row.Table.Columns.Contains(fieldName.Observaciones4)) Then
                    If Not IsDBNull(Row(fieldName.Observaciones4)) Then
                        .Observaciones4 = Row(fieldName.Observaciones4)
                    End If
                End If
                If (Row.Table.Columns.Contains(fieldName.Observaciones5)) Then
                    If Not IsDBNull(Row(fieldName.Observaciones5)) Then
                        .Observaciones5 = Row(fieldName.Observaciones5)
                    End If
                End If
            End With
            Return Info
        Catch ex As Exception
            ' Only the message survives: the original exception type and stack trace are not kept,
            ' so callers can catch only a general Exception.
            Throw New Exception(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the record whose row matches Id. It returns Nothing when the table name is empty,
    ''' when no table comes back or when no rows match. Unlike the other query overloads, the table
    ''' name is resolved from a constant argument rather than Me.BookName. It is Overridable, so a
    ''' derived class can replace this lookup.
    ''' </summary>
    Public Overridable Function GetEntityObjects(ByVal Id As Integer) As CLS_gMaestraInfo
        Try
            Dim Info As New CLS_gMaestraInfo
            Dim Book As New CLS_MAESTRA
            Book.ConnectionString = ho
            ' Must run before the query, because the format string takes Me.hm as its first
            ' placeholder; the query is skipped when this lookup yields Nothing or an empty
            ' string.
            Me.hm = Book.GetHeaderTableName(r.e(538271050))
            If Not String.IsNullOrEmpty(Me.hm) Then
                Dim myTable As DataTable = ExecuteDatatable(String.Format(r.e(538442585), Me.hm, Id), Me.ConnectionString, 0)
                If Not myTable Is Nothing Then
                    If myTable.Rows.Count > 0 Then
                        ' Only the first row is mapped, and any further matching rows are ignored.
                        Return GetEntityObjects(myTable.Rows(0))
                    End If
                End If
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns every record whose origin column equals the given value, using the single-row mapper
    ''' and a constant column name in the filter.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Origen As String) As List(Of CLS_gMaestraInfo)
        Try
            Dim res As String = String.Empty
            Dim arr As List(Of CLS_gMaestraInfo) = Nothing

            Dim Book As New CLS_MAESTRA
            Book.ConnectionString = ho
            Me.hm = Book.GetHeaderTableName(r.e(538271050))
            If Not String.IsNullOrEmpty(Me.hm) Then

                ' Each of the three accepted values maps to itself, so any other input, including
                ' Nothing, leaves res as String.Empty and the query still runs with an empty
                ' filter value.
                Select Case Origen
                    Case r.e(538303395)
                        res = r.e(538303395)
                    Case r.e(538301298)
                        res = r.e(538301298)
                    Case r.e(538304008)
                        res = r.e(538304008)
                End Select

                Dim myTable As DataTable = ExecuteDatatable(String.Format(r.e(538442648), Me.hm, r.e(538301416), res), Me.ConnectionString, 0)
                If Not myTable Is Nothing Then
                    If myTable.Rows.Count > 0 Then
                        ' The list is created only when at least one row exists, so an empty
                        ' result returns Nothing, not an empty list.
                        arr = New List(Of CLS_gMaestraInfo)
                        For Each Row As DataRow In myTable.Rows
                            arr.Add(GetEntityObjects(Row))
                        Next
                        Return arr
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Same filter as the one-parameter overload, with three differences. The table name comes from
    ''' Me.BookName. The filter column is FieldName.Origen. Each row is mapped with FieldName, so
    ''' optional columns are tolerated.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Origen As String, ByVal FieldName As CLS_gMaestraInfo.FieldNames) As List(Of CLS_gMaestraInfo)
        Try
            Dim res As String = String.Empty
            Dim arr As List(Of CLS_gMaestraInfo) = Nothing

            Dim Book As New CLS_MAESTRA
            Book.ConnectionString = ho
            Me.hm = Book.GetHeaderTableName(Me.BookName)
            If Not String.IsNullOrEmpty(Me.hm) Then

                Select Case Origen
                    Case r.e(538303395)
                        res = r.e(538303395)
                    Case r.e(538301298)
                        res = r.e(538301298)
                    Case r.e(538304008)
                        res = r.e(538304008)
                End Select

                ' Placeholders in order: table name, filter column, then the origin value chosen
                ' above.
                Dim myTable As DataTable = ExecuteDatatable(String.Format(r.e(538442648), Me.hm, FieldName.Origen, res), Me.ConnectionString, 0)
                If Not myTable Is Nothing Then
                    If myTable.Rows.Count > 0 Then
                        arr = New List(Of CLS_gMaestraInfo)
                        For Each Row As DataRow In myTable.Rows
                            arr.Add(GetEntityObjects(Row, FieldName))
                        Next
                        Return arr
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Loads every row of the resolved table and maps each one in order; a table with no rows
    ''' returns Nothing.
    ''' </summary>
    Public Function GetEntityObjects() As List(Of CLS_gMaestraInfo)
        Try
            Dim arr As List(Of CLS_gMaestraInfo)
            Dim Book As New CLS_MAESTRA
            Book.ConnectionString = ho
            Me.hm = Book.GetHeaderTableName(Me.BookName)
            If Not String.IsNullOrEmpty(Me.hm) Then
                Dim myTable As DataTable = ExecuteDatatable(String.Format(r.e(538214912), Me.hm), Me.ConnectionString)
                If Not myTable Is Nothing Then
                    If myTable.Rows.Count > 0 Then
                        arr = New List(Of CLS_gMaestraInfo)
                        For index As Integer = 0 To myTable.Rows.Count - 1
                            arr.Add(GetEntityObjects(myTable.Rows(index)))

                        Next
                        Return arr
                    End If
                End If
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return Nothing

    End Function
    ''' <summary>
    ''' Finds one record by UUID, mapping only the first row when several share it. It returns
    ''' Nothing when the table name is empty, the UUID fails the format check or no row matches.
    ''' </summary>
    Public Function GetEntityObjectsByUUID(ByVal UUID As String) As CLS_gMaestraInfo
        Try
            Dim Book As New CLS_MAESTRA
            Book.ConnectionString = ho
            Me.hm = Book.GetHeaderTableName(Me.BookName)
            If Not String.IsNullOrEmpty(Me.hm) Then
                ' The format check runs after the table name lookup but before any query. The
                ' pattern accepts one or more hexadecimal digits or hyphens and nothing else. For
                ' example, 6F9619FF-8B86-D011-B42D-00C04FC964FF passes. An empty string, Nothing,
                ' or text containing spaces or quotes returns Nothing at once.
                If UUID Is Nothing OrElse Not Regex.IsMatch(UUID, "^[0-9A-Fa-f-]+$") Then Return Nothing
                ' The checked UUID is inserted as the third placeholder, after the table name and
                ' the lookup column.
                Dim myTable As DataTable = ExecuteDatatable(String.Format(r.e(538442662), Me.hm, r.e(538297737), UUID), Me.ConnectionString, 0)
                If Not myTable Is Nothing Then
                    If myTable.Rows.Count > 0 Then
                        Return GetEntityObjects(myTable.Rows(0))
                    End If
                End If
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return Nothing

    End Function
#End Region

End Class
End Namespace
