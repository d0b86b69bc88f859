' Three shared functions turn a CFDI invoice XML file into a CLS_gComprobanteInfo for the
' gComprobante table. Each one reads the file text, strips the addenda and complementos nodes with
' instance helpers of CLS_IoXMLBAL, and loads the result into an inferred DataSet. It also works
' from a typed Comprobante object, either loaded from the same file or passed in. Header, issuer
' and receiver fields come from the typed object. The timbre fields, where used, come from the
' DataSet table "TimbreFiscalDigital", and one detail item is built per row of the DataSet table
' "Concepto". When a caller passes its own gComprobanteInfo it is filled in place and returned, so
' any field a function does not assign keeps the caller's value.
Imports System.Xml
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.Modules
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Namespace BusinessLayer
Partial Public Class CLS_IoXMLBAL

#Region " Métodos "

#Region " Públicos "

    ''' <summary>
    ''' Crea objeto comprobante para la tabla gComprobante
    ''' </summary>
    ''' <param name="gComprobanteInfo">Comprobante origen</param>
    ''' <param name="FullFileName">Path del XML origen a transformar en objeto comprobante</param>
    ''' <param name="Id">Id maestro de la tabla RoutingCFDI</param>
    ''' <returns>Un objeto comprobante con información del traductor de Guardata</returns>
    Public Shared Function CreategComprobanteObject(ByVal gComprobanteInfo As CLS_gComprobanteInfo, ByVal FullFileName As String, ByVal Id As Integer) As CLS_gComprobanteInfo
        ' Generica only carries the XML text between the read, the two node-removal helpers and
        ' the DataSet load, and IoXML is a fresh instance used for those helper calls.
        Dim Generica As New CLS_ComprobanteInfo
        Dim IoXML As New CLS_IoXMLBAL
        Try
            ' Every "|" becomes "ç" and the class attribute is rewritten as an inline style before
            ' parsing. This changed text feeds only the DataSet; the typed Comprobante below is
            ' loaded from the file itself and does not see these replacements.
            Generica.CFDXML = IoXML.ReadTextFile(FullFileName, Nothing).Replace("|", "ç").Replace("class=""valign-top""", "style=""white-space: nowrap; vertical-align: top; """)
            ' Both removals act on Generica.CFDXML and must run before the StringReader is
            ' created, since the reader captures the text as it is at that moment.
            IoXML.RemoveAddendaNode(Generica)
            IoXML.RemoveComplementosNode(Generica)
            'Modificaicon de adenda antes de deserializar
            Dim reader As New IO.StringReader(Generica.CFDXML)
            ' A Nothing argument yields a new object; a non-null one is mutated and returned, so
            ' the caller sees partial changes if a later line throws.
            If gComprobanteInfo Is Nothing Then
                gComprobanteInfo = New CLS_gComprobanteInfo
            End If
            '20120919 Transladar a una lista. esto debido a que es probable que traiga cero a n conceptos, y no deberia presentar un error.
            Dim dt As New DataSet
            ' ReadXml infers tables from element names, so nested Concepto elements become a
            ' "Concepto" table and the timbre element becomes "TimbreFiscalDigital". Attributes
            ' absent from every element of a kind produce no column at all.
            dt.ReadXml(reader)
            ' The file is read a second time here, independently of the text loaded into the
            ' DataSet, so the typed object still contains any addenda or complementos nodes.
            Dim Comprobante As cfdv3_2.Comprobante = cfdv3_2.Comprobante.LoadFromFile(FullFileName)
            Dim Detalle As New List(Of CLS_gComprobanteDetalleInfo)
            Dim Concepto As CLS_gComprobanteDetalleInfo
            '20120919 Transladar a una lista. esto debido a que es probable que traiga cero a n conceptos, y no deberia presentar un error.

            'Verificar que exista la columna, debido a que son cfd's. validaciones cfd
            Dim ColumnBoolean As Boolean
            ' Serie is normalised to an empty string so the destination never receives Nothing for
            ' it; this also changes the typed object, which is discarded at the end.
            If Comprobante.serie Is Nothing Then Comprobante.serie = String.Empty
            If gComprobanteInfo Is Nothing Then
                gComprobanteInfo = New CLS_gComprobanteInfo
            End If

            With gComprobanteInfo
                .CondicionesDePago = Comprobante.condicionesDePago
                .Descuento = Convert.ToDouble(Comprobante.descuento)
                .EmisorCalle = Comprobante.Emisor.DomicilioFiscal.calle
                .EmisorCodigoPostal = Comprobante.Emisor.DomicilioFiscal.codigoPostal
                .EmisorColonia = Comprobante.Emisor.DomicilioFiscal.colonia
                .EmisorEstado = Comprobante.Emisor.DomicilioFiscal.estado
                .EmisorMunicipio = Comprobante.Emisor.DomicilioFiscal.municipio
                .EmisorNoExterior = Comprobante.Emisor.DomicilioFiscal.noExterior
                .EmisorPais = Comprobante.Emisor.DomicilioFiscal.pais
                .EmisorRazonSocial = Comprobante.Emisor.nombre
                .EmisorRFC = Comprobante.Emisor.rfc
                ' Emisor.DomicilioFiscal is dereferenced without a check, so a document lacking
                ' that node throws a NullReferenceException before any stamp data is read.
                .InvoiceDate = Comprobante.fecha
                ' This line and the other stamp lines below need a table named
                ' "TimbreFiscalDigital" with at least one row. If the table is missing,
                ' Tables returns Nothing and the access throws. If it has no rows, Rows(0) throws.
                ' CDate parses the text with the current culture settings.
                .FechaTimbrado = CDate(dt.Tables("TimbreFiscalDigital").Rows(0).Item("FechaTimbrado").ToString)
                .Folio = Comprobante.folio
                .FormaDePago = Comprobante.formaDePago
                ' Id is stored as the master key, linking this comprobante to the routing record
                ' that supplied it.
                .IdgMaestra = Id
                ' Only the first traslado's importe is taken. With traslados of 16.00 and 8.00,
                ' Iva becomes 16.00; with none, Iva keeps whatever the incoming object held.
                If Comprobante.Impuestos.Traslados.Count > 0 Then .Iva = Convert.ToDouble(Comprobante.Impuestos.Traslados(0).importe)
                .NoCertificadoSAT = dt.Tables("TimbreFiscalDigital").Rows(0).Item("noCertificadoSAT").ToString
                ' When the receiver has no Domicilio, the seven address fields are skipped and
                ' keep their previous values, not being cleared.
                If Comprobante.Receptor.Domicilio IsNot Nothing Then
                    .ReceptorCalle = Comprobante.Receptor.Domicilio.calle
                    .ReceptorCodigoPostal = Comprobante.Receptor.Domicilio.codigoPostal
                    .ReceptorColonia = Comprobante.Receptor.Domicilio.colonia
                    .ReceptorEstado = Comprobante.Receptor.Domicilio.estado
                    .ReceptorMunicipio = Comprobante.Receptor.Domicilio.municipio
                    .ReceptorNoExterior = Comprobante.Receptor.Domicilio.noExterior
                    .ReceptorPais = Comprobante.Receptor.Domicilio.pais
                End If
                .ReceptorRazonSocial = Comprobante.Receptor.nombre
                .ReceptorRFC = Comprobante.Receptor.rfc
                .SelloCFD = dt.Tables("TimbreFiscalDigital").Rows(0).Item("selloCFD").ToString
                .SelloSAT = dt.Tables("TimbreFiscalDigital").Rows(0).Item("selloSAT").ToString
                .Serie = Comprobante.serie
                .Subtotal = Convert.ToDouble(Comprobante.subTotal)
                .Total = Convert.ToDouble(Comprobante.total)
                .UUID = dt.Tables("TimbreFiscalDigital").Rows(0).Item("UUID").ToString
                ' There is one detail per Concepto row, so zero rows give an empty
                ' list. The table itself must exist, or this line throws.
                For Each r As DataRow In dt.Tables("Concepto").Rows
                    ' A new detail object per row keeps items independent; reusing one instance
                    ' would make every list entry point to the last row.
                    Concepto = New CLS_gComprobanteDetalleInfo
                    '#NoIdentificacion
                    ColumnBoolean = dt.Tables("Concepto").Columns.Contains("NoIdentificacion")
                    ' The Boolean is turned into "True" or "False" and back to Boolean by the If,
                    ' so the test follows Contains. The check is per column, not per row: if two
                    ' of three Concepto elements carry NoIdentificacion, the column exists and the
                    ' third row reads DBNull, which ToString turns into an empty string.
                    If ColumnBoolean.ToString Then Concepto.NoIdentificacion = r("NoIdentificacion").ToString
                    '#Cantidad
                    ColumnBoolean = dt.Tables("Concepto").Columns.Contains("cantidad")
                    ' If no Concepto in the document has a cantidad attribute the column is
                    ' absent, the assignment is skipped and Cantidad keeps the constructor
                    ' default.
                    If ColumnBoolean.ToString Then Concepto.Cantidad = r("cantidad").ToString
                    '#Descripcion
                    ColumnBoolean = dt.Tables("Concepto").Columns.Contains("descripcion")
                    If ColumnBoolean.ToString Then Concepto.Descripcion = r("descripcion").ToString
                    '#Importe
                    ColumnBoolean = dt.Tables("Concepto").Columns.Contains("importe")
                    If ColumnBoolean.ToString Then Concepto.Importe = r("importe").ToString
                    '#Unidad
                    ColumnBoolean = dt.Tables("Concepto").Columns.Contains("unidad")
                    If ColumnBoolean.ToString Then Concepto.Unidad = r("unidad").ToString
                    '#valorUnitario
                    ColumnBoolean = dt.Tables("Concepto").Columns.Contains("valorUnitario")
                    If ColumnBoolean.ToString Then Concepto.valorUnitario = r("valorUnitario").ToString
                    'TRASLADO
                    Concepto.Tras_Base = 0
                    ' All transfer and withholding tax fields are reset to zero or empty on every
                    ' item; per-concept taxes are not read from the XML in this function.
                    Concepto.Tras_Impuesto = String.Empty
                    Concepto.Tras_TipoFactor = String.Empty
                    Concepto.Tras_TasaoCuota = 0
                    Concepto.Tras_Importe = 0
                    'Retencion
                    Concepto.Ret_Base = 0
                    Concepto.Ret_Impuesto = String.Empty
                    Concepto.Ret_TipoFactor = String.Empty
                    Concepto.Ret_TasaoCuota = 0
                    Concepto.Ret_Importe = 0
                    ' Items are appended in DataTable row order, which follows the order of the
                    ' Concepto elements in the file.
                    Detalle.Add(Concepto)
                Next
                ' Detalle is replaced, not merged, so any detail list on an incoming object is
                ' discarded.
                .Detalle = Detalle
            End With
            Return gComprobanteInfo
        Catch ex As Exception
            ' Any failure from reading, parsing or missing tables and rows propagates to the
            ' caller; no partial object is returned, though a passed-in object may already be
            ' modified.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Crea objeto comprobante para la tabla gComprobante
    ''' para los objetos tipo cfdv2_2
    ''' </summary>
    ''' <param name="gComprobanteInfo">Comprobante origen</param>
    ''' <param name="FullFileName">Path del XML origen a transformar en objeto comprobante</param>
    ''' <param name="Id">Id maestro de la tabla RoutingCFDI</param>
    ''' <returns>Un objeto comprobante con información del traductor de Guardata</returns>
    Public Shared Function CreategComprobanteObject2_2(ByVal gComprobanteInfo As CLS_gComprobanteInfo, ByVal FullFileName As String, ByVal Id As Integer) As CLS_gComprobanteInfo
        ' Same flow as the version above but for cfdv2_2 documents, which carry no timbre, so no
        ' stamp table is read.
        Dim Generica As New CLS_ComprobanteInfo
        Dim IoXML As New CLS_IoXMLBAL
        Try
            ' Unlike the cfdv3_2 path, the text is used as read, with no character or attribute
            ' replacement before the DataSet load.
            Generica.CFDXML = IoXML.ReadTextFile(FullFileName, Nothing)
            IoXML.RemoveAddendaNode(Generica)
            IoXML.RemoveComplementosNode(Generica)
            Dim reader As New IO.StringReader(Generica.CFDXML)
            If gComprobanteInfo Is Nothing Then
                gComprobanteInfo = New CLS_gComprobanteInfo
            End If
            Dim dt As New DataSet
            ' The DataSet here is used only for the Concepto rows; every header value comes from
            ' the typed cfdv2_2 object.
            dt.ReadXml(reader)
            ' The typed object is again loaded straight from the file, separately from the
            ' stripped text in the DataSet.
            Dim Comprobante As cfdv2_2.Comprobante = cfdv2_2.Comprobante.LoadFromFile(FullFileName)
            Dim Detalle As New List(Of CLS_gComprobanteDetalleInfo)
            Dim Concepto As CLS_gComprobanteDetalleInfo
            '20120919 Transladar a una lista. esto debido a que es probable que traiga cero a n conceptos, y no deberia presentar un error.

            '20121112 Implementar validacion para verificar que exista la columna en cada node de la estructura.
            Dim Columnboolean As Boolean
            ' Serie is set to an empty string when absent, so the Serie assignment below never
            ' stores Nothing.
            If Comprobante.serie Is Nothing Then Comprobante.serie = String.Empty
            If gComprobanteInfo Is Nothing Then
                gComprobanteInfo = New CLS_gComprobanteInfo
            End If

            With gComprobanteInfo
                .CondicionesDePago = Comprobante.condicionesDePago
                .Descuento = Convert.ToDouble(Comprobante.descuento)
                .EmisorCalle = Comprobante.Emisor.DomicilioFiscal.calle
                .EmisorCodigoPostal = Comprobante.Emisor.DomicilioFiscal.codigoPostal
                .EmisorColonia = Comprobante.Emisor.DomicilioFiscal.colonia
                .EmisorEstado = Comprobante.Emisor.DomicilioFiscal.estado
                .EmisorMunicipio = Comprobante.Emisor.DomicilioFiscal.municipio
                .EmisorNoExterior = Comprobante.Emisor.DomicilioFiscal.noExterior
                .EmisorPais = Comprobante.Emisor.DomicilioFiscal.pais
                .EmisorRazonSocial = Comprobante.Emisor.nombre
                .EmisorRFC = Comprobante.Emisor.rfc
                .InvoiceDate = Comprobante.fecha
                ' With no stamp data available, the stamping date is copied from the invoice date.
                ' NoCertificadoSAT, SelloCFD, SelloSAT and UUID are never assigned here and keep
                ' their incoming or default values.
                .FechaTimbrado = .InvoiceDate
                .Folio = Comprobante.folio
                .FormaDePago = Comprobante.formaDePago
                .IdgMaestra = Id
                ' As in the cfdv3_2 path, only the first traslado's importe becomes Iva, and Iva
                ' is left untouched when the list is empty.
                If Comprobante.Impuestos.Traslados.Count > 0 Then .Iva = Convert.ToDouble(Comprobante.Impuestos.Traslados(0).importe)

                ' Receiver address fields are copied only when Domicilio exists; Receptor itself
                ' is assumed non-null.
                If Comprobante.Receptor.Domicilio IsNot Nothing Then
                    .ReceptorCalle = Comprobante.Receptor.Domicilio.calle
                    .ReceptorCodigoPostal = Comprobante.Receptor.Domicilio.codigoPostal
                    .ReceptorColonia = Comprobante.Receptor.Domicilio.colonia
                    .ReceptorEstado = Comprobante.Receptor.Domicilio.estado
                    .ReceptorMunicipio = Comprobante.Receptor.Domicilio.municipio
                    .ReceptorNoExterior = Comprobante.Receptor.Domicilio.noExterior
                    .ReceptorPais = Comprobante.Receptor.Domicilio.pais
                End If
                .ReceptorRazonSocial = Comprobante.Receptor.nombre
                .ReceptorRFC = Comprobante.Receptor.rfc
                .Serie = Comprobante.serie
                .Subtotal = Convert.ToDouble(Comprobante.subTotal)
                .Total = Convert.ToDouble(Comprobante.total)

                ' The table "Concepto" must exist. Zero rows give an empty Detalle
                ' list.
                For Each r As DataRow In dt.Tables("Concepto").Rows
                    ' Each row gets its own detail object so list entries stay distinct.
                    Concepto = New CLS_gComprobanteDetalleInfo
                    '#NoIdentificacion
                    Columnboolean = dt.Tables("Concepto").Columns.Contains("NoIdentificacion")
                    ' The column test is repeated for every row although the columns are fixed per
                    ' table; a column missing from the whole document leaves that property at its
                    ' default.
                    If Columnboolean.ToString Then Concepto.NoIdentificacion = r("NoIdentificacion").ToString
                    '#Cantidad
                    Columnboolean = dt.Tables("Concepto").Columns.Contains("cantidad")
                    If Columnboolean.ToString Then Concepto.Cantidad = r("cantidad").ToString
                    '#Descripcion
                    Columnboolean = dt.Tables("Concepto").Columns.Contains("descripcion")
                    If Columnboolean.ToString Then Concepto.Descripcion = r("descripcion").ToString
                    '#Importe
                    Columnboolean = dt.Tables("Concepto").Columns.Contains("importe")
                    If Columnboolean.ToString Then Concepto.Importe = r("importe").ToString
                    '#Unidad
                    Columnboolean = dt.Tables("Concepto").Columns.Contains("unidad")
                    If Columnboolean.ToString Then Concepto.Unidad = r("unidad").ToString
                    '#valorUnitario
                    Columnboolean = dt.Tables("Concepto").Columns.Contains("valorUnitario")
                    If Columnboolean.ToString Then Concepto.valorUnitario = r("valorUnitario").ToString
                    'TRASLADO
                    Concepto.Tras_Base = 0
                    ' Per-item taxes are zeroed or emptied for every concept, matching the cfdv3_2
                    ' file-based path.
                    Concepto.Tras_Impuesto = String.Empty
                    Concepto.Tras_TipoFactor = String.Empty
                    Concepto.Tras_TasaoCuota = 0
                    Concepto.Tras_Importe = 0
                    'Retencion
                    Concepto.Ret_Base = 0
                    Concepto.Ret_Impuesto = String.Empty
                    Concepto.Ret_TipoFactor = String.Empty
                    Concepto.Ret_TasaoCuota = 0
                    Concepto.Ret_Importe = 0
                    Detalle.Add(Concepto)
                Next
                ' The built list, possibly empty, replaces any previous Detalle.
                .Detalle = Detalle
            End With
            Return gComprobanteInfo
        Catch ex As Exception
            ' Exceptions reach the caller unchanged in type; a caller-supplied object may already
            ' be partly filled.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Crear un objeto comprobante para la tabla de gComprobante
    ''' </summary>
    ''' <param name="gComprobanteInfo">Comprobante origen</param>
    ''' <param name="Comprobante">Objeto comprobante que proviene de la serialización del XML</param>
    ''' <param name="FullFileName">Nombre del archivo XML</param>
    ''' <returns>Objeto comprobante con información del traductor Guardata</returns>
    ''' <remarks>
    ''' Se creo la función para cfdv3_2
    ''' </remarks>
    Public Shared Function CreategComprobanteObject(ByVal gComprobanteInfo As CLS_gComprobanteInfo, ByVal Comprobante As cfdv3_2.Comprobante, ByVal FullFileName As String) As CLS_gComprobanteInfo
        ' This overload takes an already deserialized cfdv3_2 Comprobante and reads the file only
        ' for the DataSet, so the typed object and the file must describe the same document.
        Dim Generica As New CLS_ComprobanteInfo
        Dim IoXML As New CLS_IoXMLBAL
        Try
            ' No "|" or class replacement is applied here, unlike the file-only cfdv3_2 overload.
            Generica.CFDXML = IoXML.ReadTextFile(FullFileName, Nothing)
            IoXML.RemoveAddendaNode(Generica)
            IoXML.RemoveComplementosNode(Generica)
            Dim reader As New IO.StringReader(Generica.CFDXML)
            If gComprobanteInfo Is Nothing Then
                gComprobanteInfo = New CLS_gComprobanteInfo
            End If
            Dim dt As New DataSet
            dt.ReadXml(reader)
            ' IIf evaluates both branches and returns Object; the net effect is Nothing becoming
            ' an empty string, written back into the caller's Comprobante.
            Comprobante.serie = IIf(Comprobante.serie IsNot Nothing, Comprobante.serie, String.Empty)
            If gComprobanteInfo Is Nothing Then
                gComprobanteInfo = New CLS_gComprobanteInfo
            End If
            With gComprobanteInfo
                .CondicionesDePago = Comprobante.condicionesDePago
                .Descuento = Convert.ToDouble(Comprobante.descuento)
                .EmisorCalle = Comprobante.Emisor.DomicilioFiscal.calle
                .EmisorCodigoPostal = Comprobante.Emisor.DomicilioFiscal.codigoPostal
                .EmisorColonia = Comprobante.Emisor.DomicilioFiscal.colonia
                .EmisorEstado = Comprobante.Emisor.DomicilioFiscal.estado
                .EmisorMunicipio = Comprobante.Emisor.DomicilioFiscal.municipio
                .EmisorNoExterior = Comprobante.Emisor.DomicilioFiscal.noExterior
                .EmisorPais = Comprobante.Emisor.DomicilioFiscal.pais
                .EmisorRazonSocial = Comprobante.Emisor.nombre
                .EmisorRFC = Comprobante.Emisor.rfc
                ' Emisor.DomicilioFiscal must be present on the passed object, or this line and
                ' the ones before it throw.
                .InvoiceDate = Comprobante.fecha
                ' This needs the "TimbreFiscalDigital" table with at least one row, or
                ' it throws. The same applies to the certificate, seal and UUID lines below.
                .FechaTimbrado = CDate(dt.Tables("TimbreFiscalDigital").Rows(0).Item("FechaTimbrado").ToString)
                .Folio = Comprobante.folio
                .FormaDePago = Comprobante.formaDePago
                ' No master Id is supplied to this overload, so IdgMaestra is always stored as 0.
                .IdgMaestra = 0
                ' Iva takes the first traslado only and is left as it was when there are none.
                If Comprobante.Impuestos.Traslados.Count > 0 Then .Iva = Convert.ToDouble(Comprobante.Impuestos.Traslados(0).importe)
                .NoCertificadoSAT = dt.Tables("TimbreFiscalDigital").Rows(0).Item("noCertificadoSAT").ToString

                If Comprobante.Receptor.Domicilio IsNot Nothing Then
                    .ReceptorCalle = Comprobante.Receptor.Domicilio.calle
                    .ReceptorCodigoPostal = Comprobante.Receptor.Domicilio.codigoPostal
                    .ReceptorColonia = Comprobante.Receptor.Domicilio.colonia
                    .ReceptorEstado = Comprobante.Receptor.Domicilio.estado
                    .ReceptorMunicipio = Comprobante.Receptor.Domicilio.municipio
                    .ReceptorNoExterior = Comprobante.Receptor.Domicilio.noExterior
                    .ReceptorPais = Comprobante.Receptor.Domicilio.pais
                End If
                .ReceptorRazonSocial = Comprobante.Receptor.nombre
                .ReceptorRFC = Comprobante.Receptor.rfc
                .SelloCFD = dt.Tables("TimbreFiscalDigital").Rows(0).Item("selloCFD").ToString
                .SelloSAT = dt.Tables("TimbreFiscalDigital").Rows(0).Item("selloSAT").ToString
                .Serie = Comprobante.serie
                .Subtotal = Convert.ToDouble(Comprobante.subTotal)
                .Total = Convert.ToDouble(Comprobante.total)
                .UUID = dt.Tables("TimbreFiscalDigital").Rows(0).Item("UUID").ToString
                ' Detalle and Concepto are local to the With block here, but the resulting list
                ' has the same shape as in the other two functions.
                Dim Detalle As New List(Of CLS_gComprobanteDetalleInfo)
                Dim Concepto As CLS_gComprobanteDetalleInfo
                For Each r As DataRow In dt.Tables("Concepto").Rows
                    Concepto = New CLS_gComprobanteDetalleInfo
                    '#NoIdentificacion
                    Dim ColumnBoolean As Boolean
                    ColumnBoolean = dt.Tables("Concepto").Columns.Contains("NoIdentificacion")
                    ' Same column-exists test as elsewhere. Rows lacking an attribute whose column
                    ' exists read DBNull, which becomes an empty string.
                    If ColumnBoolean.ToString Then Concepto.NoIdentificacion = r("NoIdentificacion").ToString
                    '#Cantidad
                    ColumnBoolean = dt.Tables("Concepto").Columns.Contains("cantidad")
                    If ColumnBoolean.ToString Then Concepto.Cantidad = r("cantidad").ToString
                    '#Descripcion
                    ColumnBoolean = dt.Tables("Concepto").Columns.Contains("descripcion")
                    If ColumnBoolean.ToString Then Concepto.Descripcion = r("descripcion").ToString
                    '#Importe
                    ColumnBoolean = dt.Tables("Concepto").Columns.Contains("importe")
                    If ColumnBoolean.ToString Then Concepto.Importe = r("importe").ToString
                    '#Unidad
                    ColumnBoolean = dt.Tables("Concepto").Columns.Contains("unidad")
                    If ColumnBoolean.ToString Then Concepto.Unidad = r("unidad").ToString
                    '#valorUnitario
                    ColumnBoolean = dt.Tables("Concepto").Columns.Contains("valorUnitario")
                    If ColumnBoolean.ToString Then Concepto.valorUnitario = r("valorUnitario").ToString
                    ' Transfer and withholding tax fields are not touched in this overload, so
                    ' each item keeps the values its constructor gives them.
                    Detalle.Add(Concepto)
                Next
                .Detalle = Detalle
            End With
            Return gComprobanteInfo
        Catch ex As Exception
            ' Failures, including a missing "Concepto" or "TimbreFiscalDigital" table, surface to
            ' the caller as exceptions.
            Throw ex
        End Try
    End Function

#End Region




#End Region

End Class
End Namespace
