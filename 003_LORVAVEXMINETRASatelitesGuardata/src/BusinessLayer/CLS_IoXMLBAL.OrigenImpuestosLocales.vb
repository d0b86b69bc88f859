' Classifies a comprobante as a sale or an income by matching its issuer or receiver RFC against
' known companies, and reads local taxes (ISH withholdings and ISR transfers) from its
' implocal:ImpuestosLocales complement. The origin methods call the isEmitido/isRecibido
' overloads, which compare trimmed RFCs first against CompanyList and then against
' FacturakInfo.Rfc. When CompanyList is Nothing, or for version 2.2, the companies are loaded
' through CLS_ComConBAL instead. The origin also depends on shared state: a non-empty Conceptos
' table in ActualDataSet turns the result into "Venta - Conceptos". The local-tax methods reparse
' matching complement elements into a DataSet, read attribute columns from its first table, and
' fill either a CLS_gMaestraInfo or lists of retention and transfer records.
Imports System.Xml
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv3_3

Namespace BusinessLayer

Partial Public Class CLS_IoXMLBAL


#Region " Métodos "

#Region " Obtiene el origen del comprobante "

#Region " Versiones 3.3 "

    ''' <summary>
    ''' The file is loaded while the arguments are evaluated, outside the other overload's Try, so
    ''' load errors reach the caller as they are, not rewrapped.
    ''' </summary>
    Public Function GetComprobanteOrigen3_3(fullFileName As String) As String
        Return GetComprobanteOrigen3_3(Comprobante.LoadFromFile(fullFileName))
    End Function

    ''' <summary>
    ''' Both checks run before any decision, and emitted wins when both hold: if the issuer and the
    ''' receiver are both known companies, the result is "Venta". Example: the issuer matches, the
    ''' receiver does not, and ActualDataSet has a Conceptos table with 3 rows, giving "Venta -
    ''' Conceptos"; with that table empty the same comprobante gives "Venta".
    ''' </summary>
    Public Function GetComprobanteOrigen3_3(Comprobante As Comprobante) As String
        Try
            Dim esEmitido As Boolean = isEmitido(Comprobante)
            Dim esRecibido As Boolean = isRecibido(Comprobante)

            ' The Conceptos check comes before the emitted/received split but applies only when at
            ' least one RFC matched; a missing DataSet or table simply falls through to the plain
            ' result.
            If (esEmitido Or esRecibido) AndAlso ActualDataSet IsNot Nothing AndAlso ActualDataSet.Tables.Contains("Conceptos") AndAlso ActualDataSet.Tables("Conceptos").Rows.Count > 0 Then
                Return "Venta - Conceptos"
            End If

            If esEmitido Then
                Return "Venta"
            ElseIf esRecibido Then
                Return "Ingreso"
            End If

            ' Reached only when neither RFC matches; it is caught just below and rethrown like any
            ' other failure.
            Throw New Exception("El comprobante no cumple con las restricciones (no es emitido o recibido).")
        Catch ex As Exception
            ' Every failure leaves as a plain Exception with only the original message; the
            ' original exception type and inner exception are not kept.
            Throw New Exception(ex.Message)
        End Try
    End Function

