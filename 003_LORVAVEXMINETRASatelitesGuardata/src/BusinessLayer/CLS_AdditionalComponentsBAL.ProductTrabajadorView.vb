Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks


Namespace BusinessLayer
    Partial Public Class CLS_AdditionalComponentsBAL
        Partial Public Class eProductSupplier
            Inherits LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_ProductSupplier

            ''' <summary>
            ''' Merges the concepts read from the invoice into the caller's dataset instead of
            ''' writing them to the database. The caller's reference is replaced when it is Nothing
            ''' or has no rows, and is extended row by row otherwise.
            ''' </summary>
            Public Function SaveProductSupplier(ByVal XmlPath As String, ByRef BookDataSet As CLS_BookDataset) As Boolean
                Dim XmlBookDataset As CLS_BookDataset
                ' This overload uses the connection string and yields Nothing when neither version
                ' marker is found. In that case the merge below is skipped, and the replacing
                ' branches hand Nothing back to the caller.
                XmlBookDataset = GetProductSupplierFromXML(XmlPath)
                If BookDataSet IsNot Nothing Then
                    ' A caller dataset that exists but holds no rows is treated like a missing
                    ' one, so the XML dataset takes its place whole.
                    If BookDataSet.HeaderTable IsNot Nothing AndAlso BookDataSet.HeaderTable.Rows.Count > 0 Then
                        'Existe informacion previamente registrada 
                        If XmlBookDataset IsNot Nothing AndAlso XmlBookDataset.HeaderTable IsNot Nothing AndAlso XmlBookDataset.HeaderTable.Rows.Count > 0 Then
                            ' Each XML row is copied into a fresh row of the caller's table by
                            ' column name. Every XML column name must therefore exist in the
                            ' caller's table, or the DataRow indexer throws.
                            For Each XmlRow As DataRow In XmlBookDataset.HeaderTable.Rows
                                Dim NewRow As DataRow = BookDataSet.HeaderTable.NewRow
                                For Each col As DataColumn In XmlBookDataset.HeaderTable.Columns
                                    NewRow(col.ColumnName) = XmlRow(col.ColumnName)
                                Next
                                ' The filter is built from three strings around the new row's
                                ' value of one column, whose name is also the first visible field
                                ' of the view below. A match means the caller's table already
                                ' holds that value, so the copy is dropped.
                                Dim filtered_row As DataRow() = BookDataSet.HeaderTable.Select(s.a(538302789) + NewRow(s.a(538297783)) + s.a(538299600))
                                ' Rows added earlier in this loop are in the caller's table too. A
                                ' value repeated among the XML rows is therefore added only once.
                                If filtered_row Is Nothing OrElse filtered_row.Count < 1 Then
                                    BookDataSet.HeaderTable.Rows.Add(NewRow)
                                End If
                            Next
                        End If
                    Else
                        'No existe informacion previamente registrada
                        BookDataSet = XmlBookDataset
                    End If
                Else
                    ' A caller that passes Nothing gets the XML dataset back through the ByRef
                    ' parameter, which may itself be Nothing.
                    BookDataSet = XmlBookDataset
                End If
                ' True is returned whether rows were merged, replaced or none were found. The
                ' result does not tell callers whether anything changed.
                Return True
            End Function

        End Class
        Partial Public Class eProductTrabajador
            Inherits LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_ProductTrabajadorBAL

            Public Const eProductTrabajador_Guardata As String = "eProductTrabajador_Guardata_View"
            Public Const SubsetCode As String = "eProductTrabajador_Guardata_Subset"

            ''' <summary>
            ''' Builds a view over the template of the book fetched by key, with nine fields stacked
            ''' at X = 5 and every other field hidden. The Id that the save yields is returned.
            ''' </summary>
            Public Function GetOrCreateeProductTrabajador_GuardataView() As Integer
                Dim TrabajadorBook As New CLS_View With {.ConnectionString = MyBase.ConnectionString}

                Dim bookInfo As CLS_BookInfo = (New CLS_Book With {.ConnectionString = MyBase.ConnectionString}).GetBook(s.a(538302569))

                Dim GuardataTemplate As New CLS_Template(bookInfo.TemplateId)
                ' A template found under this description lends its Id, so the save at the end is
                ' made under that Id rather than a new one.
                Dim InternalTemplate As CLS_Template = New CLS_Template(s.a(538302608))
                Dim Guardata_field As CLS_Template_Fields
                TrabajadorBook.Description = s.a(538302608)
                TrabajadorBook.Fields = GuardataTemplate.Fields
                TrabajadorBook.BookId = bookInfo.Id
                TrabajadorBook.ParentTemplate = GuardataTemplate.Id
                If InternalTemplate IsNot Nothing AndAlso InternalTemplate.Id > 0 Then
                    TrabajadorBook.Id = InternalTemplate.Id
                End If

                ' The order of these nine names is the tab order set below. The Y position is 5 +
                ' 20 × (tab index − 1), for example tab 9 gives 5 + 160 = 165.
                Dim showFieldsParameter As String() = {s.a(538297783), s.a(538302751), s.a(538303210), s.a(538302633), s.a(538302686), s.a(538303326), s.a(538303301), s.a(538303339), s.a(538303388)}

                For Each fields As CLS_Template_Fields In TrabajadorBook.Fields
                    Guardata_field = fields
                    If showFieldsParameter.Contains(Guardata_field.FieldName) Then
                        Select Case Guardata_field.FieldName
                            Case s.a(538297783)
                                Guardata_field.Coord_Y = 5
                                Guardata_field.TabIndex = 1
                                Guardata_field.Hide = False
                            Case s.a(538302751)
                                Guardata_field.Coord_Y = 25
                                Guardata_field.TabIndex = 2
                                Guardata_field.Hide = False
                                Guardata_field.Width = 112
                            Case s.a(538303210)
                                Guardata_field.Coord_Y = 45
                                Guardata_field.TabIndex = 3
                                Guardata_field.Description = s.a(538302661)
                                Guardata_field.Hide = False
                            Case s.a(538302633)
                                Guardata_field.Coord_Y = 65
                                Guardata_field.TabIndex = 4
                                ' This field keeps its position, tab index 4, width and label, but
                                ' it is the only listed field left hidden.
                                Guardata_field.Hide = True
                                Guardata_field.Width = 112
                                Guardata_field.Description = s.a(538302696)
                            Case s.a(538302686)
                                Guardata_field.Coord_Y = 85
                                Guardata_field.TabIndex = 5
                                Guardata_field.Hide = False
                                Guardata_field.Width = 112
                            Case s.a(538303326)
                                Guardata_field.Coord_Y = 105
                                Guardata_field.TabIndex = 6
                                Guardata_field.Hide = False
                            Case s.a(538303301)
                                Guardata_field.Coord_Y = 125
                                Guardata_field.TabIndex = 7
                                Guardata_field.Hide = False
                            Case s.a(538303339)
                                Guardata_field.Coord_Y = 145
                                Guardata_field.TabIndex = 8
                                Guardata_field.Hide = False
                            Case s.a(538303388)
                                Guardata_field.Coord_Y = 165
                                Guardata_field.TabIndex = 9
                                Guardata_field.Hide = False
                        End Select

                        Guardata_field.Coord_X = 5
                        ' The first five listed names are locked. The sixth to ninth stay
                        ' editable, which fits AllowEditOnGrid on the subset.
                        If Guardata_field.FieldName = s.a(538297783) Or Guardata_field.FieldName = s.a(538302751) Or Guardata_field.FieldName = s.a(538302686) _
                           Or Guardata_field.FieldName = s.a(538302633) Or Guardata_field.FieldName = s.a(538303210) Then
                            Guardata_field.Read_Only = True
                        End If
                    Else
                        ' Fields outside the list are hidden, whatever their template setting was.
                        Guardata_field.Hide = True
                    End If
                Next

                TrabajadorBook.Id = TrabajadorBook.Save

                Return TrabajadorBook.Id
            End Function

            ''' <summary>
            ''' Returns the stored subset for this code. A new one is created only when none is
            ''' stored and the book found by the same key as in GetBook exists; otherwise Nothing is
            ''' returned.
            ''' </summary>
            Public Function GetOrCreateDefaultSubset() As CLS_SubsetInfo
                Dim subsetBL As New CLS_SubSet With {.ConnectionString = MyBase.ConnectionString}
                Dim subsetInfo As CLS_SubsetInfo = subsetBL.GetSubSetConfiguration(s.a(538304283))

                If subsetInfo IsNot Nothing Then
                    Return subsetInfo
                Else
                    If (New CLS_Book With {.ConnectionString = MyBase.ConnectionString}).GetId(s.a(538302569)) > 0 Then
                        ' Evaluating SourceId saves the view first, so the view exists before the
                        ' subset that points to it is saved.
                        subsetInfo = New CLS_SubsetInfo With {
                            .AllowEdit = True,
                            .AllowDelete = True,
                            .Code = s.a(538304283),
                            .DisplayEmailButton = True,
                            .DisplayExcelButton = True,
                            .DisplayPreviewButton = True,
                            .SourceId = GetOrCreateeProductTrabajador_GuardataView(),
                            .AllowEditOnGrid = True,
                            .SourceType = CLS_SubsetInfo.eSubSetSourceType.eView,
                            .Title = s.a(538304306)}
                        ' The Id returned by Save is set on the object before it is returned, so
                        ' callers get the stored subset rather than an unsaved one.
                        subsetInfo.Id = subsetBL.Save(subsetInfo)
                        Return subsetInfo
                    Else
                        Return Nothing
                    End If
                End If
            End Function

        End Class
    End Class
End Namespace
