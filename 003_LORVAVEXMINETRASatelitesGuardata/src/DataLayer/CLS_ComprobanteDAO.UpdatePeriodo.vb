' Writes an invoice record (comprobante) back into a per-period book table and returns its Id. The
' two overloads that take no book name build one from a date: a constant prefix, then a four-digit
' year and a two-digit month. Invoices dated before 2010 use the bare prefix instead. The
' book-name overload cuts the stored XML so it starts at the comprobante element, builds a list of
' column/value pairs and passes them to UpdateinBook, keyed by the record Id. It also stores the
' looked-up book id on the record.
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Data.OleDb
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.BOOK
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.Utils
Imports Proc_ServicioCFDI.facturacioncfdi33
Imports LORVAVEX.MINETRA.Satelites.eFacturas.Core.Externals.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.eFacturas.Core.DataLayer
Imports LORVAVEX.PROCNASA.CFD.Binario
Imports LORVAVEX.MINETRA.CoreFoundation.Common.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.Satelites.eFacturas.Core.BusinessLogic

Namespace DataLayer
Partial Public Class CLS_ComprobanteDAO
	Inherits CLS_BaseDataObject


	''' <summary>
	''' Updates only the main table values
	''' </summary>
	''' <returns>Comprobante Id</returns>
	Public Function Update(ComprobanteInfo As CLS_ComprobanteInfo, ByVal Book_Name As String,
	ByVal Transaction As CLS_SqlCommandWithTransaction) As Integer
		' Holds the numeric book id so it can be stored on the record once the update has run.
		Dim _numero_libro As Integer
		Dim _posicion_ini As Integer
		Try
			' Looks up the id of the named book through CLS_Conf_Bloq, using this object's
			' connection string, before any field is built.
			Dim _idlibro As Integer = (New CLS_Conf_Bloq() With {.ConnectionString = Me.ConnectionString}).GetBookId(Book_Name)
			_numero_libro = _idlibro
			Dim _fv As New List(Of CLS_FieldValues)
			' IndexOf gives -1 when the tag is absent and 0 when the XML already starts with it.
			_posicion_ini = ComprobanteInfo.CFDXML.IndexOf("<cfdi:Comprobante ")
			' Only a positive position means text comes before the element, such as an XML
			' declaration. For example, with the element at position 38, the first 38 characters
			' are dropped.
			If (_posicion_ini > 0) Then
				' The length Length minus start keeps everything to the end. The trimmed XML is
				' written to the caller's object, not to a copy.
				ComprobanteInfo.CFDXML = ComprobanteInfo.CFDXML.Substring(_posicion_ini, ComprobanteInfo.CFDXML.Length - _posicion_ini)
			End If
			With ComprobanteInfo
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_CERTIFICATE_SERIAL_NUMBER, .CertificateSerialNumber))
				' Trim affects only the stored value; the object keeps any surrounding whitespace.
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_CFD_XML, .CFDXML.Trim))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_CFDI_DIGITAL_SEAL, .DigitalSeal))
				' Values tagged with a FieldType are written as numbers or dates; untagged ones
				' use the CLS_FieldValues default.
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_FOLIO_APPROVAL_NUMBER, .FolioApprovalNumber, FieldType.Numeric))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_FOLIO_NUMBER, .FolioNumber))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_FOLIO_APPROVAL_YEAR, .FolioApprovalYear, FieldType.Numeric))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_FOLIO_SERIES, .FolioSeries))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_CFD_ORIGINAL_STRING, .OriginalString))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_CFDI_VERSION, .Version))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_EMAIL, .Email))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_INVOICE_DATE, .InvoiceDate, FieldType.Date))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_OPERATION_TYPE, .OperationType, FieldType.Numeric))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_SERIE_ID, .SerieId, FieldType.Numeric))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_OPERATION_BOOK_ID, .OperationBookId, FieldType.Numeric))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_OPERATION_ID, .OperationId, FieldType.Numeric))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_RECEPTOR_RFC, .ReceptorRfc))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_RECEPTOR_NAME, .ReceptorName))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_RECEPTOR_RESPONSE, .ReceptorResponse))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_SUBTOTAL, .SubTotal, FieldType.Numeric))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_DESCUENTO, .Descuento, FieldType.Numeric))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_TASA_IVA, .TasaIVA, FieldType.Numeric))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_IVA, .Iva, FieldType.Numeric))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_IVA_RETENIDO, .IvaRetenido, FieldType.Numeric))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_ISR_RETENIDO, .IsrRetenido, FieldType.Numeric))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_TOTAL, .Total, FieldType.Numeric))
				' Boolean flags are stored as numeric 1 or 0; the same pattern repeats for the
				' other flags below.
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_IS_CANCELLED, IIf(.IsCancelled, 1, 0), FieldType.Numeric))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_IS_SENT, IIf(.IsSent, 1, 0), FieldType.Numeric))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_NUMERO_CONTROL, .NumeroControl))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_NUMERO_ORDEN, .NumeroOrden))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_NUMERO_REMISION, .NumeroRemision))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_PEDIMENTO, .Pedimento))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_FECHA_PEDIMENTO, .FechaPedimento))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_ADUANA, .Aduana))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_IS_PAID, IIf(.IsPaid, 1, 0), FieldType.Numeric))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_IS_PROGRAMADO, IIf(.IsProgramado, 1, 0), FieldType.Numeric))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_UUID, .UUID))
				' The stamp date is sent only when it is later than the cutoff. An unset Date
				' (year 1) therefore leaves that column unchanged.
				If .FechaTimbrado > #01/01/1950# Then
					_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_FECHA_TIMBRADO, .FechaTimbrado, FieldType.Date))
				End If
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_EMISOR_CLAVE, .EmisorClave))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_EMISOR_RFC, .EmisorRFC))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_EMISOR_NAME, .EmisorName))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_MONEDA, .Moneda))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_PARIDAD, .Paridad, FieldType.Numeric))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_CLAVE_CLIENTE, .ClaveCliente))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_DEPARTAMENTO, .Departamento))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_IS_IN_GUARDATA, IIf(.IsInGuardata, 1, 0), FieldType.Numeric))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_IS_VALID, IIf(.IsValid, 1, 0), FieldType.Numeric))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_IS_CANCELLED_IN_GUARDATA, IIf(.IsCancelledInGuardata, 1, 0), FieldType.Numeric))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_PSECFDI, .PSECFDI, FieldType.Numeric))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_TOTAL_EN_LETRAS, .TotalEnLetras))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_CERTIFICADO_SAT, .CertificadoSAT))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_TIMBRE_DIGITAL, .TimbreDigital))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_ESTATUS_RELACION, IIf(.EstatusRelacion, 1, 0), FieldType.Numeric))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_SUCURSAL, .Sucursal))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_LUGAR_EXPEDICION, .LugarExpedicion))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_ESTADO_PAGADO, .EstadoPagado, FieldType.Numeric))
				' The cancellation status is stored as its integer value.
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_ESTATUS_CANCELACION, CInt(.EstatusCancelacion), FieldType.Numeric))
				' Optional cancellation data: the PSECFDICAN value only when positive, the
				' cancellation folio only when it has non-blank text. Otherwise those columns are
				' left as they are.
				If .PSECFDICAN > 0 Then
					_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_PSECFDICAN, .PSECFDICAN, FieldType.Numeric))
				End If
				If Not String.IsNullOrWhiteSpace(.FolioCancelacion) Then
					_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_FOLIO_CANCELACION, .FolioCancelacion))
				End If
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_ID_CLIENTE, .IDCliente, FieldType.Numeric))
				_fv.Add(New CLS_FieldValues(C_FIELD_VALUE_AGRUPACION_ID, .AgrupacionId, FieldType.Numeric))
			End With

			' Sends the book name, the field list, Nothing for the fourth argument, the record Id
			' as key and the caller's transaction.
			Dim _result As Integer = UpdateinBook(Book_Name, _fv, Nothing, ComprobanteInfo.Id, Transaction)
			' The book id is set on the record whatever the update returns.
			ComprobanteInfo.ComprobanteBookId = _numero_libro
			' A positive result yields the record Id, anything else yields 0. IIf returns Object,
			' which is converted to Integer.
			Return IIf(_result > 0, ComprobanteInfo.Id, 0)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' The default #12:00:00 AM# equals the Date default value, so an omitted date makes the test
	''' below false and InvoiceDate picks the period.
	''' </summary>
	Public Function Update(ByVal ComprobanteInfo As CLS_ComprobanteInfo, ByVal Transaction As CLS_SqlCommandWithTransaction,
			   Optional ByVal Fechafacturacion As Date = #12:00:00 AM#) As Integer
		Try
			Dim year As String
			Dim month As String
			If (Fechafacturacion <> Nothing) Then
				' "0000" pads the year to four digits.
				year = Format(Fechafacturacion.Year, "0000")
				' Months below 10 get a leading zero, so 3 becomes "03" and 11 stays "11". The
				' book name therefore always ends in six digits.
				month = IIf(Fechafacturacion.Month < 10, String.Format("0{0}", Fechafacturacion.Month), Fechafacturacion.Month.ToString())
			Else
				year = Format(ComprobanteInfo.InvoiceDate.Year, "0000")
				month = IIf(ComprobanteInfo.InvoiceDate.Month < 10, String.Format("0{0}", ComprobanteInfo.InvoiceDate.Month), ComprobanteInfo.InvoiceDate.Month.ToString())
			End If
			' The book name is the prefix, then year, then month.
			Dim bookname As String = String.Format("{0}{1}{2}", C_DOCUMENT_NAME_COMPROBANTE, year, month)
			' The pre-2010 test always reads InvoiceDate, even when Fechafacturacion chose the
			' period. An old invoice goes to the base book either way.
			If (ComprobanteInfo.InvoiceDate.Year < 2010) Then
				bookname = C_DOCUMENT_NAME_COMPROBANTE
			End If
			' Hands off to the book-name overload with the caller's transaction.
			Return Update(ComprobanteInfo, bookname, Transaction)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Derives the book name only from InvoiceDate, with the same padding and pre-2010 rule, and
	''' passes no transaction.
	''' </summary>
	Public Function Update(ComprobanteInfo As CLS_ComprobanteInfo) As Integer
		Try
			Dim _bookname As String
			Dim year As String = Format(ComprobanteInfo.InvoiceDate.Year, "0000")
			Dim month As String = IIf(ComprobanteInfo.InvoiceDate.Month < 10, String.Format("0{0}", ComprobanteInfo.InvoiceDate.Month), ComprobanteInfo.InvoiceDate.Month.ToString())
			_bookname = String.Format("{0}{1}{2}", C_DOCUMENT_NAME_COMPROBANTE, year, month)
			If (ComprobanteInfo.InvoiceDate.Year < 2010) Then
				_bookname = C_DOCUMENT_NAME_COMPROBANTE
			End If
			' Calls Update with just the record and the derived book name.
			Return Update(ComprobanteInfo, _bookname)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

End Class
End Namespace
