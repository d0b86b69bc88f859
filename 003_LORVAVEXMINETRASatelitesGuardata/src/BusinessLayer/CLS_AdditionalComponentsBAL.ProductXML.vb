' Reads an invoice XML file, works out whether it is a version 3.2 or 3.3 comprobante by searching
' its raw text for the namespace constants, and then parses it into the matching cfdv3_2 or
' cfdv3_3 object model. Each concept (line item) whose code is missing from the product catalog
' becomes one new row in an eProduct CLS_BookDataset. One overload checks the catalog with a
' single batch lookup over ConnectionString. The other looks up each concept on its own, inside
' the caller's transaction. The SaveProduct overloads either write those rows or merge them into a
' dataset the caller already holds.
Imports LORVAVEX.MINETRA.CoreFoundation.BusinessEntity
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Namespace BusinessLayer
    Partial Public Class CLS_AdditionalComponentsBAL
        Partial Public Class eProduct
            Inherits CLS_ProductBAL

#Region "Get Product From XML"

            ''' <summary>
            ''' Works without a transaction. It queries the catalog once for all codes and binds the
            ''' dataset to ConnectionString, so a later Update needs no transaction.
            ''' </summary>
            Public Function GetProductFromXML(ByVal XmlPath As String) As CLS_BookDataset
                Dim oComprobanteInfo As New CLS_ComprobanteInfo
                Dim oaux As New CLS_IoXMLBAL
                ' The file is read as text only to sniff the format. LoadFromFile below reads and
                ' parses it again.
                oComprobanteInfo.CFDXML = oaux.ReadTextFile(XmlPath, Nothing)
                Dim xmlContent As String = oComprobanteInfo.CFDXML
                ' InStr returns a 1-based position, or 0 when the text is absent, so any nonzero
                ' result selects this branch. The 3.2 namespace is tested first, so a file
                ' containing both namespace strings is handled as 3.2. A file containing neither
                ' falls through to Return Nothing.
                If InStr(1, xmlContent, CFD_3_2_Namespace, vbBinaryCompare) Or InStr(1, xmlContent, CFD_3_2_Namespace, vbBinaryCompare) Then
                    Try
                        If String.IsNullOrEmpty(XmlPath) Then Return Nothing
                        Dim oComprobante As cfdv3_2.Comprobante = cfdv3_2.Comprobante.LoadFromFile(XmlPath)
                        Dim BookDataSet As New CLS_BookDataset(CoreFramework.CoreProduction.DATA.CLS_CoreCommandStrings.TABLE_eProduct, CoreFramework.CoreProduction.DATA.CLS_eProduct_CommandStrings.Constraint_eProduct, Nothing, ConnectionString)
                        Dim Codes As New List(Of String)
                        ' This first pass builds a distinct list of codes so the catalog is
                        ' queried only once. Empty or missing codes become
                        ' NO_IDENTIFICACION_DEFAULT. For example, concepts coded "A", "", "A" and
                        ' Nothing produce the list "A", NO_IDENTIFICACION_DEFAULT.
                        For Each Concepto As cfdv3_2.ComprobanteConcepto In oComprobante.Conceptos
                            Dim noIdentificacion As String
                            noIdentificacion = Concepto.noIdentificacion
                            noIdentificacion = If(String.IsNullOrEmpty(noIdentificacion), NO_IDENTIFICACION_DEFAULT, noIdentificacion)
                            If Not Codes.Contains(noIdentificacion) Then
                                Codes.Add(noIdentificacion)
                            End If
                        Next
                        ' A single query returns every known product for the collected codes.
                        ' Codes absent from the result are treated as new.
                        Dim Catalog As List(Of CLS_ProductInfo) = New CLS_ProductBAL With {.ConnectionString = ConnectionString}.FindByCodes(Codes)
                        For Each Concepto As cfdv3_2.ComprobanteConcepto In oComprobante.Conceptos
                            Dim noIdentificacion As String = If(String.IsNullOrEmpty(Concepto.noIdentificacion), NO_IDENTIFICACION_DEFAULT, Concepto.noIdentificacion)
                            ' Both sides are upper-cased, so an invoice code "abc" matches a
                            ' catalog code "ABC". The Codes.Contains check above is
                            ' case-sensitive, so "abc" and "ABC" are both sent to FindByCodes.
                            If Not Catalog.Exists(Function(Product As CLS_ProductInfo) Product.Code.ToUpper = noIdentificacion.ToUpper) Then
                                ' The filter is CONCEPT_COL, then the escaped code, then END_COL.
                                ' It stops a repeated code from adding a second row. If two
                                ' concepts share code X with prices 10 and 12, one row is added,
                                ' and it uses the first concept's unit, description and price of
                                ' 10.
                                Dim DataRow = BookDataSet.HeaderTable.Select(CONCEPT_COL & Funciones.sqlEscape(noIdentificacion) & END_COL)
                                If DataRow Is Nothing OrElse DataRow.Count <= 0 Then
                                    Dim row As Data.DataRow
                                    row = BookDataSet.HeaderTable.NewRow
                                    row(IDENTIFICACION_COL) = noIdentificacion
                                    row(UNIDAD_COL) = Concepto.unidad
                                    row(DESCRIPCION_COL) = Concepto.descripcion
                                    ' The concept's unit value is stored as the product's list
                                    ' price.
                                    row(PRECIO_DE_LISTA_COL) = Concepto.valorUnitario
                                    BookDataSet.HeaderTable.Rows.Add(row)
                                End If
                            End If
                        Next
                        Return BookDataSet
                    Catch ex As Exception
                        ' Any parse or lookup failure reaches the caller as a plain Exception
                        ' carrying only the original message.
                        Throw New Exception(ex.Message)
                    End Try
                ElseIf InStr(1, xmlContent, CFD_3_3_Namespace, vbBinaryCompare) Or InStr(1, xmlContent, CFD_3_3_Namespace, vbBinaryCompare) Then
                    Try
                        If String.IsNullOrEmpty(XmlPath) Then Return Nothing
                        Dim oComprobante As cfdv3_3.Comprobante = cfdv3_3.Comprobante.LoadFromFile(XmlPath)

                        Dim BookDataSet As New CLS_BookDataset(CoreFramework.CoreProduction.DATA.CLS_CoreCommandStrings.TABLE_eProduct, CoreFramework.CoreProduction.DATA.CLS_eProduct_CommandStrings.Constraint_eProduct, Nothing, ConnectionString)

                        Dim Codes As New List(Of String)

                        For Each Concepto As cfdv3_3.ComprobanteConcepto In oComprobante.Conceptos

                            Dim noIdentificacion As String = Concepto.NoIdentificacion
                            noIdentificacion = If(String.IsNullOrEmpty(noIdentificacion), NO_IDENTIFICACION_DEFAULT, noIdentificacion)
                            If Not Codes.Contains(noIdentificacion) Then
                                Codes.Add(noIdentificacion)
                            End If
                        Next
                        ' Same single catalog query as the 3.2 branch, over the 3.3 concepts.
                        Dim Catalog As List(Of CLS_ProductInfo) = New CLS_ProductBAL With {.ConnectionString = ConnectionString}.FindByCodes(Codes)
                        For Each Concepto As cfdv3_3.ComprobanteConcepto In oComprobante.Conceptos
                            Dim noIdentificacion As String = If(String.IsNullOrEmpty(Concepto.NoIdentificacion), NO_IDENTIFICACION_DEFAULT, Concepto.NoIdentificacion)
                            If Not Catalog.Exists(Function(Product As CLS_ProductInfo) Product.Code.ToUpper = noIdentificacion.ToUpper) Then
                                Dim DataRow = BookDataSet.HeaderTable.Select(CONCEPT_COL & Funciones.sqlEscape(noIdentificacion) & END_COL)
                                If DataRow Is Nothing OrElse DataRow.Count <= 0 Then
                                    ' Only in this non-transactional 3.3 path, concepts whose
                                    ' ClaveProdServ equals this literal never become rows. The
                                    ' transactional 3.3 path has no such check.
                                    If Not Concepto.ClaveProdServ = "84111506" Then
                                        Dim row As Data.DataRow
                                        row = BookDataSet.HeaderTable.NewRow

                                        row(IDENTIFICACION_COL) = noIdentificacion
                                        row(UNIDAD_COL) = Concepto.Unidad
                                        row(DESCRIPCION_COL) = Concepto.Descripcion
                                        row(PRECIO_DE_LISTA_COL) = Concepto.ValorUnitario
                                        BookDataSet.HeaderTable.Rows.Add(row)
                                    End If
                                End If
                            End If
                        Next
                        Return BookDataSet
                    Catch ex As Exception
                        Throw New Exception(ex.Message)
                    End Try
                End If
                ' Reached only when neither namespace was found. SaveProduct turns the Nothing
                ' into 0.
                Return Nothing
            End Function

            ''' <summary>
            ''' Transactional variant. Each concept is looked up separately through FindBy with the
            ''' caller's transaction, so repeated codes are queried again. The dataset gets no
            ''' connection string here; writing relies on the transaction passed to Update.
            ''' </summary>
            Public Function GetProductFromXML(ByVal XmlPath As String, ByVal Transaction As CLS_SqlCommandWithTransaction) As CLS_BookDataset
                Dim oComprobanteInfo As New CLS_ComprobanteInfo
                Dim oaux As New CLS_IoXMLBAL
                oComprobanteInfo.CFDXML = oaux.ReadTextFile(XmlPath, Nothing)
                Dim xmlContent As String = oComprobanteInfo.CFDXML
                If InStr(1, xmlContent, CFD_3_2_Namespace, vbBinaryCompare) Or InStr(1, xmlContent, CFD_3_2_Namespace, vbBinaryCompare) Then
                    Try
                        If String.IsNullOrEmpty(XmlPath) Then Return Nothing
                        Dim oComprobante As cfdv3_2.Comprobante = cfdv3_2.Comprobante.LoadFromFile(XmlPath)
                        Dim BookDataSet As New CLS_BookDataset(CoreFramework.CoreProduction.DATA.CLS_CoreCommandStrings.TABLE_eProduct, CoreFramework.CoreProduction.DATA.CLS_eProduct_CommandStrings.Constraint_eProduct)

                        Dim NoIdentificacion As String = String.Empty
                        For Each Concepto As cfdv3_2.ComprobanteConcepto In oComprobante.Conceptos
                            ' Same defaulting as the batch path. Concepts without a code all share
                            ' NO_IDENTIFICACION_DEFAULT.
                            NoIdentificacion = If(
                                        String.IsNullOrEmpty(Concepto.noIdentificacion),
                                        NO_IDENTIFICACION_DEFAULT,
                                        Concepto.noIdentificacion
                                    )

                            ' The lookup uses a CLS_ProductInfo whose only set field is Code. A
                            ' Nothing or empty result counts as "not in catalog".
                            Dim Catalog As List(Of CLS_ProductInfo) = New CLS_ProductBAL().FindBy(
                                    New CLS_ProductInfo With {
                                        .Code = NoIdentificacion
                                    },
                                    Transaction
                                )

                            If Catalog Is Nothing OrElse Catalog.Count <= 0 Then

                                ' Within one file, a code already added by an earlier concept is
                                ' not added twice, even though the catalog lookup ran again for
                                ' it.
                                Dim DataRow = BookDataSet.HeaderTable.Select(CONCEPT_COL & Funciones.sqlEscape(NoIdentificacion) & END_COL)
                                If DataRow Is Nothing OrElse DataRow.Count <= 0 Then
                                    Dim row As Data.DataRow
                                    row = BookDataSet.HeaderTable.NewRow
                                    row(IDENTIFICACION_COL) = NoIdentificacion
                                    row(UNIDAD_COL) = Concepto.unidad
                                    row(DESCRIPCION_COL) = Concepto.descripcion
                                    row(PRECIO_DE_LISTA_COL) = Concepto.valorUnitario
                                    BookDataSet.HeaderTable.Rows.Add(row)
                                End If
                            End If
                        Next
                        Return BookDataSet
                    Catch ex As Exception
                        Throw New Exception(ex.Message)
                    End Try
                ElseIf InStr(1, xmlContent, CFD_3_3_Namespace, vbBinaryCompare) Or InStr(1, xmlContent, CFD_3_3_Namespace, vbBinaryCompare) Then
                    Try

                        If String.IsNullOrEmpty(XmlPath) Then Return Nothing
                        Dim oComprobante As cfdv3_3.Comprobante = cfdv3_3.Comprobante.LoadFromFile(XmlPath)

                        Dim BookDataSet As New CLS_BookDataset(CoreFramework.CoreProduction.DATA.CLS_CoreCommandStrings.TABLE_eProduct, CoreFramework.CoreProduction.DATA.CLS_eProduct_CommandStrings.Constraint_eProduct)

                        Dim NoIdentificacion As String = String.Empty
                        For Each Concepto As cfdv3_3.ComprobanteConcepto In oComprobante.Conceptos
                            NoIdentificacion = Concepto.NoIdentificacion
                            ' Tests the concept's own field instead of the local variable, with
                            ' the same outcome.
                            If String.IsNullOrEmpty(Concepto.NoIdentificacion) Then NoIdentificacion = NO_IDENTIFICACION_DEFAULT
                            Dim Catalog As List(Of CLS_ProductInfo) = New CLS_ProductBAL().FindBy(
                                    New CLS_ProductInfo With {
                                        .Code = NoIdentificacion
                                    },
                                    Transaction
                                )

                            If Catalog Is Nothing OrElse Catalog.Count <= 0 Then

                                Dim DataRow = BookDataSet.HeaderTable.Select(CONCEPT_COL & Funciones.sqlEscape(NoIdentificacion) & END_COL)
                                If DataRow Is Nothing OrElse DataRow.Count <= 0 Then
                                    Dim row As Data.DataRow
                                    row = BookDataSet.HeaderTable.NewRow
                                    row(IDENTIFICACION_COL) = NoIdentificacion
                                    row(UNIDAD_COL) = Concepto.Unidad
                                    row(DESCRIPCION_COL) = Concepto.Descripcion
                                    row(PRECIO_DE_LISTA_COL) = Concepto.ValorUnitario
                                    BookDataSet.HeaderTable.Rows.Add(row)
                                End If
                            End If
                        Next
                        Return BookDataSet
                    Catch ex As Exception
                        Throw New Exception(ex.Message)
                    End Try
                End If
                Return Nothing
            End Function

#End Region


            ''' <summary>
            ''' Returns the number of rows written. It returns 0 when the file format is not
            ''' recognised or every code is already in the catalog.
            ''' </summary>
            Public Overloads Function SaveProduct(ByVal XmlPath As String) As Integer
                Dim DataTable = GetProductFromXML(XmlPath)
                If Not DataTable Is Nothing Then
                    If Not DataTable.HeaderTable Is Nothing AndAlso DataTable.HeaderTable.Rows.Count > 0 Then
                        ' Update persists the new rows. The count is read afterwards from the same
                        ' header table.
                        Call DataTable.Update()
                        Return DataTable.HeaderTable.Rows.Count
                    End If
                End If
                Return 0
            End Function

            Public Overloads Function SaveProduct(ByVal XmlPath As String, ByVal Transaction As CLS_SqlCommandWithTransaction) As Integer
                Dim DataTable = GetProductFromXML(XmlPath, Transaction)
                If Not DataTable Is Nothing Then
                    If Not DataTable.HeaderTable Is Nothing AndAlso DataTable.HeaderTable.Rows.Count > 0 Then
                        ' Passing the transaction makes the inserts commit or roll back with the
                        ' caller's work, and the catalog lookups also ran under it.
                        Call DataTable.Update(Transaction)
                        Return DataTable.HeaderTable.Rows.Count
                    End If
                End If
                Return 0
            End Function

            ''' <summary>
            ''' Merges into a dataset the caller is already editing. If that dataset has rows, each
            ''' new product found is added. Otherwise the caller's reference is replaced with the
            ''' freshly built dataset.
            ''' </summary>
            Public Overloads Function SaveProduct(ByVal XmlPath As String, ByRef BookDataSet As CLS_BookDataset) As Boolean

                ' Always uses the non-transactional builder and never calls Update, so nothing is
                ' written to the database here. Every path returns True; exceptions from building
                ' the dataset propagate.
                Dim dsProduct = GetProductFromXML(XmlPath)

                If Not BookDataSet Is Nothing Then
                    If Not BookDataSet.HeaderTable Is Nothing AndAlso BookDataSet.HeaderTable.Rows.Count > 0 Then
                        If Not dsProduct Is Nothing AndAlso Not dsProduct.HeaderTable Is Nothing AndAlso dsProduct.HeaderTable.Rows.Count > 0 Then
                            For Each ProductRow As DataRow In dsProduct.HeaderTable.Rows
                                Dim AdditionalProduct = BookDataSet.HeaderTable.NewRow

                                ' Values are copied by column name. Each column of the built table
                                ' must exist in the caller's table, or the assignment throws.
                                For Each Column As Data.DataColumn In dsProduct.HeaderTable.Columns
                                    AdditionalProduct(Column.ColumnName) = ProductRow(Column.ColumnName)
                                Next
                                ' The filter has the same shape as in GetProductFromXML, applied
                                ' to the caller's rows.
                                Dim DataRows = BookDataSet.HeaderTable.Select(CONCEPT_COL + Funciones.sqlEscape(AdditionalProduct(IDENTIFICACION_COL)) + END_COL)

                                ' Each new product is added only when its code is not already in
                                ' the caller's table, so calling this twice for one file adds nothing
                                ' the second time.
                                If DataRows Is Nothing OrElse DataRows.Count < 1 Then
                                    Call BookDataSet.HeaderTable.Rows.Add(AdditionalProduct)
                                End If
                            Next
                        End If
                        Return True
                    End If
                End If
                ' A Nothing or empty caller dataset is replaced outright. It may become Nothing if
                ' the file matched neither namespace.
                BookDataSet = dsProduct
                Return True
            End Function
        End Class

        Partial Public Class eProductSupplier
            Inherits CLS_ProductSupplier

            ''' <summary>
            ''' Public names for a view and a subset used with the supplier entity. This class has
            ''' no other members.
            ''' </summary>
            Public Const eProductSupplier_Guardata As String = "eProductSupplier_Guardata_View"
            Public Const SubsetCode As String = "eProductSupplier_Guardata_Subset"
        End Class
    End Class
End Namespace
