' Strips payment-complement and other nodes from the CFD XML text held by a comprobante entity,
' and reads the fiscal stamp UUID from a file. ConservarPagos and RemoveComplementosNode each
' parse ComprobanteInfo.CFDXML into a scratch XmlDocument. They prune the children of the root's
' payment nodes by case-insensitive substring match on node names, then write the document back
' into the same property. GetUUID drives the pipeline: it reads the file, renames the cfdi prefix,
' runs RemoveAddendaNode and then RemoveComplementosNode, validates the file and reads the UUID
' from ActualDataSet.
Imports System.IO
Imports System.Xml
Imports System.Web
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports System.Xml.Serialization
Imports System.Net.HttpWebRequest
Imports System.Web.Services
Imports System.Linq
Namespace BusinessLayer
Partial Public Class CLS_IoXMLBAL

#Region "Methods"


    ''' <summary>
    ''' Under a root child whose name contains the Pago10 tag, it removes children until the first
    ''' related-document child is met, then returns True at once, before serialisation, so CFDXML
    ''' keeps its original text. Otherwise it removes related-document grandchildren under
    ''' Pagos/Pago10 nodes and writes the result back, returning False, the Boolean default.
    ''' </summary>
    Public Function ConservarPagos(ByRef ComprobanteInfo As EntityObjects.CLS_ComprobanteInfo) As Boolean
        Try
            Dim xPago As XmlNode
            Dim xConceptos As XmlNode
            Dim xConcepto As XmlNode
            Dim xImpuestosTrasladados As XmlNode

            Dim xmlDocumentNode As XmlNode


            ' A null entity or empty XML goes straight to the primary-validation exception, which
            ' the Catch below rewraps like any other failure.
            If Not ComprobanteInfo Is Nothing AndAlso Not String.IsNullOrEmpty(ComprobanteInfo.CFDXML) Then
                Dim TempXmlDocument As New XmlDocument

                With TempXmlDocument
                    .LoadXml(ComprobanteInfo.CFDXML)

                    Dim XmlDocumenElement As XmlElement
                    XmlDocumenElement = .DocumentElement


                    xmlDocumentNode = XmlDocumenElement


                End With


                If xmlDocumentNode Is Nothing Then Throw New Exception(My.Resources.CDFXMLErrorComplementoNodeNotFound)

                With xmlDocumentNode
                    For Each xPago In .ChildNodes

                        ' InStr on upper-cased strings is a case-insensitive substring test, so a
                        ' prefixed name such as pago10:Pago matches whenever the resource tag text
                        ' appears anywhere in it.
                        If InStr(xPago.Name.ToUpper, My.Resources.CDFXMLNODOTAG_PAGO10.ToUpper) > 0 Then
                            If xPago.HasChildNodes Then
                                For Each xConceptos In xPago.ChildNodes
                                    ' The two resource tags are alternative names for the
                                    ' related-document element, and either one ends the method.
                                    If InStr(xConceptos.Name.ToUpper, My.Resources.CDFXMLNODOTAG_DOCTORELACIONADO.ToUpper) > 0 Or InStr(xConceptos.Name.ToUpper, My.Resources.CDFXMLNODOTAG_DOCTORELACIONADO10.ToUpper) > 0 Then
                                        Return True
                                    Else
                                        xPago.RemoveChild(xConceptos)
                                    End If
                                Next
                            End If
                        End If

                        If InStr(xPago.Name.ToUpper, My.Resources.CDFXMLNODOTAG_PAGOS.ToUpper) > 0 Then
                            If xPago.HasChildNodes Then
                                For Each xConcepto In xPago.ChildNodes
                                    If InStr(xConcepto.Name.ToUpper, My.Resources.CDFXMLNODOTAG_PAGO10.ToUpper) > 0 Then
                                        If xConcepto.HasChildNodes Then
                                            For Each xImpuestosTrasladados In xConcepto.ChildNodes
                                                If InStr(xImpuestosTrasladados.Name.ToUpper, My.Resources.CDFXMLNODOTAG_DOCTORELACIONADO.ToUpper) > 0 Then
                                                    xConcepto.RemoveChild(xImpuestosTrasladados)
                                                End If
                                            Next
                                        End If

                                    End If
                                Next
                            End If
                        End If
                    Next

                    ' The whole document is serialised, not just the root element, and the
                    ' resulting string replaces CFDXML on the caller's entity.
                    Dim xstringwriter As New StringWriter
                    Dim xxmlTextWriter As New XmlTextWriter(xstringwriter)

                    TempXmlDocument.WriteTo(xxmlTextWriter)
                    ComprobanteInfo.CFDXML = xstringwriter.ToString

                End With
            Else
                Throw New Exception(My.Resources.CDFXMLErrorPrimaryValidations)
            End If
        Catch ex As Exception
            ' Only the message text survives, because the original exception is not attached as
            ' InnerException.
            Dim msg As String = String.Format(My.Resources.CDFXMLErrorGenericException, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same traversal as ConservarPagos but removes more. Under a Pago10-named root
    ''' child it removes every child except Pagos and timbre-fiscal nodes, and it returns True
    ''' without writing back once a child name contains the Pago10 tag or pago10:pago. Under Pagos
    ''' it also matches the literal pago10:doctoRelacionado.
    ''' </summary>
    Public Function RemoveComplementosNode(ByRef ComprobanteInfo As EntityObjects.CLS_ComprobanteInfo) As Boolean
        Try
            Dim xRecepcionPago As XmlNode
            Dim xConceptos As XmlNode, xconceptoscount As Integer

            Dim xConcepto As XmlNode, i As Integer
            Dim xImpuestosTrasladados As XmlNode

            Dim xmlDocumentNode As XmlNode


            If Not ComprobanteInfo Is Nothing AndAlso Not String.IsNullOrEmpty(ComprobanteInfo.CFDXML) Then
                Dim TempXmlDocument As New XmlDocument
                With TempXmlDocument

                    .LoadXml(ComprobanteInfo.CFDXML)

                    Dim XmlDocumenElement As XmlElement
                    XmlDocumenElement = .DocumentElement

                    xmlDocumentNode = XmlDocumenElement


                End With


                If xmlDocumentNode Is Nothing Then Throw New Exception(My.Resources.CDFXMLErrorComplementoNodeNotFound)

                With xmlDocumentNode
                    For Each xRecepcionPago In .ChildNodes

                        If InStr(xRecepcionPago.Name.ToUpper, My.Resources.CDFXMLNODOTAG_PAGO10.ToUpper) > 0 Then
                            If xRecepcionPago.HasChildNodes Then
                                ' The pass count is fixed from the original number of children.
                                ' Each pass rescans the live child list, so a node passed over
                                ' after a removal in one pass is examined again in the next.
                                xconceptoscount = xRecepcionPago.ChildNodes.Count
                                For i = 1 To xconceptoscount
                                    For Each xConceptos In xRecepcionPago.ChildNodes
                                        ' PAGO10:PAGO is a substring of PAGO10:PAGOS, so a child
                                        ' named pago10:Pagos takes this Return True branch before
                                        ' it reaches the exclusion test below.
                                        If InStr(xConceptos.Name.ToUpper, My.Resources.CDFXMLNODOTAG_PAGO10.ToUpper) > 0 Or InStr(xConceptos.Name.ToUpper, "pago10:pago".ToUpper) > 0 Then
                                            Return True
                                        Else
                                            ' Pagos and timbre-fiscal children are kept, and every
                                            ' other child that reaches this test is removed.
                                            If Not (InStr(xConceptos.Name.ToUpper, "pago10:Pagos".ToUpper) > 0 Or InStr(xConceptos.Name.ToUpper, My.Resources.CDFXMLNodoTag_TimbreFiscal.ToUpper) > 0) Then
                                                xRecepcionPago.RemoveChild(xConceptos)
                                            End If
                                        End If

                                    Next
                                Next
                            End If
                        End If

                        If InStr(xRecepcionPago.Name.ToUpper, My.Resources.CDFXMLNODOTAG_PAGOS.ToUpper) > 0 Then
                            If xRecepcionPago.HasChildNodes Then
                                For Each xConcepto In xRecepcionPago.ChildNodes
                                    If InStr(xConcepto.Name.ToUpper, My.Resources.CDFXMLNODOTAG_PAGO10.ToUpper) > 0 Then
                                        If xConcepto.HasChildNodes Then
                                            For Each xImpuestosTrasladados In xConcepto.ChildNodes
                                                If InStr(xImpuestosTrasladados.Name.ToUpper, My.Resources.CDFXMLNODOTAG_DOCTORELACIONADO.ToUpper) > 0 Or InStr(xImpuestosTrasladados.Name.ToUpper, "pago10:doctoRelacionado".ToUpper) > 0 Then
                                                    xConcepto.RemoveChild(xImpuestosTrasladados)
                                                End If
                                            Next
                                        End If

                                    End If
                                Next
                            End If
                        End If
                    Next

                    Dim xstringwriter As New StringWriter
                    Dim xxmlTextWriter As New XmlTextWriter(xstringwriter)
                    TempXmlDocument.WriteTo(xxmlTextWriter)
                    ComprobanteInfo.CFDXML = xstringwriter.ToString
                End With
            Else
                Throw New Exception(My.Resources.CDFXMLErrorPrimaryValidations)
            End If
        Catch ex As Exception
            Dim msg As String = String.Format(My.Resources.CDFXMLErrorGenericException, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Returns the UUID attribute of the first timbre-fiscal row. It returns Nothing when the file
    ''' fails IsValid or when any step throws, including the rewrapped exceptions from the pruning
    ''' calls.
    ''' </summary>
    Public Overridable Function GetUUID(ByVal FilePath As String) As String
        Dim UUID As String = String.Empty
        Try
            Dim Info As New EntityObjects.CLS_ComprobanteInfo
            ' The text is rewritten before any parsing, so both removal steps work on the
            ' cfd-prefixed form (declaration, opening and closing tags).
            Dim XMLSTR As String = ReadTextFile(FilePath, Nothing).Replace("xmlns:cfdi=", "xmlns:cfd=").Replace("<cfdi:", "<cfd:").Replace("</cfdi:", "</cfd:")
            Info.CFDXML = XMLSTR

            'se remueve el nodo de addenda
            RemoveAddendaNode(Info)

            'aqui se remueve complemento
            RemoveComplementosNode(Info)

            ' If the pruned text is not well-formed XML, the DataSet read throws and control
            ' passes to the Catch.
            Dim ArchivoXML2 As New StringReader(Info.CFDXML)
            Dim ds As New DataSet
            ds.ReadXml(ArchivoXML2)
            ' Validation and the following load use the file on disk, not the pruned text held in
            ' Info.
            If Not IsValid(FilePath) Then Return Nothing
            If Not XDocument.Load(FilePath) Is Nothing Then
                If Me.ActualDataSet.Tables.Contains(My.Resources.CDFXMLNodoTag_TimbreFiscal) Then
                    ' On an empty table, ElementAtOrDefault(0) yields Nothing, so the Item call
                    ' throws and the Catch returns Nothing.
                    UUID = Me.ActualDataSet.Tables.Item(My.Resources.CDFXMLNodoTag_TimbreFiscal).AsEnumerable.ElementAtOrDefault(0).Item(My.Resources.CDFXMLNodoTag_TimbreFiscal_Atributo_UUID)
                Else
                    ' A missing timbre table also ends as Nothing, because this exception is
                    ' caught below.
                    Throw New Exception(My.Resources.CDFXMLErrorMissingFieldInFile)
                End If
            End If
        Catch
            Return Nothing
        End Try
        Return UUID
    End Function

#End Region
End Class
End Namespace