#End Region


    ''' <summary>
    ''' Same rules and precedence as the 3.3 overload, applied to a 3.2 comprobante.
    ''' </summary>
    Public Function GetComprobanteOrigen(Comprobante As cfdv3_2.Comprobante) As String
        Try
            Dim esEmitido As Boolean = isEmitido(Comprobante)
            Dim esRecibido As Boolean = isRecibido(Comprobante)

            If (esEmitido Or esRecibido) AndAlso
                ActualDataSet IsNot Nothing AndAlso
                ActualDataSet.Tables.Contains("Conceptos") AndAlso
                ActualDataSet.Tables("Conceptos").Rows.Count > 0 Then
                Return "Venta - Conceptos"
            End If

            If esEmitido Then
                Return "Venta"
            ElseIf esRecibido Then
                Return "Ingreso"
            End If

            Throw New Exception("El comprobante no cumple con las restricciones (no es emitido o recibido).")
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same decision for a 2.2 comprobante, but its RFC checks always load the companies through
    ''' CLS_ComConBAL rather than using CompanyList.
    ''' </summary>
    Public Function GetComprobanteOrigen2_2(Comprobante As cfdv2_2.Comprobante) As String
        Try
            Dim esEmitido As Boolean = isEmitido(Comprobante)
            Dim esRecibido As Boolean = isRecibido(Comprobante)

            If (esEmitido Or esRecibido) AndAlso
            ActualDataSet IsNot Nothing AndAlso
            ActualDataSet.Tables.Contains("Conceptos") AndAlso
            ActualDataSet.Tables("Conceptos").Rows.Count > 0 Then
                Return "Venta - Conceptos"
            End If

            If esEmitido Then
                Return "Venta"
            ElseIf esRecibido Then
                Return "Ingreso"
            End If

            Throw New Exception("El comprobante no cumple con las restricciones (no es emitido o recibido).")
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' True when the trimmed issuer RFC equals a trimmed company RFC or FacturakInfo.Rfc.
    ''' String.Compare is case-sensitive here, so " ABC " matches "ABC" but "abc" does not. When
    ''' CompanyList is Nothing the list is reloaded on every call, so one origin lookup loads it
    ''' twice.
    ''' </summary>
    Private Function isEmitido(t As cfdv3_2.Comprobante) As Boolean
        Dim CompaniaBAL As CLS_ComConBAL = New CLS_ComConBAL
        Dim companias As List(Of CLS_CompConInfo)

        companias = If(Me.CompanyList IsNot Nothing, Me.CompanyList, CompaniaBAL.GetEntityObjects())

        If companias IsNot Nothing Then
            For Each compania As CLS_CompConInfo In companias
                If String.Compare(compania.RFC.Trim(), t.Emisor.rfc.Trim()) = 0 Then Return True
            Next
        End If

        ' Reached when no company matched or when no company list was obtained at all.
        If String.Compare(FacturakInfo.Rfc.Trim, t.Emisor.rfc.Trim()) = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Ignores CompanyList and always queries CLS_ComConBAL, so each call loads the companies
    ''' again.
    ''' </summary>
    Private Function isEmitido(t As cfdv2_2.Comprobante) As Boolean
        Dim CompaniaBAL As CLS_ComConBAL = New CLS_ComConBAL
        Dim companias As List(Of CLS_CompConInfo)

        companias = CompaniaBAL.GetEntityObjects()

        If companias IsNot Nothing Then
            For Each compania As CLS_CompConInfo In companias
                If String.Compare(compania.RFC.Trim(), t.Emisor.rfc.Trim()) = 0 Then Return True
            Next
        End If

        If String.Compare(FacturakInfo.Rfc.Trim, t.Emisor.rfc.Trim()) = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Matching order and trimming are the same as for 3.2; only the property is Emisor.Rfc.
    ''' </summary>
    Private Function isEmitido(t As cfdv3_3.Comprobante) As Boolean
        Dim CompaniaBAL As CLS_ComConBAL = New CLS_ComConBAL
        Dim companias As List(Of CLS_CompConInfo)

        companias = If(Me.CompanyList IsNot Nothing, Me.CompanyList, CompaniaBAL.GetEntityObjects())

        If companias IsNot Nothing Then
            For Each compania As CLS_CompConInfo In companias
                If String.Compare(compania.RFC.Trim(), t.Emisor.Rfc.Trim()) = 0 Then Return True
            Next
        End If

        If String.Compare(FacturakInfo.Rfc.Trim, t.Emisor.Rfc.Trim()) = 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Mirrors isEmitido but tests the receiver RFC, which is why a comprobante can count as both
    ''' emitted and received.
    ''' </summary>
    Private Function isRecibido(t As cfdv3_2.Comprobante) As Boolean

        Dim CompaniaBAL As CLS_ComConBAL = New CLS_ComConBAL
        Dim companias As List(Of CLS_CompConInfo)

        companias = If(Me.CompanyList IsNot Nothing, Me.CompanyList, CompaniaBAL.GetEntityObjects())

        If companias IsNot Nothing Then
            For Each compania As CLS_CompConInfo In companias
                If String.Compare(compania.RFC.Trim(), t.Receptor.rfc.Trim()) = 0 Then Return True
            Next
        End If

        If String.Compare(FacturakInfo.Rfc.Trim, t.Receptor.rfc.Trim()) = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Like the 2.2 isEmitido, this always loads companies through CLS_ComConBAL.
    ''' </summary>
    Private Function isRecibido(t As cfdv2_2.Comprobante) As Boolean

        Dim CompaniaBAL As CLS_ComConBAL = New CLS_ComConBAL
        Dim companias As List(Of CLS_CompConInfo)

        companias = CompaniaBAL.GetEntityObjects()

        If companias IsNot Nothing Then
            For Each compania As CLS_CompConInfo In companias
                If String.Compare(compania.RFC.Trim(), t.Receptor.rfc.Trim()) = 0 Then Return True
            Next
        End If

        If String.Compare(FacturakInfo.Rfc.Trim, t.Receptor.rfc.Trim()) = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' 3.3 receiver check, using CompanyList when it is set.
    ''' </summary>
    Private Function isRecibido(t As cfdv3_3.Comprobante) As Boolean

        Dim CompaniaBAL As CLS_ComConBAL = New CLS_ComConBAL
        Dim companias As List(Of CLS_CompConInfo)

        companias = If(Me.CompanyList IsNot Nothing, Me.CompanyList, CompaniaBAL.GetEntityObjects())

        If companias IsNot Nothing Then
            For Each compania As CLS_CompConInfo In companias
                If String.Compare(compania.RFC.Trim(), t.Receptor.Rfc.Trim()) = 0 Then Return True
            Next
        End If

        If String.Compare(FacturakInfo.Rfc.Trim, t.Receptor.Rfc.Trim()) = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#End Region

