' Reads a CFDI tax receipt XML file into one row of a caller-supplied DataTable and records an
' import log entry for it. GetXmlFileInfo strips addenda and complement nodes, reads the remaining
' text into a scratch DataSet only to learn its version, and then calls IsValid. IsValid re-reads
' the same text into the shared ActualDataSet and loads company data. The version branches parse
' typed objects from the file but take dates and the stamp complement from ActualDataSet, so
' IsValid must run first in every call. Failures end up on the row as STATUS 2 with a message, and
' the Finally block saves a log record in both import modes.
Imports System.IO
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.Dal
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports System.Xml.Linq
Imports System.Xml.XPath
Imports System.Xml
Imports System.Xml.Serialization
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv3_3
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv3_2
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv2_2
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdRetencionV1
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.Complementos
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.Multiempresa
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports Comprobante = LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_IoXMLBAL.ColumnasComprobante
Imports CLS_CompaniaInfo = LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo
Namespace BusinessLayer
Partial Public Class CLS_IoXMLBAL
    ''' <summary>
    ''' Connection string given to the CLS_BitacoraBAL that saves the import log. IsValid reads
    ''' company data through ConnectionString instead.
    ''' </summary>
    Private bx As String
    Private e As List(Of String)

    ''' <summary>
    ''' Returns a row built with dt's schema, filled according to the file's version attribute.
    ''' TipoFecha chooses which date drives PERIODO and MES, and status is copied to EXIST_EN_BASE.
    ''' BitacoraInfo is ByRef and comes back filled, or created here if the caller passed Nothing.
    ''' </summary>
    Overridable Function GetXmlFileInfo(ByVal TipoFecha As String, ByVal FilePath As String, ByVal ErrorPath As String, ByVal dt As DataTable, ByRef BitacoraInfo As CLS_BitacoraInfo, Optional ByVal status As Boolean = False) As DataRow

        ' NewRow gives a detached row with dt's columns. Nothing in this method adds it to dt.
        Dim dr As DataRow = dt.NewRow
        ' Created before the Try so the Finally block can save the log even when parsing fails.
        Dim bitacoraBAL As New CLS_BitacoraBAL With {.ConnectionString = bx}
        Dim ComprobanteInfo As New CLS_ComprobanteInfo
        'Lee el contenido del archivo
        ComprobanteInfo.CFDXML = ReadTextFile(FilePath, Nothing).Replace(ChrW(63279), "").Replace(ChrW(65279), "")
        'Elimina la etiqueta addenda
        RemoveAddendaNode(ComprobanteInfo)
        ' A separate instance strips the complements. Both strip steps rewrite
        ' ComprobanteInfo.CFDXML in place before it is parsed.
        Dim loadBAL As New CLS_IoXMLBAL
        'Elimna los complementos
        loadBAL.RemoveComplementosNode(ComprobanteInfo)

        'Creamos un objeto dataset temporal
        Dim sr2 As New StringReader(ComprobanteInfo.CFDXML)
        ' The scratch DataSet is used only to read the version attribute. Field values come from
        ' the typed loaders and from ActualDataSet.
        Dim tempDataSet As New DataSet

        'Intente hacer la carga masiva con el dataset actual
        Try
            ' A failed read is retried with the rename handler, as IsValid does. If the retry also
            ' fails, the Tables lookup below throws inside the main Try, so the row is still
            ' marked as an error.
            tempDataSet.ReadXml(sr2)
        Catch ex As Exception
            Try
                cont = 0
                sr2 = New StringReader(ComprobanteInfo.CFDXML)
                tempDataSet = New DataSet
                ' Tables_CollectionChanging is Shared and shares cont with IsValid, so cont is
                ' reset first to make the rename suffixes start at 1 for this read.
                AddHandler tempDataSet.Tables.CollectionChanging, AddressOf Tables_CollectionChanging
                tempDataSet.ReadXml(sr2)
            Catch
            End Try
        End Try

        Try
            ' IsValid fills Me.ActualDataSet and FacturakInfo, which the branches below depend on.
            ' Anything it throws is caught by the Catch at the end of this Try and turns the row
            ' into an error row.
            If Not IsValid(FilePath) Then

                Return Nothing
            End If

            ' The branches compare the version as text against VERSION_19, VERSION_32 and
            ' VERSION_33. If no constant matches, the row keeps only DBNull values and the log
            ' falls back to its placeholder texts.
            If tempDataSet.Tables(TableNames.ComprobanteTable).Rows(0)(Comprobante.VERSION).ToString() = cfdv2_2Comprobante.VERSION_19 Then

                dr.BeginEdit()
                dr(Comprobante.ARCHIVO) = FilePath
                dr(Comprobante.NOMBRE) = FilePath.Split("\"c).Last
                Dim xdoc As XDocument = XDocument.Load(FilePath)
                If xdoc IsNot Nothing Then
                    ' The root name is upper-cased before comparing, so any casing of the
                    ' retention root matches. For a retention document only FOLIO is filled.
                    If String.Equals(xdoc.Root.Name.LocalName.ToUpper, EtiquetaRetenciones) Then
                        Dim cfdiRetencion As Retenciones = Retenciones.LoadFromFile(FilePath)
                        dr(Comprobante.FOLIO) = cfdiRetencion.FolioInt
                    Else
                        Dim cfdiVersion2_2 As New cfdv2_2.Comprobante
                        Try
                            ' Any load failure is replaced by one generic message, and that
                            ' message is what ends up in MESSAGE_ERROR.
                            cfdiVersion2_2 = cfdv2_2.Comprobante.LoadFromFile(FilePath)
                        Catch ex As Exception
                            Throw New Exception("Versión de archivo no soportado")
                        End Try

                        If cfdiVersion2_2.serie Is Nothing Then
                            cfdiVersion2_2.serie = String.Empty
                        End If

                        ' Loads the file a second time through the path overload at the end of
                        ' this class.
                        dr(Comprobante.ORIGEN) = GetComprobanteOrigen2_2(FilePath)
                        dr(Comprobante.TIPO_COMPROBANTE) = cfdiVersion2_2.tipoDeComprobante
                        dr(Comprobante.SERIE) = cfdiVersion2_2.serie
                        dr(Comprobante.FOLIO) = IIf(IsNothing(cfdiVersion2_2.folio), String.Empty, cfdiVersion2_2.folio)
                        ' 2.2 files carry no stamp, so the stamp date copies the invoice date, and
                        ' PERIODO and MES always come from the invoice date whatever TipoFecha
                        ' says.
                        dr(Comprobante.FECHA_FACTURA) = ActualDataSet.Tables(TableNames.ComprobanteTable).Rows(0)(Comprobante.FECHA)
                        dr(Comprobante.FECHA_TIMBRADO) = dr(Comprobante.FECHA_FACTURA)
                        dr(Comprobante.FISCAL_EMISOR) = cfdiVersion2_2.Emisor.rfc
                        dr(Comprobante.FISCAL_RECEPTOR) = cfdiVersion2_2.Receptor.rfc
                        dr(Comprobante.SUBTOTAL) = cfdiVersion2_2.subTotal
                        dr(Comprobante.TOTAL) = cfdiVersion2_2.total

                        ' Only the first transfer's amount is taken as IVA in this version.
                        If cfdiVersion2_2.Impuestos.Traslados.Count > 0 Then
                            dr(Comprobante.IVA) = cfdiVersion2_2.Impuestos.Traslados(0).importe
                        Else
                            dr(Comprobante.IVA) = 0
                        End If

                        ' The column value is converted implicitly to Date. A value that cannot
                        ' convert throws into the outer Catch.
                        Dim fecha As Date = dr(Comprobante.FECHA_FACTURA)
                        ' Stores the full original file text, including addenda and complements,
                        ' not the stripped CFDXML.
                        dr(Comprobante.XML) = ReadTextFile(FilePath, Nothing)
                        dr(Comprobante.NOMBRE_EMISOR) = cfdiVersion2_2.Emisor.nombre
                        dr(Comprobante.NOMBRE_RECEPTOR) = cfdiVersion2_2.Receptor.nombre
                        dr(Comprobante.PERIODO) = fecha.Year
                        dr(Comprobante.MES) = GetMonthName(fecha)
                        dr(Comprobante.MONEDA) = IIf(Not String.IsNullOrEmpty(cfdiVersion2_2.Moneda), cfdiVersion2_2.Moneda, String.Empty)
                        dr(Comprobante.TIPO_DE_CAMBIO) = cfdiVersion2_2.TipoCambio
                        dr(Comprobante.FORMA_PAGO) = IIf(Not String.IsNullOrEmpty(cfdiVersion2_2.formaDePago), cfdiVersion2_2.formaDePago, String.Empty)
                        dr(Comprobante.METODOPAGO) = IIf(Not String.IsNullOrEmpty(cfdiVersion2_2.metodoDePago), cfdiVersion2_2.metodoDePago, String.Empty)
                        dr(Comprobante.STATUS) = 1
                        ' Writes the numeric version, not the text that was compared.
                        dr(Comprobante.VERSION) = 2.2
                        dr(Comprobante.EXIST_EN_BASE) = status
                    End If
                End If
            End If

            If tempDataSet.Tables(TableNames.ComprobanteTable).Rows(0)(Comprobante.VERSION).ToString() = cfdv3_3Comprobante.VERSION_32 Then

                dr.BeginEdit()
                dr(Comprobante.ARCHIVO) = FilePath
                dr(Comprobante.NOMBRE) = FilePath.Split("\"c).Last
                Dim xdoc As XDocument = XDocument.Load(FilePath)
                If xdoc IsNot Nothing Then
                    If String.Equals(xdoc.Root.Name.LocalName.ToUpper, EtiquetaRetenciones) Then
                        Dim cfdiRetencion As Retenciones = Retenciones.LoadFromFile(FilePath)
                        dr(Comprobante.FOLIO) = cfdiRetencion.FolioInt
                    Else
                        Dim cfdiVersion3_2 As New cfdv3_2.Comprobante
                        Try
                            cfdiVersion3_2 = cfdv3_2.Comprobante.LoadFromFile(FilePath)

                            ' The 3.2 complement nodes are copied into an empty 3.3 object so the
                            ' same GetComercioExterior call serves both versions. A failure here
                            ' also reports "Versión de archivo no soportado".
                            Dim auxComprobanteVersion3_3 As New cfdv3_3.Comprobante
                            auxComprobanteVersion3_3.Complemento.Any = cfdiVersion3_2.Complemento.Any
                            Dim gMaestraDal As New CLS_gMaestraDAL
                            ComplementoComercioExteriorInfoFile = gMaestraDal.GetComercioExterior(auxComprobanteVersion3_3)
                        Catch ex As Exception
                            Throw New Exception("Versión de archivo no soportado")
                        End Try

                        If cfdiVersion3_2.serie Is Nothing Then
                            cfdiVersion3_2.serie = String.Empty
                        End If

                        dr(Comprobante.ORIGEN) = GetComprobanteOrigen(FilePath)
                        dr(Comprobante.TIPO_COMPROBANTE) = cfdiVersion3_2.tipoDeComprobante
                        dr(Comprobante.SERIE) = cfdiVersion3_2.serie
                        dr(Comprobante.FOLIO) = IIf(IsNothing(cfdiVersion3_2.folio), String.Empty, cfdiVersion3_2.folio)
                        ' For 3.2 and 3.3 a stamp complement table in ActualDataSet is required,
                        ' and only its first row is read.
                        If ActualDataSet.Tables.Contains(TableNames.ComplementoFlatTable) Then
                            dr(Comprobante.FECHA_TIMBRADO) = ActualDataSet.Tables(TableNames.ComplementoFlatTable).Rows(0)(Comprobante.FECHA_TIMBRADO)
                            dr(Comprobante.CERTIFICADO_SAT) = ActualDataSet.Tables(TableNames.ComplementoFlatTable).AsEnumerable()(0)(Comprobante.CERTIFICADO_SAT)
                        Else
                            Throw New Exception("El Archivo no contiene complemento de timbre")
                        End If

                        dr(Comprobante.FECHA_FACTURA) = ActualDataSet.Tables(TableNames.ComprobanteTable).Rows(0)(Comprobante.FECHA)
                        dr(Comprobante.FISCAL_EMISOR) = cfdiVersion3_2.Emisor.rfc
                        dr(Comprobante.FISCAL_RECEPTOR) = cfdiVersion3_2.Receptor.rfc
                        dr(Comprobante.SUBTOTAL) = cfdiVersion3_2.subTotal
                        dr(Comprobante.TOTAL) = cfdiVersion3_2.total

                        If cfdiVersion3_2.Impuestos.Traslados.Count > 0 Then
                            dr(Comprobante.IVA) = cfdiVersion3_2.Impuestos.Traslados(0).importe
                        Else
                            dr(Comprobante.IVA) = 0
                        End If

                        ' Any failure assigning the retained-tax total is ignored, and the column
                        ' keeps its previous value.
                        Try
                            dr(Comprobante.IMPUESTO_RETENIDO) = cfdiVersion3_2.Impuestos.totalImpuestosRetenidos
                        Catch
                        End Try


                        Dim fecha As Date
                        ' An empty or Nothing TipoFecha, or one equal to TablaFecha, uses the
                        ' stamp date; any other value uses the invoice date. For example, with an
                        ' empty TipoFecha, a receipt invoiced late in December but stamped in
                        ' January gets January's year and month.
                        If String.Compare(TipoFecha, TablaFecha) = 0 Then
                            fecha = dr(Comprobante.FECHA_TIMBRADO)
                        ElseIf String.IsNullOrEmpty(TipoFecha) Then
                            fecha = dr(Comprobante.FECHA_TIMBRADO)
                        Else
                            fecha = dr(Comprobante.FECHA_FACTURA)
                        End If

                        dr(Comprobante.XML) = ReadTextFile(FilePath, Nothing)
                        dr(Comprobante.NOMBRE_EMISOR) = cfdiVersion3_2.Emisor.nombre
                        dr(Comprobante.NOMBRE_RECEPTOR) = cfdiVersion3_2.Receptor.nombre
                        dr(Comprobante.PERIODO) = fecha.Year
                        dr(Comprobante.MES) = GetMonthName(fecha)
                        dr(Comprobante.MONEDA) = IIf(Not String.IsNullOrEmpty(cfdiVersion3_2.Moneda), cfdiVersion3_2.Moneda, String.Empty)
                        dr(Comprobante.TIPO_DE_CAMBIO) = cfdiVersion3_2.TipoCambio
                        dr(Comprobante.FORMA_PAGO) = IIf(Not String.IsNullOrEmpty(cfdiVersion3_2.formaDePago), cfdiVersion3_2.formaDePago, String.Empty)
                        dr(Comprobante.METODOPAGO) = IIf(Not String.IsNullOrEmpty(cfdiVersion3_2.metodoDePago), cfdiVersion3_2.metodoDePago, String.Empty)
                        dr(Comprobante.STATUS) = 1
                        dr(Comprobante.VERSION) = 3.2
                        dr(Comprobante.EXIST_EN_BASE) = status

                    End If
                End If
            End If

            If tempDataSet.Tables(TableNames.ComprobanteTable).Rows(0)(Comprobante.VERSION).ToString() = cfdv3_3Comprobante.VERSION_33 Then

                dr.BeginEdit()
                dr(Comprobante.ARCHIVO) = FilePath
                dr(Comprobante.NOMBRE) = FilePath.Split("\"c).Last
                Dim xdoc As XDocument = XDocument.Load(FilePath)
                If xdoc IsNot Nothing Then
                    If String.Equals(xdoc.Root.Name.LocalName.ToUpper, EtiquetaRetenciones) Then
                        Dim cfdiRetencion As Retenciones = Retenciones.LoadFromFile(FilePath)
                        dr(Comprobante.FOLIO) = cfdiRetencion.FolioInt
                    Else
                        Dim cfdiVersion3_3 As New cfdv3_3.Comprobante
                        Try
                            cfdiVersion3_3 = cfdv3_3.Comprobante.LoadFromFile(FilePath)
                            Dim gMaestraDal As New CLS_gMaestraDAL
                            ComplementoComercioExteriorInfoFile = gMaestraDal.GetComercioExterior(cfdiVersion3_3)
                        Catch ex As Exception
                            Throw New Exception("Versión de archivo no soportado")
                        End Try

                        If cfdiVersion3_3.Serie Is Nothing Then
                            cfdiVersion3_3.Serie = String.Empty
                        End If

                        ' GetComprobanteOrigen3_3 receives the path and resolves the origin from
                        ' the file itself.
                        dr(Comprobante.ORIGEN) = GetComprobanteOrigen3_3(FilePath)
                        dr(Comprobante.TIPO_COMPROBANTE) = cfdiVersion3_3.TipoDeComprobante
                        dr(Comprobante.SERIE) = cfdiVersion3_3.Serie
                        dr(Comprobante.FOLIO) = IIf(IsNothing(cfdiVersion3_3.Folio), String.Empty, cfdiVersion3_3.Folio)
                        If ActualDataSet.Tables.Contains(TableNames.ComplementoFlatTable) Then
                            dr(Comprobante.FECHA_TIMBRADO) = ActualDataSet.Tables(TableNames.ComplementoFlatTable).Rows(0)(Comprobante.FECHA_TIMBRADO)
                            dr(Comprobante.CERTIFICADO_SAT) = ActualDataSet.Tables(TableNames.ComplementoFlatTable).AsEnumerable()(0)(Comprobante.CERTIFICADO_SAT)
                        Else
                            Throw New Exception("El Archivo no contiene complemento de timbre")
                        End If
                        dr(Comprobante.FECHA_FACTURA) = ActualDataSet.Tables(TableNames.ComprobanteTable).Rows(0)(Comprobante.FECHA)
                        dr(Comprobante.FISCAL_EMISOR) = cfdiVersion3_3.Emisor.Rfc
                        dr(Comprobante.FISCAL_RECEPTOR) = cfdiVersion3_3.Receptor.Rfc
                        dr(Comprobante.SUBTOTAL) = cfdiVersion3_3.SubTotal
                        dr(Comprobante.TOTAL) = cfdiVersion3_3.Total

                        ' IVA starts at 0 and adds every transfer whose Impuesto is "002". For
                        ' example, transfers of 16.00 ("002"), 4.00 ("002") and 8.00 ("003") give
                        ' IVA = 20.00. A missing Impuestos or Traslados node leaves 0.
                        dr(Comprobante.IVA) = 0
                        If cfdiVersion3_3.Impuestos IsNot Nothing Then
                            If cfdiVersion3_3.Impuestos.Traslados IsNot Nothing Then
                                If cfdiVersion3_3.Impuestos.Traslados.Count > 0 Then

                                    For Each item As ComprobanteImpuestosTraslado In cfdiVersion3_3.Impuestos.Traslados
                                        Select Case item.Impuesto
                                            Case "002"
                                                dr(Comprobante.IVA) += item.Importe

                                        End Select
                                    Next

                                End If
                            End If
                        End If

                        ' Checks for the column by the literal name "ImpuestoRetenido", so a table
                        ' without that column skips the assignment instead of throwing.
                        If dr.Table.Columns.Contains("ImpuestoRetenido") AndAlso cfdiVersion3_3.Impuestos IsNot Nothing Then
                            dr(Comprobante.IMPUESTO_RETENIDO) = cfdiVersion3_3.Impuestos.TotalImpuestosRetenidos
                        End If

                        Try
                            cfdiVersion3_3 = cfdv3_3.Comprobante.LoadFromFile(FilePath)
                        Catch ex As Exception
                            Throw New Exception("Versión de archivo no soportado")
                        End Try

                        If cfdiVersion3_3.Serie Is Nothing Then
                            cfdiVersion3_3.Serie = String.Empty
                        End If

                        dr(Comprobante.ORIGEN) = GetComprobanteOrigen3_3(FilePath)
                        dr(Comprobante.TIPO_COMPROBANTE) = cfdiVersion3_3.TipoDeComprobante
                        dr(Comprobante.SERIE) = cfdiVersion3_3.Serie
                        dr(Comprobante.FOLIO) = IIf(IsNothing(cfdiVersion3_3.Folio), String.Empty, cfdiVersion3_3.Folio)
                        If ActualDataSet.Tables.Contains(TableNames.ComplementoFlatTable) Then
                            dr(Comprobante.FECHA_TIMBRADO) = ActualDataSet.Tables(TableNames.ComplementoFlatTable).Rows(0)(Comprobante.FECHA_TIMBRADO)
                            dr(Comprobante.CERTIFICADO_SAT) = ActualDataSet.Tables(TableNames.ComplementoFlatTable).AsEnumerable()(0)(Comprobante.CERTIFICADO_SAT)
                        Else
                            Throw New Exception("El Archivo no contiene complemento de timbre")
                        End If
                        dr(Comprobante.FECHA_FACTURA) = ActualDataSet.Tables(TableNames.ComprobanteTable).Rows(0)(Comprobante.FECHA)
                        dr(Comprobante.FISCAL_EMISOR) = cfdiVersion3_3.Emisor.Rfc
                        dr(Comprobante.FISCAL_RECEPTOR) = cfdiVersion3_3.Receptor.Rfc
                        dr(Comprobante.SUBTOTAL) = cfdiVersion3_3.SubTotal
                        dr(Comprobante.TOTAL) = cfdiVersion3_3.Total


                        Dim fecha As Date
                        If String.Compare(TipoFecha, TablaFecha) = 0 Then
                            fecha = dr(Comprobante.FECHA_TIMBRADO)
                        ElseIf String.IsNullOrEmpty(TipoFecha) Then
                            fecha = dr(Comprobante.FECHA_TIMBRADO)
                        Else
                            fecha = dr(Comprobante.FECHA_FACTURA)
                        End If

                        dr(Comprobante.XML) = ReadTextFile(FilePath, Nothing)
                        dr(Comprobante.NOMBRE_EMISOR) = cfdiVersion3_3.Emisor.Nombre
                        dr(Comprobante.NOMBRE_RECEPTOR) = cfdiVersion3_3.Receptor.Nombre
                        dr(Comprobante.PERIODO) = fecha.Year
                        dr(Comprobante.MES) = GetMonthName(fecha)
                        dr(Comprobante.MONEDA) = IIf(Not String.IsNullOrEmpty(cfdiVersion3_3.Moneda), cfdiVersion3_3.Moneda, String.Empty)
                        dr(Comprobante.TIPO_DE_CAMBIO) = cfdiVersion3_3.TipoCambio
                        dr(Comprobante.FORMA_PAGO) = IIf(Not String.IsNullOrEmpty(cfdiVersion3_3.FormaPago), cfdiVersion3_3.FormaPago, String.Empty)
                        dr(Comprobante.METODOPAGO) = IIf(Not String.IsNullOrEmpty(cfdiVersion3_3.MetodoPago), cfdiVersion3_3.MetodoPago, String.Empty)
                        dr(Comprobante.STATUS) = 1
                        ' The numeric 3.3 marks the row as parsed by this branch.
                        dr(Comprobante.VERSION) = 3.3
                        dr(Comprobante.EXIST_EN_BASE) = status

                    End If
                End If
            End If

        Catch ex As System.Exception

            ' Reached by any exception above, including the ComprobanteTable lookup when the
            ' scratch read produced no such table. STATUS 2 marks the error, against 1 for
            ' success.
            dr(Comprobante.MESSAGE_ERROR) = ex.Message

            dr(Comprobante.STATUS) = 2

            ' Because BitacoraInfo is ByRef, the instance created here is returned to the caller.
            If BitacoraInfo Is Nothing Then
                BitacoraInfo = New CLS_BitacoraInfo
            End If

            BitacoraInfo.Message = ex.Message

        Finally

            ' Runs whether or not a branch called BeginEdit, committing whatever fields were set
            ' before a failure.
            dr.EndEdit()

            If BitacoraInfo Is Nothing Then
                BitacoraInfo = New CLS_BitacoraInfo
            End If

            ' Each log field falls back to a placeholder when its column is DBNull. For example,
            ' if IsValid threw, NOMBRE was never set and the log gets "NULL" as file name and
            ' "PENDIENTE" as origin.
            BitacoraInfo.FileName = IIf(Not IsDBNull(dr(Comprobante.NOMBRE)), dr(Comprobante.NOMBRE), "NULL")
            BitacoraInfo.FechaImportacion = Now.Date
            BitacoraInfo.XML = IIf(Not IsDBNull(dr(Comprobante.XML)), dr(Comprobante.XML), "")
            BitacoraInfo.FullFileName = IIf(Not IsDBNull(dr(Comprobante.ARCHIVO)), dr(Comprobante.ARCHIVO), "NULL")
            BitacoraInfo.Origen = IIf(Not IsDBNull(dr(Comprobante.ORIGEN)), dr(Comprobante.ORIGEN), "PENDIENTE")
            BitacoraInfo.FechaDeEvento = Now.Date

            ' IsWebImporting selects the user and event text for the log entry, and whether an
            ' error row is surfaced as an exception.
            If IsWebImporting Then

                BitacoraInfo.Usuario = "PENDIENTE"
                BitacoraInfo.Evento = "ERROR AL PROCESAR"

                ' The value returned by Save is kept on the row in BITACORA.
                dr(Comprobante.BITACORA) = bitacoraBAL.Save(BitacoraInfo)

                ' This throw inside Finally replaces the normal return, so in web import mode the
                ' caller receives an exception carrying the row's message. The log entry has
                ' already been saved by then.
                If Not IsDBNull(dr(Comprobante.STATUS)) AndAlso dr(Comprobante.STATUS) = 2 AndAlso Not IsDBNull(dr(Comprobante.MESSAGE_ERROR)) AndAlso Not String.IsNullOrEmpty(CType(dr(Comprobante.MESSAGE_ERROR), String)) Then
                    Throw New Exception(CType(dr(Comprobante.MESSAGE_ERROR), String))
                End If

            Else

                ' Outside web import, the user comes from gUsuario.Login, and error rows are
                ' returned normally with STATUS 2.
                BitacoraInfo.Usuario = gUsuario.Login
                BitacoraInfo.Evento = "INICIO DE IMPORTACION"

                dr(Comprobante.BITACORA) = bitacoraBAL.Save(BitacoraInfo)

            End If

        End Try

        ' The caller receives the filled row even on failure, except in the web import case above.
        Return dr
    End Function
    ''' <summary>
    ''' Attached only on the ReadXml retries in IsValid and GetXmlFileInfo. When ReadXml adds a
    ''' table whose name already exists, it appends cont to the name of the existing table's first
    ''' child relation.
    ''' </summary>
    Public Shared Sub Tables_CollectionChanging(ByVal sender As Object, ByVal e As EventArgs)

        ' The event arguments are cast to CollectionChangeEventArgs to reach Element, the table
        ' about to be added.
        Dim ec As System.ComponentModel.CollectionChangeEventArgs = DirectCast(e, System.ComponentModel.CollectionChangeEventArgs)

        Dim tables As DataTableCollection = DirectCast(sender, DataTableCollection)

        Dim table As DataTable = DirectCast(ec.Element, DataTable)

        ' cont grows on every table event, not only on duplicates, so the suffix is the count of
        ' table events so far in this read. For example, if the third added table clashes and the
        ' existing table's first child relation is R, the relation becomes R3.
        cont += 1
        ' CollectionChanging fires before the add, so the existing table of the same name can
        ' still be found and its relation renamed first.
        If tables.Contains(table.TableName) Then
            Dim original As DataTable = tables(table.TableName)

            'Esta condicion funciona para el formato 2.0. En Origen el nombre de la relacion entre Addenda y Caracteristica es la misma que entre Addenda y Caracteristicas
            'Rename the ChildRelation as it were the original
            If original.ChildRelations.Count > 0 Then
                original.ChildRelations.Item(0).RelationName = original.ChildRelations.Item(0).RelationName & cont.ToString
            End If

        End If

    End Sub
    ''' <summary>
    ''' Either returns True or throws. Every failure is rethrown as a plain Exception carrying only
    ''' the original message. As a side effect it replaces Me.ActualDataSet and sets
    ''' Me.FacturakInfo.
    ''' </summary>
    Public Function IsValid(ByVal FullFileName As String) As Boolean

        Try

            Dim ComprobanteInfo As New CLS_ComprobanteInfo

            'Lee el contenido del archivo
            ComprobanteInfo.CFDXML = ReadTextFile(FullFileName, Nothing).Replace(ChrW(63279), "").Replace(ChrW(65279), "")

            'Valida que el archivo nop esté vacío
            If String.IsNullOrEmpty(ComprobanteInfo.CFDXML) Then
                ' Checked after the two characters are stripped, so a file holding only those
                ' characters also counts as empty.
                Throw New Exception("Archivo vacío")
            End If

            'Elimina la etiqueta addenda
            RemoveAddendaNode(ComprobanteInfo)

            'Elimna los complementos
            RemoveComplementosNode(ComprobanteInfo)

            'Creamos un objeto dataset temporal
            Dim sr2 As New StringReader(ComprobanteInfo.CFDXML)

            'Intente hacer la carga masiva con el dataset actual
            Try
                ' A new DataSet on every call, so ActualDataSet always reflects the last file
                ' validated.
                Me.ActualDataSet = New DataSet
                Me.ActualDataSet.ReadXml(sr2)
            Catch ex As Exception

                ' Unlike the scratch read in GetXmlFileInfo, this retry is not wrapped, so a
                ' second failure goes to the outer Catch and is rethrown.
                cont = 0

                'Vuelve a leer el xml de la factura
                sr2 = New StringReader(ComprobanteInfo.CFDXML)

                'Instancia a un objeto nuevo dataset
                Me.ActualDataSet = New DataSet

                'Colecciona cambios de las colleciones del DataSet
                AddHandler Me.ActualDataSet.Tables.CollectionChanging, AddressOf Tables_CollectionChanging

                'Lee el contenido del xml de la factura
                Me.ActualDataSet.ReadXml(sr2)

            End Try

            'Valida que exista la Tabla Comprobante
            If Not Me.ActualDataSet.Tables.Contains(TableNames.ComprobanteTable) AndAlso Me.ActualDataSet.Tables.Contains(TableNames.EtiquetaRetenciones) Then
                ' Throws only when the Comprobante table is absent and the retention table is
                ' present. When both are absent this check passes.
                Throw New Exception("No tiene valor arancelario")
            End If


            'Obtiene datos de la empresa
            Dim companiaInfo As CLS_CompaniaInfo
            ' A CLS_CompaniaBAL instance using this object's ConnectionString. The loaded company
            ' data is stored on the instance as FacturakInfo.
            Dim namespaceManager As New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_CompaniaBAL

            namespaceManager.ConnectionString = ConnectionString
            companiaInfo = namespaceManager.GetCompaniaInfo

            Me.FacturakInfo = companiaInfo


        Catch ex As Exception
            ' Rethrowing with only ex.Message keeps the text that GetXmlFileInfo writes to
            ' MESSAGE_ERROR, but drops the original exception type and stack.
            Throw New Exception(ex.Message)
        End Try

        Return True

    End Function
    ''' <summary>
    ''' Parses the file as 3.2 and delegates to the overload that takes the parsed comprobante. A
    ''' parse failure propagates to the caller.
    ''' </summary>
    Public Function GetComprobanteOrigen(ByVal fullFileName As String) As String
        Return GetComprobanteOrigen(cfdv3_2.Comprobante.LoadFromFile(fullFileName))
    End Function
    ''' <summary>
    ''' Same pattern for 2.2: parse the file, then resolve the origin from the parsed object.
    ''' </summary>
    Public Function GetComprobanteOrigen2_2(ByVal fullFileName As String) As String
        Return GetComprobanteOrigen2_2(cfdv2_2.Comprobante.LoadFromFile(fullFileName))
    End Function
End Class
End Namespace
