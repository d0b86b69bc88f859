' Reads and reshapes CFDI XML. It reads a file's text, finds and strips the Addenda element,
' re-reads a master record's XML to set its cancellation status, builds the column layouts for the
' Zalrevik tables and totals a comprobante's discount. GetAddendaNode is the shared step: it
' parses the XML into a new document and returns the first non-empty direct child of the root
' whose name contains "Addenda". RemoveAddendaNode and UpdategMaestraTable then detach that node
' and work on what remains. ReadTextFile, RemoveAddendaNode and GetAddendaNode rethrow failures as
' new exceptions whose message is prefixed with the method name.
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports System.IO
Imports System.Text
Imports System.Xml
Imports LORVAVEX.MINETRA.Satelites.NorlaVik.EntityObjects
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports LORVAVEX.MINETRA.Satelites.NorlaVik
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports CLS_CompaniaInfo = LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo
Imports LORVAVEX.MINETRA.Satelites.NorlaVik.BusinessLayer
Imports System.Xml.XPath

Namespace BusinessLayer


    ''' <summary>
    ''' Clase que contiene los metodos principales para realizar el proceso de 
    ''' lectura y escritura de los archivos guardados en disco duro
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class CLS_IoXMLBAL

        ''' <summary>
        ''' Lee el archivo con el nombre especificado y corrige los errores.
        ''' </summary>
        ''' <param name="FileName">Archivo a Leer</param>
        ''' <returns>CadenaXML</returns>
        ''' <remarks></remarks>
        Public Function ReadTextFile(ByVal FileName As String, Optional ByVal Encoding As System.Text.Encoding = Nothing) As String
            ' The file is decoded with the given encoding, or as UTF-8 when none
            ' is passed, and any failure is rethrown with the method name prefixed to its message.
            Try
                Dim XMLContent As String
                Using sr As StreamReader = New StreamReader(FileName, If(Encoding, System.Text.Encoding.UTF8))
                    XMLContent = sr.ReadToEnd
                End Using

                ' Every "xsi:type" occurrence gets three line feeds inserted after it. For a match
                ' at index 100, PosIni becomes 118 and inserts go at 120, then at 124 and 130 in
                ' the already lengthened text. The next search starts at 118, past the match just
                ' handled, so the loop ends when no later occurrence remains.
                Dim PosIni As Integer = 0
                While XMLContent.IndexOf("xsi:type", PosIni) <> -1
                    PosIni = XMLContent.IndexOf("xsi:type", PosIni)
                    PosIni = PosIni + 18
                    XMLContent = XMLContent.Insert(PosIni + 2, vbLf)
                    XMLContent = XMLContent.Insert(PosIni + 6, vbLf)
                    XMLContent = XMLContent.Insert(PosIni + 12, vbLf)
                End While

                Return XMLContent

            Catch ex As Exception
                Throw New Exception(String.Format("*ReadTextFile* [{0}]", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Strips the Addenda from ComprobanteInfo.CFDXML in place and returns True. When there is
        ''' no non-empty Addenda, the XML is left untouched and the function ends with its default
        ''' value, False. A null ComprobanteInfo or empty XML throws.
        ''' </summary>
        Public Function RemoveAddendaNode(ComprobanteInfo As CLS_ComprobanteInfo) As Boolean

            Try
                If ComprobanteInfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(ComprobanteInfo.CFDXML) Then

                    Dim AddendaNode As XmlNode = GetAddendaNode(ComprobanteInfo.CFDXML) 'Obtener el nodo Addenda

                    If AddendaNode IsNot Nothing Then
                        Dim ParentNode As XmlNode = AddendaNode.ParentNode
                        ' The node belongs to the document GetAddendaNode parsed, so the XML
                        ' written back is that document, including its replacement of an empty
                        ' default namespace.
                        Dim ParentDocument As XmlDocument = ParentNode.OwnerDocument
                        ParentNode.RemoveChild(AddendaNode)

                        'Regenerar XML para actualizar el cambio
                        Dim _Stream As StringWriter = New StringWriter()
                        Dim _writer As XmlTextWriter = New XmlTextWriter(_Stream)
                        ParentDocument.WriteTo(_writer)
                        ' CFDXML is overwritten only on this path, after a node was actually
                        ' removed.
                        ComprobanteInfo.CFDXML = _Stream.ToString()

                        Return True
                    End If
                Else
                    ' This message, like any error from GetAddendaNode, reaches the caller wrapped
                    ' again with the [RemoveAddendaNode] prefix, so GetAddendaNode errors carry
                    ' both prefixes.
                    Throw New Exception("ComprobanteInfo no puede ser nulo o Vacio.")
                End If


            Catch ex As Exception
                Dim Msg As String = String.Format("[RemoveAddendaNode] Error: {0}", ex.Message)
                Console.WriteLine(Msg) : Throw New Exception(Msg)
            End Try

        End Function