#Region " Manejo de impuestos locales "

    ''' <summary>
    ''' Establece el valor de Impuesto ISH
    ''' </summary>
    ''' <param name="gMaestraInfo"></param>
    ''' <param name="Comprobante"></param>
    ''' <remarks></remarks>
    Public Sub SetImpuestoISH(ByRef gMaestraInfo As CLS_gMaestraInfo, Comprobante As cfdv3_2.Comprobante)

        ' Only the first RetencionLocal under each implocal:ImpuestosLocales element is read. Each
        ' row whose ImpLocRetenido is ISH or ISHN, in any case, overwrites both ISH fields, so the
        ' last match wins; with no match, gMaestraInfo keeps its previous values.
        Dim schemaElement As XmlElement
        Dim row As DataRow
        Dim i As Integer

        For i = 0 To Comprobante.Complemento.Any.Count
            For Each element As XmlElement In Comprobante.Complemento.Any
                schemaElement = element

                If schemaElement.Name = "implocal:ImpuestosLocales" AndAlso
                schemaElement.GetElementsByTagName("RetencionLocal").Count > 0 Then

                    Dim node = schemaElement.GetElementsByTagName("RetencionLocal").Item(0)
                    Dim xr = New XmlTextReader(node.OuterXml, XmlNodeType.Element, Nothing)

                    Dim ds As DataSet
                    ds = New DataSet()

                    ' ReadXml infers the schema from this single fragment, turning the element's
                    ' attributes into columns of one table. A missing TasadeRetencion or
                    ' ImporteRetencion attribute therefore means no such column, and the row
                    ' lookup below throws.
                    ds.ReadXml(xr)

                    Dim dt = ds.Tables(0)

                    For Each row In dt.Rows
                        If row("ImpLocRetenido").ToString.ToUpper = "ISH" OrElse
                            row("ImpLocRetenido").ToString.ToUpper = "ISHN" Then
                            ' CDbl parses the attribute text with the current culture; an empty
                            ' value throws.
                            gMaestraInfo.ISHPorcentaje = CDbl(row("TasadeRetencion"))
                            gMaestraInfo.ISHImporte = CDbl(row("ImporteRetencion"))
                        End If
                    Next

                End If
            Next
        Next i
    End Sub

    ''' <summary>
    ''' Unlike the 3.2 overload, every RetencionLocal element is read in document order, so an
    ''' ISH/ISHN row in a later element replaces values set by an earlier one.
    ''' </summary>
    Public Sub SetImpuestoISH(ByRef gMaestraInfo As CLS_gMaestraInfo, Comprobante As cfdv3_3.Comprobante)

        Dim schemaElement As XmlElement
        Dim row As DataRow
        Dim i As Integer
        Dim j As Integer

        For i = 0 To Comprobante.Complemento.Any.Count
            For Each element As XmlElement In Comprobante.Complemento.Any
                schemaElement = element

                If schemaElement.Name = "implocal:ImpuestosLocales" AndAlso
                schemaElement.GetElementsByTagName("RetencionLocal").Count > 0 Then

                    For j = 0 To schemaElement.GetElementsByTagName("RetencionLocal").Count - 1

                        Dim node = schemaElement.GetElementsByTagName("RetencionLocal").Item(j)
                        Dim xr = New XmlTextReader(node.OuterXml, XmlNodeType.Element, Nothing)

                        Dim ds As DataSet
                        ds = New DataSet()

                        ds.ReadXml(xr)

                        Dim dt = ds.Tables(0)

                        For Each row In dt.Rows
                            If row("ImpLocRetenido").ToString.ToUpper = "ISH" OrElse
                                row("ImpLocRetenido").ToString.ToUpper = "ISHN" Then
                                gMaestraInfo.ISHPorcentaje = CDbl(row("TasadeRetencion"))
                                gMaestraInfo.ISHImporte = CDbl(row("ImporteRetencion"))
                            End If
                        Next

                    Next j

                End If
            Next
        Next i
    End Sub

