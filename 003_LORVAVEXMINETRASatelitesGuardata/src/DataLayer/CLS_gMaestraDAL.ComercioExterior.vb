' Reads the foreign-trade complement out of a parsed Comprobante and turns its XML into
' CLS_ComercioExteriorInfo objects for the caller. GetComercioExterior walks each raw element in
' Comprobante.Complemento.Any and keeps those whose element name matches one key. It fills one
' info object from that element's attributes, then pulls issuer, owner, receiver, recipient and
' goods data from descendant elements found by tag name. Address details come from each party's
' direct child elements. The party objects and the info object are created once per call and
' shared by every step, so later elements overwrite values set by earlier ones.
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv3_3
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.Complementos
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.LogicLayer
Imports System.Xml
Imports GD = LORVAVEX.MINETRA.Satelites.Guardata.Core

Namespace DataLayer
    Partial Public Class CLS_gMaestraDAL


        'Leer informacion adicional para el complemente de Comercio Exterior
        Public Function GetComercioExterior(ByVal Comprobante As Comprobante) As List(Of CLS_ComercioExteriorInfo)
            ' The result is built in one pass per matching complement element. The root attributes
            ' are read first, then five tag searches run in a fixed order: issuer, owner,
            ' receiver, recipient and goods. Each search copies attribute values into the shared
            ' objects declared below. Values are stored as text except the integer and decimal
            ' fields, whose conversions throw on bad input and end the call with no list returned.
            Dim complementoActual As XmlElement

            ' These four party objects are created once per call, not once per element. If several
            ' matching elements appear, each one's values land on the same instance and the last
            ' value read for a field wins. Attributes missing from a later element keep the
            ' earlier value.
            Dim curEmisor As New CLS_Emisor
            Dim curReceptor As New CLS_Receptor
            Dim curDestinatario As New CLS_Destinatario
            Dim curPropietario As New CLS_Propietario

            ' There is a single info object per call, so each matching complement element writes
            ' into this same instance and appends its goods to the same Mercancias list.
            Dim curComercioExterior As New CLS_ComercioExteriorInfo
            ' The list stays empty, not Nothing, when Complemento.Any is Nothing, is empty or has
            ' no element whose name matches, so callers can iterate the result without a null
            ' check.
            Dim ListComercioExterior As New List(Of CLS_ComercioExteriorInfo)

            ' Comprobante and its Complemento are dereferenced before any check, so the caller
            ' must set both; only the Any collection itself may be Nothing here.
            If Comprobante.Complemento.Any IsNot Nothing Then
                If Comprobante.Complemento.Any.Count > 0 Then
                    For Each tempComplemento In Comprobante.Complemento.Any
                        ' Each item of Any is handled as an XmlElement, so its Name, Attributes
                        ' and GetElementsByTagName can be used below.
                        complementoActual = tempComplemento
                        ' XmlElement.Name is the qualified name, so the comparison is exact,
                        ' including case and any namespace prefix. Elements with any other name
                        ' are skipped without error.
                        If complementoActual.Name = s.a(538396627) Then
                            Dim curConceptoComercioExterior As New CLS_Mercancia
                            Dim descripcionEspecifica As New CLS_DescripcionEspecifica
                            For Each tempAtributo As XmlAttribute In complementoActual.Attributes
                                ' Attribute names are lowercased before the Select Case, so a case
                                ' matches only if its key equals the lowered name; every attribute
                                ' loop below lowers names the same way.
                                Dim atributoNombre = tempAtributo.Name.ToLower
                                Select Case atributoNombre
                                    Case s.a(538396670)
                                        ' Convert.ToInt32 parses with the current culture and
                                        ' accepts surrounding spaces: "1" or " 1 " gives 1. "1.0"
                                        ' throws FormatException, and a value beyond the Int32
                                        ' range throws OverflowException.
                                        curComercioExterior.CertificadoOrigen = Convert.ToInt32(tempAtributo.Value)
                                    Case s.a(538396646)
                                        curComercioExterior.ClaveDePedimento = tempAtributo.Value
                                    Case s.a(538396175)
                                        curComercioExterior.Incoterm = tempAtributo.Value
                                    Case s.a(538396220)
                                        curComercioExterior.MotivoTraslado = tempAtributo.Value
                                    Case s.a(538396195)
                                        curComercioExterior.NumCertificadoOrigen = tempAtributo.Value
                                    Case s.a(538396236)
                                        curComercioExterior.NumeroExportadorConfiable = tempAtributo.Value
                                    Case s.a(538396268)
                                        ' Subdivision uses the same integer parse as
                                        ' CertificadoOrigen, so a non-integer value here also ends
                                        ' the whole read.
                                        curComercioExterior.Subdivision = Convert.ToInt32(tempAtributo.Value)
                                    Case s.a(538396318)
                                        ' Convert.ToDecimal parses with the invariant culture, so
                                        ' "17.5" gives 17.5 whatever the thread culture. A value
                                        ' that is not a number throws FormatException and ends the
                                        ' whole read.
                                        curComercioExterior.TipoCambioUSD = Convert.ToDecimal(tempAtributo.Value, System.Globalization.CultureInfo.InvariantCulture)
                                    Case s.a(538396290)
                                        curComercioExterior.TipoOperacion = tempAtributo.Value
                                    Case s.a(538396342)
                                        ' The invariant parse accepts a comma as a group separator
                                        ' anywhere in the integer part: "1,250.50" gives 1250.50,
                                        ' and "1250,50" gives 125050 rather than 1250.5.
                                        curComercioExterior.TotalUSD = Convert.ToDecimal(tempAtributo.Value, System.Globalization.CultureInfo.InvariantCulture)
                                    Case s.a(538264164)
                                        curComercioExterior.Version = tempAtributo.Value
                                    Case s.a(538396327)
                                        ' An attribute whose lowered name matches none of these
                                        ' cases falls through the Select Case and is ignored, so
                                        ' unknown attributes never fail the read.
                                        curComercioExterior.Observaciones = tempAtributo.Value
                                End Select

                            Next

                            ' GetElementsByTagName searches all descendants of the complement
                            ' element, not only its direct children, and returns matches in
                            ' document order. Every match writes into the same curEmisor.
                            For Each disPro As XmlNode In complementoActual.GetElementsByTagName(s.a(538396363))
                                For Each tempAtributo As XmlAttribute In disPro.Attributes
                                    Dim atributoNombre = tempAtributo.Name.ToLower
                                    ' Only one attribute is read from this element, and the key
                                    ' compared here is the same one that fills Curp for the
                                    ' receiver and the recipient.
                                    If atributoNombre = s.a(538264237) Then curEmisor.Curp = tempAtributo.Value
                                Next
                                ' The issuer is attached right after its attributes, so an issuer
                                ' element with no address child is still set on the result.
                                curComercioExterior.Emisor = curEmisor

                                ' ChildNodes holds only direct children, including text and
                                ' comment nodes. The name check comes first, so only matching
                                ' elements have their Attributes walked.
                                For Each tempModelo As XmlNode In disPro.ChildNodes
                                    If tempModelo.Name = s.a(538396412) Then 'Domicilio
                                        For Each tempAtributo As XmlAttribute In tempModelo.Attributes
                                            Dim atributoNombre = tempAtributo.Name.ToLower
                                            Select Case atributoNombre
                                                Case s.a(538312676)
                                                    ' Address values are written straight into
                                                    ' curEmisor.Domicilio, so that object must already
                                                    ' exist on a new CLS_Emisor; otherwise this line
                                                    ' throws NullReferenceException.
                                                    curEmisor.Domicilio.Calle = tempAtributo.Value
                                                Case s.a(538396386)
                                                    curEmisor.Domicilio.NumeroExterior = tempAtributo.Value
                                                Case s.a(538395913)
                                                    curEmisor.Domicilio.NumeroInterior = tempAtributo.Value
                                                Case s.a(538312242)
                                                    curEmisor.Domicilio.Colonia = tempAtributo.Value
                                                Case s.a(538312224)
                                                    curEmisor.Domicilio.Localidad = tempAtributo.Value
                                                Case s.a(538312272)
                                                    curEmisor.Domicilio.Referencia = tempAtributo.Value
                                                Case s.a(538312259)
                                                    curEmisor.Domicilio.Municipio = tempAtributo.Value
                                                Case s.a(538312307)
                                                    curEmisor.Domicilio.Estado = tempAtributo.Value
                                                Case s.a(538312302)
                                                    curEmisor.Domicilio.Pais = tempAtributo.Value
                                                Case s.a(538395964)
                                                    curEmisor.Domicilio.CodigoPostal = tempAtributo.Value
                                            End Select
                                            ' Emisor is also attached from inside the address
                                            ' attribute loop. An issuer with no Domicilio child
                                            ' was already attached after its own attributes.
                                            If curEmisor IsNot Nothing Then
                                                curComercioExterior.Emisor = curEmisor

                                            End If
                                        Next
                                    End If
                                Next

                            Next

                            ' Owner data comes from every descendant with this tag. When there are
                            ' several, each attribute keeps the value from the last element that
                            ' has it, and the result points at the single curPropietario.
                            For Each disPro As XmlNode In complementoActual.GetElementsByTagName(s.a(538395937)) 'Propietario
                                For Each tempAtributo As XmlAttribute In disPro.Attributes
                                    Dim atributoNombre = tempAtributo.Name.ToLower
                                    Select Case atributoNombre
                                        Case s.a(538395977)
                                            curPropietario.NumRegIdTrib = tempAtributo.Value
                                        Case s.a(538396026)
                                            curPropietario.ResidenciaFiscal = tempAtributo.Value
                                    End Select
                                Next
                                curComercioExterior.Propietario = curPropietario
                            Next


                            ' Receiver handling mirrors the issuer: identifiers are read first and
                            ' attached at once, then address values come from direct children
                            ' whose name matches the issuer's address key.
                            For Each Receptor As XmlNode In complementoActual.GetElementsByTagName(s.a(538396003)) 'Receptor
                                For Each tempAtributo As XmlAttribute In Receptor.Attributes
                                    Dim atributoNombre = tempAtributo.Name.ToLower
                                    Select Case atributoNombre
                                        Case s.a(538264237)
                                            curReceptor.Curp = tempAtributo.Value
                                        Case s.a(538395977)
                                            curReceptor.NumRegIdTrib = tempAtributo.Value
                                    End Select
                                Next
                                curComercioExterior.Receptor = curReceptor

                                For Each tempModelo As XmlNode In Receptor.ChildNodes
                                    If tempModelo.Name = s.a(538396412) Then 'Domicilio
                                        For Each tempAtributo As XmlAttribute In tempModelo.Attributes
                                            Dim atributoNombre = tempAtributo.Name.ToLower
                                            Select Case atributoNombre
                                                Case s.a(538312676)
                                                    curReceptor.Domicilio.Calle = tempAtributo.Value
                                                Case s.a(538396386)
                                                    curReceptor.Domicilio.NumeroExterior = tempAtributo.Value
                                                Case s.a(538395913)
                                                    curReceptor.Domicilio.NumeroInterior = tempAtributo.Value
                                                Case s.a(538312242)
                                                    curReceptor.Domicilio.Colonia = tempAtributo.Value
                                                Case s.a(538312224)
                                                    curReceptor.Domicilio.Localidad = tempAtributo.Value
                                                Case s.a(538312272)
                                                    curReceptor.Domicilio.Referencia = tempAtributo.Value
                                                Case s.a(538312259)
                                                    curReceptor.Domicilio.Municipio = tempAtributo.Value
                                                Case s.a(538312307)
                                                    curReceptor.Domicilio.Estado = tempAtributo.Value
                                                Case s.a(538312302)
                                                    curReceptor.Domicilio.Pais = tempAtributo.Value
                                                Case s.a(538395964)
                                                    curReceptor.Domicilio.CodigoPostal = tempAtributo.Value
                                            End Select

                                            ' As with the issuer, Receptor is also attached while
                                            ' Domicilio attributes are read. A receiver with
                                            ' identifiers but no address attributes was already
                                            ' attached above.
                                            If curReceptor IsNot Nothing Then
                                                curComercioExterior.Receptor = curReceptor

                                            End If
                                        Next
                                    End If
                                Next


                            Next

                            ' Unlike the issuer and the receiver, the recipient is not attached
                            ' after its own attributes; it reaches the result only from inside the
                            ' address loop below.
                            For Each Destinatario As XmlNode In complementoActual.GetElementsByTagName(s.a(538396054)) 'Destinatario
                                For Each tempAtributo As XmlAttribute In Destinatario.Attributes
                                    Dim atributoNombre = tempAtributo.Name.ToLower
                                    Select Case atributoNombre
                                        Case s.a(538264237)
                                            curDestinatario.Curp = tempAtributo.Value
                                        Case s.a(538395977)
                                            curDestinatario.NumRegIdTrib = tempAtributo.Value
                                        Case s.a(538304155)
                                            curDestinatario.Rfc = tempAtributo.Value
                                        Case s.a(538304187)
                                            curDestinatario.Nombre = tempAtributo.Value
                                    End Select
                                Next

                                For Each tempModelo As XmlNode In Destinatario.ChildNodes
                                    If tempModelo.Name = s.a(538396412) Then 'Domicilio
                                        For Each tempAtributo As XmlAttribute In tempModelo.Attributes
                                            Dim atributoNombre = tempAtributo.Name.ToLower
                                            Select Case atributoNombre
                                                Case s.a(538312676)
                                                    curDestinatario.Domicilio.Calle = tempAtributo.Value
                                                Case s.a(538396386)
                                                    curDestinatario.Domicilio.NumeroExterior = tempAtributo.Value
                                                Case s.a(538395913)
                                                    curDestinatario.Domicilio.NumeroInterior = tempAtributo.Value
                                                Case s.a(538312242)
                                                    curDestinatario.Domicilio.Colonia = tempAtributo.Value
                                                Case s.a(538312224)
                                                    curDestinatario.Domicilio.Localidad = tempAtributo.Value
                                                Case s.a(538312272)
                                                    curDestinatario.Domicilio.Referencia = tempAtributo.Value
                                                Case s.a(538312259)
                                                    curDestinatario.Domicilio.Municipio = tempAtributo.Value
                                                Case s.a(538312307)
                                                    curDestinatario.Domicilio.Estado = tempAtributo.Value
                                                Case s.a(538312302)
                                                    curDestinatario.Domicilio.Pais = tempAtributo.Value
                                                Case s.a(538395964)
                                                    curDestinatario.Domicilio.CodigoPostal = tempAtributo.Value
                                            End Select

                                            If curDestinatario IsNot Nothing Then
                                                ' This is the only place the recipient is attached.
                                                ' A recipient with no matching address child, or
                                                ' whose address child has no attributes, leaves
                                                ' curComercioExterior.Destinatario unchanged even
                                                ' though curDestinatario was filled.
                                                curComercioExterior.Destinatario = curDestinatario

                                            End If
                                        Next
                                    End If
                                Next

                            Next

                            ' Unlike the party objects, a fresh CLS_Mercancia is created for each
                            ' goods element, so each element becomes its own entry in the order
                            ' found.
                            For Each Mercancia As XmlNode In complementoActual.GetElementsByTagName(s.a(538396081))
                                Dim curMercancia As New CLS_Mercancia
                                For Each tempAtributo As XmlAttribute In Mercancia.Attributes
                                    Dim atributoNombre = tempAtributo.Name.ToLower
                                    Select Case atributoNombre
                                        Case s.a(538396071)
                                            curMercancia.NoIdentificacion = tempAtributo.Value
                                        Case s.a(538396108)
                                            curMercancia.FraccionArancelaria = tempAtributo.Value
                                        Case s.a(538396150)
                                            ' CantidadAduana, ValorUnitarioAduana and ValorDolares
                                            ' go through the same invariant-culture
                                            ' Convert.ToDecimal as the exchange rate. One
                                            ' malformed value aborts the whole call.
                                            curMercancia.CantidadAduana = Convert.ToDecimal(tempAtributo.Value, System.Globalization.CultureInfo.InvariantCulture)
                                        Case s.a(538395677)
                                            curMercancia.UnidadAduana = tempAtributo.Value
                                        Case s.a(538395662)
                                            curMercancia.ValorUnitarioAduana = Convert.ToDecimal(tempAtributo.Value, System.Globalization.CultureInfo.InvariantCulture)
                                        Case s.a(538395688)
                                            curMercancia.ValorDolares = Convert.ToDecimal(tempAtributo.Value, System.Globalization.CultureInfo.InvariantCulture)
                                    End Select
                                Next
                                ' Only direct children are checked for descriptions, so a
                                ' description nested deeper under a goods element is not read. The
                                ' goods search above, by contrast, reaches nested goods elements.
                                For Each tempDes As XmlNode In Mercancia.ChildNodes
                                    If tempDes.Name = s.a(538395741) Then
                                        ' A new description object is created for each child so
                                        ' the entries stay distinct; reusing one instance would
                                        ' make every added entry show the last child's values.
                                        descripcionEspecifica = New CLS_DescripcionEspecifica
                                        For Each tempAtributo As XmlAttribute In tempDes.Attributes
                                            Dim atributoNombre = tempAtributo.Name.ToLower
                                            Select Case atributoNombre
                                                Case s.a(538395760)
                                                    descripcionEspecifica.Marca = tempAtributo.Value
                                                Case s.a(538395756)
                                                    descripcionEspecifica.Modelo = tempAtributo.Value
                                                Case s.a(538395803)
                                                    descripcionEspecifica.SubModelo = tempAtributo.Value
                                                Case s.a(538395787)
                                                    descripcionEspecifica.NumeroSerie = tempAtributo.Value
                                            End Select
                                        Next
                                        ' Descriptions are appended in document order to the list
                                        ' on curMercancia, which must already exist because it is
                                        ' never created here.
                                        curMercancia.DescripcionesEspecificas.Add(descripcionEspecifica)
                                    End If
                                Next
                                ' Goods accumulate on the shared info object. For example, two
                                ' matching complement elements holding two goods each leave
                                ' Mercancias with four entries.
                                curComercioExterior.Mercancias.Add(curMercancia)

                            Next
                            ' One entry is appended for each matching complement element, after
                            ' all of that element's sections have been read.
                            If curComercioExterior IsNot Nothing Then ListComercioExterior.Add(curComercioExterior)
                        End If

                    Next
                End If

            End If

            ' The count of the returned list equals the number of matching complement elements,
            ' and it is zero when none matched.
            Return ListComercioExterior
        End Function


    End Class
End Namespace
