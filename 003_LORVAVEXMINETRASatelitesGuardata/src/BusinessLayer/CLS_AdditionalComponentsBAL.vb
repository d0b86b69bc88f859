' Turns the receiver of a CFDI invoice XML file into a client row of a book dataset, and builds
' the dashboard view and the document-list subset over it. In eClient, GetClientFromXML reads the
' file, picks a schema version by searching the raw text, and loads the typed Comprobante. It then
' looks the receiver up by RFC and returns a one-row CLS_BookDataset only when no client matches.
' The SaveClient overloads either persist that dataset or merge its row into a caller's dataset.
' In eProduct, GetOrCreateDefaultSubset calls GetOrCreateeProduct_GuardataView when the subset is
' missing, and both rely on ConnectionString being set beforehand.
Imports System.Collections.Generic
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.BusinessObjectModel.Common
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataAccessLayer.DataAccessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks


Namespace BusinessLayer

    Partial Public Class CLS_AdditionalComponentsBAL

        Partial Public Class eClient
            Inherits Client

            ''' <summary>
            ''' Returns a dataset holding one new header row for the invoice receiver, or Nothing
            ''' when the file matches no version, the path is empty or a client with that RFC
            ''' already exists.
            ''' </summary>
            Public Function GetClientFromXML(XmlPath As String, Transaction As CLS_SqlCommandWithTransaction) As CLS_BookDataset
                Dim IoXML As New CLS_IoXMLBAL
                Dim ComprobanteInfo As New CLS_ComprobanteInfo

                ' The raw text is used only to choose a branch. Each branch parses the file again
                ' through LoadFromFile on the same path.
                ComprobanteInfo.CFDXML = IoXML.ReadTextFile(XmlPath, Nothing)

                ' InStr returns a 1-based position or 0, and Or joins the two Integers bitwise
                ' before the Boolean test. For example 310 Or 0 = 310, which counts as True.
                ' Because "<cfdi:Receptor" is tested here, any file containing that tag takes this
                ' 3.2 branch.
                If InStr(1, ComprobanteInfo.CFDXML, "<cfdi:Receptor") Or InStr(1, ComprobanteInfo.CFDXML, "CFDI_VERSION_3_2_MARKER") Then
                    Try
                        If Not String.IsNullOrEmpty(XmlPath) Then
                            Dim cfdi32 As EntityObjects.cfdv3_2.Comprobante = EntityObjects.cfdv3_2.Comprobante.LoadFromFile(XmlPath)
                            ' The RFC lookup runs inside the caller's transaction, so it sees
                            ' uncommitted clients written earlier in the same transaction.
                            Dim lstClientBo As List(Of CLS_ClientInfo) = New Client().FindBy(New CLS_ClientInfo() With {.RFC = cfdi32.Receptor.rfc}, Transaction)

                            ' When a match exists, the block is skipped and control falls through
                            ' to the final Return Nothing.
                            If lstClientBo Is Nothing OrElse lstClientBo.Count < 1 Then
                                Dim bookDataSet As New CLS_BookDataset("Receptor", "Cliente")
                                Dim dataRow As DataRow = bookDataSet.HeaderTable.NewRow()
                                ' When the 3.2 receptor carries a Domicilio, the address columns are
                                ' filled from it, and its referencia goes into the fiscal address
                                ' column.
                                If cfdi32.Receptor.Domicilio IsNot Nothing Then dataRow("Domicilio FISCAL 1") = cfdi32.Receptor.Domicilio.referencia
                                ' The receiver name fills both the organization and the
                                ' business-name columns.
                                dataRow("RFC") = cfdi32.Receptor.rfc
                                dataRow("Organización") = cfdi32.Receptor.nombre
                                dataRow("Razons social") = cfdi32.Receptor.nombre
                                If cfdi32.Receptor.Domicilio IsNot Nothing Then
                                    dataRow("Calle") = cfdi32.Receptor.Domicilio.calle
                                    dataRow("Número externo") = cfdi32.Receptor.Domicilio.noExterior
                                    dataRow("Número interno") = cfdi32.Receptor.Domicilio.noInterior
                                    dataRow("Colonia") = cfdi32.Receptor.Domicilio.colonia
                                    dataRow("Localidad") = cfdi32.Receptor.Domicilio.localidad
                                    dataRow("Municipio o delegación") = cfdi32.Receptor.Domicilio.municipio
                                    dataRow("Estado o departamento") = cfdi32.Receptor.Domicilio.estado
                                    dataRow("País") = cfdi32.Receptor.Domicilio.pais
                                    dataRow("Codigo postal") = cfdi32.Receptor.Domicilio.codigoPostal
                                End If
                                ' The header table holds exactly one row when it is returned,
                                ' which the SaveClient overloads rely on for their counts.
                                bookDataSet.HeaderTable.Rows.Add(dataRow)

                                Return bookDataSet
                            End If
                        End If
                    Catch ex As Exception
                        ' Only the message is carried over, so callers receive a plain Exception
                        ' whatever the original type was.
                        Throw New Exception(ex.Message)
                    End Try
                ElseIf InStr(1, ComprobanteInfo.CFDXML, "<cfdi:Receptor") Or InStr(1, ComprobanteInfo.CFDXML, "CFDI_VERSION_3_3_MARKER") Then ' Version 3.3
                    Try
                        If Not String.IsNullOrEmpty(XmlPath) Then
                            Dim cfdi33 As EntityObjects.cfdv3_3.Comprobante = EntityObjects.cfdv3_3.Comprobante.LoadFromFile(XmlPath)
                            Dim lstClientBo As List(Of CLS_ClientInfo) = New Client().FindBy(New CLS_ClientInfo() With {.RFC = cfdi33.Receptor.Rfc}, Transaction)

                            ' An existing client gives the same Nothing result as in the 3.2
                            ' branch, just returned early.
                            If lstClientBo IsNot Nothing AndAlso lstClientBo.Count >= 1 Then Return Nothing

                            Dim bookDataSet As New CLS_BookDataset("Receptor", "Cliente")
                            Dim dataRow As DataRow = bookDataSet.HeaderTable.NewRow()
                            ' The 3.3 receiver object gives no address here, so every address
                            ' column is set to an empty string and each column of the row has a
                            ' value.
                            dataRow("Domicilio FISCAL 1") = String.Empty
                            dataRow("RFC") = cfdi33.Receptor.Rfc
                            dataRow("Organización") = cfdi33.Receptor.Nombre
                            dataRow("Razons social") = cfdi33.Receptor.Nombre
                            dataRow("Calle") = String.Empty
                            dataRow("Número externo") = String.Empty
                            dataRow("Número interno") = String.Empty
                            dataRow("Colonia") = String.Empty
                            dataRow("Localidad") = String.Empty
                            dataRow("Municipio o delegación") = String.Empty
                            dataRow("Estado o departamento") = String.Empty
                            dataRow("País") = String.Empty
                            dataRow("Codigo postal") = String.Empty
                            bookDataSet.HeaderTable.Rows.Add(dataRow)
                            Return bookDataSet
                        End If
                    Catch ex As Exception
                        Throw New Exception(ex.Message)
                    End Try
                End If
                ' Reached for unrecognised text, an empty path, or a 3.2 receiver that is already
                ' a client.
                Return Nothing
            End Function

            ''' <summary>
            ''' Persists the new client without a transaction and returns the number of header rows
            ''' written, or 0 when there is nothing to save.
            ''' </summary>
            Public Function SaveClient(ByVal XmlPath As String) As Integer
                Dim bookDataSet As CLS_BookDataset = GetClientFromXML(XmlPath)
                ' Nothing, a missing header table and an empty table all mean nothing to save, so
                ' Update is not called.
                If bookDataSet IsNot Nothing AndAlso bookDataSet.HeaderTable IsNot Nothing AndAlso bookDataSet.HeaderTable.Rows.Count > 0 Then
                    bookDataSet.Update()
                    Return bookDataSet.HeaderTable.Rows.Count
                End If
                Return 0
            End Function

            ''' <summary>
            ''' With the row built by GetClientFromXML this returns 1 when a client was created and
            ''' 0 when the RFC already existed or the file was not recognised.
            ''' </summary>
            Public Function SaveClient(ByVal XmlPath As String, Transaction As CLS_SqlCommandWithTransaction) As Integer
                Dim bookDataSet As CLS_BookDataset = GetClientFromXML(XmlPath, Transaction)
                If bookDataSet IsNot Nothing AndAlso bookDataSet.HeaderTable IsNot Nothing AndAlso bookDataSet.HeaderTable.Rows.Count > 0 Then
                    ' The same transaction serves the RFC lookup and the write, so the check and
                    ' the insert commit or roll back together.
                    bookDataSet.Update(Transaction)
                    Return bookDataSet.HeaderTable.Rows.Count
                End If
                Return 0
            End Function
            ''' <summary>
            ''' Obtiene los datos del cliente, apartir de un XML de CFDI para agregarlos a un libro deseado
            ''' </summary>
            ''' <param name="XmlPath"></param>
            ''' <param name="BookDataSet"></param>
            Public Function SaveClient(ByVal XmlPath As String, ByRef BookDataSet As CLS_BookDataset) As Boolean
                ' Merges the client row into the caller's dataset instead of saving it, and always
                ' returns True, so the result does not tell whether a row was added.
                Dim clientBookDS As CLS_BookDataset
                Dim cfdiRow As DataRow()

                clientBookDS = GetClientFromXML(XmlPath)
                ' The merge path applies only when the caller's dataset already has header rows.
                If BookDataSet IsNot Nothing AndAlso BookDataSet.HeaderTable IsNot Nothing AndAlso BookDataSet.HeaderTable.Rows.Count > 0 Then
                    If clientBookDS IsNot Nothing AndAlso clientBookDS.HeaderTable IsNot Nothing AndAlso clientBookDS.HeaderTable.Rows.Count > 0 Then
                        Dim bookDR As DataRow = BookDataSet.HeaderTable.NewRow()
                        ' Copies only the first client row, column by column and by name. The
                        ' caller's header table must contain every column of the client table, or
                        ' the DataRow indexer throws.
                        For Each col As DataColumn In clientBookDS.HeaderTable.Columns
                            bookDR(col.ColumnName) = clientBookDS.HeaderTable.Rows(0)(col.ColumnName)
                        Next
                        ' The RFC filter prevents duplicates: if a row with the same RFC is
                        ' already in the caller's table, the new row is never added.
                        cfdiRow = BookDataSet.HeaderTable.Select("RFC = '" + bookDR("RFC") + "'")
                        If cfdiRow Is Nothing OrElse cfdiRow.Count < 1 Then
                            BookDataSet.HeaderTable.Rows.Add(bookDR)
                        End If
                    End If
                Else
                    ' An empty or missing caller dataset is replaced outright, and the replacement
                    ' is Nothing when GetClientFromXML found nothing to import.
                    BookDataSet = clientBookDS
                End If
                Return True
            End Function

        End Class

        Partial Public Class eProduct
            Inherits CLS_ProductBAL

            Public Const eProduct_Guardata As String = "eProduct_Guardata_View"
            Public Const SubsetCode As String = "eProduct_Guardata_Subset"

            ''' <summary>
            ''' Builds or updates the view over the Dashboard book's template, shows seven chosen
            ''' fields in one column, and returns the saved view Id.
            ''' </summary>
            Public Function GetOrCreateeProduct_GuardataView() As Integer
                Dim clsView As CLS_View
                Dim bookId As CLS_BookInfo

                clsView = New CLS_View()
                clsView.ConnectionString = ConnectionString

                'Buscar Id del Libro para Dashboard
                bookId = New CLS_Book() With {.ConnectionString = ConnectionString}.GetBook("Dashboard")

                With clsView
                    ' The view takes its field list from the Dashboard book's template, and that
                    ' template also becomes the view's parent.
                    Dim obj = New CLS_Template(bookId.TemplateId)
                    ' A template looked up under the view's own name identifies a view saved
                    ' earlier.
                    Dim viewTemplate = New CLS_Template("eProduct_Guardata_View")
                    .Description = "eProduct_Guardata_View"

                    .Fields = obj.Fields
                    .BookId = bookId.Id
                    .ParentTemplate = obj.Id

                    If (Not viewTemplate Is Nothing) Then
                        ' Reusing a positive Id makes Save update the earlier view instead of
                        ' creating another. An Id of 0 leaves the view as new.
                        If viewTemplate.Id > 0 Then
                            .Id = viewTemplate.Id
                        End If
                    End If

                    'Se agrega los campos a la plantilla, aqui se cambian los atributos para agregarlos
                    Dim conValue As [String]() = New [String]() {"P_Id", "RFC", "Domicilio FISCAL 1", "Subtotal", "Total", "Impuestos Trasladados Total IVA", "SerieFolio"}

                    ' Each listed field is placed at X 5 and at Y 5, 25, 45 and so on up to 125, a
                    ' step of 20, with TabIndex 1 to 7 in the same order. For example, Total is
                    ' fifth, so it gets Y 85 and TabIndex 5.
                    For Each fld As CLS_Template_Fields In .Fields
                        If conValue.Contains(fld.FieldName) = True Then
                            Select Case fld.FieldName
                                Case "P_Id"
                                    fld.Coord_Y = 5
                                    fld.TabIndex = 1
                                    fld.Hide = False
                                    Exit Select
                                Case "RFC"
                                    fld.Coord_Y = 25
                                    fld.TabIndex = 2
                                    fld.Hide = False
                                    Exit Select
                                Case "Domicilio FISCAL 1"
                                    fld.Coord_Y = 45
                                    fld.TabIndex = 3
                                    fld.Hide = False
                                    ' Only the address field gets a fixed width. The others keep
                                    ' the width from the template.
                                    fld.Width = 112
                                    Exit Select
                                Case "Subtotal"
                                    fld.Coord_Y = 65
                                    fld.TabIndex = 4
                                    fld.Hide = False
                                    Exit Select
                                Case "Total"
                                    fld.Coord_Y = 85
                                    fld.TabIndex = 5
                                    fld.Hide = False
                                    Exit Select
                                Case "Impuestos Trasladados Total IVA"
                                    fld.Coord_Y = 105
                                    fld.TabIndex = 6
                                    fld.Hide = False
                                    Exit Select
                                Case "SerieFolio"
                                    fld.Coord_Y = 125
                                    fld.TabIndex = 7
                                    fld.Hide = False
                                    Exit Select
                            End Select

                            fld.Coord_X = 5

                            ' The Id and the fiscal address are visible but cannot be edited in
                            ' the view.
                            If fld.FieldName = "P_Id" OrElse fld.FieldName = "Domicilio FISCAL 1" Then
                                fld.Read_Only = True
                            End If
                        Else
                            ' Every field outside the list is hidden, so the view shows exactly
                            ' the listed fields that the template has.
                            fld.Hide = True
                        End If
                    Next

                    ' Save returns the stored Id, which is written back to the view and returned
                    ' to GetOrCreateDefaultSubset as the subset's source.
                    .Id = .Save()
                    Return .Id
                End With
            End Function

            ''' <summary>
            ''' Returns the document-list subset, creating it together with its view on first use,
            ''' or Nothing when there is no Dashboard book.
            ''' </summary>
            Public Function GetOrCreateDefaultSubset() As CLS_SubsetInfo
                Dim GuardataPlantillaID As Integer
                Dim subSetBal As New CLS_SubSet() With {.ConnectionString = ConnectionString}
                Dim subsetToReturn As CLS_SubsetInfo

                ' A subset that already exists is returned as it is, and its view is neither
                ' rebuilt nor updated.
                subsetToReturn = subSetBal.GetSubSetConfiguration("Guardata_ListaDocumentos")
                If subsetToReturn IsNot Nothing Then
                    Return subsetToReturn
                End If

                ' Both the view and the subset need the Dashboard book, so without it nothing is
                ' created.
                If New CLS_Book() With {.ConnectionString = ConnectionString}.GetId("Dashboard") > 0 Then
                    ' The view is saved first because its Id becomes the subset's SourceId.
                    GuardataPlantillaID = GetOrCreateeProduct_GuardataView()

                    ' The subset reads from the view as its source type, allows editing on the
                    ' grid and deleting, and shows the email, Excel and preview buttons.
                    subsetToReturn = New CLS_SubsetInfo() With {
                        .AllowEdit = True,
                        .AllowDelete = True,
                        .Code = "Guardata_ListaDocumentos",
                        .DisplayEmailButton = True,
                        .DisplayExcelButton = True,
                        .DisplayPreviewButton = True,
                        .SourceId = GuardataPlantillaID,
                        .AllowEditOnGrid = True,
                        .SourceType = CLS_SubsetInfo.eSubSetSourceType.Vista,
                        .Title = "WE Comprobantes: Lista"
                    }

                    ' The Id returned by Save is put on the object, so callers get the same shape
                    ' as from the lookup path.
                    subsetToReturn.Id = subSetBal.Save(subsetToReturn)
                    Return subsetToReturn
                Else
                    Return Nothing
                End If
            End Function

        End Class
    End Class
End Namespace