#Region " Manejo de impuestos locales para la versión 3.3 "

    ''' <summary>
    ''' Builds one CLS_gRetencionesInfo, with Id 0 and the given IdComprobante, for each row whose
    ''' ImpLocRetenido is exactly "ISH". The match is case-sensitive and excludes ISHN, unlike
    ''' SetImpuestoISH. Only the first RetencionesLocales element of each ImpuestosLocales
    ''' complement is read, and the list comes back empty when nothing matches.
    ''' </summary>
    Public Function GetRetencionesLocales33(IdComprobante As Integer, Comprobante As cfdv3_3.Comprobante) As List(Of CLS_gRetencionesInfo)
        Try

            Dim schemaElement As XmlElement
            Dim row As DataRow

            Dim retenciones As List(Of CLS_gRetencionesInfo) = New List(Of CLS_gRetencionesInfo)
            Dim oRetencion As CLS_gRetencionesInfo

            For Each element In Comprobante.Complemento.Any

                schemaElement = element

                If schemaElement.Name = "implocal:ImpuestosLocales" Then
                    ' "RetencionesLocales" is looked up by its local name in the complement's
                    ' namespace (its qualified name carries the implocal: prefix).
                    If schemaElement.GetElementsByTagName("RetencionesLocales", schemaElement.NamespaceURI).Count > 0 Then
                        Dim node As XmlNode = schemaElement.GetElementsByTagName("RetencionesLocales", schemaElement.NamespaceURI).Item(0)
                        Dim xr As XmlTextReader = New XmlTextReader(node.OuterXml, XmlNodeType.Element, Nothing)
                        Dim ds = New DataSet()
                        ds.ReadXml(xr)
                        Dim dt As DataTable = ds.Tables(0)

                        For Each row In dt.Rows
                            Dim impuesto As String = row("ImpLocRetenido").ToString
                            If impuesto = "ISH" Then
                                oRetencion = New CLS_gRetencionesInfo
                                oRetencion.Id = 0
                                oRetencion.IdComprobante = IdComprobante
                                oRetencion.impuesto = "ISH"
                                ' A missing or empty ImporteRetencion makes CDec throw, which
                                ' fails the whole call rather than skipping the row.
                                oRetencion.importe = CDec(row("ImporteRetencion"))

                                retenciones.Add(oRetencion)
                            End If
                        Next
                    End If
                End If
            Next

            Return retenciones
        Catch ex As Exception
            ' Any failure, parsing included, is rethrown with this fixed prefix followed by the
            ' original message.
            Throw New Exception(String.Format("Error Obtener las Retenciones del XML. {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Every TrasladosLocales element is parsed, and each row whose ImpLocTrasladado is ISR or
    ''' ISRH, in any case, becomes one CLS_gTrasladosInfo whose impuesto is normalized to "ISR".
    ''' Example: ImpLocTrasladado="isrh" with Importe="12.50" yields impuesto "ISR" and importe
    ''' 12.50.
    ''' </summary>
    Public Function GetTrasladosLocales33(IdComprobante As Integer, Comprobante As cfdv3_3.Comprobante) As List(Of CLS_gTrasladosInfo)
        Try

            Dim schemaElement As XmlElement
            Dim i As Integer

            Dim traslados As List(Of CLS_gTrasladosInfo) = New List(Of CLS_gTrasladosInfo)
            Dim oTraslado As CLS_gTrasladosInfo
            Dim ds As DataSet
            Dim dt As DataTable
            Dim row33 As DataRow

            For Each element In Comprobante.Complemento.Any

                schemaElement = element

                If schemaElement.Name = "implocal:ImpuestosLocales" Then
                    If schemaElement.GetElementsByTagName("TrasladosLocales", schemaElement.NamespaceURI).Count > 0 Then

                        For i = 0 To schemaElement.GetElementsByTagName("TrasladosLocales", schemaElement.NamespaceURI).Count - 1

                            Dim node As XmlNode = schemaElement.GetElementsByTagName("TrasladosLocales", schemaElement.NamespaceURI).Item(i)
                            Dim xr As XmlTextReader = New XmlTextReader(node.OuterXml, XmlNodeType.Element, Nothing)

                            ds = New DataSet()
                            ds.ReadXml(xr)
                            ' A fragment that yields no table is skipped instead of failing on
                            ' Tables(0).
                            If ds.Tables IsNot Nothing AndAlso ds.Tables.Count > 0 Then
                                dt = ds.Tables(0)

                                For Each row33 In dt.Rows
                                    Dim textoImp As String = row33("ImpLocTrasladado").ToString.ToUpper
                                    If textoImp = "ISR" OrElse textoImp = "ISRH" Then
                                        oTraslado = New CLS_gTrasladosInfo
                                        oTraslado.Id = 0
                                        oTraslado.IdComprobante = IdComprobante
                                        oTraslado.impuesto = "ISR"

                                        ' Importe is optional here: without the column, or with a
                                        ' null value, the record is still added and importe is
                                        ' left unset.
                                        If dt.Columns.Contains("Importe") AndAlso Not IsDBNull(row33("Importe")) Then
                                            oTraslado.importe = CDec(row33("Importe"))
                                        End If

                                        traslados.Add(oTraslado)
                                    End If
                                Next row33
                            End If
                        Next i
                    End If
                End If

            Next

            Return traslados
        Catch ex As Exception
            ' Failures leave with this fixed prefix placed before the original message.
            Throw New Exception(String.Format("Error Obtener los Traslados del XML. {0}", ex.Message))
        End Try
    End Function

#End Region

#End Region


End Class

End Namespace
