' Fills the client, supplier and Trabajador capture books, and their product books, from CFDI XML
' files. The outer class uses the origin code to pick which pair of book writers to call. The
' nested eClient class builds the client book's view and subset, and turns the receptor of a 3.2
' or 3.3 comprobante into a new book row. FillMissingInformation runs the first
' FillAdditionalBooks overload over the master records. Every book object created here receives
' this instance's ConnectionString, so that value must be set before any fill runs.
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core
Imports System.IO
Imports System.Xml
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.Satelites.NorlaVik.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace BusinessLayer

Partial Public Class CLS_AdditionalComponentsBAL

    ''' <summary>
    ''' Holds the global system connection string when one is configured, and Nothing otherwise
    ''' until the property is set.
    ''' </summary>
    Private _ConnectionString As String
    ''' <summary>
    ''' Stored and exposed through Transaction; none of the shown fill paths read it.
    ''' </summary>
    Private _Transaction As CLS_SqlCommandWithTransaction

    ''' <summary>
    ''' Copies the global connection string only when it is non-empty, so a blank configuration
    ''' leaves _ConnectionString as Nothing.
    ''' </summary>
    Public Sub New()
        If Not String.IsNullOrEmpty(PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then
            _ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        End If
    End Sub

    ''' <summary>
    ''' Every book writer that FillAdditionalBooks and eClient create takes this value, so changing
    ''' it redirects all of them.
    ''' </summary>
    Public Property ConnectionString As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property

    Public Property Transaction() As CLS_SqlCommandWithTransaction
        Get
            Return _Transaction
        End Get
        Set(ByVal value As CLS_SqlCommandWithTransaction)
            _Transaction = value
        End Set
    End Property

#Region "Actualizar información faltante asociada al cfdi a través de los libros de captura"

    ''' <summary>
    ''' Re-runs the capture-book fill for every master record that has an XML. Each downloaded file
    ''' is removed once its books are filled, or once filling them failed; such a record is skipped.
    ''' Any other failure reaches the caller as a plain Exception that carries only the original message.
    ''' </summary>
    Public Sub FillMissingInformation()
        Try
            ' Both the record list and each XML download come from this same master-record object.
            Dim _bal As New CLS_gMaestraBAL()
            Dim _Error As List(Of CLS_gMaestraInfo) = _bal.GetEntityObjects()

            ' A Nothing or empty list falls through both checks, so the method returns normally
            ' without touching any file.
            If _Error IsNot Nothing Then
                If _Error.Count > 0 Then
                    For Each _info As CLS_gMaestraInfo In _Error
                        ' Records without an XML reference are skipped and never downloaded.
                        If Not String.IsNullOrEmpty(_info.XML) Then
                            ' DownloadXml yields a local file path that FillAdditionalBooks reads
                            ' and the Finally block then deletes.
                            Dim _temp As String = _bal.DownloadXml(_info.XML)
                            Try
                                ' Passing Nothing as AutoImport makes the first overload save both
                                ' books for the record's origin, not a chosen subset.
                                FillAdditionalBooks(_info.Origen, _temp, Nothing)
                            Catch
                            Finally
                                ' The inner Try keeps a failed delete from stopping the loop over
                                ' the remaining records.
                                Try
                                    File.Delete(_temp)
                                Catch
                                End Try
                            End Try
                        End If
                    Next
                    Throw New Exception(CLS_Errors.Fill_Success)
                End If
            End If
        Catch exc As Exception
            Throw New Exception(exc.Message)
        End Try
    End Sub

#End Region

