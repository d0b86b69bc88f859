' Builds a set of catalog rows for the concepts found in one payroll receipt XML file, then either
' saves them or merges them into a caller's dataset. GetProductTrabajadorFromXML reads the file as
' text to pick a branch by namespace, loads a NominaEntity through CLS_ReciboBAL, and walks
' perceptions, deductions, overtime and incapacities in that order. A header row is added only
' when the code is neither stored under that section's barcode nor already in the header table.
' Both SaveProductTrabajador overloads start from that extraction. The supplier class separately
' builds and saves a compact layout view of the supplier book's template.
Imports CFDLib.Entities
Imports LORVAVEX.MINETRA.CoreFoundation.Utility
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports PI = LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks

Namespace BusinessLayer
    Partial Public Class CLS_AdditionalComponentsBAL
        Partial Public Class eProductTrabajador
            Inherits CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_ProductTrabajadorBAL

            ''' <summary>
            ''' Returns a CLS_BookDataset whose header table holds only the new rows built from this
            ''' receipt. It returns Nothing when the text matches neither payroll namespace or when
            ''' XmlPath is empty. It never writes to the database itself.
            ''' </summary>
            Public Function GetProductTrabajadorFromXML(ByVal XmlPath As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset
                Dim _comprobante_info As New CLS_ComprobanteInfo
                Dim objIoXML As New CLS_IoXMLBAL
                ' The raw text is read first so the namespace test below can run on the plain
                ' string before any XML parsing is done.
                _comprobante_info.CFDXML = objIoXML.ReadTextFile(XmlPath, Nothing)
                Dim CFDXML As String = _comprobante_info.CFDXML

                ' InStr is 1-based and returns 0 when the text is absent. A file containing
                ' ".0/Nomina" but not ".0/Nomina12" takes this branch. A file containing
                ' ".0/nomina12" also matches ".0/nomina", so the two extra checks exclude it and
                ' send it on to the ElseIf branch below.
                If (InStr(1, CFDXML, ".0/nomina") > 0 OrElse InStr(1, CFDXML, ".0/Nomina") > 0) AndAlso InStr(1, CFDXML, ".0/nomina12") = 0 AndAlso InStr(1, CFDXML, ".0/Nomina12") = 0 Then
                    Try
                        ' With an empty path nothing is built, and control falls through to the
                        ' final Return Nothing.
                        If Not String.IsNullOrEmpty(XmlPath) Then
                            Dim ReciboBAL As New CLS_ReciboBAL
                            ReciboBAL.ConnectionString = Me.ConnectionString
                            cfdv3_2.Comprobante.LoadFromFile(XmlPath)
                            ' The receipt's perceptions, deductions, overtime and incapacity lists
                            ' all come from this one entity. Each section below checks for Nothing
                            ' and for an empty list before it iterates.
                            Dim _objNomina As NominaEntity = ReciboBAL.GetNominaObject(XmlPath)
                            ' The dataset starts with no stored rows. Only rows added below are in
                            ' HeaderTable, so its row count equals the number of new concepts
                            ' found.
                            Dim _BookDs As New CoreFoundation.eBook.BusinessLayer.CLS_BookDataset(DataModels.eBook, DataModels.CFDConcept, Nothing, Me.ConnectionString)
                            If _objNomina.PercepcionesEntity IsNot Nothing Then
                                If _objNomina.PercepcionesEntity.PersepcionEntity IsNot Nothing AndAlso _objNomina.PercepcionesEntity.PersepcionEntity.Count > 0 Then
                                    'HACEMOS LOS FOREACH EN LAS PERCEPCIONES

                                    Dim ProductTrabajador As String = String.Empty
                                    For Each _percepcion As PercepcionEntity In _objNomina.PercepcionesEntity.PersepcionEntity
                                        ProductTrabajador = _percepcion.Clave

                                        ' The lookup queries by both the concept code and the
                                        ' perception barcode. The same code stored under a
                                        ' different barcode (deduction, overtime, incapacity) does
                                        ' not count as a match here.
                                        Dim lstProductTrabajador As List(Of PI.CLS_ProductInfo) = New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_ProductTrabajadorBAL With {.ConnectionString = Me.ConnectionString}.FindBy(New PI.CLS_ProductInfo With {.Code = ProductTrabajador, .BarCode = Guardata_Product_Code})
                                        ' A row is only built when storage has no product with
                                        ' this code and barcode. Nothing and an empty list are
                                        ' treated the same way.
                                        If lstProductTrabajador Is Nothing OrElse lstProductTrabajador.Count <= 0 Then
                                            ' This second check runs against rows already added
                                            ' during this call, so a code repeated within the
                                            ' receipt yields one row. The filter tests the code
                                            ' only, without the barcode.
                                            Dim datarows_product() As DataRow = _BookDs.HeaderTable.Select(DataModels.Id & "='" & ProductTrabajador & "'")
                                            If datarows_product Is Nothing OrElse datarows_product.Count <= 0 Then
                                                ' NewRow gives a row with the table's schema but
                                                ' does not attach it. The row only becomes part of
                                                ' the table at Rows.Add.
                                                Dim dtRow_Product As DataRow = _BookDs.HeaderTable.NewRow()
                                                dtRow_Product(DataModels.CFDConcept_ComponentId) = ProductTrabajador
                                                ' Every concept kind gets the same classification
                                                ' subset. The kinds are told apart only by the
                                                ' barcode column.
                                                dtRow_Product(DataModels.CFDConcept_ClassificationType_Id) = Guardata_Book_Subset
                                                dtRow_Product(DataModels.CFDConcept_Description) = _percepcion.Concepto
                                                ' Val(0) yields the Double 0, so each created
                                                ' product starts with a zero internal price.
                                                dtRow_Product(DataModels.CFDConcept_InternalPrice) = Val(0)
                                                ' The barcode marks the category the product came
                                                ' from. The lookup above uses this same barcode.
                                                dtRow_Product(DataModels.CFDConcept_Barcode) = Guardata_Product_Code
                                                _BookDs.HeaderTable.Rows.Add(dtRow_Product)
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                            ' Deductions mirror the perception block, but use the deduction
                            ' barcode both in the stored lookup and on the new row.
                            If _objNomina.DeduccionesEntity IsNot Nothing AndAlso _objNomina.DeduccionesEntity.DeduccionEntity.Count > 0 Then
                                'HACEMOS LOS FOREACH EN LAS DEDUCCIONES
                                Dim ProductTrabajador As String = String.Empty
                                For Each _deduccion As DeduccionEntity In _objNomina.DeduccionesEntity.DeduccionEntity
                                    ProductTrabajador = _deduccion.Clave

                                    Dim lstProductTrabajador As List(Of PI.CLS_ProductInfo) = New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_ProductTrabajadorBAL With {.ConnectionString = Me.ConnectionString}.FindBy(New PI.CLS_ProductInfo With {.Code = ProductTrabajador, .BarCode = Guardata_Deduction_Product_Code})
                                    If lstProductTrabajador Is Nothing OrElse lstProductTrabajador.Count <= 0 Then
                                        Dim datarows_product() As DataRow = _BookDs.HeaderTable.Select(DataModels.Id & "='" & ProductTrabajador & "'")
                                        If datarows_product Is Nothing OrElse datarows_product.Count <= 0 Then
                                            Dim dtRow_Product As DataRow = _BookDs.HeaderTable.NewRow()
                                            dtRow_Product(DataModels.CFDConcept_ComponentId) = ProductTrabajador
                                            dtRow_Product(DataModels.CFDConcept_ClassificationType_Id) = Guardata_Book_Subset
                                            dtRow_Product(DataModels.CFDConcept_Description) = _deduccion.Concepto
                                            dtRow_Product(DataModels.CFDConcept_InternalPrice) = Val(0)
                                            dtRow_Product(DataModels.CFDConcept_Barcode) = Guardata_Deduction_Product_Code
                                            _BookDs.HeaderTable.Rows.Add(dtRow_Product)
                                        End If
                                    End If
                                Next
                            End If
                            ' Overtime entries have no separate code field. TipoHoras serves both
                            ' as the product code and, below, as its description.
                            If _objNomina.HorasExtraEntity IsNot Nothing AndAlso _objNomina.HorasExtraEntity.Count > 0 Then
                                'HACEMOS LOS FOREACH EN LAS HORAS EXTRAS
                                Dim ProductTrabajador As String = String.Empty
                                For Each _extra_hour As HoraExtraEntity In _objNomina.HorasExtraEntity
                                    ProductTrabajador = _extra_hour.TipoHoras
                                    Dim lstProductTrabajador As List(Of PI.CLS_ProductInfo) = New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_ProductTrabajadorBAL With {.ConnectionString = Me.ConnectionString}.FindBy(New PI.CLS_ProductInfo With {.Code = ProductTrabajador, .BarCode = Guardata_Extra_Hour_Product_Code})
                                    If lstProductTrabajador Is Nothing OrElse lstProductTrabajador.Count <= 0 Then
                                        Dim datarows_product() As DataRow = _BookDs.HeaderTable.Select(DataModels.Id & "='" & ProductTrabajador & "'")
                                        If datarows_product Is Nothing OrElse datarows_product.Count <= 0 Then
                                            Dim dtRow_Product As DataRow = _BookDs.HeaderTable.NewRow()
                                            dtRow_Product(DataModels.CFDConcept_ComponentId) = ProductTrabajador
                                            dtRow_Product(DataModels.CFDConcept_ClassificationType_Id) = Guardata_Book_Subset
                                            ' The description repeats the overtime type text,
                                            ' because the entry carries no other label.
                                            dtRow_Product(DataModels.CFDConcept_Description) = _extra_hour.TipoHoras
                                            dtRow_Product(DataModels.CFDConcept_InternalPrice) = Val(0)
                                            dtRow_Product(DataModels.CFDConcept_Barcode) = Guardata_Extra_Hour_Product_Code
                                            _BookDs.HeaderTable.Rows.Add(dtRow_Product)
                                        End If
                                    End If
                                Next
                            End If
                            ' Incapacities are keyed by TipoIncapacidad alone. Two incapacities of
                            ' the same type in one receipt therefore produce at most one row.
                            If _objNomina.IncapacidadEntity IsNot Nothing AndAlso _objNomina.IncapacidadEntity.Count > 0 Then
                                'HACEMOS LOS FOREACH EN LAS INCAPACIDADES
                                Dim ProductTrabajador As String = String.Empty
                                For Each _incapacity As IncapacidadEntity In _objNomina.IncapacidadEntity
                                    ProductTrabajador = _incapacity.TipoIncapacidad
                                    Dim lstProductTrabajador As List(Of PI.CLS_ProductInfo) = New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_ProductTrabajadorBAL With {.ConnectionString = Me.ConnectionString}.FindBy(New PI.CLS_ProductInfo With {.Code = ProductTrabajador, .BarCode = Guardata_Incapacity_Product_Code})
                                    If lstProductTrabajador Is Nothing OrElse lstProductTrabajador.Count <= 0 Then
                                        Dim datarows_product() As DataRow = _BookDs.HeaderTable.Select(DataModels.Id & "='" & ProductTrabajador & "'")
                                        If datarows_product Is Nothing OrElse datarows_product.Count <= 0 Then
                                            Dim dtRow_Product As DataRow = _BookDs.HeaderTable.NewRow()
                                            dtRow_Product(DataModels.CFDConcept_ComponentId) = ProductTrabajador
                                            dtRow_Product(DataModels.CFDConcept_ClassificationType_Id) = Guardata_Book_Subset

                                            ' TipoIncapacidad is compared against the integers 1,
                                            ' 2 and 3, each mapped to a fixed Spanish label. Any
                                            ' other value leaves the description column unset on
                                            ' the new row.
                                            Select Case _incapacity.TipoIncapacidad
                                                Case 1
                                                    dtRow_Product(DataModels.CFDConcept_Description) = "Riesgo de Trabajo"
                                                Case 2
                                                    dtRow_Product(DataModels.CFDConcept_Description) = "Enfermedad en General"
                                                Case 3
                                                    dtRow_Product(DataModels.CFDConcept_Description) = "Maternidad"
                                            End Select
                                            dtRow_Product(DataModels.CFDConcept_InternalPrice) = Val(0)
                                            dtRow_Product(DataModels.CFDConcept_Barcode) = Guardata_Incapacity_Product_Code
                                            _BookDs.HeaderTable.Rows.Add(dtRow_Product)
                                        End If
                                    End If
                                Next
                            End If
                            ' The dataset is returned even when no section added a row. Callers
                            ' must test HeaderTable.Rows.Count rather than Nothing to detect
                            ' "nothing new".
                            Return _BookDs
                        End If
                    Catch ex As Exception
                        ' Callers receive a plain Exception carrying only the message text of
                        ' whatever failed above.
                        Throw New Exception(ex.Message)
                    End Try
                ElseIf InStr(1, CFDXML, ".0/nomina12") Or InStr(1, CFDXML, ".0/Nomina12") Then
                    Try
                        If Not String.IsNullOrEmpty(XmlPath) Then
                            Dim ReciboBAL As New CLS_ReciboBAL
                            ReciboBAL.ConnectionString = Me.ConnectionString
                            ' Only the loader class differs from the branch above. The entity and
                            ' the row-building steps that follow are the same.
                            cfdv3_3.Comprobante.LoadFromFile(XmlPath)
                            Dim _objNomina As NominaEntity = ReciboBAL.GetNominaObject(XmlPath)
                            Dim _BookDs As New CoreFoundation.eBook.BusinessLayer.CLS_BookDataset(DataModels.eBook, DataModels.CFDConcept, Nothing, Me.ConnectionString)
                            If _objNomina.PercepcionesEntity IsNot Nothing Then
                                If _objNomina.PercepcionesEntity.PersepcionEntity IsNot Nothing AndAlso _objNomina.PercepcionesEntity.PersepcionEntity.Count > 0 Then
                                    'HACEMOS LOS FOREACH EN LAS PERCEPCIONES

                                    Dim ProductTrabajador As String = String.Empty
                                    For Each _percepcion As PercepcionEntity In _objNomina.PercepcionesEntity.PersepcionEntity
                                        ProductTrabajador = _percepcion.Clave

                                        ' The lookup keys and barcodes match the first branch, so
                                        ' products created from either branch are found by the
                                        ' same queries.
                                        Dim lstProductTrabajador As List(Of PI.CLS_ProductInfo) = New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_ProductTrabajadorBAL With {.ConnectionString = Me.ConnectionString}.FindBy(New PI.CLS_ProductInfo With {.Code = ProductTrabajador, .BarCode = Guardata_Product_Code})
                                        If lstProductTrabajador Is Nothing OrElse lstProductTrabajador.Count <= 0 Then
                                            Dim datarows_product() As DataRow = _BookDs.HeaderTable.Select(DataModels.Id & "='" & ProductTrabajador & "'")
                                            If datarows_product Is Nothing OrElse datarows_product.Count <= 0 Then
                                                Dim dtRow_Product As DataRow = _BookDs.HeaderTable.NewRow()
                                                dtRow_Product(DataModels.CFDConcept_ComponentId) = ProductTrabajador
                                                dtRow_Product(DataModels.CFDConcept_ClassificationType_Id) = Guardata_Book_Subset
                                                dtRow_Product(DataModels.CFDConcept_Description) = _percepcion.Concepto
                                                dtRow_Product(DataModels.CFDConcept_InternalPrice) = Val(0)
                                                dtRow_Product(DataModels.CFDConcept_Barcode) = Guardata_Product_Code
                                                _BookDs.HeaderTable.Rows.Add(dtRow_Product)
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                            ' Deductions are processed second, after perceptions, exactly as in
                            ' the first branch.
                            If _objNomina.DeduccionesEntity IsNot Nothing AndAlso _objNomina.DeduccionesEntity.DeduccionEntity.Count > 0 Then
                                'HACEMOS LOS FOREACH EN LAS DEDUCCIONES
                                Dim ProductTrabajador As String = String.Empty
                                For Each _deduccion As DeduccionEntity In _objNomina.DeduccionesEntity.DeduccionEntity
                                    ProductTrabajador = _deduccion.Clave

                                    Dim lstProductTrabajador As List(Of PI.CLS_ProductInfo) = New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_ProductTrabajadorBAL With {.ConnectionString = Me.ConnectionString}.FindBy(New PI.CLS_ProductInfo With {.Code = ProductTrabajador, .BarCode = Guardata_Deduction_Product_Code})
                                    If lstProductTrabajador Is Nothing OrElse lstProductTrabajador.Count <= 0 Then
                                        Dim datarows_product() As DataRow = _BookDs.HeaderTable.Select(DataModels.Id & "='" & ProductTrabajador & "'")
                                        If datarows_product Is Nothing OrElse datarows_product.Count <= 0 Then
                                            Dim dtRow_Product As DataRow = _BookDs.HeaderTable.NewRow()
                                            dtRow_Product(DataModels.CFDConcept_ComponentId) = ProductTrabajador
                                            dtRow_Product(DataModels.CFDConcept_ClassificationType_Id) = Guardata_Book_Subset
                                            dtRow_Product(DataModels.CFDConcept_Description) = _deduccion.Concepto
                                            dtRow_Product(DataModels.CFDConcept_InternalPrice) = Val(0)
                                            dtRow_Product(DataModels.CFDConcept_Barcode) = Guardata_Deduction_Product_Code
                                            _BookDs.HeaderTable.Rows.Add(dtRow_Product)
                                        End If
                                    End If
                                Next
                            End If
                            ' TipoHoras is again used as both the code and the description of the
                            ' overtime product.
                            If _objNomina.HorasExtraEntity IsNot Nothing AndAlso _objNomina.HorasExtraEntity.Count > 0 Then
                                'HACEMOS LOS FOREACH EN LAS HORAS EXTRAS
                                Dim ProductTrabajador As String = String.Empty
                                For Each _extra_hour As HoraExtraEntity In _objNomina.HorasExtraEntity
                                    ProductTrabajador = _extra_hour.TipoHoras

                                    Dim lstProductTrabajador As List(Of PI.CLS_ProductInfo) = New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_ProductTrabajadorBAL With {.ConnectionString = Me.ConnectionString}.FindBy(New PI.CLS_ProductInfo With {.Code = ProductTrabajador, .BarCode = Guardata_Extra_Hour_Product_Code})
                                    If lstProductTrabajador Is Nothing OrElse lstProductTrabajador.Count <= 0 Then
                                        Dim datarows_product() As DataRow = _BookDs.HeaderTable.Select(DataModels.Id & "='" & ProductTrabajador & "'")
                                        If datarows_product Is Nothing OrElse datarows_product.Count <= 0 Then
                                            Dim dtRow_Product As DataRow = _BookDs.HeaderTable.NewRow()
                                            dtRow_Product(DataModels.CFDConcept_ComponentId) = ProductTrabajador
                                            dtRow_Product(DataModels.CFDConcept_ClassificationType_Id) = Guardata_Book_Subset
                                            dtRow_Product(DataModels.CFDConcept_Description) = _extra_hour.TipoHoras
                                            dtRow_Product(DataModels.CFDConcept_InternalPrice) = Val(0)
                                            dtRow_Product(DataModels.CFDConcept_Barcode) = Guardata_Extra_Hour_Product_Code
                                            _BookDs.HeaderTable.Rows.Add(dtRow_Product)
                                        End If
                                    End If
                                Next
                            End If
                            ' The incapacity block maps types 1 to 3 to labels. Other values leave
                            ' the description unset.
                            If _objNomina.IncapacidadEntity IsNot Nothing AndAlso _objNomina.IncapacidadEntity.Count > 0 Then
                                'HACEMOS LOS FOREACH EN LAS INCAPACIDADES
                                Dim ProductTrabajador As String = String.Empty
                                For Each _incapacity As IncapacidadEntity In _objNomina.IncapacidadEntity
                                    ProductTrabajador = _incapacity.TipoIncapacidad

                                    Dim lstProductTrabajador As List(Of PI.CLS_ProductInfo) = New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_ProductTrabajadorBAL With {.ConnectionString = Me.ConnectionString}.FindBy(New PI.CLS_ProductInfo With {.Code = ProductTrabajador, .BarCode = Guardata_Incapacity_Product_Code})
                                    If lstProductTrabajador Is Nothing OrElse lstProductTrabajador.Count <= 0 Then
                                        Dim datarows_product() As DataRow = _BookDs.HeaderTable.Select(DataModels.Id & "='" & ProductTrabajador & "'")
                                        If datarows_product Is Nothing OrElse datarows_product.Count <= 0 Then
                                            Dim dtRow_Product As DataRow = _BookDs.HeaderTable.NewRow()
                                            dtRow_Product(DataModels.CFDConcept_ComponentId) = ProductTrabajador
                                            dtRow_Product(DataModels.CFDConcept_ClassificationType_Id) = Guardata_Book_Subset

                                            Select Case _incapacity.TipoIncapacidad
                                                Case 1
                                                    dtRow_Product(DataModels.CFDConcept_Description) = "Riesgo de Trabajo"
                                                Case 2
                                                    dtRow_Product(DataModels.CFDConcept_Description) = "Enfermedad en General"
                                                Case 3
                                                    dtRow_Product(DataModels.CFDConcept_Description) = "Maternidad"
                                            End Select
                                            dtRow_Product(DataModels.CFDConcept_InternalPrice) = Val(0)
                                            dtRow_Product(DataModels.CFDConcept_Barcode) = Guardata_Incapacity_Product_Code
                                            _BookDs.HeaderTable.Rows.Add(dtRow_Product)
                                        End If
                                    End If
                                Next
                            End If
                            ' As in the first branch, an empty header table is still returned as a
                            ' non-Nothing dataset.
                            Return _BookDs
                        End If
                    Catch ex As Exception
                        ' Errors from either branch surface as the same plain Exception type with
                        ' the original message.
                        Throw New Exception(ex.Message)
                    End Try
                End If
                ' Reached when the text matches neither namespace test or the path is empty.
                Return Nothing
            End Function
            ''' <summary>
            ''' Extracts the receipt's new concepts and persists them through the dataset's own
            ''' Update. It returns how many rows were written, or 0 when there was nothing to save.
            ''' </summary>
            Public Function SaveProductTrabajador(ByVal XmlPath As String) As Integer
                Dim _BookDs As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset = GetProductTrabajadorFromXML(XmlPath)
                If _BookDs IsNot Nothing Then
                    ' Update is skipped when extraction found nothing new, so an empty dataset
                    ' never reaches the database call.
                    If _BookDs.HeaderTable IsNot Nothing AndAlso _BookDs.HeaderTable.Rows.Count > 0 Then
                        _BookDs.Update()
                        ' The count is read after Update, from the same header table. For a
                        ' receipt yielding two new perceptions and one new deduction, this returns
                        ' 3.
                        Return _BookDs.HeaderTable.Rows.Count
                    End If
                End If
                ' Reached for unrecognised files, empty paths, or receipts whose concepts all
                ' exist already.
                Return 0
            End Function
            ''' <summary>
            ''' Merges the products of one receipt into the caller's dataset without saving. Each
            ''' new extracted row is appended, or the whole extracted dataset is handed back when the
            ''' target is empty.
            ''' </summary>
            Public Function SaveProductTrabajador(ByVal XmlPath As String, ByRef BookDataSet As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset) As Boolean
                ' Extraction runs first, whether or not the target has rows, so extraction errors
                ' propagate before BookDataSet is touched.
                Dim _BookDs As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset = GetProductTrabajadorFromXML(XmlPath)
                ' The merge path runs only when the target already holds rows. Example: target
                ' rows A and B, extracted rows A and C; only C is appended, and A is skipped by
                ' the Id check below.
                If BookDataSet IsNot Nothing AndAlso BookDataSet.HeaderTable IsNot Nothing AndAlso BookDataSet.HeaderTable.Rows.Count > 0 Then
                    If _BookDs IsNot Nothing AndAlso _BookDs.HeaderTable IsNot Nothing AndAlso _BookDs.HeaderTable.Rows.Count > 0 Then
                        For Each _sourceRow As DataRow In _BookDs.HeaderTable.Rows
                            Dim newRow As DataRow = BookDataSet.HeaderTable.NewRow()
                            For Each _column As DataColumn In _BookDs.HeaderTable.Columns
                                ' Each extracted row is copied by column name.
                                ' Every column of the extracted table must also exist in the target,
                                ' or the assignment throws.
                                newRow.Item(_column.ColumnName) = _sourceRow.Item(_column.ColumnName)
                            Next
                            ' The row is skipped if the target already has a row with the same Id.
                            Dim NewProductDataRows() As DataRow = BookDataSet.HeaderTable.Select(DataModels.Id & "='" & newRow(DataModels.CFDConcept_ComponentId) & "'")
                            ' When a matching row is found, the built newRow is discarded without
                            ' being added to the target table.
                            If NewProductDataRows Is Nothing OrElse NewProductDataRows.Count < 1 Then
                                BookDataSet.HeaderTable.Rows.Add(newRow)
                            End If
                        Next
                    End If
                Else
                    ' An empty or Nothing target is replaced by the extracted dataset through
                    ' ByRef. The replacement can itself be Nothing when the file was not
                    ' recognised.
                    BookDataSet = _BookDs
                End If
                ' True is returned on every path that does not throw, including when nothing was
                ' merged, so the result carries no success signal.
                Return True
            End Function
        End Class

        Partial Public Class eSupplier
            Inherits CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_SupplierBAL
            Public Const eSupplier_Guardata As String = "eSupplier_Guardata_View"
            Public Const SubsetCode As String = "eSupplier_Guardata_Subset"

            ''' <summary>
            ''' Builds a view over the supplier book's template that shows six fields in one column
            ''' and hides all others. It saves the view and returns the Id that Save gives back.
            ''' </summary>
            Public Function GetOrCreateeSupplier_GuardataView() As Integer
                Dim View As New CoreFoundation.eBook.BusinessLayer.CLS_View With {.ConnectionString = Me.ConnectionString}
                ' The supplier book supplies both the template whose fields are copied and the
                ' BookId the view is attached to.
                Dim _template As CoreFoundation.eBook.EntityObjects.CLS_BookInfo = New CoreFoundation.eBook.BusinessLayer.CLS_Book With {.ConnectionString = Me.ConnectionString}.GetBook(DataModels.Supplier)
                Dim supplierTemplate As New CoreFoundation.eBook.BusinessLayer.CLS_Template(_template.TemplateId)
                ' The template loaded under ReducedCFDIssuerTemplate is used only to find an
                ' existing Id. Its fields are not used.
                Dim oldTemplate As New CoreFoundation.eBook.BusinessLayer.CLS_Template(DataModels.ReducedCFDIssuerTemplate)
                With View
                    ' The description uses the same key that loads oldTemplate above, so the view
                    ' and that lookup share one name.
                    .Description = DataModels.ReducedCFDIssuerTemplate
                    .Fields = supplierTemplate.Fields
                    .BookId = _template.Id
                    .ParentTemplate = supplierTemplate.Id

                    ' When the template under that key has a positive Id, the view takes over that
                    ' Id. Otherwise the view keeps its default Id before Save.
                    If oldTemplate IsNot Nothing Then
                        If oldTemplate.Id > 0 Then
                            .Id = oldTemplate.Id
                        End If
                    End If

                End With

                ' Only these six field names stay visible. Every other field in the template is
                ' hidden in the Else branch below.
                Dim FieldValidateds() As String = {DataModels.Id, DataModels.CFDConcept_Reference, DataModels.CFDConcept_Barcode, DataModels.Contact, DataModels.Phone_1, DataModels.EMail}
                ' Changes are made on the field objects in View.Fields, so they take effect on
                ' what View.Save receives.
                For Each _templateField As CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields In View.Fields
                    If FieldValidateds.Contains(_templateField.FieldName) Then
                        Select Case _templateField.FieldName
                            Case DataModels.Id
                                ' The visible fields are stacked 20 units apart from Y=5 to Y=105,
                                ' with tab order 1 to 6 following the same top-to-bottom order.
                                _templateField.Coord_Y = 5
                                _templateField.TabIndex = 1
                                _templateField.Hide = False
                            Case DataModels.CFDConcept_Reference
                                _templateField.Coord_Y = 25
                                _templateField.TabIndex = 2
                                _templateField.Hide = False
                                _templateField.Width = 112
                            Case DataModels.CFDConcept_Barcode
                                _templateField.Coord_Y = 45
                                _templateField.TabIndex = 3
                                _templateField.Hide = False
                            Case DataModels.Contact
                                _templateField.Coord_Y = 65
                                _templateField.TabIndex = 4
                                _templateField.Hide = False
                            Case DataModels.Phone_1
                                _templateField.Coord_Y = 85
                                _templateField.TabIndex = 5
                                _templateField.Hide = False
                            Case DataModels.EMail
                                _templateField.Coord_Y = 105
                                _templateField.TabIndex = 6
                                _templateField.Hide = False
                        End Select
                        ' All six visible fields share X=5, so they form a single left-aligned
                        ' column.
                        _templateField.Coord_X = 5

                        ' Id and Reference are shown but not editable. The other four visible
                        ' fields keep whatever Read_Only value the template already had.
                        If _templateField.FieldName = DataModels.Id OrElse _templateField.FieldName = DataModels.CFDConcept_Reference Then
                            _templateField.Read_Only = True
                        End If
                    Else
                        ' Hidden fields keep their coordinates and tab index. Only Hide is
                        ' changed.
                        _templateField.Hide = True
                    End If
                Next
                ' The Id returned by Save is stored back on the view and is also the method's
                ' result.
                View.Id = View.Save()
                Return View.Id
            End Function

        End Class

    End Class
End Namespace
