' Turns comprobante data into entity objects and files processed XML documents.
' GetTrasladosLocales32 reads local transfer taxes from the complement of a 3.2 comprobante.
' Movexml relocates a file into a dated or named subfolder. The two CreategMaestraObject overloads
' map a DataRow to CLS_gMaestraInfo, translate the tipo_comprobante code into a label and use that
' label to look up an unclassified grouping through CLS_AgrupacionesBAL. CreategComprobanteObject
' and ImpuestosTrasladosComprobante pick a per-version reader from the version string.
Imports System.IO
Imports System.Xml
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace BusinessLayer
Partial Public Class CLS_IoXMLBAL

    ''' <summary>
    ''' Builds one CLS_gTrasladosInfo for each local transfer row whose tax name is ISH or IEPS/IVA,
    ''' and returns an empty list when the complement has none. Rows of both names are stored with
    ''' impuesto set to "ISH".
    ''' </summary>
    Public Function GetTrasladosLocales32(ByVal IdComprobante As Integer, ByVal Comprobante As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv3_2.Comprobante) As List(Of LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo)
        Try
            Dim TrasladosLocales As New List(Of LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo)
            Dim impuestosLocales As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo
            Dim Impuestos As XmlElement
            ' Each item of Complemento.Any is assigned to an XmlElement, so an item of any other
            ' node type makes the conversion throw, which the Catch then reports.
            For Each item In Comprobante.Complemento.Any
                Impuestos = item
                If Impuestos.Name = "implocal:ImpuestosLocales" Then
                    ' GetElementsByTagName matches the qualified name, so the elements must use
                    ' exactly the "implocal" prefix to be found.
                    If Impuestos.GetElementsByTagName("implocal:TrasladosLocales").Count > 0 Then
                        Dim cx As Integer
                        For cx = 0 To Impuestos.GetElementsByTagName("implocal:TrasladosLocales").Count - 1
                            Dim xmlencabezado As XmlNode = Impuestos.GetElementsByTagName("implocal:TrasladosLocales").Item(cx)
                            ' The element's OuterXml is read as a fragment into a DataSet, which
                            ' infers its tables from the markup. The column names read below
                            ' depend on that inferred schema.
                            Dim sreader As New XmlTextReader(xmlencabezado.OuterXml, XmlNodeType.Element, Nothing)
                            Dim ds As New DataSet
                            ds.ReadXml(sreader)
                            Dim dt As DataTable = ds.Tables(0)
                            For Each TUR As DataRow In dt.Rows
                                ' ToUpper makes the comparison case-insensitive, so "ish" and
                                ' "Ieps/Iva" are accepted too.
                                Dim ImpLocal As String = TUR("TrasladosLocales_Attributes_ImpLocTrasladado").ToString.ToUpper
                                If ImpLocal = "ISH" OrElse ImpLocal = "IEPS/IVA" Then
                                    impuestosLocales = New CLS_gTrasladosInfo()
                                    impuestosLocales.Id = 0
                                    impuestosLocales.IdComprobante = IdComprobante
                                    impuestosLocales.impuesto = "ISH"
                                    ' CDec throws when Importe is missing or not numeric, and the
                                    ' whole call then fails through the Catch below.
                                    impuestosLocales.importe = CDec(TUR("Attributes_Importe"))
                                    TrasladosLocales.Add(impuestosLocales)
                                End If
                            Next
                        Next
                    End If
                End If
            Next
            Return TrasladosLocales
        Catch ex As Exception
            ' Callers receive only the original message text, placed after a Spanish heading and a
            ' line break.
            Throw New Exception(String.Format("Error al obtener los Impuestos Locales del comprobante. " + vbCrLf + "{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Copiar el Xml de la ruta del sistema origen a la ruta del sistema destino
    ''' </summary>
    ''' <param name="fullFileName">Archivo a copiar</param>
    ''' <param name="OutputDirectory">Carpeta de salida del archivo copiado</param>
    ''' <param name="OutputSubDirectory">Subcarpeta de salida. Si no se especifica, se creará una subcarpeta por defecto
    ''' con el día, mes y año actuales.</param>
    Public Shared Sub Movexml(ByVal fullFileName As String, ByVal OutputDirectory As String, Optional ByVal OutputSubDirectory As String = "")
        Try
            ' When either path is empty or Nothing, the method returns without doing anything.
            If (Not String.IsNullOrEmpty(OutputDirectory)) AndAlso (Not String.IsNullOrEmpty(fullFileName)) Then
                ' The file name is the text after the last backslash, so "C:\in\a.xml" gives
                ' "a.xml". A path that uses forward slashes is kept whole.
                Dim fileName As String = fullFileName.Split("\"c).Last()
                Dim finalDirectory As String

                ' Trim is called on the argument, so passing Nothing explicitly, rather than
                ' omitting it, raises NullReferenceException.
                If OutputSubDirectory.Trim() = String.Empty Then
                    ' The default folder is named from today's day, month and year, with day and
                    ' month padded to two digits. Day 5 of month 3 gives "_05_03_" followed by the
                    ' four-digit year.
                    finalDirectory = Path.Combine(OutputDirectory, String.Format("_{0}_{1}_{2}", Now.Day.ToString.PadLeft(2, "0"c), Now.Month.ToString.PadLeft(2, "0"c), Now.Year))
                Else
                    finalDirectory = Path.Combine(OutputDirectory, OutputSubDirectory)
                End If

                ' CreateDirectory also creates any missing parent folders of finalDirectory.
                If Not Directory.Exists(finalDirectory) Then
                    Directory.CreateDirectory(finalDirectory)
                End If

                Dim finalFilePath As String = Path.Combine(finalDirectory, fileName)

                ' A missing source file is a silent no-op. The target is deleted first because
                ' File.Move throws when the destination already exists, so a newer file replaces
                ' an older one of the same name.
                If File.Exists(fullFileName) Then
                    If File.Exists(finalFilePath) Then
                        File.Delete(finalFilePath)
                    End If
                    File.Move(fullFileName, finalFilePath)
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the upper-case Spanish name of the date's month, for example "MARZO" for month 3.
    ''' </summary>
    Public Function GetMonthName(ByVal FechaPago As Date) As String
        Select Case FechaPago.Month
            Case 1
                Return "ENERO"
            Case 2
                Return "FEBRERO"
            Case 3
                Return "MARZO"
            Case 4
                Return "ABRIL"
            Case 5
                Return "MAYO"
            Case 6
                Return "JUNIO"
            Case 7
                Return "JULIO"
            Case 8
                Return "AGOSTO"
            Case 9
                Return "SEPTIEMBRE"
            Case 10
                Return "OCTUBRE"
            Case 11
                Return "NOVIEMBRE"
            Case 12
                Return "DICIEMBRE"
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Maps a comprobante row to CLS_gMaestraInfo, using the CLS_AgrupacionesBAL instance without
    ''' setting a connection string. It returns Nothing when Row is Nothing, and any conversion
    ''' failure propagates to the caller.
    ''' </summary>
    Public Shared Function CreategMaestraObject(ByVal Row As DataRow) As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo
        Try
            If Row IsNot Nothing Then
                Dim gComp As New LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo
                '16/Diciembre/2015 Cuando no tiene el folio lo agrege por usuario
                Dim bsAgrupaciones As New CLS_AgrupacionesBAL
                With gComp
                    If Row("Folio") Is DBNull.Value Then
                        gComp.Folio = String.Empty
                    Else
                        gComp.Folio = Row("Folio").ToString().Trim()
                    End If
                End With

                ' DateTime.Parse throws on an unparsable or DBNull value before any assignment
                ' happens. The stored value comes from DateTimeOffset.Parse converted to UTC, so a
                ' text carrying a -06:00 offset becomes six hours later. A text without an offset
                ' is read with the local machine offset.
                Dim fechatimbrado = DateTime.Parse(Row(ColumnasComprobante.FECHA_TIMBRADO))
                If Not String.IsNullOrEmpty(fechatimbrado.ToString("dd/MM/yyyy")) Then
                    gComp.FechaTimbrado = DateTimeOffset.Parse(Row(ColumnasComprobante.FECHA_TIMBRADO), Nothing).UtcDateTime
                Else
                    gComp.FechaTimbrado = DateTime.Parse(Row(ColumnasComprobante.FECHA_TIMBRADO))
                End If

                Dim fechaFacturacion = DateTime.Parse(Row("FechaFacturacion"))
                If Not String.IsNullOrEmpty(fechaFacturacion.ToString("dd/MM/yyyy")) Then
                    gComp.FechaFacturacion = DateTimeOffset.Parse(Row("FechaFacturacion"), Nothing).UtcDateTime
                Else
                    gComp.FechaFacturacion = DateTime.Parse(Row("FechaFacturacion"))
                End If

                ' CDbl throws on DBNull, so iva, subtotal and total must be present. Serie and
                ' uuid fall back to an empty string instead.
                gComp.Iva = CDbl(Row("iva"))
                gComp.Origen = Row("origen")
                gComp.RazonSocialEmisor = Row("razon_social_emisor").ToString.Trim
                gComp.RazonSocialReceptor = Row("razon_social_receptor").ToString.Trim
                gComp.RFCEmisor = Row("rfc_emisor").ToString.Trim
                gComp.RFCReceptor = Row("rfc_receptor").ToString.Trim

                gComp.Serie = If(Row("serie") Is DBNull.Value, String.Empty, Row("serie").ToString())
                gComp.Subtotal = CDbl(Row("subtotal"))
                gComp.Total = CDbl(Row("total"))
                gComp.uuid = If(Row("uuid") Is DBNull.Value, String.Empty, Row("uuid").ToString.Trim)
                gComp.XML = Row("xml").ToString()
                gComp.VersionCFDI = Row("version").ToString
                ' The comparison is case-sensitive, so "i" and "I" produce different labels. In
                ' this overload "ie" becomes "FACTURA", and any unlisted code is kept unchanged as
                ' the label.
                If Trim(Row("tipo_comprobante")) = "i" Then
                    gComp.TipoComprobante = "FACTURA DE INGRESOS"
                ElseIf Trim(Row("tipo_comprobante")) = "ingreso" Then
                    gComp.TipoComprobante = "FACTURA"
                ElseIf Trim(Row("tipo_comprobante")) = "I" Then
                    gComp.TipoComprobante = "INGRESO"
                ElseIf Trim(Row("tipo_comprobante")) = "ie" Then
                    gComp.TipoComprobante = "FACTURA"
                ElseIf Trim(Row("tipo_comprobante")) = "ti" Then
                    gComp.TipoComprobante = "TICKET DE INGRESOS"
                Else
                    gComp.TipoComprobante = CStr(Row("tipo_comprobante"))
                End If

                gComp.Año = CInt(Row("fiscal_year"))
                gComp.Mes = CStr(Row("fiscal_period_s"))
                gComp.Moneda = Row("moneda").ToString.Trim
                ' IsNumeric is false for DBNull and for non-numeric text, so in those cases
                ' TipoDeCambio keeps its default value.
                If IsNumeric(Row("tipo_de_cambio")) Then
                    gComp.TipoDeCambio = IIf(IsDBNull(Row("tipo_de_cambio")), 0, Row("tipo_de_cambio"))
                End If
                ' idSucursal is optional. It is read only when the table has that column and the
                ' value is not DBNull.
                If Row.Table.Columns.Contains("idSucursal") Then
                    If Not IsDBNull(Row("idSucursal")) Then
                        gComp.Sucursal = CInt(Row("idSucursal"))
                    End If
                End If


                Dim agrupacion As CLS_AgrupacionesInfo
                gComp.Informacion = "Timbrado Promover XML"
                ' The grouping is looked up first by the translated label. For "ie" it then tries
                ' "FACTURA", and for every row it finally tries "FACTURA DE INGRESOS". If none is
                ' found, AgrupacionId keeps its default.
                agrupacion = bsAgrupaciones.GetAgrupacionSinClasificar(gComp.Origen, gComp.TipoComprobante)
                If Trim(Row("tipo_comprobante")) = "ie" Then
                    If agrupacion Is Nothing Then
                        agrupacion = bsAgrupaciones.GetAgrupacionSinClasificar(gComp.Origen, "FACTURA")
                    End If
                End If
                If agrupacion Is Nothing Then
                    agrupacion = bsAgrupaciones.GetAgrupacionSinClasificar(gComp.Origen, "FACTURA DE INGRESOS")
                End If
                If Not agrupacion Is Nothing Then
                    gComp.AgrupacionId = agrupacion.Id
                End If

                gComp.FormaDePago = CStr(Row("FormaDePago"))
                gComp.MetodoDePago = CStr(Row("MetodoDePago"))
                ' CBool throws on DBNull, so the Cancelado column must always hold a value.
                gComp.Cancelado = CBool(Row("Cancelado"))

                Return gComp
            End If
        Catch ex As Exception
            Throw ex
        End Try
        ' Reached only when Row is Nothing, because every other path either returns gComp or
        ' throws.
        Return Nothing
    End Function


    ''' <summary>
    ''' Crea un objeto de la clase CLS_gMaestraInfo con los datos de la fila
    ''' </summary>
    Public Shared Function CreategMaestraObject(ByVal Row As DataRow, ByVal ConnectionString As String) As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo
        Try
            If Row IsNot Nothing Then
                Dim gComp As New LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo()
                Dim bsAgrupaciones As New CLS_AgrupacionesBAL()

                ' The connection string is set before GetAgrupacionSinClasificar is called further
                ' down, which is the lookup that uses it.
                bsAgrupaciones.ConnectionString = ConnectionString

                With gComp
                    ' These assignments depend on implicit conversion from Object. Only Serie is
                    ' guarded, so a DBNull in any other column, uuid and Folio included, makes the
                    ' call throw.
                    .FechaTimbrado = Row(ColumnasComprobante.FECHA_TIMBRADO)
                    .FechaFacturacion = Row("FechaFacturacion")
                    .Folio = Row("Folio")
                    .Iva = Row("iva")
                    .Origen = Row("origen")
                    .RazonSocialEmisor = Convert.ToString(Row("razon_social_emisor"))
                    .RazonSocialReceptor = Convert.ToString(Row("razon_social_receptor"))
                    .RFCEmisor = Row("rfc_emisor")
                    .RFCReceptor = Row("rfc_receptor")
                    .Serie = If(Row("serie") Is DBNull.Value, String.Empty, Row("serie").ToString())
                    .Subtotal = Row("subtotal")
                    .Total = Row("total")
                    .uuid = Row("uuid")
                    .XML = Row("xml")
                    .VersionCFDI = Row("version").ToString()

                    If Trim(Row("tipo_comprobante")) = "i" Then
                        .TipoComprobante = "FACTURA DE INGRESOS"
                    ElseIf Trim(Row("tipo_comprobante")) = "ingreso" Then
                        .TipoComprobante = "FACTURA"
                    ElseIf Trim(Row("tipo_comprobante")) = "I" Then
                        .TipoComprobante = "INGRESO"
                    ElseIf Trim(Row("tipo_comprobante")) = "ie" Then
                        .TipoComprobante = "INGRESO"
                    ElseIf Trim(Row("tipo_comprobante")) = "ti" Then
                        .TipoComprobante = "TICKET DE INGRESOS"
                    Else
                        .TipoComprobante = Row("tipo_comprobante")
                    End If

                    .Año = Row("fiscal_year")
                    .Mes = Row("fiscal_period_s")
                    .Moneda = Row("moneda")
                    .TipoDeCambio = Row("tipo_de_cambio")
                    .Informacion = "Timbrado Promover XML"

                    ' Only one lookup is made, by the translated label, with no fallback to other
                    ' labels.
                    Dim agrupacion As CLS_AgrupacionesInfo = bsAgrupaciones.GetAgrupacionSinClasificar(.Origen, .TipoComprobante)
                    If Not agrupacion Is Nothing Then
                        .AgrupacionId = agrupacion.Id
                    End If
                    .Cancelado = CBool(Row("Cancelado"))
                End With

                Return gComp
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' The version must match "2.2" or "3.2" exactly. Any other value ("3.3", "4.0", empty or Nothing)
    ''' goes to the 3_3 reader. The "3.2" branch casts Nothing to CLS_gComprobanteInfo so that the
    ''' call binds to the overload with that first parameter and not back to this method.
    ''' </summary>
    Public Shared Function CreategComprobanteObject(ByVal FullFileName As String, ByVal Id As Integer, ByVal version_comprobante As String _
                                                    , Optional ByVal _ConnectionString As String = "") As CLS_gComprobanteInfo
        ' Si es un XML versión 2.2
        If version_comprobante = "2.2" Then
            ' _ConnectionString is forwarded only to the 3_3 reader. The 2.2 and 3.2 readers get
            ' just the path and Id.
            Return CreategComprobanteObject2_2(Nothing, FullFileName, Id)
        ElseIf version_comprobante = "3.2" Then
            ' Si es un XML versión 3.2
            Return CreategComprobanteObject(CType(Nothing, CLS_gComprobanteInfo), FullFileName, Id)
        Else
            ' XML 3.3 y 4.0
            Return CreategComprobanteObject3_3(Nothing, FullFileName, Id, _ConnectionString)
        End If
    End Function

    ''' <summary>
    ''' Dispatches by version in the same way as CreategComprobanteObject, but takes no connection
    ''' string. The match is exact, so "3.2 " with a trailing space goes to the 3_3 reader.
    ''' </summary>
    Public Shared Function ImpuestosTrasladosComprobante(ByVal FullFileName As String, ByVal Id As Integer, ByVal version_comprobante As String) As List(Of CLS_gTrasladosInfo)
        If version_comprobante = "2.2" Then
            Return ImpuestosTrasladosComprobante2_2(Nothing, FullFileName, Id)
        ElseIf version_comprobante = "3.2" Then
            ' Si es un XML versión 3.2
            Return ImpuestosTrasladosComprobante(CType(Nothing, CLS_gComprobanteInfo), FullFileName, Id)
        Else
            ' XML 3.3 y 4.0
            Return ImpuestosTrasladosComprobante3_3(Nothing, FullFileName, Id)
        End If
    End Function

End Class
End Namespace