#Region "Actualizar libros de captura adicionales"

    ''' <summary>
    ''' Saves one header book and its product book from the same XML, chosen by Origen. Without
    ''' AutoImport, both books are always saved. With AutoImport, flags 0 to 2 gate the client,
    ''' supplier and Trabajador books, and flags 3 to 5 gate their product books. An Origen that
    ''' matches no key saves nothing.
    ''' </summary>
    Public Sub FillAdditionalBooks(ByVal Origen As String, ByVal xmlPath As String, Optional AutoImport As List(Of Boolean) = Nothing)
        Dim conf As New CLS_GeneralConfigBAL()
        conf.ConnectionString = Me.ConnectionString

        Dim _temp As New CLS_GeneralConfigInfo()
        _temp = conf.GetGeneralConfig()

        ' Each case builds only its own pair of writers and hands each one this instance's
        ' connection string before saving.
        Select Case Origen

            Case CLS_ConstCFD.enumCodTable.KeyClient

                Dim oClientBal As New eClient()
                oClientBal.ConnectionString = Me.ConnectionString
                Dim oProductBal As New eProduct()
                oProductBal.ConnectionString = Me.ConnectionString

                ' The list is read by fixed index, so it must be long enough for the branch taken.
                ' KeyClient reads index 3, KeySuppliers index 4 and KeyTrabajadores index 5. A
                ' shorter list throws ArgumentOutOfRangeException.
                If AutoImport IsNot Nothing Then
                    ' With AutoImport = {True, False, False, False, False, False} and Origen =
                    ' KeyClient, only SaveClient runs and the product book is left unchanged.
                    If AutoImport(0) Then
                        oClientBal.SaveClient(xmlPath)
                    End If
                    If AutoImport(3) Then
                        oProductBal.SaveProduct(xmlPath)
                    End If
                Else
                    oClientBal.SaveClient(xmlPath)
                    oProductBal.SaveProduct(xmlPath)
                End If

            Case CLS_ConstCFD.enumCodTable.KeySuppliers

                Dim oSupplierBal As New eSupplier()
                oSupplierBal.ConnectionString = Me.ConnectionString
                Dim oProductSupplierBal As New eProductSupplier()
                oProductSupplierBal.ConnectionString = Me.ConnectionString

                ' Flag 1 gates the supplier book and flag 4 gates the supplier-product book.
                If AutoImport IsNot Nothing Then
                    If AutoImport(1) Then
                        oSupplierBal.SaveSupplier(xmlPath)
                    End If
                    If AutoImport(4) Then
                        oProductSupplierBal.SaveProductSupplier(xmlPath)
                    End If
                Else
                    oSupplierBal.SaveSupplier(xmlPath)
                    oProductSupplierBal.SaveProductSupplier(xmlPath)
                End If

            Case CLS_ConstCFD.enumCodTable.KeyTrabajadores

                Dim oTrabajadorBal As New eTrabajador()
                oTrabajadorBal.ConnectionString = Me.ConnectionString
                Dim oProductTrabajadorBal As New eProductTrabajador()
                oProductTrabajadorBal.ConnectionString = Me.ConnectionString

                ' Flag 2 gates the Trabajador book and flag 5 gates the Trabajador-product book.
                If AutoImport IsNot Nothing Then
                    If AutoImport(2) Then
                        oTrabajadorBal.SaveTrabajador(xmlPath)
                    End If
                    If AutoImport(5) Then
                        oProductTrabajadorBal.SaveProductTrabajador(xmlPath)
                    End If
                Else
                    oTrabajadorBal.SaveTrabajador(xmlPath)
                    oProductTrabajadorBal.SaveProductTrabajador(xmlPath)
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Works like the first overload with no flags: for the matched origin, both books are saved.
    ''' Here each writer also receives the caller's dataset by reference. Datasets for the other two
    ''' origins are passed through untouched.
    ''' </summary>
    Public Sub FillAdditionalBooks(ByVal Origen As String, ByVal xmlPath As String, ByRef ClientsBookDataSet As CLS_BookDataset, ByRef SuppliersBookDataSet As CLS_BookDataset, ByRef TrabajadoresBookDataSet As CLS_BookDataset, ByRef ProductBookDataSet As CLS_BookDataset, ByRef SupplierProductBookDataSet As CLS_BookDataset, ByRef TrabajadorProductBookDataSet As CLS_BookDataset)
        Try
            ' All six writers are created up front, whichever branch is taken, and each gets this
            ' instance's connection string.
            Dim oClientBal As New eClient()
            oClientBal.ConnectionString = Me.ConnectionString
            Dim oProductBal As New eProduct()
            oProductBal.ConnectionString = Me.ConnectionString
            Dim oSupplierBal As New eSupplier()
            oSupplierBal.ConnectionString = Me.ConnectionString
            Dim oProductSupplierBal As New eProductSupplier()
            oProductSupplierBal.ConnectionString = Me.ConnectionString
            Dim oTrabajadorBal As New eTrabajador()
            oTrabajadorBal.ConnectionString = Me.ConnectionString
            Dim oProductTrabajadorBal As New eProductTrabajador()
            oProductTrabajadorBal.ConnectionString = Me.ConnectionString

            Select Case Origen
                Case CLS_ConstCFD.enumCodTable.KeyClient

                    oClientBal.SaveClient(xmlPath, ClientsBookDataSet)
                    oProductBal.SaveProduct(xmlPath, ProductBookDataSet)

                Case CLS_ConstCFD.enumCodTable.KeySuppliers

                    oSupplierBal.SaveSupplier(xmlPath, SuppliersBookDataSet)
                    oProductSupplierBal.SaveProductSupplier(xmlPath, SupplierProductBookDataSet)

                Case CLS_ConstCFD.enumCodTable.KeyTrabajadores

                    oTrabajadorBal.SaveTrabajador(xmlPath, TrabajadoresBookDataSet)
                    oProductTrabajadorBal.SaveProductTrabajador(xmlPath, TrabajadorProductBookDataSet)

            End Select
        Catch exc As Exception
            ' Any failure surfaces as a plain Exception that keeps only the message, dropping the
            ' original type and stack trace.
            Throw New Exception(exc.Message)
        End Try
    End Sub

    Partial Public Class eClient

        Inherits DefaultBooks.Client

        ''' <summary>
        ''' This constant serves as both the view description and the template name looked up in
        ''' GetOrCreateeClient_ZalrevikView. Renaming it changes which existing template is found
        ''' and reused.
        ''' </summary>
        Public Const eClient_Zalrevik As String = "eClient_Zalrevik_View"
        ''' <summary>
        ''' GetOrCreateDefaultSubset uses this code to look up the stored subset and to save a new
        ''' one, so both must use the same value.
        ''' </summary>
        Public Const SubsetCode As String = "eClient_Zalrevik_Subset"

        ''' <summary>
        ''' Builds a view over the client book from that book's default template. It reuses the
        ''' saved template's Id when one already exists, lays out six fields and hides the rest,
        ''' then saves the view and returns the Id that Save gives back.
        ''' </summary>
        Public Function GetOrCreateeClient_ZalrevikView() As Integer
            Dim _view As New CLS_View()
            _view.ConnectionString = Me.ConnectionString
            ' The view's fields, book Id and parent template all come from the client book's
            ' default template.
            Dim _book1 As CLS_BookInfo = New CLS_Book() With {.ConnectionString = Me.ConnectionString}.GetBook(DefaultBooks.CLS_ConstBooksCode.CodeClient)
            Dim _default As CLS_BookInfo = _book1
            Dim _defaultTemplate As New CLS_Template(_default.TemplateId)
            ' Looks up a template by the view's description. An Id above zero means one was saved
            ' before, and its Id is copied onto the view before Save.
            Dim _template As New CLS_Template(eClient_Zalrevik)
            _view.Description = eClient_Zalrevik
            _view.Fields = _defaultTemplate.Fields
            _view.BookId = _default.Id
            _view.ParentTemplate = _defaultTemplate.Id
            If _template IsNot Nothing Then
                If _template.Id > 0 Then
                    _view.Id = _template.Id
                End If
            End If
            ' Only fields named in this array stay visible. Every other field from the default
            ' template ends with Hide = True.
            Dim FieldsInTemplate() As String = {DefaultBooks.CLS_acgClientesFields.rfc, eClient_ZalrevikFields.RFC_Receptor, eClient_ZalrevikFields.Razon_Social_Receptor, eClient_ZalrevikFields.Nombre_Comercial_Receptor, eClient_ZalrevikFields.Telefono_Receptor, eClient_ZalrevikFields.Email_Receptor}
            Dim temp As String
            ' Visible fields are stacked in one column 20 units apart: Y runs 5, 25, 45, 65, 85
            ' and 105, with tab order 1 to 6 in the same order.
            For Each itm As CLS_Template_Fields In _view.Fields
                If FieldsInTemplate.Contains(itm.FieldName) Then

                    temp = itm.FieldName
                    Select Case temp
                        Case DefaultBooks.CLS_acgClientesFields.rfc
                            itm.Coord_Y = 5
                            itm.TabIndex = 1
                            itm.Hide = False
                        Case eClient_ZalrevikFields.RFC_Receptor
                            itm.Coord_Y = 25
                            itm.TabIndex = 2
                            itm.Hide = False
                            itm.Width = 112
                        Case eClient_ZalrevikFields.Razon_Social_Receptor
                            itm.Coord_Y = 45
                            itm.TabIndex = 3
                            itm.Hide = False
                        Case eClient_ZalrevikFields.Nombre_Comercial_Receptor
                            itm.Coord_Y = 65
                            itm.TabIndex = 4
                            itm.Hide = False
                        Case eClient_ZalrevikFields.Telefono_Receptor
                            itm.Coord_Y = 85
                            itm.TabIndex = 5
                            itm.Hide = False
                        Case eClient_ZalrevikFields.Email_Receptor
                            itm.Coord_Y = 105
                            itm.TabIndex = 6
                            itm.Hide = False
                    End Select
                    ' Every visible field, whichever case matched, starts at X = 5.
                    itm.Coord_X = 5

                    ' Both RFC fields are made read-only, so the identifying values are shown but
                    ' cannot be edited.
                    If itm.FieldName = DefaultBooks.CLS_acgClientesFields.rfc OrElse itm.FieldName = eClient_ZalrevikFields.RFC_Receptor Then
                        itm.Read_Only = True
                    End If
                Else
                    itm.Hide = True
                End If
            Next
            ' The Id returned by Save replaces any earlier one, so callers always receive the
            ' stored view's Id.
            _view.Id = _view.Save
            Return _view.Id
        End Function

        ''' <summary>
        ''' Returns the stored subset for SubsetCode when one exists. Otherwise it creates one, but
        ''' only if the client book exists (Id &gt; 0), and returns Nothing if it does not. Creating
        ''' the subset also builds or updates the layout through GetOrCreateeClient_ZalrevikView.
        ''' </summary>
        Public Function GetOrCreateDefaultSubset() As InternalBooks.CLS_SubsetInfo
            Dim _subSetBal As New InternalBooks.CLS_SubSet()
            _subSetBal.ConnectionString = Me.ConnectionString
            Dim _default As InternalBooks.CLS_SubsetInfo = _subSetBal.GetSubSetConfiguration(SubsetCode)
            If _default IsNot Nothing Then
                Return _default
            Else
                ' A client book Id of 0 or less means the book does not exist, so no subset or
                ' view is created.
                Dim _client As Integer = New CLS_Book() With {.ConnectionString = Me.ConnectionString}.GetId(DefaultBooks.CLS_ConstBooksCode.CodeClient)
                If _client > 0 Then
                    ' SourceId calls GetOrCreateeClient_ZalrevikView, so the view is saved before
                    ' the subset. The subset's Title is the client origin key.
                    Dim _sub As New InternalBooks.CLS_SubsetInfo() With {.AllowEdit = True, .AllowDelete = True, .Code = SubsetCode, .DisplayEmailButton = True, .DisplayExcelButton = True, .DisplayPreviewButton = True, .SourceId = GetOrCreateeClient_ZalrevikView(), .AllowEditOnGrid = True, .SourceType = InternalBooks.CLS_SubsetInfo.eSubSetSourceType.SubBook, .Title = CLS_ConstCFD.enumCodTable.KeyClient}
                    ' The returned object carries the Id assigned by this save.
                    _sub.Id = _subSetBal.Save(_sub)
                    Return _sub
                Else
                    Return Nothing
                End If
            End If
        End Function

        ''' <summary>
        ''' Returns a one-row client dataset built from the XML receptor. It returns Nothing if the
        ''' version namespace is neither 3.2 nor 3.3, if XmlPath is empty, or if a client with the
        ''' receptor's RFC already exists. Load errors are rethrown carrying only their message.
        ''' </summary>
        Public Function GetClientFromXML(XmlPath As String) As CLS_BookDataset
            Dim _cfd As New CLS_ComprobanteInfo
            Dim _IoXmlBal As New CLS_IoXMLBAL

            ' The raw text is read only to detect the version; each branch then parses the file
            ' again with the matching Comprobante type.
            _cfd.CFDXML = _IoXmlBal.ReadTextFile(XmlPath, Nothing)
            ' Either constants class's namespace selects the branch. InStr returns 0 when the text
            ' is absent, and any nonzero position counts as found. The 3.2 namespaces are tested
            ' first.
            If InStr(1, _cfd.CFDXML, CLS_cfdConstants.eDocCFDVersion32.Namespace) Or InStr(1, _cfd.CFDXML, CODI_cfdConstants.eDocCFDVersion32.Namespace) Then
                Try
                    If Not String.IsNullOrEmpty(XmlPath) Then
                        Dim _res32 As cfdv3_2.Comprobante = cfdv3_2.Comprobante.LoadFromFile(XmlPath)

                        ' Duplicate check: one or more existing clients with the same RFC make the
                        ' method return Nothing, so the same receptor is never added twice.
                        Dim _exists As List(Of DefaultBooks.CLS_ClientInfo) = New DefaultBooks.Client() With {.ConnectionString = Me.ConnectionString}.FindBy(New DefaultBooks.CLS_ClientInfo With {.RFC = _res32.Receptor.rfc})
                        If _exists IsNot Nothing AndAlso _exists.Count >= 1 Then
                            Return Nothing
                        End If
                        ' A fresh client-book dataset with no rows; a single header row is added
                        ' below.
                        Dim _receptor As CLS_BookDataset = New CLS_BookDataset(DefaultBooks.CLS_ConstBooksCode.CodeClient, DefaultBooks.CLS_ConstBooksTitle.TitleClient, Nothing, Me.ConnectionString)

                        Dim newRow As DataRow = _receptor.HeaderTable.NewRow()
                        If _res32.Receptor.Domicilio IsNot Nothing Then newRow.Item(eClient_ZalrevikFields.Correo_Electronico_Receptor) = _res32.Receptor.Domicilio.referencia
                        newRow.Item(DefaultBooks.CLS_acgClientesFields.rfc) = _res32.Receptor.rfc
                        newRow.Item(eClient_ZalrevikFields.RFC_Receptor) = _res32.Receptor.nombre
                        newRow.Item(DefaultBooks.CLS_acgClientesFields.nombre) = _res32.Receptor.nombre
                        ' Address columns are filled only when the 3.2 receptor has a Domicilio;
                        ' otherwise they keep the new row's defaults.
                        If _res32.Receptor.Domicilio IsNot Nothing Then
                            newRow.Item(eClient_ZalrevikFields.Domicilio_Fiscal_Calle_Receptor) = _res32.Receptor.Domicilio.calle
                            newRow.Item(eClient_ZalrevikFields.Domicilio_Fiscal_Numero_Exterior_Receptor) = _res32.Receptor.Domicilio.noExterior
                            newRow.Item(eClient_ZalrevikFields.Domicilio_Fiscal_Numero_Interior_Receptor) = _res32.Receptor.Domicilio.noInterior
                            newRow.Item(eClient_ZalrevikFields.Domicilio_Fiscal_Colonia_Receptor) = _res32.Receptor.Domicilio.colonia
                            newRow.Item(eClient_ZalrevikFields.Domicilio_Fiscal_Poblacion_Receptor) = _res32.Receptor.Domicilio.localidad
                            newRow.Item(eClient_ZalrevikFields.Domicilio_Fiscal_Municipio_Receptor) = _res32.Receptor.Domicilio.municipio
                            newRow.Item(eClient_ZalrevikFields.Domicilio_Fiscal_Estado_Receptor) = _res32.Receptor.Domicilio.estado
                            newRow.Item(eClient_ZalrevikFields.Domicilio_Fiscal_Pais_Receptor) = _res32.Receptor.Domicilio.pais
                            newRow.Item(eClient_ZalrevikFields.Domicilio_Fiscal_CP_Receptor) = _res32.Receptor.Domicilio.codigoPostal
                        End If

                        ' The row is added only after every column is set, and the dataset then
                        ' holds exactly this one row.
                        _receptor.HeaderTable.Rows.Add(newRow)
                        Return _receptor
                    End If
                Catch exc As Exception
                    Throw New Exception(exc.Message)
                End Try
            ElseIf InStr(1, _cfd.CFDXML, CLS_cfdConstants.eDocCFDVersion33.Namespace) Or InStr(1, _cfd.CFDXML, CODI_cfdConstants.eDocCFDVersion33.Namespace) Then
                Try
                    If Not String.IsNullOrEmpty(XmlPath) Then
                        Dim _res33 As cfdv3_3.Comprobante = cfdv3_3.Comprobante.LoadFromFile(XmlPath)
                        ' Same duplicate check as the 3.2 branch, using the 3.3 Rfc property.
                        Dim _exists As List(Of DefaultBooks.CLS_ClientInfo) = New DefaultBooks.Client() With {.ConnectionString = Me.ConnectionString}.FindBy(New DefaultBooks.CLS_ClientInfo With {.RFC = _res33.Receptor.Rfc})
                        If _exists IsNot Nothing AndAlso _exists.Count >= 1 Then
                            Return Nothing
                        End If
                        Dim _receptor As CLS_BookDataset = New CLS_BookDataset(DefaultBooks.CLS_ConstBooksCode.CodeClient, DefaultBooks.CLS_ConstBooksTitle.TitleClient, Nothing, Me.ConnectionString)

                        Dim newRow As DataRow = _receptor.HeaderTable.NewRow()
                        newRow.Item(DefaultBooks.CLS_acgClientesFields.rfc) = _res33.Receptor.Rfc
                        newRow.Item(eClient_ZalrevikFields.RFC_Receptor) = _res33.Receptor.Nombre
                        newRow.Item(DefaultBooks.CLS_acgClientesFields.nombre) = _res33.Receptor.Nombre

                        ' The 3.3 branch reads no address from the XML. Every address column is
                        ' set to an empty string, not left at the row's default.
                        newRow.Item(eClient_ZalrevikFields.Domicilio_Fiscal_Calle_Receptor) = String.Empty
                        newRow.Item(eClient_ZalrevikFields.Domicilio_Fiscal_Numero_Exterior_Receptor) = String.Empty
                        newRow.Item(eClient_ZalrevikFields.Domicilio_Fiscal_Numero_Interior_Receptor) = String.Empty
                        newRow.Item(eClient_ZalrevikFields.Domicilio_Fiscal_Colonia_Receptor) = String.Empty
                        newRow.Item(eClient_ZalrevikFields.Domicilio_Fiscal_Poblacion_Receptor) = String.Empty
                        newRow.Item(eClient_ZalrevikFields.Domicilio_Fiscal_Municipio_Receptor) = String.Empty
                        newRow.Item(eClient_ZalrevikFields.Domicilio_Fiscal_Estado_Receptor) = String.Empty
                        newRow.Item(eClient_ZalrevikFields.Domicilio_Fiscal_Pais_Receptor) = String.Empty
                        newRow.Item(eClient_ZalrevikFields.Domicilio_Fiscal_CP_Receptor) = String.Empty

                        _receptor.HeaderTable.Rows.Add(newRow)
                        Return _receptor
                    End If
                Catch exc As Exception
                    Throw New Exception(exc.Message)
                End Try
            End If
            ' Reached when the XML matches neither version, or when XmlPath is empty inside a
            ' matched branch.
            Return Nothing
        End Function

    End Class

#End Region

End Class

End Namespace