#Region "Funciones Addenda"

        ''' <summary>
        ''' Returns the first direct child of the root whose name contains "Addenda" and which has
        ''' children, or Nothing if there is none. Addenda elements nested deeper, and empty ones,
        ''' are not returned. The result lives in a document created here, not in any document the
        ''' caller holds.
        ''' </summary>
        Public Function GetAddendaNode(ByVal CFDXML As String) As XmlNode

            Dim AddendaNode As XmlNode = Nothing
            ''''**************** Para encontrar el nodo de Addenda *******************************

            Try
                If Not String.IsNullOrEmpty(CFDXML) Then
                    ' An empty default namespace declaration is replaced with the CFD 3 namespace
                    ' before parsing, so the returned node and its document carry that namespace.
                    CFDXML = CFDXML.Replace("xmlns=""""", "xmlns=""http://www.sat.gob.mx/cfd/3""")

                    Dim xmlDoc As XmlDocument = New XmlDocument()

                    Try
                        ' A parse failure is reported with a fixed message about special
                        ' characters; the parser's own message is not passed on.
                        xmlDoc.LoadXml(CFDXML)
                    Catch exx As Exception
                        Throw New Exception("No es posible leer el Archivo. Verificar caracteres especiales.")
                    End Try


                    If xmlDoc IsNot Nothing AndAlso xmlDoc.DocumentElement IsNot Nothing Then
                        'obtener el nodo raiz.
                        Dim ComprobanteNode As XmlNode = xmlDoc.DocumentElement

                        ' A root element with no child nodes is rejected with the "version 3.2"
                        ' message, whatever the document's actual version.
                        If ComprobanteNode IsNot Nothing AndAlso ComprobanteNode.ChildNodes IsNot Nothing AndAlso ComprobanteNode.ChildNodes.Count > 0 Then

                            'Validate addenda element
                            For Each NodeItem As XmlNode In ComprobanteNode.ChildNodes
                                If InStr(NodeItem.Name, "Addenda") > 0 AndAlso NodeItem.HasChildNodes Then
                                    AddendaNode = NodeItem : Exit For
                                End If
                            Next

                        Else
                            Throw New Exception("Documento CFD, no corresponde a versión 3.2")
                        End If

                    End If


                Else
                    Throw New Exception("Contenido de XML no puede ser Nulo o Vacio")
                End If


            Catch ex As Exception
                Dim Msg As String = String.Format("[GetAddendaNode] Error: {0}", ex.Message)
                Console.WriteLine(Msg) : Throw New Exception(Msg)
            End Try

            ' Nothing is returned when the root has children but none of them qualifies.
            Return AddendaNode
        End Function


#End Region

        ''' <summary>
        ''' Re-reads a master row's XML and, depending on the status text, marks the record
        ''' CANCELADO or VIGENTE and updates its status-change date. A company with a nonzero Id
        ''' must be configured, or the method throws before the row is read.
        ''' </summary>
        Private Sub UpdategMaestraTable(ByVal ROW As DataRow)

            ''' VERIFICAR QUE ES CLIENTE VALIDO PARA ESTE PROCESO

            Dim _CompaniaLorvaVex As CLS_CompaniaInfo

            Dim _gMaestraInfo As CLS_gMaestraInfo

            Dim CompaniaBall As New CLS_CompaniaBAL


            _CompaniaLorvaVex = CompaniaBall.GetCompaniaInfo

            'Validando el cliente que hace el proceso de importacion
            If _CompaniaLorvaVex Is Nothing OrElse _CompaniaLorvaVex.Id = 0 Then
                Throw New Exception("El administrador " &
                                    "no esta autorizado para hacer el proceso de Actualización en CFD 3.3")
            End If

            Dim gMaestraBAl As New CLS_gMaestraBAL

            _gMaestraInfo = CreategMaestraObject(ROW)
            ' The ID comes from the row's SAT_Column_ID_MAESTRA column and must convert to
            ' Integer, or CInt throws.
            _gMaestraInfo.ID = CInt(ROW(SAT_Column_ID_MAESTRA))


            If _gMaestraInfo IsNot Nothing Then

                Dim _Validated As Boolean = False '' Indica que es un documento valido para ingresar a tablas
                Dim _SetDocumentsCanceled As Boolean = True
                Dim Canceled As Integer = 0
                Dim NotCanceledSet As Integer = 0

                Dim gMaestraBll As New CLS_gMaestraBAL

                'parse new version 3.3 xml structure.
                Dim xmlDoc As New XmlDocument
                Dim ds As New DataSet
                Dim addendaXmlNode As XmlNode
                xmlDoc.LoadXml(_gMaestraInfo.XML)

                ' The search runs on a fresh copy parsed from InnerXml. Removing the Addenda below
                ' therefore changes that copy and leaves xmlDoc as loaded.
                addendaXmlNode = GetAddendaNode(xmlDoc.InnerXml)

                Dim nodeReader As XmlNodeReader
                If addendaXmlNode IsNot Nothing Then
                    Dim parentNode As XmlNode = addendaXmlNode.ParentNode
                    Dim ParentDocument As XmlDocument = parentNode.OwnerDocument


                    parentNode.RemoveChild(addendaXmlNode)

                    'Regenerar XML para actualizar el cambio
                    Dim _Stream As StringWriter = New StringWriter()

                    Dim _writer As XmlTextWriter = New XmlTextWriter(_Stream)

                    ParentDocument.WriteTo(_writer)

                    ' With an Addenda, the DataSet is filled from the copy's root with the Addenda
                    ' removed; without one, it is filled from xmlDoc unchanged.
                    nodeReader = New XmlNodeReader(parentNode)
                Else
                    nodeReader = New XmlNodeReader(xmlDoc)
                End If

                ds.ReadXml(nodeReader)
                Dim dt As New DataTable

                Dim codigoCancelacion As Decimal

                ' The first table must have a row whose cancellation-code column holds text
                ' convertible to Decimal; otherwise CDec throws and the method stops.
                codigoCancelacion = CDec(ds.Tables(0).Rows(0).Item(SAT_Column_NOMBRE_CAMPO_CODIGOCANCELACION).ToString)

                Dim _gComprobanteBAL As New CLS_gComprobanteBAL
                Dim maestraBal As New CLS_gMaestraBAL
                Dim status As String = String.Empty

                ' Only the exact spellings "Cancelado" and "CANCELADO" mark the record as
                ' validated. The mixed-case form leads to VIGENTE below and the upper-case form to
                ' CANCELADO.
                If status = "Cancelado" Or status = "CANCELADO" Then
                    _Validated = True
                    If status = "Cancelado" Then
                        _SetDocumentsCanceled = True
                    End If
                    If status = "CANCELADO" Then
                        _SetDocumentsCanceled = False
                    End If
                End If

                If _Validated Then
                    If _SetDocumentsCanceled = False Then

                        Canceled += 1

                        _gMaestraInfo.Cancelado = True
                        _gMaestraInfo.Informacion = "Actualización de estatus a CANCELADO"
                        _gMaestraInfo.IsValid = True

                    Else

                        '' Restore Status
                        _gMaestraInfo.Cancelado = False
                        _gMaestraInfo.Informacion = "Actualización de estatus a VIGENTE"
                        _gMaestraInfo.IsValid = True

                    End If

                    'Actualizar estatus del maestro
                    maestraBal.ActualizarFechaCambioEstatus(_gMaestraInfo)

                Else
                    NotCanceledSet += 1
                End If

                ' Lets the Windows Forms message loop process pending events before returning.
                Application.DoEvents()

            End If

        End Sub

#Region "Functions Old"

        ''' <summary>
        ''' Builds an empty table whose columns, all of the default String type, follow the order of
        ''' the name array. Each name must be unique, because DataColumnCollection.Add throws on a
        ''' duplicate name.
        ''' </summary>
        Private Function GetZalrevikTable() As DataTable
            Dim DtOutput As New DataTable
            Dim ColumnsCollection = New String() {
            "Nombre completo cliente",
            "FechaFacturaOrigen",
            "Fecha",
            "Folio",
            "Serie",
            "No de certificado",
            "Código de aprobación",
            "Total",
            "Descuento",
            "Estado",
            "CFDIsRelacionados",
            "NOMBRE_CAMPO_DOCUMENTP",
            "folioBase",
            "Addenda_FolioBase",
            "Addenda_TipoCambio",
            "Addenda_FacturaFechaHora",
            "Addenda_FacturaHora",
            "Addenda_FacturaFecha",
        "CFDIRelacionado_NumNomina",
        "CFDIRelacionado_TimbreFiscalFolio",
        "Addenda_FechaHoraRelacionada",
        "Addenda_HoraRelacionada",
        "Addenda_FechaRelacionada",
        "CFDIRelacionado_CFDIRelacionadoId",
        "CFDIRelacionado_CFDIRelacionadoCodigoPostal",
        "CFDIRelacionado_CFDIRelacionadoFecha",
        "CFDIRelacionado_CFDIRelacionadoTotal",
        "CFDIRelacionado_CFDIRelacionadoRegimen",
        "CFDIRelacionado_CFDIRelacionadoCFDIURL"
    }

            For Each CurrentColumn As String In ColumnsCollection
                Dim columna As New DataColumn(CurrentColumn)

                DtOutput.Columns.Add(columna)
            Next

            Return DtOutput
        End Function

        ''' <summary>
        ''' Uses the same columns as GetZalrevikTable plus two trailing ones, so keep the shared
        ''' names identical in both.
        ''' </summary>
        Private Function GetZalrevikNominaTable() As DataTable
            Dim DtOutput As New DataTable
            ' The shared names sit at the same positions, 0 to 28, as in GetZalrevikTable, so
            ' column indexes agree between the two tables.
            Dim ColumnsCollection = New String() {
            "Nombre completo cliente",
            "FechaFacturaOrigen",
            "Fecha",
            "Folio",
            "Serie",
            "No de certificado",
            "Código de aprobación",
            "Total",
            "Descuento",
            "Estado",
            "CFDIsRelacionados",
            "NOMBRE_CAMPO_DOCUMENTP",
            "folioBase",
            "Addenda_FolioBase",
            "Addenda_TipoCambio",
            "Addenda_FacturaFechaHora",
            "Addenda_FacturaHora",
            "Addenda_FacturaFecha",
            "CFDIRelacionado_NumNomina",
            "CFDIRelacionado_TimbreFiscalFolio",
            "Addenda_FechaHoraRelacionada",
            "Addenda_HoraRelacionada",
            "Addenda_FechaRelacionada",
            "CFDIRelacionado_CFDIRelacionadoId",
            "CFDIRelacionado_CFDIRelacionadoCodigoPostal",
            "CFDIRelacionado_CFDIRelacionadoFecha",
            "CFDIRelacionado_CFDIRelacionadoTotal",
            "CFDIRelacionado_CFDIRelacionadoRegimen",
            "CFDIRelacionado_CFDIRelacionadoCFDIURL",
            "Actualización de estatus a CANCELADO",
            "Nomina_FormaPago"
        }

            For Each CurrentColumn As String In ColumnsCollection
                Dim columna As New DataColumn(CurrentColumn)

                DtOutput.Columns.Add(columna)
            Next

            Return DtOutput
        End Function

        ''' <summary>
        ''' Obtiene el descuento del CFD
        ''' </summary>
        ''' <param name="ComprobanteFiscal"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetDescuentoZalrevik(ByVal ComprobanteFiscal As cfdv3_3.Comprobante) As Decimal

            ' When the comprobante-level discount is zero, the positive discounts of its concepts
            ' are summed instead. For example, a top-level 0 with concept discounts 5.00, 0 and
            ' 2.50 gives 7.50, while a nonzero top-level value is returned without looking at the
            ' concepts.
            Dim Descuento As Double = Convert.ToDouble(ComprobanteFiscal.Descuento)

            If Descuento = Decimal.Zero Then
                For ConceptoCounter As Integer = 0 To ComprobanteFiscal.Conceptos.Count - 1
                    Descuento += If(ComprobanteFiscal.Conceptos(ConceptoCounter).Descuento > Decimal.Zero, Convert.ToDouble(ComprobanteFiscal.Conceptos(ConceptoCounter).Descuento), 0.0)
                Next
            End If

            ' The sum is kept as a Double and converted to Decimal only here, so the result
            ' carries Double rounding.
            Return New Decimal(Descuento)

        End Function

        ''' <summary>
        ''' The 3.2 overload returns only the document-level descuento and has no fallback to the
        ''' concepts.
        ''' </summary>
        Private Function GetDescuentoZalrevik(ByVal ComprobanteFiscal As cfdv3_2.Comprobante) As Decimal

            Dim Descuento As Double = Convert.ToDouble(ComprobanteFiscal.descuento)

            Return New Decimal(Descuento)

        End Function

#End Region

    End Class

End Namespace
