' Builds the product-supplier grid view and default subset for the Guardata book, and imports
' product-supplier rows from CFD/CFDI invoice XML files. GetOrCreateDefaultSubset reuses a stored
' subset configuration. When none is stored and the book exists, it first saves the layout from
' GetOrCreateeProductSupplier_GuardataView, then points the new subset at that view. The XML
' import reads the file and picks the 3.2 or 3.3 invoice model by its version text. It adds one
' row per concept whose identifier is neither in the catalog for that issuer nor already in the
' dataset. SaveProductSupplier runs the import and writes the rows, and its overloads pass one SQL
' transaction through every lookup and the update.
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataAccess
Imports LORVAVEX.PROCNASA
Imports coreEntity = LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace BusinessLayer
Partial Public Class CLS_AdditionalComponentsBAL

#Region "eProductos Sustitutos"

    Partial Public Class eProductSupplier
        Inherits LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_ProductSupplier

        ''' <summary>
        ''' Lays out the product-supplier view on top of the book's template fields, saves it and
        ''' returns the id from Save. Eight listed fields are shown in one column at X=5, each 20
        ''' units below the last, and every other field of the template is hidden.
        ''' </summary>
        Public Function GetOrCreateeProductSupplier_GuardataView() As Integer
            Dim v_eProductSupplier_gv_tf As CLS_Template_Fields
            Dim TagValue As String

            Dim LoTemplateObject As New CLS_View With {.ConnectionString = ConnectionString}
            ' The book is fetched by a key combined from the Guardata version and the
            ' product-supplier book name. The subset and import methods build the same key, so all
            ' of them address one book.
            Dim LoBook As CLS_BookInfo = (New CLS_Book With {.ConnectionString = ConnectionString}).GetBook(CStr(CLS_VersionBooks.GuardataV1 + eBookNames.eProductSupplier))
            ' The book's template supplies the field list and becomes the view's parent template.
            Dim LoTemplate As New CLS_Template(LoBook.TemplateId)
            ' A template already stored under the view's name, if any, is loaded so its id can be
            ' reused below.
            Dim LoTemplateDefault As New CLS_Template(CStr(CLS_TemplatesNames.eProductSupplier_GuardataView))
            With LoTemplateObject
                .Description = CLS_TemplatesNames.eProductSupplier_GuardataView
                .Fields = LoTemplate.Fields
                .BookId = LoBook.Id
                .ParentTemplate = LoTemplate.Id

                ' Only a positive Id counts as an existing view. Otherwise the Id is left unset
                ' here, and Save receives a view without a known id.
                If LoTemplateDefault IsNot Nothing Then
                    If LoTemplateDefault.Id > 0 Then
                        .Id = LoTemplateDefault.Id
                    End If
                End If
            End With

            ' These field names stay visible. Their order matches TabIndex 1 to 8, but the Select
            ' below, not this array, sets each position.
            Dim feFields() As String = {CStr(CLS_TemplateFields.eProductSupplier.Code),
                                        CStr(CLS_TemplateFields.eProductSupplier.RFCProveedor),
                                        CStr(CLS_TemplateFields.eProductSupplier.Nombre),
                                        CStr(CLS_TemplateFields.eProductSupplier.FirstName),
                                        CStr(CLS_TemplateFields.eProductSupplier.Amount),
                                        CStr(CLS_TemplateFields.eProductSupplier.DefaultTaxRate),
                                        CStr(CLS_TemplateFields.eProductSupplier.CustomsInfo),
                                        CStr(CLS_TemplateFields.eProductSupplier.DefaultApplytax)}

            ' Each template field is either placed in the column or hidden. With an empty field
            ' list, nothing changes before Save.
            For Each v_eProductSupplier_gv_tf In LoTemplateObject.Fields
                If feFields.Contains(v_eProductSupplier_gv_tf.FieldName) Then
                    TagValue = v_eProductSupplier_gv_tf.FieldName
                    ' Rows step by 20 from Y=5. For example, DefaultTaxRate is the sixth field, so
                    ' it gets 5 + 5 × 20 = 105 and TabIndex 6. Only RFCProveedor and Nombre get
                    ' new captions from the label resources; the others keep their template
                    ' description.
                    Select Case TagValue

                        Case CLS_TemplateFields.eProductSupplier.Code
                            v_eProductSupplier_gv_tf.Coord_Y = 5
                            v_eProductSupplier_gv_tf.TabIndex = 1
                            v_eProductSupplier_gv_tf.Hide = False

                        Case CLS_TemplateFields.eProductSupplier.RFCProveedor
                            v_eProductSupplier_gv_tf.Coord_Y = 25
                            v_eProductSupplier_gv_tf.TabIndex = 2
                            v_eProductSupplier_gv_tf.Description = My.Resources.Labels.eComponent_BrandName
                            v_eProductSupplier_gv_tf.Hide = False

                        Case CLS_TemplateFields.eProductSupplier.Nombre
                            v_eProductSupplier_gv_tf.Coord_Y = 45
                            v_eProductSupplier_gv_tf.TabIndex = 3
                            v_eProductSupplier_gv_tf.Description = My.Resources.Labels.eComponent_Definition
                            v_eProductSupplier_gv_tf.Hide = False

                        Case CLS_TemplateFields.eProductSupplier.FirstName
                            v_eProductSupplier_gv_tf.Coord_Y = 65
                            v_eProductSupplier_gv_tf.TabIndex = 4
                            v_eProductSupplier_gv_tf.Hide = False

                        Case CLS_TemplateFields.eProductSupplier.Amount
                            v_eProductSupplier_gv_tf.Coord_Y = 85
                            v_eProductSupplier_gv_tf.TabIndex = 5
                            v_eProductSupplier_gv_tf.Hide = False

                        Case CLS_TemplateFields.eProductSupplier.DefaultTaxRate
                            v_eProductSupplier_gv_tf.Coord_Y = 105
                            v_eProductSupplier_gv_tf.TabIndex = 6
                            v_eProductSupplier_gv_tf.Hide = False

                        Case CLS_TemplateFields.eProductSupplier.CustomsInfo
                            v_eProductSupplier_gv_tf.Coord_Y = 125
                            v_eProductSupplier_gv_tf.TabIndex = 7
                            v_eProductSupplier_gv_tf.Hide = False

                        Case CLS_TemplateFields.eProductSupplier.DefaultApplytax
                            v_eProductSupplier_gv_tf.Coord_Y = 145
                            v_eProductSupplier_gv_tf.TabIndex = 8
                            v_eProductSupplier_gv_tf.Hide = False

                    End Select
                    ' Every listed field shares the same left edge, whichever case matched above.
                    v_eProductSupplier_gv_tf.Coord_X = 5

                    ' Code, FirstName, RFCProveedor and Nombre are shown but locked against
                    ' editing. The other four listed fields keep whatever Read_Only value the
                    ' template gave them.
                    If v_eProductSupplier_gv_tf.FieldName = CLS_TemplateFields.eProductSupplier.Code Or
                        v_eProductSupplier_gv_tf.FieldName = CLS_TemplateFields.eProductSupplier.FirstName Or
                        v_eProductSupplier_gv_tf.FieldName = CLS_TemplateFields.eProductSupplier.RFCProveedor Or
                        v_eProductSupplier_gv_tf.FieldName = CLS_TemplateFields.eProductSupplier.Nombre Then
                        v_eProductSupplier_gv_tf.Read_Only = True
                    End If

                Else 'Ocultar los que no estan en la vista 
                    v_eProductSupplier_gv_tf.Hide = True
                End If

            Next

            ' Save's return value becomes both the view's Id and the method result.
            ' GetOrCreateDefaultSubset stores it as the subset's SourceId.
            LoTemplateObject.Id = LoTemplateObject.Save
            Return LoTemplateObject.Id
        End Function

        ''' <summary>
        ''' Returns the stored subset whose code is ProductSupplierSS.NewQuery, creating it on first
        ''' use. Creation needs the product-supplier book to exist; without it the method returns
        ''' Nothing and saves nothing.
        ''' </summary>
        Public Function GetOrCreateDefaultSubset() As CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo
            Dim lo_ss As New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_SubSet With {.ConnectionString = ConnectionString}
            Dim lofi_ss As CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo
            lofi_ss = lo_ss.GetSubSetConfiguration(CStr(ProductSupplierSS.NewQuery))

            ' With no stored configuration, the book is checked by the same key the view method
            ' uses before anything is built.
            If lofi_ss Is Nothing Then
                If (New CoreFoundation.eBook.BusinessLayer.CLS_Book With {.ConnectionString = ConnectionString}).GetId(CStr(CLS_VersionBooks.GuardataV1 + eBookNames.eProductSupplier)) > 0 Then
                    ' The view is built and saved while this initializer runs, so it exists before
                    ' the subset that references it. The subset reads from that view (uView),
                    ' allows editing, deletion and grid editing, and shows e-mail, Excel and
                    ' preview buttons.
                    lofi_ss = New CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo With {
                                           .AllowEdit = True,
                                           .AllowDelete = True,
                                           .Code = CStr(ProductSupplierSS.NewQuery),
                                           .DisplayEmailButton = True,
                                           .DisplayExcelButton = True,
                                           .DisplayPreviewButton = True,
                                           .SourceId = GetOrCreateeProductSupplier_GuardataView(),
                                           .AllowEditOnGrid = True,
                                           .SourceType = CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo.eSubSetSourceType.uView,
                                           .Title = My.Resources.eProductSupplier
                                          }
                    ' The id returned by Save is written back, so the returned object carries it.
                    lofi_ss.Id = lo_ss.Save(lofi_ss)
                    Return lofi_ss
                Else
                    ' no existe el libro de proveedor
                    Return Nothing
                End If
            Else
                ' An existing configuration is returned as loaded, and the view is not rebuilt on
                ' this path.
                Return lofi_ss
            End If
        End Function

        ''' <summary>
        ''' Este metodo se encarga de cargar el proveedor del producto en el CFDXML
        ''' </summary>
        Public Function GetProductSupplierFromXML(XmlPath As String) As CLS_BookDataset
            ' The file is read as text only to detect the version; the matching model then loads
            ' the same path again. The 3.2 test runs first, so a text containing both versions'
            ' strings is treated as 3.2.
            Dim fiData As New CLS_ComprobanteInfo
            Dim boBalXML As New CLS_IoXMLBAL
            fiData.CFDXML = boBalXML.ReadTextFile(XmlPath, Nothing)
            Dim lscfdxml As String = fiData.CFDXML
            ' InStr returns 0 when the text is absent and a positive position otherwise. The Or of
            ' the two results is therefore non-zero exactly when either version string occurs.
            If (InStr(1, lscfdxml, cfdv3_2.Comprobante.VersionCfd) Or InStr(1, lscfdxml, cfdv3_2.Comprobante.VersionCfdi)) <> 0 Then
                Try
                    ' With an empty path, no dataset is built and control falls through to Return
                    ' Nothing.
                    If Not String.IsNullOrEmpty(XmlPath) Then
                        Dim fiCFD As cfdv3_2.Comprobante = cfdv3_2.Comprobante.LoadFromFile(XmlPath)
                        ' The dataset is opened on the product-supplier book and its Guardata
                        ' view. New rows go into its HeaderTable, and nothing is written until
                        ' SaveProductSupplier calls Update.
                        Dim boCatalogos As New CLS_BookDataset(CStr(CLS_VersionBooks.GuardataV1 + eBookNames.eProductSupplier), CLS_ViewNames.eProductSupplier_GuardataView, Nothing, ConnectionString)
                        Dim lsTagValue As String = String.Empty

                        For Each fiConceptoFE As cfdv3_2.ComprobanteConcepto In fiCFD.Conceptos
                            ' A concept with no identifier gets the code "0", and the loaded
                            ' invoice object is changed too, so all such concepts share one code.
                            ' With two of them, the first may be added, and the second then finds
                            ' it in the table and is skipped.
                            If String.IsNullOrEmpty(fiConceptoFE.noIdentificacion) Then
                                fiConceptoFE.noIdentificacion = "0"
                            End If
                            lsTagValue = fiConceptoFE.noIdentificacion

                            ' The catalog lookup matches code and issuer RFC together, so the same
                            ' code from a different issuer counts as new.
                            Dim fQuery As New coreEntity.DefaultBooks.CLS_ProductInfo With {.Code = lsTagValue, .RFCProveedor = fiCFD.Emisor.rfc}
                            Dim lisProdSup As List(Of coreEntity.DefaultBooks.CLS_ProductInfo) = (New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_ProductSupplier With {.ConnectionString = ConnectionString}).FindBy(fQuery)

                            ' A null or empty result means the code is not in the catalog. The
                            ' table search then matches the code alone, which keeps each code to
                            ' one new row in this dataset.
                            If lisProdSup Is Nothing OrElse lisProdSup.Count <= 0 Then
                                Dim drssearch As DataRow() = boCatalogos.HeaderTable.Select(CLS_TemplateFields.eProductSupplier.Code & "='" & Funciones.sqlEscape(fiConceptoFE.noIdentificacion) & "' ")
                                If drssearch Is Nothing OrElse drssearch.Count <= 0 Then
                                    Dim drProvee As DataRow
                                    ' The new row takes the identifier as Code, the unit as
                                    ' ComponentUnit, the description as FirstName and the unit
                                    ' value as UnitPrice, plus the issuer's RFC and name. Other
                                    ' columns keep the table's defaults.
                                    drProvee = boCatalogos.HeaderTable.NewRow()
                                    drProvee(CLS_TemplateFields.eProductSupplier.Code) = lsTagValue
                                    drProvee(CLS_TemplateFields.eProductSupplier.ComponentUnit) = fiConceptoFE.unidad
                                    drProvee(CLS_TemplateFields.eProductSupplier.FirstName) = fiConceptoFE.descripcion
                                    drProvee(CLS_TemplateFields.eProductSupplier.UnitPrice) = fiConceptoFE.valorUnitario
                                    drProvee(CLS_TemplateFields.eProductSupplier.RFCProveedor) = fiCFD.Emisor.rfc
                                    drProvee(CLS_TemplateFields.eProductSupplier.Nombre) = fiCFD.Emisor.nombre
                                    boCatalogos.HeaderTable.Rows.Add(drProvee)
                                End If
                            End If

                        Next
                        Return boCatalogos
                    End If
                Catch ex As Exception
                    ' Any failure in loading or lookup is rethrown as a plain Exception carrying
                    ' only the original message. The original type, stack trace and inner
                    ' exception are not passed on.
                    Throw New Exception(ex.Message)
                End Try
            ElseIf (InStr(1, lscfdxml, cfdv3_3.Comprobante.VersionCfd) Or InStr(1, lscfdxml, cfdv3_3.Comprobante.VersionCfdi)) <> 0 Then
                Try
                    If Not String.IsNullOrEmpty(XmlPath) Then
                        Dim fiCFD As cfdv3_3.Comprobante = cfdv3_3.Comprobante.LoadFromFile(XmlPath)
                        Dim boCatalogos As New CLS_BookDataset(CStr(CLS_VersionBooks.GuardataV1 + eBookNames.eProductSupplier), CLS_ViewNames.eProductSupplier_GuardataView, Nothing, ConnectionString)
                        Dim lsTagValue As String = String.Empty
                        Dim ficomponenteconcepto As cfdv3_3.ComprobanteConcepto
                        For Each ficomponenteconcepto In fiCFD.Conceptos
                            ' In this branch the identifier is used as read for the lookup and
                            ' the stored code; only the in-table search literal escapes it.
                            ' Unit, description and issuer fields are stored as read from the
                            ' invoice.
                            If String.IsNullOrEmpty(ficomponenteconcepto.NoIdentificacion) Then
                                ficomponenteconcepto.NoIdentificacion = "0"
                            End If
                            lsTagValue = ficomponenteconcepto.NoIdentificacion

                            Dim fQuery As New coreEntity.DefaultBooks.CLS_ProductInfo With {.Code = lsTagValue, .RFCProveedor = fiCFD.Emisor.Rfc}
                            Dim lisProdSup As List(Of coreEntity.DefaultBooks.CLS_ProductInfo) = (New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_ProductSupplier With {.ConnectionString = ConnectionString}).FindBy(fQuery)

                            If lisProdSup Is Nothing OrElse lisProdSup.Count <= 0 Then
                                Dim drssearch As DataRow() = boCatalogos.HeaderTable.Select(CLS_TemplateFields.eProductSupplier.Code & "='" & Funciones.sqlEscape(ficomponenteconcepto.NoIdentificacion) & "' ")
                                If drssearch Is Nothing OrElse drssearch.Count <= 0 Then
                                    Dim drProvee As DataRow
                                    drProvee = boCatalogos.HeaderTable.NewRow()
                                    drProvee(CLS_TemplateFields.eProductSupplier.Code) = lsTagValue
                                    drProvee(CLS_TemplateFields.eProductSupplier.ComponentUnit) = ficomponenteconcepto.Unidad
                                    drProvee(CLS_TemplateFields.eProductSupplier.FirstName) = ficomponenteconcepto.Descripcion
                                    drProvee(CLS_TemplateFields.eProductSupplier.UnitPrice) = ficomponenteconcepto.ValorUnitario
                                    drProvee(CLS_TemplateFields.eProductSupplier.RFCProveedor) = fiCFD.Emisor.Rfc
                                    drProvee(CLS_TemplateFields.eProductSupplier.Nombre) = fiCFD.Emisor.Nombre
                                    boCatalogos.HeaderTable.Rows.Add(drProvee)
                                End If
                            End If
                        Next
                        Return boCatalogos
                    End If
                Catch ex As Exception
                    Throw New Exception(ex.Message)
                End Try
            End If
            ' Reached when neither version's strings are found or the path is empty.
            ' SaveProductSupplier treats Nothing as nothing to import.
            Return Nothing
        End Function

        ''' <summary>
        ''' Este metodo se encarga de cargar el proveedor del producto en el CFDXML
        ''' </summary>
        Public Function GetProductSupplierFromXML(ByVal XmlPath As String, ByVal Transaction As LORVAVEX.PROCNASA.DataAccess.CLS_SqlCommandWithTransaction) As CLS_BookDataset
            ' Same import as the overload above, but the dataset and each catalog lookup run on
            ' the given transaction. Reading the file does not use it.
            Dim fiData As New CLS_ComprobanteInfo
            Dim boBalXML As New CLS_IoXMLBAL
            fiData.CFDXML = boBalXML.ReadTextFile(XmlPath, Nothing)
            Dim lscfdxml As String = fiData.CFDXML
            If (InStr(1, lscfdxml, cfdv3_2.Comprobante.VersionCfd) Or InStr(1, lscfdxml, cfdv3_2.Comprobante.VersionCfdi)) <> 0 Then
                Try
                    If Not String.IsNullOrEmpty(XmlPath) Then
                        Dim fiCFD As cfdv3_2.Comprobante = cfdv3_2.Comprobante.LoadFromFile(XmlPath)
                        ' The dataset gets the transaction in place of the connection string used
                        ' by the other overload.
                        Dim boCatalogos As New CLS_BookDataset(CStr(CLS_VersionBooks.GuardataV1 + eBookNames.eProductSupplier), CLS_ViewNames.eProductSupplier_GuardataView, Transaction)
                        Dim lsTagValue As String = String.Empty
                        Dim fiComponenteConcepto As cfdv3_2.ComprobanteConcepto
                        For Each fiComponenteConcepto In fiCFD.Conceptos
                            ' Here the identifier is used as read for the catalog lookup and is
                            ' stored as read. The escaped form is only what the in-table search
                            ' literal uses.
                            If String.IsNullOrEmpty(fiComponenteConcepto.noIdentificacion) Then
                                fiComponenteConcepto.noIdentificacion = "0"
                            End If
                            lsTagValue = fiComponenteConcepto.noIdentificacion

                            Dim fQuery As New coreEntity.DefaultBooks.CLS_ProductInfo With {.Code = lsTagValue, .RFCProveedor = fiCFD.Emisor.rfc}
                            ' The lookup object gets no connection string here; FindBy receives
                            ' the transaction instead.
                            Dim lisProdSup As List(Of coreEntity.DefaultBooks.CLS_ProductInfo) = (New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_ProductSupplier).FindBy(fQuery, Transaction)

                            If lisProdSup Is Nothing OrElse lisProdSup.Count <= 0 Then
                                Dim drssearch As DataRow() = boCatalogos.HeaderTable.Select(CLS_TemplateFields.eProductSupplier.Code & "='" & Funciones.sqlEscape(fiComponenteConcepto.noIdentificacion) & "' ")
                                If drssearch Is Nothing OrElse drssearch.Count <= 0 Then
                                    Dim drProvee As DataRow
                                    drProvee = boCatalogos.HeaderTable.NewRow()
                                    drProvee(CLS_TemplateFields.eProductSupplier.Code) = lsTagValue
                                    drProvee(CLS_TemplateFields.eProductSupplier.ComponentUnit) = fiComponenteConcepto.unidad
                                    drProvee(CLS_TemplateFields.eProductSupplier.FirstName) = fiComponenteConcepto.descripcion
                                    drProvee(CLS_TemplateFields.eProductSupplier.UnitPrice) = fiComponenteConcepto.valorUnitario
                                    drProvee(CLS_TemplateFields.eProductSupplier.RFCProveedor) = fiCFD.Emisor.rfc
                                    drProvee(CLS_TemplateFields.eProductSupplier.Nombre) = fiCFD.Emisor.nombre
                                    boCatalogos.HeaderTable.Rows.Add(drProvee)
                                End If
                            End If
                        Next
                        Return boCatalogos
                    End If
                Catch ex As Exception
                    Throw New Exception(ex.Message)
                End Try
            ElseIf (InStr(1, lscfdxml, cfdv3_3.Comprobante.VersionCfd) Or InStr(1, lscfdxml, cfdv3_3.Comprobante.VersionCfdi)) <> 0 Then
                Try
                    If Not String.IsNullOrEmpty(XmlPath) Then
                        Dim fiCFD As cfdv3_3.Comprobante = cfdv3_3.Comprobante.LoadFromFile(XmlPath)
                        Dim boCatalogos As New CLS_BookDataset(CStr(CLS_VersionBooks.GuardataV1 + eBookNames.eProductSupplier), CLS_ViewNames.eProductSupplier_GuardataView, Transaction)
                        Dim lsTagValue As String = String.Empty
                        Dim fiComponenteConcepto As cfdv3_3.ComprobanteConcepto
                        For Each fiComponenteConcepto In fiCFD.Conceptos
                            ' As in every branch, an empty identifier becomes "0" before it is
                            ' used for the lookup and the stored code.
                            If String.IsNullOrEmpty(fiComponenteConcepto.NoIdentificacion) Then
                                fiComponenteConcepto.NoIdentificacion = "0"
                            End If
                            lsTagValue = fiComponenteConcepto.NoIdentificacion

                            Dim fQuery As New coreEntity.DefaultBooks.CLS_ProductInfo With {.Code = lsTagValue, .RFCProveedor = fiCFD.Emisor.Rfc}
                            ' In the 3.3 branch too, the lookup is tied to the same transaction as
                            ' the dataset.
                            Dim lisProdSup As List(Of coreEntity.DefaultBooks.CLS_ProductInfo) = (New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_ProductSupplier).FindBy(fQuery, Transaction)

                            If lisProdSup Is Nothing OrElse lisProdSup.Count <= 0 Then
                                Dim drssearch As DataRow() = boCatalogos.HeaderTable.Select(CLS_TemplateFields.eProductSupplier.Code & "='" & Funciones.sqlEscape(fiComponenteConcepto.NoIdentificacion) & "' ")
                                If drssearch Is Nothing OrElse drssearch.Count <= 0 Then
                                    Dim drProvee As DataRow
                                    drProvee = boCatalogos.HeaderTable.NewRow()
                                    drProvee(CLS_TemplateFields.eProductSupplier.Code) = lsTagValue
                                    drProvee(CLS_TemplateFields.eProductSupplier.ComponentUnit) = fiComponenteConcepto.Unidad
                                    drProvee(CLS_TemplateFields.eProductSupplier.FirstName) = fiComponenteConcepto.Descripcion
                                    drProvee(CLS_TemplateFields.eProductSupplier.UnitPrice) = fiComponenteConcepto.ValorUnitario
                                    drProvee(CLS_TemplateFields.eProductSupplier.RFCProveedor) = fiCFD.Emisor.Rfc
                                    drProvee(CLS_TemplateFields.eProductSupplier.Nombre) = fiCFD.Emisor.Nombre
                                    boCatalogos.HeaderTable.Rows.Add(drProvee)
                                End If
                            End If
                        Next
                        Return boCatalogos
                    End If
                Catch ex As Exception
                    Throw New Exception(ex.Message)
                End Try
            End If
            ' Nothing means no supported version was found or the path was empty, as in the
            ' overload without a transaction.
            Return Nothing
        End Function

        ''' <summary>
        ''' Imports the invoice and writes the new rows. The result is the header table's row count
        ''' after Update, or 0 when there is no dataset or no rows, in which case Update is not
        ''' called.
        ''' </summary>
        Public Function SaveProductSupplier(ByVal XmlPath As String) As Integer
            Dim productsupptosave As CLS_BookDataset = GetProductSupplierFromXML(XmlPath)
            If productsupptosave IsNot Nothing Then
                If productsupptosave.HeaderTable IsNot Nothing AndAlso productsupptosave.HeaderTable.Rows.Count > 0 Then
                    productsupptosave.Update()
                    Return productsupptosave.HeaderTable.Rows.Count
                End If
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Transactional variant: the import and the Update use the same transaction. This method
        ''' neither commits nor rolls it back.
        ''' </summary>
        Public Function SaveProductSupplier(ByVal XmlPath As String, ByVal Transaction As LORVAVEX.PROCNASA.DataAccess.CLS_SqlCommandWithTransaction) As Integer
            Dim productsupptosave As CLS_BookDataset = GetProductSupplierFromXML(XmlPath, Transaction)
            If productsupptosave IsNot Nothing Then
                If productsupptosave.HeaderTable IsNot Nothing AndAlso productsupptosave.HeaderTable.Rows.Count > 0 Then
                    productsupptosave.Update(Transaction)
                    ' The count is taken after Update, from the same HeaderTable that Update was
                    ' given.
                    Return productsupptosave.HeaderTable.Rows.Count
                End If
            End If
            Return 0
        End Function

    End Class

#End Region

End Class
End Namespace
