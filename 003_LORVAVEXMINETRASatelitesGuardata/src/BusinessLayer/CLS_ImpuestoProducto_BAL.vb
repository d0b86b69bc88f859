' Builds and stores per-line tax records for invoices (comprobantes) through a single data-layer
' object held in a field. GetBookStructure and GetTemplateFields describe the "gImpuestoProducto"
' book and its seven-field entry template. Both GetImpuestos overloads turn an invoice's line
' taxes into CLS_ImpuestoProducto_Info rows linked to stored detail Ids: one overload reads a CFDI
' 3.3 XML, the other an in-memory comprobante object. SaveList, GuardaImpuestosDeLosProductos and
' GetXMLs pass that data to the data layer or read from it. ConnectionString and CallBack are kept
' on that same data-layer instance, so values set on them apply to every later save or query made
' through this object.
Namespace BusinessLayer

    Public Class CLS_ImpuestoProducto_BAL

        ''' <summary>
        ''' Used as the book's name, as the template description and as the subject of
        ''' GetBookStructure's error message.
        ''' </summary>
        Public Const BookName As String = "gImpuestoProducto"
        ''' <summary>
        ''' Copied into the template's Version by GetBookStructure.
        ''' </summary>
        Private _version As String = "2020.08.12"

        ''' <summary>
        ''' Each business object creates its own data-layer instance, and every property and data
        ''' call below goes to this one instance.
        ''' </summary>
        Private bl As New DataLayer.CLS_ImpuestoProducto_DAL

        ''' <summary>
        ''' Has no storage of its own: reads and writes go straight to the data-layer instance.
        ''' </summary>
        Public Property ConnectionString As String
            Get
                Return bl.ConnectionString
            End Get
            Set(value As String)
                bl.ConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' Forwarded to the data-layer instance in the same way as ConnectionString.
        ''' </summary>
        Public Property CallBack As PROCNASA.BackgroundTask.CLS_BackgroundCallBack
            Get
                Return bl.CallBack
            End Get
            Set(value As PROCNASA.BackgroundTask.CLS_BackgroundCallBack)
                bl.CallBack = value
            End Set
        End Property

        ''' <summary>
        ''' Combines three parts into one CLS_BookStructure: a book info marked Completo, a template
        ''' stamped with _version, and the field list from GetTemplateFields. If GetTemplateFields
        ''' fails, its already-wrapped message is wrapped again, so the error text carries both
        ''' Spanish prefixes.
        ''' </summary>
        Public Overridable Function GetBookStructure(ByVal AssemblyName As String) As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
            Try

                ' The result is always the fixed text "Satelites.gImpuestoProducto". It is passed
                ' to the constructor as the book's qualified name, separate from the short
                ' BookName in _BookInfo.
                Dim _BookName = String.Format("Satelites.gImpuestoProducto", BookName)
                Dim _BookInfo As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo
                _BookInfo.Name = BookName
                _BookInfo.Description = "Impuestos de los Productos"
                _BookInfo.Status = LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo.eStatus.Completo
                Dim _Template As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template
                _Template.Version = _version
                _Template.Description = BookName
                _Template.Fields = GetTemplateFields()
                Return New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure(AssemblyName, _BookInfo, _BookName, _Template)

            Catch ex As Exception
                Throw New Exception(String.Format("No fue posible obtener la estructura del {0}, {1}", BookName, ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Returns seven fields in a fixed order. All of them are in section "E", mandatory, at X =
        ''' 5 and 112 wide. Each field sits 26 units below the previous one (Y = 5, 31, 57, 83, 109,
        ''' 135, 161), and TabIndex rises by 4 each time (0 to 24). For example, NoIdentificacion is
        ''' fifth, at Y = 109 with TabIndex 16. A new field keeps this layout with Y = 187 and
        ''' TabIndex 28.
        ''' </summary>
        Public Function GetTemplateFields() As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Field_Collection
            Dim _TemplateFields As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Field_Collection
            Dim _Template As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            Try
                _TemplateFields = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Field_Collection
                _Template = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields

                _Template.Description = "ComprobanteId"
                _Template.SectionType = "E"c
                _Template.FieldType = "System.Int32"
                _Template.ActualizaChecka = True
                ' The first four fields use Length 50. The last three (NoIdentificacion, Base,
                ' TipoFactor) use 15.
                _Template.Length = 50
                _Template.isMandatory = True
                _Template.TabIndex = 0
                _Template.FieldName = "ComprobanteId"
                _Template.Coord_X = 5
                _Template.Documentation = "ComprobanteId"
                _Template.Coord_Y = 5
                _Template.Width = 112
                _TemplateFields.Add(_Template)

                _Template = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                _Template.Description = "ImpuestoProductoId"
                _Template.SectionType = "E"c
                _Template.FieldType = "System.Int32"
                _Template.ActualizaChecka = True
                _Template.Length = 50
                _Template.isMandatory = True
                _Template.TabIndex = 4
                _Template.FieldName = "ImpuestoProductoId"
                _Template.Coord_X = 5
                _Template.Coord_Y = 31
                _Template.Documentation = "ComprobanteId"
                _Template.Width = 112
                _TemplateFields.Add(_Template)

                _Template = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                _Template.Description = "IdDetalle"
                _Template.SectionType = "E"c
                _Template.FieldType = "System.String"
                _Template.ActualizaChecka = True
                _Template.Length = 50
                _Template.isMandatory = True
                _Template.TabIndex = 8
                _Template.FieldName = "IdDetalle"
                _Template.Coord_X = 5
                _Template.Coord_Y = 57
                _Template.Documentation = "IdDetalle de gComprobanteDetalle"
                _Template.Width = 112
                _TemplateFields.Add(_Template)

                _Template = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                _Template.Description = "ClaveProdServ"
                _Template.SectionType = "E"c
                _Template.FieldType = "System.Int32"
                _Template.ActualizaChecka = True
                _Template.Length = 50
                _Template.isMandatory = True
                _Template.TabIndex = 12
                _Template.FieldName = "ClaveProdServ"
                _Template.Coord_X = 5
                _Template.Coord_Y = 83
                _Template.Width = 112
                _Template.Documentation = "ClaveProdServ de gComprobanteDetalle"
                _TemplateFields.Add(_Template)

                _Template = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                _Template.Description = "NoIdentificacion"
                _Template.SectionType = "E"c
                _Template.FieldType = "System.String"
                _Template.ActualizaChecka = True
                _Template.Length = 15
                _Template.isMandatory = True
                _Template.TabIndex = 16
                _Template.FieldName = "NoIdentificacion"
                _Template.Coord_X = 5
                _Template.Coord_Y = 109
                _Template.Width = 112
                _Template.Documentation = "NoIdentificacion de gComprobanteDetalle"
                _TemplateFields.Add(_Template)

                _Template = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                _Template.Description = "Base"
                _Template.SectionType = "E"c
                _Template.FieldType = "System.String"
                _Template.ActualizaChecka = True
                _Template.Length = 15
                _Template.isMandatory = True
                _Template.TabIndex = 20
                _Template.FieldName = "Base"
                _Template.Coord_X = 5
                _Template.Documentation = "Base del Impuesto"
                _Template.Coord_Y = 135
                _Template.Width = 112
                _TemplateFields.Add(_Template)

                _Template = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                _Template.Description = "TipoFactor"
                _Template.SectionType = "E"c
                _Template.FieldType = "System.String"
                _Template.ActualizaChecka = True
                _Template.Length = 15
                _Template.isMandatory = True
                _Template.TabIndex = 24
                _Template.FieldName = "TipoFactor"
                _Template.Coord_X = 5
                _Template.Coord_Y = 161
                _Template.Width = 112
                _Template.Documentation = "TipoFactor del Impuesto"
                _TemplateFields.Add(_Template)

                Return _TemplateFields
            Catch ex As Exception
                Throw New Exception(String.Format("No fue posible generar los campos del template, {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Deserializes the XML and loads the stored detail rows for ComprobanteId. Each XML
        ''' concept is then linked to a stored detail, and one row is added for every retention and
        ''' every transfer on that concept. Within a concept, retentions come before transfers. For
        ''' example, a concept with one retention and two transfers gives three rows in the order
        ''' "Retención", "Traslado", "Traslado", all with the same IdDetalle.
        ''' </summary>
        Public Function GetImpuestos(ComprobanteId As Integer, ComprobanteXML As String) As List(Of EntityObjects.CLS_ImpuestoProducto_Info)
            Try
                Dim _ImpuestoProductoInfoEs As New List(Of EntityObjects.CLS_ImpuestoProducto_Info)
                Dim _Comprobante = EntityObjects.cfdv3_3.Comprobante.Deserialize(ComprobanteXML)
                Dim _ComprobanteDetalles = (New CLS_gComprobanteBAL).GetDetalle(ComprobanteId)

                For Each _ComprobanteConcepto In _Comprobante.Conceptos
                    ' A detail matches only when ClaveProdServ, NoIdentificacion and Descripcion
                    ' are all equal. Find returns the first match, so two concepts with identical
                    ' values both link to that first detail's Id.
                    Dim _Item = _ComprobanteDetalles.Find(Function(_Detalle) _Detalle.ClaveProdServ = _ComprobanteConcepto.ClaveProdServ AndAlso _Detalle.NoIdentificacion = _ComprobanteConcepto.NoIdentificacion AndAlso _Detalle.Descripcion = _ComprobanteConcepto.Descripcion)
                    ' A concept with no matching stored detail is skipped, because there is no
                    ' IdDetalle to link its taxes to.
                    If _Item Is Nothing Then Continue For
                    ' A concept with no Impuestos node (a tax-free line) adds nothing either.
                    If _ComprobanteConcepto.Impuestos Is Nothing Then Continue For

                    ' This check treats a missing Retenciones list and an empty one the same way,
                    ' so neither adds rows.
                    If _ComprobanteConcepto.Impuestos.Retenciones IsNot Nothing AndAlso _ComprobanteConcepto.Impuestos.Retenciones.Count > 0 Then
                        For Each _Retencion In _ComprobanteConcepto.Impuestos.Retenciones
                            Dim _ImpuestoProductoInfo As New EntityObjects.CLS_ImpuestoProducto_Info
                            _ImpuestoProductoInfo.IdDetalle = _Item.Id
                            _ImpuestoProductoInfo.Base = _Retencion.Base
                            ' TipoFactor and Impuesto are stored as text through ToString.
                            ' TasaOCuota, Base and Importe are copied as they are.
                            _ImpuestoProductoInfo.TipoFactor = _Retencion.TipoFactor.ToString
                            _ImpuestoProductoInfo.TasaOCuota = _Retencion.TasaOCuota
                            _ImpuestoProductoInfo.Impuesto = _Retencion.Impuesto.ToString
                            _ImpuestoProductoInfo.Importe = _Retencion.Importe
                            _ImpuestoProductoInfo.Tipo = "Retención"
                            _ImpuestoProductoInfoEs.Add(_ImpuestoProductoInfo)
                        Next
                    End If

                    ' Transfers get the same null-and-empty check and the same field mapping as
                    ' retentions. Only the fixed Tipo text differs.
                    If _ComprobanteConcepto.Impuestos.Traslados IsNot Nothing AndAlso _ComprobanteConcepto.Impuestos.Traslados.Count > 0 Then
                        For Each _Traslado In _ComprobanteConcepto.Impuestos.Traslados
                            Dim _ImpuestoProductoInfo As New EntityObjects.CLS_ImpuestoProducto_Info
                            _ImpuestoProductoInfo.IdDetalle = _Item.Id
                            _ImpuestoProductoInfo.Base = _Traslado.Base
                            _ImpuestoProductoInfo.TipoFactor = _Traslado.TipoFactor.ToString
                            _ImpuestoProductoInfo.TasaOCuota = _Traslado.TasaOCuota
                            _ImpuestoProductoInfo.Impuesto = _Traslado.Impuesto.ToString
                            _ImpuestoProductoInfo.Importe = _Traslado.Importe
                            _ImpuestoProductoInfo.Tipo = "Traslado"
                            _ImpuestoProductoInfoEs.Add(_ImpuestoProductoInfo)
                        Next
                    End If
                Next
                Return _ImpuestoProductoInfoEs

            Catch ex As Exception
                Throw New Exception(String.Format("No fue posible obtener los impuestos de los productos,  {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Takes the taxes from an already built CLS_gComprobanteInfo instead of XML. Each Detalle
        ''' entry is paired with a stored detail by position, not by matching values, so the stored
        ''' rows must be in the same order as ComprobanteInfo.Detalle. Tipo is copied from each tax
        ''' item rather than set to a fixed text.
        ''' </summary>
        Public Function GetImpuestos(ComprobanteId As Integer, ComprobanteInfo As EntityObjects.CLS_gComprobanteInfo) As List(Of EntityObjects.CLS_ImpuestoProducto_Info)
            Try
                Dim _ImpuestosProductos As New List(Of EntityObjects.CLS_ImpuestoProducto_Info)
                Dim _ComprobanteDetalles = (New CLS_gComprobanteBAL).GetDetalle(ComprobanteId)

                Dim itemIndex As Integer = 0
                For Each _ConceptoImpuesto In ComprobanteInfo.Detalle
                    ' itemIndex only advances when the detail at that position exists and has Id >
                    ' 0. If it does not, the next Detalle entry is paired with the same position
                    ' again. For example, if detail 0 has Id 0, the next concept is also paired
                    ' with detail 0.
                    Dim _ComprobanteDetalle = _ComprobanteDetalles(itemIndex)
                    If _ComprobanteDetalle IsNot Nothing AndAlso _ComprobanteDetalle.Id > 0 Then

                        If _ConceptoImpuesto.Impuesto IsNot Nothing AndAlso _ConceptoImpuesto.Impuesto.Count > 0 Then
                            For Each _Impuesto In _ConceptoImpuesto.Impuesto
                                Dim _ImpuestoProducto As New EntityObjects.CLS_ImpuestoProducto_Info
                                _ImpuestoProducto.IdDetalle = _ComprobanteDetalle.Id
                                _ImpuestoProducto.Base = _Impuesto.Base
                                _ImpuestoProducto.TipoFactor = _Impuesto.TipoFactor.ToString
                                _ImpuestoProducto.TasaOCuota = _Impuesto.TasaOCuota
                                _ImpuestoProducto.Impuesto = _Impuesto.Impuesto.ToString
                                _ImpuestoProducto.Importe = _Impuesto.Importe
                                _ImpuestoProducto.Tipo = _Impuesto.Tipo
                                _ImpuestosProductos.Add(_ImpuestoProducto)
                            Next
                        End If
                        itemIndex += 1
                    End If
                Next
                ' The returned list holds only taxes from entries that were paired with a valid
                ' detail.
                Return _ImpuestosProductos

            Catch ex As Exception
                Throw New Exception(String.Format("No fue posible obtener los impuestos de los productos,  {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' For each item, Id &gt; 0 leads to Update and any other Id leads to Insert. A null or
        ''' empty list does nothing. Items go to the data layer one by one, so an exception stops
        ''' the loop and the items after it are not sent.
        ''' </summary>
        Public Sub SaveList(ImpuestosProductosInfo As List(Of EntityObjects.CLS_ImpuestoProducto_Info))
            Try
                If ImpuestosProductosInfo IsNot Nothing AndAlso ImpuestosProductosInfo.Count > 0 Then
                    For Each _ImpuestoProductoInfo In ImpuestosProductosInfo
                        If _ImpuestoProductoInfo.Id > 0 Then
                            bl.Update(_ImpuestoProductoInfo)
                        Else
                            bl.Insert(_ImpuestoProductoInfo)
                        End If
                    Next
                End If

            Catch ex As Exception
                Throw New Exception(String.Format("No fue posible guardar los impuestos de los productos, {0}", ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Sends the whole DataTable to the data layer in a single call, instead of one call per
        ''' item as in SaveList. The table's expected layout is set by the data layer.
        ''' </summary>
        Public Sub GuardaImpuestosDeLosProductos(dt As DataTable)
            Try
                bl.GuardaImpuestosDeLosProductos(dt)

            Catch ex As Exception
                Throw New Exception(String.Format("Error al guardar los impuestos de los productos, {0}", ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Passes the year, month text and origin filters to the data layer and returns its table
        ''' unchanged. Errors get a Spanish prefix, as in the other methods.
        ''' </summary>
        Public Function GetXMLs(Year As Integer, Month As String, Origin As String) As DataTable
            Try
                Dim dtParametros As DataTable = bl.GetXMLs(Year, Month, Origin)
                Return dtParametros
            Catch ex As Exception
                Throw New Exception(String.Format("No fue posible obtener los XMLs, {0}", ex.Message))
            End Try
        End Function

    End Class

End Namespace
