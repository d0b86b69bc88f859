Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.CFDI.Common

Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Text
Imports System.Xml

Imports DevExpress.XtraEditors

Namespace DataLayer

	Partial Public Class CLS_ComprobanteDAO
		Inherits CLS_BaseDataObject

		''' <summary>
		''' Looks up the header table for BookName and returns the Descripcion column of the first
		''' row whose Clave column equals FiltroValor, or an empty string when the query yields no
		''' table or no rows.
		''' </summary>
		Public Function ReplaceByDescripcion(BookName As String, Clave As String, Descripcion As String, FiltroValor As String) As String
			Dim cls_maestra As New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = ConnectionString}
			Dim TableName As String = cls_maestra.GetHeaderTableName(BookName)
			Dim dt As DataTable
			Dim sql As String
			' Only FiltroValor is quoted: Nothing becomes an empty string and each single quote is
			' doubled, so "O'Brien" is sent as 'O''Brien'. TableName, Clave and Descripcion go
			' into the text exactly as given. TOP 1 limits the match to one row, with no ORDER BY
			' choosing which row that is.
			sql = String.Format("SELECT TOP 1 {2} FROM {0} WHERE {1}='{3}'", TableName, Clave, Descripcion, If(FiltroValor, String.Empty).Replace("'", "''"))
			dt = SqlHelper.ExecuteDatatable(sql, ConnectionString)
			If (dt IsNot Nothing) AndAlso (dt.Rows.Count > 0) Then
				' Descripcion is both the selected column and the key read here, so the two must
				' name the same column for this lookup to succeed.
				Return dt.Rows(0)(Descripcion).ToString
			Else
				Return String.Empty
			End If
		End Function

		''' <summary>
		''' Builds a template by appending one line per entry and then formatting it once with args,
		''' so args(0) fills {0}, args(1) fills {1}, and so on.
		''' </summary>
		Private Function GetTemplateXmlAcuse(ByVal ParamArray args() As String) As String
			Dim sb As New System.Text.StringBuilder
			Try
				sb.AppendLine(s.a(538199806))
				sb.AppendLine(s.a(538199399))
				sb.AppendLine(s.a(538199446))
				sb.AppendLine(s.a(538199478))
				sb.AppendLine(s.a(538199488))
				sb.AppendLine(s.a(538199078))
				sb.AppendLine(s.a(538199118))
				sb.AppendLine(s.a(538199152))
				sb.AppendLine(s.a(538199141))
				sb.AppendLine(s.a(538199191))
				sb.AppendLine(s.a(538199227))
				sb.AppendLine(s.a(538199211))
				sb.AppendLine(s.a(538199249))
				sb.AppendLine(s.a(538199239))
				sb.AppendLine(s.a(538205031))
				sb.AppendLine(s.a(538205076))
				sb.AppendLine(s.a(538205114))
				sb.AppendLine(s.a(538205090))
				sb.AppendLine(s.a(538205128))
				sb.AppendLine(s.a(538205180))
				sb.AppendLine(s.a(538205155))
				sb.AppendLine(s.a(538204681))
				sb.AppendLine(s.a(538204734))
				sb.AppendLine(s.a(538204707))
				sb.AppendLine(s.a(538204759))
				sb.AppendLine(s.a(538204741))
				sb.AppendLine(s.a(538204789))
				sb.AppendLine(s.a(538204772))
				sb.AppendLine(s.a(538204810))
				sb.AppendLine(s.a(538204862))
				sb.AppendLine(s.a(538204893))
				sb.AppendLine(s.a(538204876))
				sb.AppendLine(s.a(538204913))
				sb.AppendLine(s.a(538204441))
				sb.AppendLine(s.a(538204427))
				sb.AppendLine(s.a(538204477))
				' The run of entries starting here appends the block above a second time, with one
				' entry left out, so the template holds two near-identical sections.
				sb.AppendLine(s.a(538199078))
				sb.AppendLine(s.a(538199118))
				sb.AppendLine(s.a(538199152))
				sb.AppendLine(s.a(538199141))
				sb.AppendLine(s.a(538199191))
				sb.AppendLine(s.a(538199227))
				sb.AppendLine(s.a(538199211))
				sb.AppendLine(s.a(538199249))
				sb.AppendLine(s.a(538205031))
				sb.AppendLine(s.a(538205076))
				sb.AppendLine(s.a(538205114))
				sb.AppendLine(s.a(538205090))
				sb.AppendLine(s.a(538205128))
				sb.AppendLine(s.a(538205180))
				sb.AppendLine(s.a(538205155))
				sb.AppendLine(s.a(538204681))
				sb.AppendLine(s.a(538204734))
				sb.AppendLine(s.a(538204707))
				sb.AppendLine(s.a(538204759))
				sb.AppendLine(s.a(538204741))
				sb.AppendLine(s.a(538204789))
				sb.AppendLine(s.a(538204772))
				sb.AppendLine(s.a(538204810))
				sb.AppendLine(s.a(538204862))
				sb.AppendLine(s.a(538204893))
				sb.AppendLine(s.a(538204876))
				sb.AppendLine(s.a(538204913))
				sb.AppendLine(s.a(538204526))
				sb.AppendLine(s.a(538204565))
				sb.AppendLine(s.a(538204170))
				sb.AppendLine(s.a(538204289))
				sb.AppendLine(s.a(538204329))
				' String.Format throws FormatException when the template names an index that args
				' does not supply, or when it holds a brace that is not part of a placeholder and
				' is not doubled.
				Return String.Format(sb.ToString(), args)
			Catch ex As Exception
				Throw ex
			End Try
		End Function

		''' <summary>
		''' Returns the Fields columns of BookName's header table, with Filters as an optional
		''' condition. Any exception, including a null Fields or Filters reaching Trim, is swallowed
		''' and yields Nothing, so callers must check for Nothing.
		''' </summary>
		Public Function GetDBTable(BookName As String, Fields As String, Optional Filters As String = "") As DataTable
			Try
				Dim cls_maestra As New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = ConnectionString}
				Dim TableName As String = cls_maestra.GetHeaderTableName(BookName.Trim)
				Dim FiltersStr As String = String.Empty
				' A blank or whitespace-only Filters adds no condition text, so every row of the
				' table is selected.
				If (Not String.IsNullOrEmpty(Filters.Trim)) Then FiltersStr = String.Format(s.a(538204369), Filters)
				Return SqlHelper.ExecuteDatatable(String.Format(s.a(538204366), Fields.Trim, TableName.Trim, FiltersStr), ConnectionString)
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

		''' <summary>
		''' Runs a single non-query statement built from the four arguments and returns whatever
		''' ExecuteNonQuery returns. Failures propagate to the caller.
		''' </summary>
		Public Function ReconstruirPrefactura(BookID As Integer, ValorUnitario As Decimal, NoIdentificacion As String, NUMDOC As Integer) As Integer
			Dim sql As StringBuilder = New StringBuilder
			Try
				sql.AppendFormat(s.a(538205983), BookID, ValorUnitario, NoIdentificacion, NUMDOC)
				Return SqlHelper.ExecuteNonQuery(sql.ToString, ConnectionString)
			Catch ex As Exception
				Throw ex
			End Try
		End Function

		''' <summary>
		''' Like the next three readers, this turns any failure into Nothing rather than an
		''' exception.
		''' </summary>
		Public Function GetEmployeedAll() As DataTable
			Try
				Return SqlHelper.ExecuteDatatable(s.a(538206096), ConnectionString)
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

		Public Function GetCountEmployees() As DataTable
			Try
				Return SqlHelper.ExecuteDatatable(s.a(538205725), ConnectionString)
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

		Public Function GetCatalogos() As DataTable
			Try
				Return SqlHelper.ExecuteDatatable(s.a(538205830), ConnectionString)
			Catch ex As Exception
				Return Nothing
			End Try
		End Function


		''' <summary>
		''' Registros is formatted straight into the query text, so its value appears in the
		''' statement as a plain integer.
		''' </summary>
		Public Function GetTopEmployeesAll(Registros As Integer) As DataTable
			Try
				Return SqlHelper.ExecuteDatatable(String.Format(s.a(538205604), Registros), ConnectionString)
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

		Public Function MarcaEmployeeEspirit(ByVal CveTrabajador As String) As Integer
			Try
				Dim resultado As Integer = 0
				' CveTrabajador is trimmed before it is formatted into the statement, so a null
				' CveTrabajador throws here and the catch returns 0.
				SqlHelper.ExecuteNonQuery(String.Format(s.a(538203039), CveTrabajador.Trim), ConnectionString)
				Return resultado
			Catch ex As Exception
				Return 0
			End Try
		End Function

		''' <summary>
		''' Reads one column from the first row of the header table of a fixed book, matched by
		''' OperType. It returns 0 when the book has no header table, when the query yields no table
		''' or when no row matches. The value variables start at 0 for the same reason.
		''' </summary>
		Public Function GetCFDTypeByOperType(OperType As Integer) As Integer

			Dim typeId, result As Integer
			Dim SQL, TableName As String
			Dim dt As DataTable

			Try
				TableName = New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(s.a(538272074))
				' Exit Function leaves without assigning the function's return value, so the
				' caller receives 0.
				If String.IsNullOrEmpty(TableName) Then Exit Function

				SQL = String.Format(s.a(538203124), TableName, OperType)
				dt = Me.ExecuteDatatable(SQL, Nothing, Nothing)
				If dt Is Nothing Then Exit Function

				' The cell text is trimmed before conversion, so " 3 " gives 3. Text that is empty
				' or not numeric makes Convert.ToInt32 throw, and the catch rethrows that
				' exception.
				If dt.Rows.Count > 0 Then typeId = Convert.ToInt32(dt.Rows(0)(s.a(538271829)).ToString.Trim)
				result = typeId

			Catch ex As Exception
				Throw ex
			End Try

			Return result

		End Function

		''' <summary>
		''' Joins five columns of the first matching row into one string. It returns an empty string
		''' when nothing matches or when anything fails.
		''' </summary>
		Public Function GetCresfact06(NumControl As String, BookId As Integer, SeriesFolios As String) As String

			Dim TableName As String
			Dim SQL As String
			Dim dt As DataTable
			Dim res As String
			Dim cresfact06 As String = String.Empty
			Try
				TableName = New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookId)
				SQL = String.Format(s.a(538202630), TableName, NumControl.Trim, SeriesFolios)
				dt = Me.ExecuteDatatable(SQL, Nothing, Nothing)
				If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
					' The separator is placed between the first, second, third-and-fourth and
					' fifth values, and the third and fourth values are joined with no separator.
					' For example, A, B, C, D and E give A + sep + B + sep + CD + sep + E.
					cresfact06 = Convert.ToString(dt.Rows(0)(s.a(538306209))) + s.a(538305746) + Convert.ToString(dt.Rows(0)(s.a(538306261))) + s.a(538305746) + dt.Rows(0)(s.a(538311922)) + dt.Rows(0)(s.a(538311494)) + s.a(538305746) + Convert.ToString(dt.Rows(0)(s.a(538311258)))
				End If

				res = cresfact06

			Catch ex As Exception
				' cresfact06 is assigned only as the last step of the Try, so any exception leaves
				' it empty and the method returns "".
				res = cresfact06
			End Try

			Return res

		End Function

		'Actualizar el estatus de pagado
		Public Function UpdateStatusPagado2(ComprobanteInfo As CLS_ComprobanteInfo) As Integer

			Dim result As Integer
			Dim values As List(Of CLS_FieldValues)

			Try
				values = New List(Of CLS_FieldValues)
				' Only the paid-status field is written. The record is found through
				' ComprobanteBookId and Id, so both must already be set on ComprobanteInfo.
				values.Add(New CLS_FieldValues(s.a(538225267), ComprobanteInfo.EstadoPagado, FieldType.NVar))

				' The method returns UpdateinBook's result unchanged.
				result = UpdateinBook(ComprobanteInfo.ComprobanteBookId, values, Nothing, ComprobanteInfo.Id, ConnectionString)

			Catch ex As Exception
				Throw ex
			End Try

			Return result

		End Function

		''' <summary>
		''' Returns 1 when the purchase-order query finds any row.
		''' </summary>
		Public Function ValidarOC(OrdenCompra As Integer) As Integer
			Try
				Dim sb As New System.Text.StringBuilder
				Dim tableName As String = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(s.a(538202772))
				sb.AppendFormat(s.a(538202801), tableName, OrdenCompra)
				Dim dt As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sb.ToString(), Me.ConnectionString)
				' With no rows, the function reaches End Function without a Return, so VB returns
				' 0. If dt is Nothing, reading Rows throws and the catch rethrows.
				If dt.Rows.Count > 0 Then Return 1
			Catch ex As Exception
				Throw ex
			End Try
		End Function

		''' <summary>
		''' Uses the same entries as GetTemplateXmlAcuse, with extra lines inserted in both
		''' sections, and fills them from args the same way.
		''' </summary>
		Private Function GetTemplateXmlAcuseCancelado(ByVal ParamArray args() As String) As String
			Dim sb As New System.Text.StringBuilder
			Try
				sb.AppendLine(s.a(538199806))
				sb.AppendLine(s.a(538199399))
				sb.AppendLine(s.a(538199446))
				sb.AppendLine(s.a(538199478))
				sb.AppendLine(s.a(538199488))
				sb.AppendLine(s.a(538199078))
				sb.AppendLine(s.a(538199118))
				sb.AppendLine(s.a(538199152))
				sb.AppendLine(s.a(538199141))
				sb.AppendLine(s.a(538199191))
				sb.AppendLine(s.a(538199227))
				sb.AppendLine(s.a(538199211))
				sb.AppendLine(s.a(538199249))
				sb.AppendLine(s.a(538199239))
				sb.AppendLine(s.a(538205031))
				sb.AppendLine(s.a(538205076))
				sb.AppendLine(s.a(538205114))
				sb.AppendLine(s.a(538205090))
				sb.AppendLine(s.a(538205128))
				sb.AppendLine(s.a(538205180))
				sb.AppendLine(s.a(538205155))
				sb.AppendLine(s.a(538204681))
				sb.AppendLine(s.a(538204734))
				sb.AppendLine(s.a(538204707))
				sb.AppendLine(s.a(538204759))
				sb.AppendLine(s.a(538204741))
				sb.AppendLine(s.a(538204789))
				sb.AppendLine(s.a(538204772))
				sb.AppendLine(s.a(538204810))
				sb.AppendLine(s.a(538204862))
				sb.AppendLine(s.a(538204893))
				sb.AppendLine(s.a(538204876))
				sb.AppendLine(s.a(538204913))
				' These entries are added only to this variant, before the first section closes.
				sb.AppendLine(s.a(538202817))
				sb.AppendLine(s.a(538202867))
				sb.AppendLine(s.a(538202393))
				sb.AppendLine(s.a(538202377))
				sb.AppendLine(s.a(538202425))
				sb.AppendLine(s.a(538204441))
				sb.AppendLine(s.a(538202415))
				sb.AppendLine(s.a(538204477))
				sb.AppendLine(s.a(538199078))
				sb.AppendLine(s.a(538199118))
				sb.AppendLine(s.a(538199152))
				sb.AppendLine(s.a(538199141))
				sb.AppendLine(s.a(538199191))
				sb.AppendLine(s.a(538199227))
				sb.AppendLine(s.a(538199211))
				sb.AppendLine(s.a(538199249))
				sb.AppendLine(s.a(538205031))
				sb.AppendLine(s.a(538205076))
				sb.AppendLine(s.a(538205114))
				sb.AppendLine(s.a(538205090))
				sb.AppendLine(s.a(538205128))
				sb.AppendLine(s.a(538205180))
				sb.AppendLine(s.a(538205155))
				sb.AppendLine(s.a(538204681))
				sb.AppendLine(s.a(538204734))
				sb.AppendLine(s.a(538204707))
				sb.AppendLine(s.a(538204759))
				sb.AppendLine(s.a(538204741))
				sb.AppendLine(s.a(538204789))
				sb.AppendLine(s.a(538204772))
				sb.AppendLine(s.a(538204810))
				sb.AppendLine(s.a(538204862))
				sb.AppendLine(s.a(538204893))
				sb.AppendLine(s.a(538204876))
				sb.AppendLine(s.a(538204913))
				sb.AppendLine(s.a(538204526))
				' The second section gets the same added lines, except that the first of them uses
				' a different entry.
				sb.AppendLine(s.a(538202469))
				sb.AppendLine(s.a(538202867))
				sb.AppendLine(s.a(538202393))
				sb.AppendLine(s.a(538202377))
				sb.AppendLine(s.a(538202425))
				sb.AppendLine(s.a(538204565))
				sb.AppendLine(s.a(538204170))
				sb.AppendLine(s.a(538204289))
				sb.AppendLine(s.a(538204329))
				Return String.Format(sb.ToString(), args)
			Catch ex As Exception
				Throw ex
			End Try
		End Function

		''' <summary>
		''' Returns the stored XML for the record ComprobanteInfo.Id in its book's header table. It
		''' returns Nothing when the book has no header table, rather than throwing.
		''' </summary>
		Public Function GetXml(ComprobanteInfo As CLS_ComprobanteInfo) As String

			Try

				Dim TableName As String = New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(ComprobanteInfo.ComprobanteBookId)
				If String.IsNullOrWhiteSpace(TableName) Then Return Nothing
				' ExecuteScalar's result is returned as the function's String. Any error is
				' wrapped below in a new Exception that carries only ex.Message.
				Return SqlHelper.ExecuteScalar(String.Format(s.a(538202519), TableName, ComprobanteInfo.Id), ConnectionString)

			Catch ex As Exception
				Throw New Exception(String.Format(s.a(538309263), ex.Message))
			End Try

		End Function


		''' <summary>
		''' get the xml of a comprobante
		''' </summary>
		''' <param name="UUID">id unico</param>
		''' <param name="BookId">Id del libro</param>
		''' <returns>xml</returns>
		''' <remarks></remarks>
		Public Function GetXml(UUID As String, BookId As Integer) As String

			Try
				' This throw happens inside the Try, so the Catch below wraps it like any other
				' error.
				If String.IsNullOrWhiteSpace(UUID) Then Throw New Exception(s.a(538202607))
				' A missing or non-positive BookId falls back to the UUID-only overload. That
				' overload wraps its own errors, so they are wrapped a second time here.
				If BookId <= 0 Then Return GetXml(UUID)
				Dim TableName As String = New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookId)
				If String.IsNullOrWhiteSpace(TableName) Then Throw New Exception(String.Format(s.a(538202158), BookName, BookId))
				' The UUID is formatted into the query text as given, without quote doubling.
				Return SqlHelper.ExecuteScalar(String.Format(s.a(538202261), TableName, UUID), ConnectionString)

			Catch ex As Exception
				Throw New Exception(String.Format(s.a(538309263), ex.Message))
			End Try

		End Function

		''' <summary>
		''' get xml
		''' </summary>
		''' <param name="UUID">ID Unico</param>
		''' <returns>xml</returns>
		''' <remarks></remarks>
		Public Function GetXml(UUID As String) As String
			' Searches by UUID alone, without a book id, and returns the first column of the first
			' row of the combined query's result.
			Try
				If String.IsNullOrWhiteSpace(UUID) Then Throw New Exception(s.a(538202607))


				' The same formatted value is passed to five of the six pieces, and the UUID goes
				' into the third. The pieces are concatenated and sent as one batch.
				Dim result As String = SqlHelper.ExecuteScalar(String.Empty +
															   String.Format(s.a(538202304), s.a(538288573)) +
															   String.Format(s.a(538203930), s.a(538288573)) +
															   String.Format(s.a(538203978), UUID, s.a(538288573)) +
															   String.Format(s.a(538204140), s.a(538288573)) +
															   String.Format(s.a(538203772), s.a(538288573)) +
															   s.a(538203830), ConnectionString)
				Return result

			Catch ex As Exception
				Throw New Exception(String.Format(s.a(538309263), ex.Message))
			End Try

		End Function

		''' <summary>
		''' Mirrors GetXml(ComprobanteInfo) but reads with a different query and wraps errors with a
		''' different message.
		''' </summary>
		Public Function GetXmlAcuseCancelado(ComprobanteInfo As CLS_ComprobanteInfo) As String

			Try

				Dim TableName As String = New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(ComprobanteInfo.ComprobanteBookId)
				' A blank header table name returns Nothing here, while the UUID overload below
				' throws in the same case.
				If String.IsNullOrWhiteSpace(TableName) Then Return Nothing
				Return SqlHelper.ExecuteScalar(String.Format(s.a(538203866), TableName, ComprobanteInfo.Id), ConnectionString)

			Catch ex As Exception
				Throw New Exception(String.Format(s.a(538309297), ex.Message))
			End Try

		End Function

		''' <summary>
		''' get the xml of a comprobante
		''' </summary>
		''' <param name="UUID">id unico</param>
		''' <param name="BookId">Id del libro</param>
		''' <returns>xml</returns>
		''' <remarks></remarks>
		Public Function GetXmlAcuseCancelado(UUID As String, BookId As Integer) As String

			Try
				If String.IsNullOrWhiteSpace(UUID) Then Throw New Exception(s.a(538202607))
				' Falls back to the UUID-only GetXmlAcuseCancelado. That overload is called here
				' but is not defined among these members.
				If BookId <= 0 Then Return GetXmlAcuseCancelado(UUID)
				Dim TableName As String = New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookId)
				If String.IsNullOrWhiteSpace(TableName) Then Throw New Exception(String.Format(s.a(538202158), BookName, BookId))
				Return SqlHelper.ExecuteScalar(String.Format(s.a(538203434), TableName, UUID), ConnectionString)

			Catch ex As Exception
				Throw New Exception(String.Format(s.a(538309297), ex.Message))
			End Try

		End Function

	End Class
End Namespace
