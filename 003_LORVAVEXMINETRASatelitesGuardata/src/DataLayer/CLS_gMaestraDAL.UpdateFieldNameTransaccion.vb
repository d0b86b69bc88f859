' Writes one CLS_gMaestraInfo record back to its book through
' eBOOK.DataLayer.Functions.UpdateinBook, in two overloads. Each overload flattens the record's
' properties into a list of CLS_FieldValues, each holding a column name, a value and a field type.
' Date columns that hold placeholder dates are skipped, and most flags become 1 or 0. Each
' overload then looks up the book's header table name and runs the update only when that name is
' not blank. The first overload takes most column names from a FieldNames value and the book from
' Me.BookName, with no transaction. The second uses fixed column names, the "MAESTRAS" book and a
' caller-supplied transaction, and also writes payment amount and policy columns.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
Partial Public Class CLS_gMaestraDAL

#Region "Methods"

	''' <summary>
	''' Returns the result of UpdateinBook, or 0 when the record is Nothing or no header table name
	''' is found. Column names for most fields come from the members of FieldName.
	''' </summary>
	Public Overridable Function Update(gMaestraInfo As CLS_gMaestraInfo, FieldName As CLS_gMaestraInfo.FieldNames) As Integer

		Try
			' A Nothing record builds no field list, so the function skips straight to Return 0.
			If gMaestraInfo Is Nothing = False Then

				With gMaestraInfo

					Dim Fields As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)

					' FechaTimbrado is sent only when it is later than 1 January 1901. An unset
					' Date (year 1) fails this test, so the column is left out of the update list
					' rather than written with that value.
					If .FechaTimbrado > #01/01/1901# Then
						Fields.Add(New CLS_FieldValues(FieldName.FechaTimbrado, .FechaTimbrado, eBOOK.DataLayer.ModEnums.FieldType.DTime))
					End If

					Fields.Add(New CLS_FieldValues(FieldName.Folio, .Folio, eBOOK.DataLayer.ModEnums.FieldType.Text))
					Fields.Add(New CLS_FieldValues(FieldName.Iva, .Iva, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
					Fields.Add(New CLS_FieldValues(FieldName.Origen, .Origen, eBOOK.DataLayer.ModEnums.FieldType.Text))
					Fields.Add(New CLS_FieldValues(FieldName.IdPDF, .IdPDF, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
					Fields.Add(New CLS_FieldValues(FieldName.RazonSocialEmisor, .RazonSocialEmisor, eBOOK.DataLayer.ModEnums.FieldType.Text))
					Fields.Add(New CLS_FieldValues(FieldName.RazonSocialReceptor, .RazonSocialReceptor, eBOOK.DataLayer.ModEnums.FieldType.Text))
					Fields.Add(New CLS_FieldValues(FieldName.RFCEmisor, .RFCEmisor, eBOOK.DataLayer.ModEnums.FieldType.Text))
					Fields.Add(New CLS_FieldValues(FieldName.RFCReceptor, .RFCReceptor, eBOOK.DataLayer.ModEnums.FieldType.Text))
					Fields.Add(New CLS_FieldValues(FieldName.Serie, .Serie, eBOOK.DataLayer.ModEnums.FieldType.Text))
					Fields.Add(New CLS_FieldValues(FieldName.Subtotal, .Subtotal, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
					Fields.Add(New CLS_FieldValues(FieldName.Total, .Total, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
					Fields.Add(New CLS_FieldValues(FieldName.uuid, .uuid, eBOOK.DataLayer.ModEnums.FieldType.Text))
					Fields.Add(New CLS_FieldValues(FieldName.XML, .XML, eBOOK.DataLayer.ModEnums.FieldType.Text))
					' The ID goes in with FieldType.Key and is also passed separately to
					' UpdateinBook as the row key at the end.
					Fields.Add(New CLS_FieldValues(FieldName.ID, .ID, eBOOK.DataLayer.ModEnums.FieldType.Key))
					Fields.Add(New CLS_FieldValues(FieldName.TipoComprobante, .TipoComprobante, eBOOK.DataLayer.ModEnums.FieldType.Text))
					Fields.Add(New CLS_FieldValues(FieldName.AgrupacionId, .AgrupacionId, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
					Fields.Add(New CLS_FieldValues(FieldName.Año, .Año, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
					Fields.Add(New CLS_FieldValues(FieldName.Mes, .Mes, eBOOK.DataLayer.ModEnums.FieldType.Text))
					' Boolean flags are stored as Numeric 1 or 0. For example, Cancelado = True
					' adds the value 1 and False adds 0.
					Fields.Add(New CLS_FieldValues(FieldName.Cancelado, IIf(.Cancelado, 1, 0), eBOOK.DataLayer.ModEnums.FieldType.Numeric))
					Fields.Add(New CLS_FieldValues(FieldName.Moneda, .Moneda, eBOOK.DataLayer.ModEnums.FieldType.Text))
					Fields.Add(New CLS_FieldValues(FieldName.TipoDeCambio, .TipoDeCambio, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
					Fields.Add(New CLS_FieldValues(FieldName.Informacion, .Informacion, eBOOK.DataLayer.ModEnums.FieldType.Text))
					Fields.Add(New CLS_FieldValues(FieldName.IsValid, IIf(.IsValid, 1, 0), eBOOK.DataLayer.ModEnums.FieldType.Numeric))
					Fields.Add(New CLS_FieldValues(FieldName.ClaveNomina, .ClaveNomina, eBOOK.DataLayer.ModEnums.FieldType.Text))
					Fields.Add(New CLS_FieldValues(FieldName.TipoNomina, .TipoNomina, eBOOK.DataLayer.ModEnums.FieldType.Text))
					Fields.Add(New CLS_FieldValues(FieldName.PeriodicidadPago, .PeriodicidadPago, eBOOK.DataLayer.ModEnums.FieldType.Text))

					' These date columns use a Year > 1900 test, which is looser by one day than
					' the FechaTimbrado test: 1 January 1901 passes here but is skipped above.
					If .FechaPago.Year > 1900 Then
						Fields.Add(New CLS_FieldValues(FieldName.FechaPago, .FechaPago, eBOOK.DataLayer.ModEnums.FieldType.DTime))
					End If

					If .FechaFacturacion.Year > 1900 Then
						Fields.Add(New CLS_FieldValues(FieldName.FechaFacturacion, .FechaFacturacion, eBOOK.DataLayer.ModEnums.FieldType.DTime))
					End If

					Fields.Add(New CLS_FieldValues(FieldName.CanceladoContabilizado, IIf(.CanceladoContabilizado, 1, 0), eBOOK.DataLayer.ModEnums.FieldType.Numeric))
					Fields.Add(New CLS_FieldValues(FieldName.AcuseCancelado, .AcuseCancelado, eBOOK.DataLayer.ModEnums.FieldType.Text))
					Fields.Add(New CLS_FieldValues(FieldName.ISHPorcentaje, .ISHPorcentaje, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
					Fields.Add(New CLS_FieldValues(FieldName.ISHImporte, .ISHImporte, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
					Fields.Add(New CLS_FieldValues(FieldName.Descuento, .Descuento, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
					' These three columns are named by literal strings rather than FieldName
					' members, so their names do not depend on the FieldNames value passed in.
					Fields.Add(New CLS_FieldValues("SUCURSAL", .Sucursal, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
					Fields.Add(New CLS_FieldValues("VERSIONCFDI", .VersionCFDI, eBOOK.DataLayer.ModEnums.FieldType.Text))
					Fields.Add(New CLS_FieldValues(FieldName.FormaDePago, .FormaDePago, eBOOK.DataLayer.ModEnums.FieldType.Text))
					Fields.Add(New CLS_FieldValues(FieldName.MetodoDePago, .MetodoDePago, eBOOK.DataLayer.ModEnums.FieldType.Text))
					Fields.Add(New CLS_FieldValues("LUGAREXPEDICION", .LugarExpedicion, eBOOK.DataLayer.ModEnums.FieldType.Text))

					' A CLS_MAESTRA built with Me.ho as its ConnectionString returns the header
					' table name for Me.BookName, and that name is kept in Me.hm.
					Dim mBook As New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.ho}

					Me.hm = mBook.GetHeaderTableName(Me.BookName)

					' A blank or whitespace-only name skips the update and falls through to Return
					' 0.
					If String.IsNullOrWhiteSpace(Me.hm) = False Then
						Return eBOOK.DataLayer.Functions.UpdateinBook(Me.BookName, Fields, Nothing, .ID, Me.ho)
					End If

				End With

			End If
		Catch ex As Exception
			' Rethrowing as a new Exception keeps only the message. The original exception type,
			' inner exception and stack trace do not reach the caller.
			Throw New Exception(ex.Message)
		End Try

		Return 0

	End Function

	''' <summary>
	''' Builds the same field list as the overload above, but runs everything through the caller's
	''' Transaction. The transaction is passed to both the header lookup and UpdateinBook, so both
	''' work on that command. There is no exception handling here, so errors reach the caller as
	''' thrown. When the record is Nothing or the header name is blank, the function ends without a
	''' Return and yields Integer's default of 0.
	''' </summary>
	Public Function Update(gMaestraInfo As CLS_gMaestraInfo, ByRef Transaction As CLS_SqlCommandWithTransaction) As Integer

		If gMaestraInfo Is Nothing = False Then

			With gMaestraInfo

				Dim Fields As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)

				' Same placeholder-date rule as above: an unset FechaTimbrado is left out of the
				' list.
				If .FechaTimbrado > #01/01/1901# Then
					Fields.Add(New CLS_FieldValues("FECHATIMBRADO", .FechaTimbrado, eBOOK.DataLayer.ModEnums.FieldType.DTime))
				End If

				Fields.Add(New CLS_FieldValues("FOLIO", .Folio, eBOOK.DataLayer.ModEnums.FieldType.Text))
				Fields.Add(New CLS_FieldValues("IVA", .Iva, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
				Fields.Add(New CLS_FieldValues("ORIGEN", .Origen, eBOOK.DataLayer.ModEnums.FieldType.Text))
				Fields.Add(New CLS_FieldValues("IDPDF", .IdPDF, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
				Fields.Add(New CLS_FieldValues("RAZONSOCIALEMISOR", .RazonSocialEmisor, eBOOK.DataLayer.ModEnums.FieldType.Text))
				Fields.Add(New CLS_FieldValues("RAZONSOCIALRECEPTOR", .RazonSocialReceptor, eBOOK.DataLayer.ModEnums.FieldType.Text))
				Fields.Add(New CLS_FieldValues("RFCEMISOR", .RFCEmisor, eBOOK.DataLayer.ModEnums.FieldType.Text))
				Fields.Add(New CLS_FieldValues("RFCRECEPTOR", .RFCReceptor, eBOOK.DataLayer.ModEnums.FieldType.Text))
				Fields.Add(New CLS_FieldValues("SERIE", .Serie, eBOOK.DataLayer.ModEnums.FieldType.Text))
				Fields.Add(New CLS_FieldValues("SUBTOTAL", .Subtotal, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
				Fields.Add(New CLS_FieldValues("TOTAL", .Total, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
				Fields.Add(New CLS_FieldValues("UUID", .uuid, eBOOK.DataLayer.ModEnums.FieldType.Text))
				Fields.Add(New CLS_FieldValues("XML", .XML, eBOOK.DataLayer.ModEnums.FieldType.Text))
				Fields.Add(New CLS_FieldValues("ID", .ID, eBOOK.DataLayer.ModEnums.FieldType.Key))
				Fields.Add(New CLS_FieldValues("TIPOCOMPROBANTE", .TipoComprobante, eBOOK.DataLayer.ModEnums.FieldType.Text))
				Fields.Add(New CLS_FieldValues("AGRUPACIONID", .AgrupacionId, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
				Fields.Add(New CLS_FieldValues("AÑO", .Año, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
				Fields.Add(New CLS_FieldValues("MES", .Mes, eBOOK.DataLayer.ModEnums.FieldType.Text))
				Fields.Add(New CLS_FieldValues("CANCELADO", IIf(.Cancelado, 1, 0), eBOOK.DataLayer.ModEnums.FieldType.Numeric))
				Fields.Add(New CLS_FieldValues("MONEDA", .Moneda, eBOOK.DataLayer.ModEnums.FieldType.Text))
				Fields.Add(New CLS_FieldValues("TIPODECAMBIO", .TipoDeCambio, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
				Fields.Add(New CLS_FieldValues("INFORMACION", .Informacion, eBOOK.DataLayer.ModEnums.FieldType.Text))
				Fields.Add(New CLS_FieldValues("ISVALID", IIf(.IsValid, 1, 0), eBOOK.DataLayer.ModEnums.FieldType.Numeric))
				Fields.Add(New CLS_FieldValues("CLAVENOMINA", .ClaveNomina, eBOOK.DataLayer.ModEnums.FieldType.Text))
				Fields.Add(New CLS_FieldValues("TIPONOMINA", .TipoNomina, eBOOK.DataLayer.ModEnums.FieldType.Text))
				Fields.Add(New CLS_FieldValues("PERIODICIDADPAGO", .PeriodicidadPago, eBOOK.DataLayer.ModEnums.FieldType.Text))

				If .FechaPago.Year > 1900 Then
					Fields.Add(New CLS_FieldValues("FECHAPAGO", .FechaPago, eBOOK.DataLayer.ModEnums.FieldType.DTime))
				End If

				If .FechaFacturacion.Year > 1900 Then
					Fields.Add(New CLS_FieldValues("FECHAFACTURACION", .FechaFacturacion, eBOOK.DataLayer.ModEnums.FieldType.DTime))
				End If

				Fields.Add(New CLS_FieldValues("CANCELADOCONTABILIZADO", IIf(.CanceladoContabilizado, 1, 0), eBOOK.DataLayer.ModEnums.FieldType.Numeric))
				Fields.Add(New CLS_FieldValues("ACUSECANCELADO", .AcuseCancelado, eBOOK.DataLayer.ModEnums.FieldType.Text))
				Fields.Add(New CLS_FieldValues("ISHPORCENTAJE", .ISHPorcentaje, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
				Fields.Add(New CLS_FieldValues("ISHIMPORTE", .ISHImporte, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
				Fields.Add(New CLS_FieldValues("DESCUENTO", .Descuento, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
				Fields.Add(New CLS_FieldValues("SUCURSAL", .Sucursal, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
				Fields.Add(New CLS_FieldValues("VERSIONCFDI", .VersionCFDI, eBOOK.DataLayer.ModEnums.FieldType.Text))
				Fields.Add(New CLS_FieldValues("FORMADEPAGO", .FormaDePago, eBOOK.DataLayer.ModEnums.FieldType.Text))
				Fields.Add(New CLS_FieldValues("METODODEPAGO", .MetodoDePago, eBOOK.DataLayer.ModEnums.FieldType.Text))
				' MONTOPAGO, FECHAGENERACIONPOLIZA and POLIZAGENERADA are written only by this
				' overload.
				Fields.Add(New CLS_FieldValues("MONTOPAGO", .MontoPago, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
				Fields.Add(New CLS_FieldValues("LUGAREXPEDICION", .LugarExpedicion, eBOOK.DataLayer.ModEnums.FieldType.Text))

				' Follows the Year > 1900 guard used for the other date columns, so an unset
				' FechaGeneracionPoliza is not sent.
				If .FechaGeneracionPoliza.Year > 1900 Then
					Fields.Add(New CLS_FieldValues("FECHAGENERACIONPOLIZA", .FechaGeneracionPoliza, eBOOK.DataLayer.ModEnums.FieldType.DTime))
				End If

				' PolizaGenerada is passed directly as FieldType.Boolean, unlike the other flags,
				' which are converted to Numeric 1 or 0.
				Fields.Add(New CLS_FieldValues("POLIZAGENERADA", .PolizaGenerada, eBOOK.DataLayer.ModEnums.FieldType.Boolean))

				Dim mBook As New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.ho}

				' Here the book name is fixed to "MAESTRAS" instead of Me.BookName, and the lookup
				' goes through the transaction.
				Me.hm = mBook.GetHeaderTableName("MAESTRAS", Transaction)

				If String.IsNullOrWhiteSpace(Me.hm) = False Then
					' UpdateinBook receives the same fixed book name and the transaction, with .ID
					' as the key of the row to update.
					Return eBOOK.DataLayer.Functions.UpdateinBook("MAESTRAS", Fields, Nothing, .ID, Transaction)
				End If

			End With

		End If

	End Function

#End Region

End Class
End Namespace
