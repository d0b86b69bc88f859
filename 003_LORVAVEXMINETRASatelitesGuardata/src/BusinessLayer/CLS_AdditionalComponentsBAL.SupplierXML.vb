' Extends two Guardata entity classes with setup and import logic built on the shared book
' library. For suppliers, GetSupplierFromXML reads an XML comprobante from disk and picks one of
' two schema classes by a text marker. It returns Nothing when the issuer's RFC already matches a
' stored supplier; otherwise it returns a one-row CLS_BookDataset, which the SaveSupplier
' overloads either persist with Update or merge into a dataset the caller holds. For workers,
' GetOrCreateeTrabajador_GuardataView builds a view template that shows six fields and hides the
' rest. Each GetOrCreateDefaultSubset returns a stored subset by code, or builds its view first
' and then saves a new subset pointing at it.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks


Namespace BusinessLayer

    Partial Public Class CLS_AdditionalComponentsBAL

        Partial Public Class eSupplier
            Inherits LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_SupplierBAL


            ''' <summary>
            ''' Trae el objeto de configuracion del subconjunto de proveedores de guardata, si no existe el subconjunto, obtiene su configuración por medio del objeto de configuración de este objeto.
            ''' </summary>
            ''' <remarks></remarks>
            Public Function GetOrCreateDefaultSubset() As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo
                ' Looks up the subset configuration by the eSupplier_Guardata_Subset code first,
                ' so repeated calls reuse one stored record instead of saving a new subset each
                ' time.
                Dim SubSetBAL As New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_SubSet With {.ConnectionString = ConnectionString}
                Dim SubSetInfo As CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo
                SubSetInfo = SubSetBAL.GetSubSetConfiguration(eSupplier_Guardata_Subset)
                ' Any stored configuration is returned as is; the defaults below apply only when
                ' nothing is found.
                If SubSetInfo IsNot Nothing Then Return SubSetInfo
                Dim BooksBAL As New CoreFoundation.eBook.BusinessLayer.CLS_Book With {.ConnectionString = ConnectionString}
                Dim Suppliers_Guardata As Integer = BooksBAL.GetId(TableTinyNameTAG)
                ' A book id of zero or less means the supplier book named by TableTinyNameTAG is
                ' not registered, so no subset can be built and the caller receives Nothing.
                If Suppliers_Guardata <= 0 Then Return Nothing
                ' SourceId is filled by calling GetOrCreateeSupplier_GuardataView inside the
                ' initializer, so the view is created or refreshed before the subset that
                ' references it is saved.
                SubSetInfo = New CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo With {.AllowEdit = True, .AllowDelete = True, .Code = eSupplier_Guardata_Subset, .DisplayEmailButton = True, .DisplayExcelButton = True, .DisplayPreviewButton = True, .SourceId = GetOrCreateeSupplier_GuardataView(), .AllowEditOnGrid = True, .SourceType = CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo.eSubSetSourceType.View, .Title = SupplierTitleTAG}
                ' Save returns the new record's id, which is copied back so the returned object
                ' matches the stored row.
                SubSetInfo.Id = SubSetBAL.Save(SubSetInfo)
                Return SubSetInfo
            End Function


            ''' <summary>
            ''' Builds, but does not save, a supplier row from the issuer (Emisor) of a comprobante
            ''' XML file, using this object's ConnectionString for the RFC lookup and the dataset.
            ''' The result is Nothing when the issuer is already a supplier, when neither version
            ''' marker is in the text, or when XmlPath is empty.
            ''' </summary>
            Public Function GetSupplierFromXML(ByVal XmlPath As String) As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookDataset
                Dim Comprobante As New LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_ComprobanteInfo
                Dim cbIoXML As New CLS_IoXMLBAL

                ' The raw text is read only to choose which schema class parses the file; the
                ' parsing itself is done again from XmlPath by LoadFromFile.
                Comprobante.CFDXML = cbIoXML.ReadTextFile(XmlPath, Nothing)
                Dim CFDXML As String = Comprobante.CFDXML
                ' InStr returns a 1-based position, or 0 when absent, so the test passes whenever
                ' "0.0" occurs anywhere in the text. Because it is tested first, a text containing
                ' both "0.0" and "3.0" takes this branch; for example, a text whose first "0.0"
                ' sits at position 40 gives (40 Or 40) = 40, which is not 0.
                If (InStr(CFDXML, "0.0") Or InStr(CFDXML, "0.0")) <> 0 Then
                    Try
                        ' With an empty path this block is skipped and execution falls through to
                        ' the final Return Nothing.
                        If Not String.IsNullOrEmpty(XmlPath) Then
                            Dim CFD32 As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv3_2.Comprobante = LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv3_2.Comprobante.LoadFromFile(XmlPath)

                            ' Searches existing suppliers by the issuer's RFC alone; other fields
                            ' play no part in the duplicate test.
                            Dim SupplierSearch As List(Of LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_SupplierInfo) = New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_SupplierBAL With {.ConnectionString = ConnectionString}.FindBy(New CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_SupplierInfo With {.RFC = CFD32.Emisor.rfc})

                            ' A Nothing result from FindBy is treated like an empty list, so the
                            ' row is still built.
                            If SupplierSearch IsNot Nothing Then
                                ' Any match, even one, makes the method return Nothing; callers
                                ' read that as "already registered", not as an error.
                                If SupplierSearch.Count >= 1 Then Return Nothing
                            End If

                            ' The dataset is opened on the supplier book named by
                            ' TableTinyNameTAG, so HeaderTable.NewRow has that book's columns,
                            ' which the Supplier_* names index below.
                            Dim Supplier_Guardata As New CoreFoundation.eBook.BusinessLayer.CLS_BookDataset(TableTinyNameTAG, CoreFoundation.eBook.EntityObjects.InternalBooks.eSupplier_Guardata_Title, Nothing, ConnectionString)
                            Dim NewRow As DataRow = Supplier_Guardata.HeaderTable.NewRow
                            With NewRow
                                ' Every value in this branch goes through sqlEscape before it is
                                ' stored in the row, including the fiscal address parts that only
                                ' this schema class exposes.
                                .Item(Supplier_PreviusCode) = LORVAVEX.PROCNASA.Funciones.sqlEscape(CFD32.Emisor.DomicilioFiscal.referencia)
                                .Item(Supplier_RFC) = LORVAVEX.PROCNASA.Funciones.sqlEscape(CFD32.Emisor.rfc)
                                .Item(Supplier_Name) = LORVAVEX.PROCNASA.Funciones.sqlEscape(CFD32.Emisor.nombre)
                                .Item(Supplier_Reference) = LORVAVEX.PROCNASA.Funciones.sqlEscape(CFD32.Emisor.nombre)
                                .Item(Supplier_Street) = LORVAVEX.PROCNASA.Funciones.sqlEscape(CFD32.Emisor.DomicilioFiscal.calle)
                                .Item(Supplier_NoInt) = LORVAVEX.PROCNASA.Funciones.sqlEscape(CFD32.Emisor.DomicilioFiscal.noInterior)
                                .Item(Supplier_NoExt) = LORVAVEX.PROCNASA.Funciones.sqlEscape(CFD32.Emisor.DomicilioFiscal.noExterior)
                                .Item(Supplier_District) = LORVAVEX.PROCNASA.Funciones.sqlEscape(CFD32.Emisor.DomicilioFiscal.colonia)
                                .Item(Supplier_Town) = LORVAVEX.PROCNASA.Funciones.sqlEscape(CFD32.Emisor.DomicilioFiscal.localidad)
                                .Item(Supplier_Country) = LORVAVEX.PROCNASA.Funciones.sqlEscape(CFD32.Emisor.DomicilioFiscal.municipio)
                                .Item(Supplier_State) = LORVAVEX.PROCNASA.Funciones.sqlEscape(CFD32.Emisor.DomicilioFiscal.estado)
                                .Item(Supplier_Nationality) = LORVAVEX.PROCNASA.Funciones.sqlEscape(CFD32.Emisor.DomicilioFiscal.pais)
                                .Item(Supplier_Postal_Code) = LORVAVEX.PROCNASA.Funciones.sqlEscape(CFD32.Emisor.DomicilioFiscal.codigoPostal)
                            End With
                            ' The row must be added to HeaderTable before return; a detached row
                            ' would be ignored by the SaveSupplier checks on Rows.Count and by
                            ' Update.
                            Supplier_Guardata.HeaderTable.Rows.Add(NewRow)
                            Return Supplier_Guardata
                        End If
                    Catch ex As Exception
                        ' Callers receive a plain Exception that carries only the message, so the
                        ' original exception type and stack trace are not passed on.
                        Throw New Exception(ex.Message)
                    End Try
                ElseIf (InStr(CFDXML, "3.0") Or InStr(CFDXML, "3.0")) <> 0 Then
                    Try
                        If Not String.IsNullOrEmpty(XmlPath) Then
                            ' This schema class is used only for Rfc and Nombre below; the address
                            ' columns are filled with empty strings.
                            Dim CFD33 As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv3_3.Comprobante = LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv3_3.Comprobante.LoadFromFile(XmlPath)


                            Dim SupplierSearch As List(Of LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_SupplierInfo) = New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_SupplierBAL With {.ConnectionString = ConnectionString}.FindBy(New CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_SupplierInfo With {.RFC = CFD33.Emisor.Rfc})

                            If SupplierSearch IsNot Nothing Then
                                If SupplierSearch.Count >= 1 Then Return Nothing
                            End If

                            Dim Supplier_Guardata As New CoreFoundation.eBook.BusinessLayer.CLS_BookDataset(TableTinyNameTAG, CoreFoundation.eBook.EntityObjects.InternalBooks.eSupplier_Guardata_Title, Nothing, ConnectionString)
                            Dim NewRow As DataRow = Supplier_Guardata.HeaderTable.NewRow
                            With NewRow
                                ' In this branch the values are written as read, without
                                ' sqlEscape, and every address column gets String.Empty rather
                                ' than DBNull.
                                .Item(Supplier_PreviusCode) = String.Empty
                                .Item(Supplier_RFC) = CFD33.Emisor.Rfc
                                .Item(Supplier_Name) = CFD33.Emisor.Nombre
                                .Item(Supplier_Reference) = CFD33.Emisor.Nombre
                                .Item(Supplier_Street) = String.Empty
                                .Item(Supplier_NoInt) = String.Empty
                                .Item(Supplier_NoExt) = String.Empty
                                .Item(Supplier_District) = String.Empty
                                .Item(Supplier_Town) = String.Empty
                                .Item(Supplier_Country) = String.Empty
                                .Item(Supplier_State) = String.Empty
                                .Item(Supplier_Nationality) = String.Empty
                                .Item(Supplier_Postal_Code) = String.Empty
                            End With
                            Supplier_Guardata.HeaderTable.Rows.Add(NewRow)
                            Return Supplier_Guardata
                        End If
                    Catch ex As Exception
                        Throw New Exception(ex.Message)
                    End Try
                End If
                ' fin de la funcion 
                Return Nothing
            End Function

            ''' <summary>
            ''' Same flow as the overload above, but the supplier lookup and the dataset are bound
            ''' to the caller's Transaction instead of this object's ConnectionString. The file is
            ''' still read from disk outside that transaction.
            ''' </summary>
            Public Function GetSupplierFromXML(ByVal XmlPath As String, ByVal Transaction As LORVAVEX.PROCNASA.DataAccess.CLS_SqlCommandWithTransaction) As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookDataset
                Dim Comprobante As New LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_ComprobanteInfo
                Dim cbIoXML As New CLS_IoXMLBAL

                Comprobante.CFDXML = cbIoXML.ReadTextFile(XmlPath, Nothing)
                Dim CFDXML As String = Comprobante.CFDXML
                If (InStr(CFDXML, "0.0") Or InStr(CFDXML, "0.0")) <> 0 Then
                    Try
                        If Not String.IsNullOrEmpty(XmlPath) Then
                            Dim CFD32 As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv3_2.Comprobante = LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv3_2.Comprobante.LoadFromFile(XmlPath)

                            ' The supplier BAL is created without a ConnectionString here; FindBy
                            ' is given the Transaction instead.
                            Dim SupplierSearch As List(Of LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_SupplierInfo) = New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_SupplierBAL().FindBy(New CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_SupplierInfo With {.RFC = CFD32.Emisor.rfc}, Transaction)

                            If SupplierSearch IsNot Nothing Then
                                If SupplierSearch.Count >= 1 Then Return Nothing
                            End If

                            ' This constructor takes the Transaction in place of the null argument
                            ' and connection string used in the other overload.
                            Dim Supplier_Guardata As New CoreFoundation.eBook.BusinessLayer.CLS_BookDataset(TableTinyNameTAG, CoreFoundation.eBook.EntityObjects.InternalBooks.eSupplier_Guardata_Title, Transaction)
                            Dim NewRow As DataRow = Supplier_Guardata.HeaderTable.NewRow
                            With NewRow
                                .Item(Supplier_PreviusCode) = LORVAVEX.PROCNASA.Funciones.sqlEscape(CFD32.Emisor.DomicilioFiscal.referencia)
                                .Item(Supplier_RFC) = LORVAVEX.PROCNASA.Funciones.sqlEscape(CFD32.Emisor.rfc)
                                .Item(Supplier_Name) = LORVAVEX.PROCNASA.Funciones.sqlEscape(CFD32.Emisor.nombre)
                                .Item(Supplier_Reference) = LORVAVEX.PROCNASA.Funciones.sqlEscape(CFD32.Emisor.nombre)
                                .Item(Supplier_Street) = LORVAVEX.PROCNASA.Funciones.sqlEscape(CFD32.Emisor.DomicilioFiscal.calle)
                                .Item(Supplier_NoInt) = LORVAVEX.PROCNASA.Funciones.sqlEscape(CFD32.Emisor.DomicilioFiscal.noInterior)
                                .Item(Supplier_NoExt) = LORVAVEX.PROCNASA.Funciones.sqlEscape(CFD32.Emisor.DomicilioFiscal.noExterior)
                                .Item(Supplier_District) = LORVAVEX.PROCNASA.Funciones.sqlEscape(CFD32.Emisor.DomicilioFiscal.colonia)
                                .Item(Supplier_Town) = LORVAVEX.PROCNASA.Funciones.sqlEscape(CFD32.Emisor.DomicilioFiscal.localidad)
                                .Item(Supplier_Country) = LORVAVEX.PROCNASA.Funciones.sqlEscape(CFD32.Emisor.DomicilioFiscal.municipio)
                                .Item(Supplier_State) = LORVAVEX.PROCNASA.Funciones.sqlEscape(CFD32.Emisor.DomicilioFiscal.estado)
                                .Item(Supplier_Nationality) = LORVAVEX.PROCNASA.Funciones.sqlEscape(CFD32.Emisor.DomicilioFiscal.pais)
                                .Item(Supplier_Postal_Code) = LORVAVEX.PROCNASA.Funciones.sqlEscape(CFD32.Emisor.DomicilioFiscal.codigoPostal)
                            End With
                            Supplier_Guardata.HeaderTable.Rows.Add(NewRow)
                            Return Supplier_Guardata
                        End If
                    Catch ex As Exception
                        Throw New Exception(ex.Message)
                    End Try
                ElseIf (InStr(CFDXML, "3.0") Or InStr(CFDXML, "3.0")) <> 0 Then
                    Try
                        If Not String.IsNullOrEmpty(XmlPath) Then
                            Dim cfd33 As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv3_3.Comprobante = LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv3_3.Comprobante.LoadFromFile(XmlPath)

                            ' The duplicate check runs inside the caller's Transaction, matching
                            ' the Update that SaveSupplier performs with the same Transaction.
                            Dim SupplierSearch As List(Of LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_SupplierInfo) = New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_SupplierBAL().FindBy(New CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_SupplierInfo With {.RFC = cfd33.Emisor.Rfc}, Transaction)

                            If SupplierSearch IsNot Nothing Then
                                If SupplierSearch.Count >= 1 Then Return Nothing
                            End If

                            Dim Supplier_Guardata As New CoreFoundation.eBook.BusinessLayer.CLS_BookDataset(TableTinyNameTAG, CoreFoundation.eBook.EntityObjects.InternalBooks.eSupplier_Guardata_Title, Transaction)
                            Dim NewRow As DataRow = Supplier_Guardata.HeaderTable.NewRow
                            With NewRow
                                .Item(Supplier_PreviusCode) = String.Empty
                                .Item(Supplier_RFC) = cfd33.Emisor.Rfc
                                .Item(Supplier_Name) = cfd33.Emisor.Nombre
                                .Item(Supplier_Reference) = cfd33.Emisor.Nombre
                                .Item(Supplier_Street) = String.Empty
                                .Item(Supplier_NoInt) = String.Empty
                                .Item(Supplier_NoExt) = String.Empty
                                .Item(Supplier_District) = String.Empty
                                .Item(Supplier_Town) = String.Empty
                                .Item(Supplier_Country) = String.Empty
                                .Item(Supplier_State) = String.Empty
                                .Item(Supplier_Nationality) = String.Empty
                                .Item(Supplier_Postal_Code) = String.Empty
                            End With
                            Supplier_Guardata.HeaderTable.Rows.Add(NewRow)
                            Return Supplier_Guardata
                        End If
                    Catch ex As Exception
                        Throw New Exception(ex.Message)
                    End Try
                End If
                ' Same fall-through result as the non-transactional overload.
                Return Nothing
            End Function


            ''' <summary>
            ''' Persists the supplier parsed from XmlPath through this object's ConnectionString.
            ''' Every path returns 0, whether or not a row was written, so the return value does not
            ''' tell the caller if a save happened.
            ''' </summary>
            Public Function SaveSupplier(ByVal XmlPath As String) As Integer
                Dim bds As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookDataset = GetSupplierFromXML(XmlPath)
                If bds Is Nothing Then Return 0
                If bds.HeaderTable Is Nothing Then Return 0
                ' These three guards cover an issuer that is already registered
                ' (GetSupplierFromXML returned Nothing) and a dataset with no header row.
                If bds.HeaderTable.Rows.Count <= 0 Then Return 0
                ' Update writes the added header row through the dataset's own connection.
                bds.Update()
                Return 0
            End Function

            ''' <summary>
            ''' Transactional form of SaveSupplier: both the RFC lookup and Update use the caller's
            ''' Transaction, so committing or rolling back is left to the caller. It also returns 0
            ''' on every path.
            ''' </summary>
            Public Function SaveSupplier(ByVal XmlPath As String, ByVal Transaction As LORVAVEX.PROCNASA.DataAccess.CLS_SqlCommandWithTransaction) As Integer
                Dim bds As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookDataset = GetSupplierFromXML(XmlPath, Transaction)
                If bds Is Nothing Then Return 0
                If bds.HeaderTable Is Nothing Then Return 0
                If bds.HeaderTable.Rows.Count <= 0 Then Return 0
                ' Update is given the same Transaction that the dataset was opened with in
                ' GetSupplierFromXML.
                bds.Update(Transaction)
                Return 0
            End Function


            ''' <summary>
            ''' Collects parsed suppliers into a dataset the caller keeps between calls, without
            ''' writing to the database. Every path returns -1. The first call, with an empty or
            ''' Nothing dataset, hands back the parsed dataset itself; later calls copy its row into
            ''' the caller's dataset.
            ''' </summary>
            Public Function SaveSupplier(ByVal XmlPath As String, ByRef BookDataSet As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookDataset) As Integer
                Dim bds As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookDataset = GetSupplierFromXML(XmlPath)
                ' On the first call BookDataSet is replaced by bds, which can itself be Nothing
                ' when the issuer is already registered or the file has no marker; the next call
                ' then takes this branch again.
                If BookDataSet Is Nothing OrElse BookDataSet.HeaderTable Is Nothing OrElse BookDataSet.HeaderTable.Rows.Count <= 0 Then
                    BookDataSet = bds
                    Return -1
                End If
                'SE AGREGO UN NUEVO RENGLON EN CASO DE QUE EXISTA MAS DE UN EMISOR EN EL CFD
                If bds Is Nothing Then Return -1
                ' An already-registered issuer, or an unparsed file, leaves the caller's dataset
                ' unchanged.
                If bds.HeaderTable Is Nothing Then Return -1
                If bds.HeaderTable.Rows.Count <= 0 Then Return -1
                ' The new row comes from the caller's table, so it has that table's columns and
                ' can be added to it below.
                Dim NewRow As DataRow = BookDataSet.HeaderTable.NewRow
                ' Copies by column name from the first row of bds; every column of bds must also
                ' exist in the caller's table, or the indexer throws.
                For Each dc As DataColumn In bds.HeaderTable.Columns
                    NewRow(dc.ColumnName) = bds.HeaderTable.Rows(0).Item(dc.ColumnName)
                Next
                'AQUI SE REALIZA UNA BUSQUEDA POR RFC PARA VERIFICAR QUE NO EXISTA
                Dim Rows As DataRow() = BookDataSet.HeaderTable.Select(Supplier_RFC + "=" + """" + NewRow.Item(Supplier_RFC) + """")
                'Return -1 no hace nada, solamente regresa el ultimo dt de proveedores y no se agrega el rfc a la base
                If Rows IsNot Nothing AndAlso Rows.Count >= 1 Then Return -1
                ' Reached only when no row in the caller's dataset has the same RFC. For RFC
                ' ABC123 the filter is the RFC column name followed by ="ABC123", so two files
                ' from one issuer add a single row.
                BookDataSet.HeaderTable.Rows.Add(NewRow)
                ' A row added here still has to be saved by the caller; this overload never calls
                ' Update.
                Return -1
            End Function
        End Class

        ''' <summary>
        ''' Clase usada normar los cliente exportados desde la migración a lorvavex 4
        ''' </summary>
        ''' <remarks></remarks>
        Partial Public Class eTrabajador
            Inherits LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks.Client


            ''' <summary>
            ''' Used both as the view's Description and as the name passed to CLS_Template to find
            ''' an earlier view, so changing it makes the next call create a separate view.
            ''' </summary>
            Public Const eTrabajador_Guardata As String = "eTrabajador_Guardata_View"
            ''' <summary>
            ''' Key under which GetOrCreateDefaultSubset stores and later finds the worker subset.
            ''' </summary>
            Public Const SubsetCode As String = "eTrabajador_Guardata_Subset"

            ''' <summary>
            ''' Crea una vista basada en el libro de clientes_guardata.
            ''' </summary>
            ''' <remarks></remarks>
            Public Function GetOrCreateeTrabajador_GuardataView() As Integer
                ' Builds or refreshes a view over the book titled eTrabajador_Title_Guardata and
                ' returns the saved view id. It starts from all fields of the book's template,
                ' keeps six of them visible with fixed positions, and hides the rest.
                Dim ViewBal As New CoreFoundation.eBook.BusinessLayer.CLS_View With {.ConnectionString = ConnectionString}
                ' The book must exist; its TemplateId and Id are read right after without a
                ' Nothing check.
                Dim ClienteBookInfo As CoreFoundation.eBook.EntityObjects.CLS_BookInfo = New CoreFoundation.eBook.BusinessLayer.CLS_Book With {.ConnectionString = ConnectionString}.GetBook(eTrabajador_Title_Guardata)
                With ViewBal
                    Dim CleintesBook As CoreFoundation.eBook.EntityObjects.CLS_BookInfo = ClienteBookInfo
                    ' The book's own template supplies the full field list and becomes the view's
                    ' ParentTemplate.
                    Dim clientesTemplate As CoreFoundation.eBook.BusinessLayer.CLS_Template = New CoreFoundation.eBook.BusinessLayer.CLS_Template(CleintesBook.TemplateId)
                    ' Loaded by the view name only to learn whether a view with that name was
                    ' saved before.
                    Dim viewTemplate As New CoreFoundation.eBook.BusinessLayer.CLS_Template(eTrabajador_Guardata)
                    .Description = eTrabajador_Guardata
                    .Fields = clientesTemplate.Fields
                    .BookId = CleintesBook.Id
                    .ParentTemplate = clientesTemplate.Id
                    If viewTemplate IsNot Nothing Then
                        ' Reusing an existing id makes Save overwrite that view, so repeated calls
                        ' keep a single view; with Id 0 or less a new one is saved.
                        If viewTemplate.Id > 0 Then
                            'se guarda sobre el mismo template
                            .Id = viewTemplate.Id
                        End If
                    End If
                    'los clientes se agregan en bruto, lo que genera que demasiados campos se puedan seleccionar, por lo mismo que en la vista 
                    'se puedan agregar un excesivo numero de columnas, ademas se muestran que en los template u objetos de sitio no deberian ser mostrados (como costos y claves).
                    'se hace la siguiente normalización para impedir que la vista muestre demasiados campos o campos que no deberian ser vistos
                    Dim normalizeFields() As String = {Supplier_RFC, Supplier_Name, Client_DomicilioFiscal, Client_LimiteDeCredito, Client_TelefonoCelular, Client_Contacto}

                    ' Each field is either kept visible and placed, or hidden; the Continue For
                    ' skips the hide step for kept fields.
                    For Each ViewField As CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields In .Fields
                        Dim fieldName As String
                        ' Contains does an exact string match against the six kept names; any
                        ' field not listed, including differently cased names, is hidden.
                        If normalizeFields.Contains(ViewField.FieldName) Then
                            fieldName = ViewField.FieldName
                            'esta normalizacion de template tambien podria asignarse si se creasen archivos xml desde 
                            'los datos de la base y pudieran ser incluido como embebidos
                            Select Case fieldName
                                Case Supplier_RFC
                                    With ViewField
                                        ' The kept fields are stacked 20 units apart, at Y 5, 25,
                                        ' 45, 65, 85 and 105, with TabIndex 1 to 6 in the same
                                        ' order, so tab order follows the vertical layout.
                                        .Coord_Y = 5
                                        .TabIndex = 1
                                        .Hide = False
                                    End With
                                Case Supplier_Name
                                    With ViewField
                                        .Coord_Y = 25
                                        .TabIndex = 2
                                        .Hide = False
                                        ' Only the name field gets an explicit width; the others
                                        ' keep the width inherited from the book's template.
                                        .Width = 112
                                    End With
                                Case Client_DomicilioFiscal
                                    With ViewField
                                        .Coord_Y = 45
                                        .TabIndex = 3
                                        .Hide = False
                                    End With
                                Case Client_LimiteDeCredito
                                    With ViewField
                                        .Coord_Y = 65
                                        .TabIndex = 4
                                        .Hide = False
                                    End With
                                Case Client_TelefonoCelular
                                    With ViewField
                                        .Coord_Y = 85
                                        .TabIndex = 5
                                        .Hide = False
                                    End With
                                Case Client_Contacto
                                    With ViewField
                                        .Coord_Y = 105
                                        .TabIndex = 6
                                        .Hide = False
                                    End With
                            End Select
                            'Todos los campos en x 5 para facilitar su visualización
                            ViewField.Coord_X = 5
                            'Si el campo es clave o nombre, se impide su edición
                            If ViewField.FieldName = Supplier_RFC Or ViewField.FieldName = Supplier_Name Then ViewField.Read_Only = True
                            ' Skips the hide step below, which applies only to fields outside
                            ' normalizeFields.
                            Continue For
                        End If
                        ' Hidden fields stay in the view's field list, so the view keeps the
                        ' template's full column set while showing only six fields.
                        ViewField.Hide = True
                    Next
                    ' Save returns the stored id, which is put back on the view and returned; the
                    ' Return sits inside the With block and ends the function.
                    .Id = .Save
                    Return .Id
                End With
            End Function

            ''' <summary>
            ''' Trae el objeto de configuracion del subconjunto de eclientes_guardata, si no existe el subconjunto, obtiene su configuración por medio del objeto de configuración de este objeto.
            ''' </summary>
            ''' <remarks></remarks>
            Public Function GetOrCreateDefaultSubset() As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo
                ' Same get-or-create flow as the supplier subset, keyed by SubsetCode and built on
                ' the worker book and view.
                Dim SubSetBAL As New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_SubSet With {.ConnectionString = ConnectionString}
                Dim SubSetInfo As CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo
                SubSetInfo = SubSetBAL.GetSubSetConfiguration(SubsetCode)
                If SubSetInfo IsNot Nothing Then Return SubSetInfo
                Dim BooksBAL As New CoreFoundation.eBook.BusinessLayer.CLS_Book With {.ConnectionString = ConnectionString}
                ' Looks the book up by eTrabajador_Title_Guardata, the same title the view method
                ' uses, so the subset and its view point at one book.
                Dim Clients_Guardata As Integer = BooksBAL.GetId(eTrabajador_Title_Guardata)
                ' Without that book no subset is created and Nothing is returned; the view method
                ' is not called in that case.
                If Clients_Guardata <= 0 Then Return Nothing
                ' GetOrCreateeTrabajador_GuardataView runs inside the initializer, so the view is
                ' saved before the subset that names it as SourceId.
                SubSetInfo = New CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo With {.AllowEdit = True, .AllowDelete = True, .Code = SubsetCode, .DisplayEmailButton = True, .DisplayExcelButton = True, .DisplayPreviewButton = True, .SourceId = GetOrCreateeTrabajador_GuardataView(), .AllowEditOnGrid = True, .SourceType = CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo.eSubSetSourceType.View, .Title = TrabajadorTitleTAG}
                ' The id from Save is written back so the caller receives the stored configuration
                ' with its key.
                SubSetInfo.Id = SubSetBAL.Save(SubSetInfo)
                Return SubSetInfo
            End Function

        End Class

    End Class
End Namespace
