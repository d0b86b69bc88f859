' Reads and writes addenda records and fills addenda XML templates from a DataSet. Record
' operations go straight to a data-access object created in the constructor, which also holds the
' connection string. Template filling works on an XmlDocument. PaserXmlChilds walks the nodes and
' rewrites each '{Table.Column[format]}' placeholder through PaserStringData. ParseXmlTable first
' repeats a wrapper's template child once per table row, loading that row as row 0 of its table so
' the placeholders read it. Placeholder resolution also reads row 0 of the Concepto table, so that
' table needs at least one row whenever a placeholder is resolved; without it the whole value
' becomes the FieldValueEror resource. Other members build the default addenda book and its
' template fields, and find or strip the Addenda node of a CFD XML string.
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports System.Xml
Imports System.IO
Imports System.Windows.Forms
Imports LORVAVEX.PROCNASA

Namespace BusinessLayer
    Public Class CLS_AddendaBAL
        ''' <summary>
        ''' Created once in the constructor. Every record method and the ConnectionString property
        ''' delegate to this instance.
        ''' </summary>
        Private _AddendaDAO As CLS_AddendaDAO
        ''' <summary>
        ''' Defaults to the folder the application started from. Within this class it is only read
        ''' and written through TempPath.
        ''' </summary>
        Private m_TempPath As String = Application.StartupPath

        Public Sub New()
            _AddendaDAO = New CLS_AddendaDAO()
        End Sub

        ''' <summary>
        ''' The value is stored on the DAO, not in this class, so it reads back whatever the DAO
        ''' holds.
        ''' </summary>
        Public Property ConnectionString() As String
            Get
                Return _AddendaDAO.ConnectionString
            End Get
            Set(ByVal value As String)
                _AddendaDAO.ConnectionString = value
            End Set
        End Property

        Public Property TempPath() As String
            Get
                Return m_TempPath
            End Get
            Set(ByVal value As String)
                m_TempPath = value
            End Set
        End Property

        ''' <summary>
        ''' An Id equal to Nothing (the type's default, 0 for a numeric Id) marks a new record, and
        ''' the DAO's Insert result is returned. Any other Id updates the record and returns that
        ''' same Id. A null argument or a DAO failure reaches the Catch. The Catch writes the
        ''' message to the console and throws a new plain Exception holding only that message, so
        ''' callers cannot catch by the original exception type.
        ''' </summary>
        Public Function Save(ByVal AddendaInfo As CLS_AddendaInfo) As Integer
            Try

                If Not AddendaInfo Is Nothing Then
                    If AddendaInfo.Id = Nothing Then
                        Return _AddendaDAO.Insert(AddendaInfo)
                    Else
                        _AddendaDAO.Update(AddendaInfo)
                        Return AddendaInfo.Id
                    End If
                Else
                    Throw New Exception(My.Resources.strParamFaltante)
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' This read method and the ones after it forward to the DAO unchanged, with no null checks
        ''' or error wrapping, so DAO exceptions reach the caller as thrown.
        ''' </summary>
        Public Function GetAddenda(ByVal AddendaInfo As CLS_AddendaInfo) As CLS_AddendaInfo
            Return _AddendaDAO.GetAddenda(AddendaInfo)
        End Function

        Public Function GetAddendasTable() As DataTable
            Return _AddendaDAO.GetAddendasTable()
        End Function

        Public Function FindBy(ByVal AddendaInfo As CLS_AddendaInfo) As List(Of CLS_AddendaInfo)
            Return _AddendaDAO.FindBy(AddendaInfo)
        End Function

        Public Function GetAddendaDocumentId(ByVal BookId As Integer, ByVal OperationId As Integer, ByVal OperationBookId As Integer) As Integer
            Return _AddendaDAO.GetAddendaDocumentId(BookId, OperationId, OperationBookId)
        End Function

        Public Function GetAddendaDocumentIdTable(ByVal BookId As Integer, ByVal OperationId As Integer, ByVal OperationBookId As Integer) As DataTable
            Return _AddendaDAO.GetAddendaDocumentIdTable(BookId, OperationId, OperationBookId)
        End Function

        Public Function GetAddendaTemplates() As List(Of CLS_AddendaInfo)
            Return _AddendaDAO.GetAddendaTemplates
        End Function

        Public Sub AlterTableFieldAddenda()
            _AddendaDAO.AlterTableFieldAddenda()
        End Sub

        ''' <summary>
        ''' Links the header field named 'ClienteRfc' of the book's template to the RFC help list.
        ''' That name matches the first field built in GetFieldCollectionStructure. Only the first
        ''' match gets the help id and is saved. If nothing matches, nothing changes.
        ''' </summary>
        Public Sub VerifyClientHelpInFieldAddenda()
            Try
                Dim RfcHelpId As Integer = DefaultBooks.Client.GetOrCreateRFCHelp()
                ' The book is looked up by the same resource name that GetBookStructure gives new
                ' books, and its TemplateId limits the field search to that template.
                Dim BookInfo As CLS_BookInfo = New CLS_Book().GetBook(My.Resources.DBNameTheBook)
                Dim Template_Fields As CLS_Template_Field_Collection = CLS_Template_Fields.FindBy(New CLS_Template_Fields With {.FieldName = "ClienteRfc", .SectionType = "E"c, .TemplateId = BookInfo.TemplateId})
                If Not Template_Fields Is Nothing Then
                    If Template_Fields.Count > 0 Then
                        With Template_Fields.Item(0)
                            .HelpId = RfcHelpId
                            .Save()
                        End With
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

#Region "PROCESAMIENTO DE ADDENDAS"

        ''' <summary>
        ''' Replaces placeholders in place, in a node's own value and in each of its attribute
        ''' values, then recurses into its children. Element nodes have a Nothing Value, so element
        ''' text is filled when the recursion reaches the text child. A value is passed on only when
        ''' it holds both '{' and '}', in any order. Anything else is left as it is.
        ''' </summary>
        Public Sub PaserXmlChilds(ByVal Node As XmlNode, ByVal Data As DataSet)
            If Not Node Is Nothing Then
                Dim Value As String = Node.Value
                If Not Value Is Nothing Then
                    If Value.Trim.Contains("{") AndAlso Value.Trim.Contains("}") Then
                        Dim NewValue As String = PaserStringData(Value, Data)
                        Node.Value = NewValue
                    End If
                End If
                If Not Node.Attributes Is Nothing Then
                    For Each Att As XmlAttribute In Node.Attributes
                        Value = Att.Value
                        If Not Value Is Nothing Then
                            If Value.Trim.Contains("{") AndAlso Value.Trim.Contains("}") Then
                                Dim NewValue As String = PaserStringData(Value, Data)
                                Att.Value = NewValue
                            End If
                        End If
                    Next
                End If
                Dim Childs As XmlNodeList = Node.ChildNodes
                If Not Childs Is Nothing AndAlso Childs.Count > 0 Then
                    For Each ChildNode As XmlNode In Childs
                        ' Names are compared without regard to case. Skipped containers are not
                        ' entered at all, which leaves their attributes and content as templates
                        ' for ParseXmlTable. The filter applies only to children, so a call on a
                        ' Concepto node itself still fills that node.
                        If ChildNode.Name.ToUpper <> "Concepto".ToUpper AndAlso ChildNode.Name.ToUpper <> "Adenda".ToUpper AndAlso ChildNode.Name.ToUpper <> "Indumentaria".ToUpper AndAlso ChildNode.Name.ToUpper <> "Conceptos".ToUpper AndAlso ChildNode.Name.ToUpper <> "Addendas".ToUpper Then
                            PaserXmlChilds(ChildNode, Data)
                        End If
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Expands the direct child named NodeName of Node. That wrapper's first child is the
        ''' per-row template: it is cloned and filled once for each row of TableName, the copies are
        ''' inserted where the wrapper stood, and the wrapper is then removed. Other children of the
        ''' wrapper are not carried over. Nothing happens if the table or the wrapper is missing.
        ''' With no rows, the wrapper simply disappears.
        ''' </summary>
        Public Sub ParseXmlTable(ByVal Node As XmlNode, ByVal Data As DataSet, ByVal NodeName As String, ByVal TableName As String)
            If Data.Tables.Contains(TableName) AndAlso Not Data.Tables.Item(TableName) Is Nothing Then
                ' The './Name' path looks only at direct children of Node.
                Dim NodeConceptos As XmlNode = Node.SelectSingleNode(String.Format("./{0}", NodeName))
                If Not NodeConceptos Is Nothing Then
                    ' A deep clone keeps an unfilled template, because the live wrapper stays in
                    ' the document until the loop ends.
                    Dim NodeTemplate As XmlNode = NodeConceptos.Clone()
                    Dim NodeSave As XmlNode = NodeConceptos.ParentNode
                    Dim TablaWork As DataTable
                    Dim TBucket As DataTable
                    TBucket = Data.Tables(TableName)
                    ' The table-name check ignores case and surrounding spaces.
                    If TableName.ToLower.Trim = "Concepto".ToLower Then
                        ' Only lines with Cantidad above 0 and Insertar = 'Si' are emitted, so
                        ' both columns must exist. When no row matches, an empty table with the
                        ' same columns is used and no lines are emitted.
                        Dim SelectedRows() As DataRow = TBucket.Copy.Select(String.Format("{0} > 0 AND Insertar = '{1}'", "Cantidad", "Si"))
                        If SelectedRows.Length > 0 Then
                            TablaWork = SelectedRows.CopyToDataTable
                        Else
                            TablaWork = TBucket.Clone
                        End If
                    Else
                        ' Other tables are used in full. A copy is needed because the live table
                        ' is cleared inside the loop.
                        TablaWork = TBucket.Copy
                    End If
                    For Each Row As DataRow In TablaWork.Rows
                        ' The live table is cut down to the current row, because placeholders read
                        ' row 0. Example: with rows A and B, the first copy is filled from A and
                        ' the second from B.
                        Data.Tables.Item(TableName).Rows.Clear()
                        Data.Tables.Item(TableName).ImportRow(Row)
                        ' The wrapper must have at least one child, otherwise FirstChild is
                        ' Nothing and Clone throws; this method has no Catch.
                        Dim CNode As XmlNode = NodeTemplate.FirstChild.Clone()
                        PaserXmlChilds(CNode, Data)
                        ' Inserting before the wrapper keeps the copies in row order at the
                        ' wrapper's position.
                        NodeSave.InsertBefore(CNode, NodeConceptos)
                    Next
                    NodeSave.RemoveChild(NodeConceptos)
                    ' The live table is refilled from the working copy. For Concepto this leaves
                    ' only the filtered rows. Example: Cantidad 2, 0 and 5 with Insertar 'Si',
                    ' 'Si', 'No' leaves one row, and later placeholders read its quantity.
                    Data.Tables.Item(TableName).Rows.Clear()
                    For Each Row As DataRow In TablaWork.Rows
                        Data.Tables.Item(TableName).ImportRow(Row)
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Works on Concepto entries under a Conceptos child of pNode, told apart by their
        ''' CentroCosto attribute. When the 'provision' entry has a Cantidad that converts to an
        ''' Integer above 0, the 'ventas' entry's Cantidad and pNode's Total child are removed. Any
        ''' error is written to the console and rethrown as a plain Exception with the same message.
        ''' </summary>
        Private Sub PaserXmlIcomplex(ByVal pNode As XmlNode)
            Try
                If pNode IsNot Nothing Then
                    Dim NodeCenProv As XmlNode = Nothing
                    Dim NodeCenFact As XmlNode = Nothing
                    Dim NodeConceptoTotal As XmlNode = Nothing
                    NodeCenProv = pNode.SelectSingleNode("Conceptos/Concepto[@CentroCosto='provision']/Cantidad")
                    NodeCenFact = pNode.SelectSingleNode("Conceptos/Concepto[@CentroCosto='ventas']/Cantidad")
                    If NodeCenProv IsNot Nothing Then
                        ' IsNumeric accepts text such as '2.6', which CInt rounds to 3. A value
                        ' too large for Integer makes CInt throw, and the Catch below handles it.
                        If String.IsNullOrEmpty(NodeCenProv.InnerText) = False AndAlso IsNumeric(NodeCenProv.InnerText) AndAlso CInt(NodeCenProv.InnerText) > 0 Then
                            NodeCenFact = pNode.SelectSingleNode("Conceptos/Concepto[@CentroCosto='ventas']/Cantidad")
                            NodeConceptoTotal = pNode.SelectSingleNode("Total")
                            If NodeCenFact IsNot Nothing Then
                                NodeCenFact.ParentNode.RemoveChild(NodeCenFact)
                            End If
                            If NodeConceptoTotal IsNot Nothing Then
                                NodeConceptoTotal.ParentNode.RemoveChild(NodeConceptoTotal)
                            End If
                        End If
                    End If
                    ' NodeCenFact still points at the ventas node even after it was detached
                    ' above, so a non-empty ventas quantity also removes the provision quantity
                    ' here. Example: provision 2 and ventas 5 removes both Cantidad nodes and
                    ' Total. Provision 0 and ventas 5 removes only the provision Cantidad.
                    If NodeCenFact IsNot Nothing AndAlso Not String.IsNullOrEmpty(NodeCenFact.InnerText) Then
                        NodeCenProv = pNode.SelectSingleNode("Conceptos/Concepto[@CentroCosto='provision']/Cantidad")
                        If NodeCenProv IsNot Nothing Then
                            NodeCenProv.ParentNode.RemoveChild(NodeCenProv)
                        End If
                    End If
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Sub
        ''' <summary>
        ''' Checks the trimmed receiver RFC case-sensitively against several fixed values, each in
        ''' its own If. On a match it declares a prefixed namespace on the root element, placed just
        ''' before the version attribute. All but two branches also append a marker to that
        ''' attribute's value. The values in all branches are distinct, so at most one branch runs.
        ''' Rfc must not be Nothing, because Trim is called on it.
        ''' </summary>
        Private Sub PaserXmlDHL(ByVal pDocument As XmlDocument, ByVal pAddenda As CLS_AddendaInfo)
            Dim NodeVersion As XmlAttribute = New CLS_Xml().GetDocumentAttribute(pDocument, "version")

            If pAddenda.Rfc.Trim = "DHL70808094A" Then
                NodeVersion.Value += "_version DHL"
                Dim NodeAddenda As XmlNode = pDocument.CreateAttribute("xmlns:dhl")
                NodeAddenda.Value = "http://www.dhl2.com.mx/schema/v4.2.0.1"
                pDocument.DocumentElement.Attributes.InsertBefore(NodeAddenda, NodeVersion)
            End If
            If (pAddenda.Rfc.Trim = "PME080211GL0" Or pAddenda.Rfc.Trim = "PME0802111G0" Or pAddenda.Rfc.Trim = "PME080211GL3" Or pAddenda.Rfc.Trim = "PME080211GL7") Then
                NodeVersion.Value += "_PepsiBotanas"
                Dim NodeAddenda As XmlNode = pDocument.CreateAttribute("xmlns:bgh")
                NodeAddenda.Value = "http://www.pepsicoelfosil.com.mx/schema/v4.2.0.1"
                pDocument.DocumentElement.Attributes.InsertBefore(NodeAddenda, NodeVersion)
            End If

            If pAddenda.Rfc.Trim = "OXY770212TF5" Then
                NodeVersion.Value += "_version"
                Dim NodeAddenda As XmlNode = pDocument.CreateAttribute("xmlns:addenda")
                NodeAddenda.Value = "http://www.oxxo.com/cfdi"
                pDocument.DocumentElement.Attributes.InsertBefore(NodeAddenda, NodeVersion)
            End If

            If pAddenda.Rfc.Trim = "DCA1004079DA" Then
                Dim NodeAddenda As XmlNode = pDocument.CreateAttribute("xmlns:dhl")
                NodeAddenda.Value = "http://www.dhl2.com.mx/schema/v4.2.0.1"
                pDocument.DocumentElement.Attributes.InsertBefore(NodeAddenda, NodeVersion)
            End If

            If pAddenda.Rfc.Trim = "LDC010411B83" Then
                Dim NodeAddenda As XmlNode = pDocument.CreateAttribute("xmlns:lacomer")
                NodeAddenda.Value = "http://www.dhl2.com.mx/schema/v4.2.0.1"
                pDocument.DocumentElement.Attributes.InsertBefore(NodeAddenda, NodeVersion)
            End If

            If pAddenda.Rfc.Trim = "FEM0710227W2" Then
                NodeVersion.Value += "_version femsa"
                Dim NodeAddenda As XmlNode = pDocument.CreateAttribute("xmlns:femsa")
                NodeAddenda.Value = "http://www.femsa.com.mx/schema/v4.2.0.1"
                pDocument.DocumentElement.Attributes.InsertBefore(NodeAddenda, NodeVersion)
            End If

            If pAddenda.Rfc.Trim = "AUT080514DU9" Then
                NodeVersion.Value += "_version comvell"
                Dim NodeAddenda As XmlNode = pDocument.CreateAttribute("xmlns:comvell")
                NodeAddenda.Value = "http://www.comvell.com.mx/schema/v3.3.0.2"
                pDocument.DocumentElement.Attributes.InsertBefore(NodeAddenda, NodeVersion)
            End If

            If pAddenda.Rfc.Trim = "RMI090914D55" Then
                NodeVersion.Value += "_version Gremi"
                Dim NodeAddenda As XmlNode = pDocument.CreateAttribute("xmlns:gremi")
                NodeAddenda.Value = "http://www.gremi.com.mx/schema/v4.2.0.1"
                pDocument.DocumentElement.Attributes.InsertBefore(NodeAddenda, NodeVersion)
            End If

        End Sub

        ''' <summary>
        ''' Replaces each '{Table.Column}' or '{Table.Column[format]}' in ValueString with the value
        ''' from row 0 of that table and returns the trimmed result. Placeholders are first
        ''' collected left to right, then applied with String.Replace, so repeats of the same
        ''' placeholder all take the first collected value. A placeholder that cannot be resolved is
        ''' replaced by its inner text without braces. Causes include no '.', an unknown table or
        ''' column, an empty table or a bad format. An exception outside the inner Try, including
        ''' one from Finally, turns the whole result into the FieldValueEror resource.
        ''' </summary>
        Public Function PaserStringData(ByVal ValueString As String, ByVal Data As DataSet) As String
            Try
                Dim ValueInner As String = String.Empty
                Dim StartIndex As Integer
                Dim EndIndex As Integer
                Dim Item As String
                Dim i As Integer
                Dim ListFields As New List(Of FieldValue)
                Dim IFormat As String
                i = 0
                Dim Temp As String
                Temp = ValueString
                While Temp.Length > 0
                    Dim Field As New EntityObjects.FieldValue
                    ' IndexOf is 0-based and finds the first brace of each kind in the text still
                    ' left to scan.
                    StartIndex = Temp.IndexOf("{")
                    EndIndex = Temp.IndexOf("}")
                    ' i is a 1-based InStr position of a '[' (or, failing that, a ']') anywhere in
                    ' the remaining text, not just in this placeholder. It is later used only as a
                    ' flag for the per-unit division.
                    i = InStr(Temp, "[")
                    If Not i > 0 Then
                        i = InStr(Temp, "]")
                    End If
                    If StartIndex >= 0 AndAlso EndIndex > 0 Then
                        ' If '}' comes before '{', the length is negative and Substring throws, so
                        ' the outer Catch returns the error resource.
                        Dim FieldTemp As String = Temp.Substring(StartIndex + 1, EndIndex - (StartIndex + 1))
                        Dim Datafor As Integer = FieldTemp.IndexOf("[")
                        Dim EndDatafor As Integer = FieldTemp.IndexOf("]")
                        IFormat = String.Empty
                        Try
                            ' The table name is the text before the first '.'. With no '.',
                            ' IndexOf gives -1, Substring throws, and the inner Catch keeps the
                            ' placeholder text.
                            ValueInner = FieldTemp.Substring(0, FieldTemp.IndexOf(".")).Trim
                            If Datafor < 0 AndAlso EndDatafor < 0 Then
                                Item = FieldTemp.Substring(FieldTemp.IndexOf(".") + 1).Trim
                            Else
                                ' With a format, the column name ends at '[' and IFormat is the
                                ' text between '[' and ']'. Example: 'Concepto.Importe[N2]' gives
                                ' table Concepto, column Importe and format N2.
                                Item = FieldTemp.Substring(FieldTemp.IndexOf(".") + 1, Datafor - (FieldTemp.IndexOf(".") + 1)).Trim
                                IFormat = FieldTemp.Substring(Datafor + 1, EndDatafor - (Datafor + 1))
                            End If

                            Field.FieldName = String.Format("{{{0}}}", FieldTemp)
                            ' An empty or general format uses the value's plain text. IFormat is
                            ' cleared so that the later division falls back to 'G'.
                            If IFormat = String.Empty Or IFormat = "G" Or IFormat = "g" Then
                                Field.op = Data.Tables(ValueInner).Rows(0).Item(Item).ToString.Trim
                                Field.FieldType = Data.Tables(ValueInner).Rows(0).Item(Item).GetType
                                IFormat = String.Empty
                            ElseIf Mid(IFormat, 1, 1) = "-" Then
                                Field.op = FieldFormat(Data.Tables(ValueInner).Rows(0).Item(Item).ToString.Trim, IFormat)
                                Field.FieldType = Data.Tables(ValueInner).Rows(0).Item(Item).GetType
                            Else

                                ' Any other format goes through the Visual Basic Format function,
                                ' so typed numbers and dates take patterns such as 'N2' or
                                ' 'yyyy-MM-dd'.
                                Field.op = Format(Data.Tables(ValueInner).Rows(0).Item(Item).ToString.Trim, IFormat)
                                Field.op = Format(Data.Tables(ValueInner).Rows(0).Item(Item), IFormat)
                                Field.FieldType = Data.Tables(ValueInner).Rows(0).Item(Item).GetType
                            End If
                        Catch
                            Field.FieldName = String.Format("{{{0}}}", FieldTemp)
                            Field.op = String.Format("{0}", FieldTemp)
                            Field.FieldType = Field.op.GetType
                        Finally
                            ' This reads row 0 of the Concepto table, which ParseXmlTable sets to
                            ' the current line while expanding Concepto. Val turns empty or
                            ' non-numeric text into 0, which turns off the division below.
                            Dim FieldValue As Double = Val(Data.Tables("Concepto").Rows(0).Item("Cantidad").ToString)
                            If Not ValueInner = "Concepto" Then
                                If Field.FieldType.Name = "Decimal" OrElse Field.FieldType.Name = "Double" OrElse Field.FieldType.Name = "Single" Then
                                    ' A Decimal, Double or Single value from a table other than
                                    ' Concepto is divided by that quantity only when the quantity
                                    ' is above 1 and i found a bracket. Example:
                                    ' '{Comprobante.Total[N2]}' with Total 300 and Cantidad 3
                                    ' first gives '300.00'. It then becomes (300 /
                                    ' 3).ToString("N2") = '100.00', with '.' as the decimal
                                    ' separator.
                                    If IsNumeric(Field.op) AndAlso FieldValue > 1 AndAlso i > 0 Then
                                        Field.op = (CDbl(Field.op) / FieldValue).ToString(IIf(IFormat = String.Empty, "G", IFormat))
                                        ListFields.Add(Field)
                                        ' The jump skips the second Add, so each placeholder is
                                        ' listed only once.
                                        GoTo EndWhile
                                    End If
                                End If
                            End If
                            ListFields.Add(Field)
EndWhile:
                        End Try

                        ' Scanning resumes after this '}'. The loop ends once no '{' and '}' pair
                        ' is left.
                        Temp = Temp.Substring(EndIndex + 1)
                    Else
                        Temp = String.Empty
                    End If
                End While
                For Each Field As FieldValue In ListFields
                    ValueString = ValueString.Replace(Field.FieldName, Field.op)
                Next
                Return ValueString.Trim
            Catch
                Return My.Resources.FieldValueEror
            End Try
        End Function

        ''' <summary>
        ''' Reads a comma-separated token whose first part is '-' plus a letter, in either case. 'L'
        ''' takes a 1-based substring by start and length. 'R' pads on the right and 'C' pads on the
        ''' left to a total width, using the given character with quotes removed. Examples on '123':
        ''' "-R,6,'0'" gives '123000' and "-C,6,'0'" gives '000123'. "-L,1,2" on 'ABCDEF' gives
        ''' 'AB'. An unknown letter returns the value unchanged. A missing or non-numeric part
        ''' returns the FieldFormatError resource.
        ''' </summary>
        Private Function FieldFormat(ByVal ValueString As String, ByVal FormatToken As String) As String
            Try
                Dim FormatArray() As Object = FormatToken.Split(CType(",", Char))
                Dim Format As String = Mid(FormatArray(0), 2).ToUpper
                Select Case Format
                    Case "L" : Return Mid(ValueString, CInt(FormatArray(1)), CInt(FormatArray(2)))
                    ' The pad text is converted to a Char, so only its first character counts.
                    ' Because the token is split on commas, a comma cannot serve as the pad
                    ' character.
                    Case "R" : Return ValueString.PadRight(CInt(FormatArray(1)), FormatArray(2).ToString.Replace("'", String.Empty))
                    Case "C" : Return ValueString.PadLeft(CInt(FormatArray(1)), FormatArray(2).ToString.Replace("'", String.Empty))
                    Case Else : Return ValueString
                End Select
            Catch
                Return My.Resources.FieldFormatError
            End Try
        End Function

        ''' <summary>
        ''' Builds the nine header-section ('E') fields of the addenda template and returns them in
        ''' a collection; this method calls no Save. The first field's name is the literal
        ''' 'ClienteRfc' that VerifyClientHelpInFieldAddenda looks up. The other names come from
        ''' resources. Only the first two carry a BaseField number, 1 and 2. Coord_Y stacks the
        ''' fields top to bottom. Any failure is rethrown as a plain Exception built with the
        ''' FielListError resource.
        ''' </summary>
        Public Shared Function GetFieldCollectionStructure() As CLS_Template_Field_Collection
            Try
                Dim TemplateFields As New CLS_Template_Field_Collection
                Dim TField As New CLS_Template_Fields

                With TField
                    .Coord_X = 0
                    .Coord_Y = 20
                    .Description = My.Resources.DFldAddendaFolio
                    .Documentation = My.Resources.DFldAddendaFolio
                    .FieldName = "ClienteRfc"
                    .FieldType = My.Resources.DFldTypeCharacter
                    .isMandatory = True
                    .Length = 20
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 5
                    .Width = 150
                    .BaseField = 1
                    TemplateFields.Add(TField)
                End With

                Dim TField1 As New CLS_Template_Fields
                With TField1
                    .Coord_X = 0
                    .Coord_Y = 40
                    .Description = My.Resources.DFldAddendaNombredelCliente
                    .Documentation = My.Resources.DFldAddendaNombredelCliente
                    .FieldName = My.Resources.DNFldAddendaNombredelCliente
                    .FieldType = My.Resources.DFldTypeCharacter
                    .isMandatory = True
                    .Length = 60
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 10
                    .Width = 500
                    .BaseField = 2
                    TemplateFields.Add(TField1)
                End With

                Dim TField2 As New CLS_Template_Fields
                With TField2
                    .Coord_X = 0
                    .Coord_Y = 60
                    .Description = My.Resources.DFldAddendaTipoOpecfd
                    .Documentation = My.Resources.DFldAddendaTipoOpecfd
                    .FieldName = My.Resources.DNFldAddendaCTipoOpecfd
                    .FieldType = My.Resources.DFldTypeTextoFijo
                    .isMandatory = True
                    .Length = 50
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 15
                    .Width = 112
                    TemplateFields.Add(TField2)
                End With

                Dim TField3 As New CLS_Template_Fields
                With TField3
                    .Coord_X = 0
                    .Coord_Y = 80
                    .Description = My.Resources.DFldAddendaDescripcionServicioPrincipal
                    .Documentation = My.Resources.DFldAddendaDescripcionServicioPrincipal
                    .FieldName = My.Resources.DNFldAddendaDsearvicioPrincipal
                    .FieldType = My.Resources.DFldTypeCharacter
                    .isMandatory = True
                    .Length = 1000
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 20
                    .Width = 500
                    TemplateFields.Add(TField3)
                End With

                ' From this field on, every field sets a Letter resource. This field and the next
                ' two leave Width unset.
                Dim TField4 As New CLS_Template_Fields
                With TField4
                    .Coord_X = 0
                    .Coord_Y = 100
                    .Description = My.Resources.DFldAddendadiferencia
                    .Documentation = My.Resources.DFldAddendadiferencia
                    .FieldName = My.Resources.DNFldAdendadiferencia
                    .FieldType = My.Resources.DFldTypeTextoFijo
                    .isMandatory = False
                    .Length = 50
                    .Letter = My.Resources.DLtrDeLaTablaInferior
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 25
                    TemplateFields.Add(TField4)
                End With

                ' This field and the three after it share the same DefaultValue resource.
                Dim TField5 As New CLS_Template_Fields
                With TField5
                    .Coord_X = 0
                    .Coord_Y = 120
                    .DefaultValue = My.Resources.DFldDefaultValueCerro
                    .Description = My.Resources.DFldAddendaDescripcionporDiferencia
                    .Documentation = My.Resources.DFldAddendaDescripcionporDiferencia
                    .FieldName = My.Resources.DNFldAddendadescripcionPorDiferencia
                    .FieldType = My.Resources.DFldTypeTextoFijo
                    .isMandatory = False
                    .Length = 50
                    .Letter = My.Resources.DLtrDeLaTablaInferior2
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 30
                    TemplateFields.Add(TField5)
                End With

                Dim TField6 As New CLS_Template_Fields
                With TField6
                    .Coord_X = 0
                    .Coord_Y = 140
                    .DefaultValue = My.Resources.DFldDefaultValueCerro
                    .Description = My.Resources.DFldAddendamasiiva
                    .Documentation = My.Resources.DFldAddendamasiiva
                    .FieldName = My.Resources.DNFldAddendamasiiva
                    .FieldType = My.Resources.DFldTypeTextoFijo
                    .isMandatory = False
                    .Length = 50
                    .Letter = My.Resources.DLtrDeLaTablaInferior0
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 35
                    TemplateFields.Add(TField6)
                End With

                ' Coord_Y jumps from 140 to 200 here, leaving a larger gap above this field.
                Dim TField7 As New CLS_Template_Fields
                With TField7
                    .Coord_X = 0
                    .Coord_Y = 200
                    .DefaultValue = My.Resources.DFldDefaultValueCerro
                    .Description = My.Resources.DFldAddendacargoOperativo
                    .Documentation = My.Resources.DFldAddendacargoOperativo
                    .FieldName = My.Resources.DNFldAddendacargoOperativo
                    .FieldType = My.Resources.DFldTypeTextoFijo
                    .isMandatory = False
                    .Length = 50
                    .Letter = My.Resources.DLtrDeLaTablaInferior3
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 35
                    .Width = 50
                    TemplateFields.Add(TField7)
                End With


                Dim TField8 As New CLS_Template_Fields
                With TField8
                    .Coord_X = 0
                    .Coord_Y = 220
                    .DefaultValue = My.Resources.DFldDefaultValueCerro
                    .Description = My.Resources.DFldAddendaCamionera
                    .Documentation = My.Resources.DFldAddendaCamionera1
                    .FieldName = My.Resources.DNFldAddendaCamionera
                    ' This is the only Boolean field; the others use the character or fixed-text
                    ' types.
                    .FieldType = My.Resources.DFldTypeBoolean
                    .isMandatory = False
                    .Length = 50
                    .Letter = My.Resources.DLtrDeLaTablaInferior4
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 40
                    .Width = 50
                    TemplateFields.Add(TField8)

                End With
                Return TemplateFields
            Catch ex As Exception
                Dim msg As String = String.Format(My.Resources.FielListError, ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Describes a new addenda book for CLS_BookStructure: a temporary book whose folios start
        ''' at 1, with LastUser taken from gUsuario.Login. Its template's fields come from
        ''' GetFieldCollectionStructure. The structure and the template both take their version from
        ''' the TemplateVersionAddendas resource. The local TemplateVersion hides the class constant
        ''' of the same name within this method.
        ''' </summary>
        Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            Try
                Dim TemplateVersion As String = My.Resources.TemplateVersionAddendas
                Dim BookInfo As New CLS_BookInfo
                With BookInfo
                    .ActualFolio = 1
                    .InitialFolio = 1
                    .LastUser = gUsuario.Login
                    .Name = My.Resources.DBNameTheBook
                    .Description = My.Resources.DTheBook
                    .Status = CLS_BookInfo.eStatus.Temporal
                End With

                Dim BookTemplate As New CLS_Template
                With BookTemplate
                    .Description = My.Resources.DBNameTheBook
                    .Fields = GetFieldCollectionStructure()
                    .Version = My.Resources.TemplateVersionAddendas
                End With
                Return New CLS_BookStructure(AssemblyName, BookInfo, TemplateVersion, BookTemplate)
            Catch ex As Exception
                Dim msg As String = String.Format(My.Resources.GetBookStructureError, ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Verifica si el <paramref name="CFDXML"/> contiene el nodo Addenda
        ''' </summary>
        ''' <param name="CFDXML">Xml del CFD</param>
        ''' <returns>Devuelve en valor True si el nodo "Addenda" existe</returns>
        Public Function CFDXMLAlreadyHasAddenda(ByVal CFDXML As String) As Boolean
            Try
                ' An error from GetAddendaNode is wrapped a second time, so the message nests both
                ' resource formats.
                Return (GetAddendaNode(CFDXML) IsNot Nothing)
            Catch ex As Exception
                Dim msg As String = String.Format(My.Resources.CFDXMLAlreadyHasAddendaError, ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Retorna el nodo 'Addenda' del CFDXML
        ''' </summary>
        Public Function GetAddendaNode(ByVal CFDXML As String) As XmlNode
            ' Parses the string into a new XmlDocument and returns the first direct child of the
            ' root whose name contains 'Addenda' and that has child nodes. The match is
            ' case-sensitive, and a prefixed name such as 'cfdi:Addenda' also matches. An empty
            ' Addenda element is not returned. The node belongs to this new document, not to any
            ' document the caller holds. Returns Nothing when no child matches.
            Dim Node As XmlNode
            Dim ChildNode As XmlNode
            Dim AddendaNode As XmlNode = Nothing
            Try
                If Not String.IsNullOrEmpty(CFDXML) Then
                    ' Each 'xsi:' becomes 'xsi-' before parsing, so such prefixed attributes load
                    ' as plain hyphenated names. RemoveAddendaNode turns them back when it writes
                    ' the text.
                    Dim CFDXMLRE As String = CFDXML.Replace("xsi:", "xsi-")
                    'Cargamos el xml en la estructura Documento
                    Dim Documento As XmlDocument
                    CFDXML = CFDXMLRE
                    Documento = New XmlDocument
                    Try
                        Documento.LoadXml(CFDXML)
                    Catch
                        ' A parse failure is replaced by the ErrorXMLUndefined message and then
                        ' wrapped again by the outer Catch.
                        Throw New Exception(My.Resources.ErrorXMLUndefined)
                    End Try
                    'Si el documento y la raiz son distintos de Nothing
                    If Not Documento Is Nothing AndAlso Documento.DocumentElement IsNot Nothing Then
                        Node = Documento.DocumentElement
                        If Node IsNot Nothing AndAlso Node.ChildNodes IsNot Nothing AndAlso Node.ChildNodes.Count > 0 Then
                            For Each ChildNode In Node.ChildNodes
                                If InStr(ChildNode.Name, "Addenda", CompareMethod.Binary) > 0 AndAlso ChildNode.HasChildNodes = True Then
                                    AddendaNode = ChildNode
                                    Exit For
                                End If
                            Next
                        Else
                            ' A root element with no children is an error here, not a Nothing
                            ' result.
                            Throw New Exception(My.Resources.ErrorXMLFinishedChilds)
                        End If
                    End If
                Else
                    Throw New Exception(My.Resources.strParamFaltante)
                End If
            Catch ex As Exception
                ' Every failure, including an empty argument, reaches callers as a plain Exception
                ' formatted with ErrorProcessingAddendaNode.
                Dim msg As String = String.Format(My.Resources.ErrorProcessingAddendaNode, ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return AddendaNode
        End Function

        ''' <summary>
        ''' Removes the Addenda node, writes the re-serialized XML back into ComprobanteInfo.CFDXML
        ''' and returns True. With no Addenda node the function ends without a Return, so it yields
        ''' False and CFDXML stays unchanged. A null object or an empty CFDXML throws, wrapped with
        ''' RemoveAddendaNodeError.
        ''' </summary>
        Public Function RemoveAddendaNode(ByVal ComprobanteInfo As CLS_ComprobanteInfo) As Boolean
            Try
                If ComprobanteInfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(ComprobanteInfo.CFDXML) Then
                    Dim AddendaNode As XmlNode = Me.GetAddendaNode(ComprobanteInfo.CFDXML)
                    If AddendaNode IsNot Nothing Then
                        Dim Parent As XmlNode = AddendaNode.ParentNode
                        ' The owner document is the one parsed in GetAddendaNode, so "xsi-" is
                        ' turned back into "xsi:" in the text written back.
                        Dim Document As XmlDocument = Parent.OwnerDocument
                        Parent.RemoveChild(AddendaNode)
                        ' An XmlTextWriter over a StringWriter produces the document as a string
                        ' with default settings and no indentation.
                        Dim MemoryMap As New System.IO.StringWriter
                        Dim XMLWriter As New XmlTextWriter(MemoryMap)
                        Document.WriteTo(XMLWriter)
                        ' The replacement runs over the whole text, so any 'xsi-' that was already
                        ' in the input also comes out as 'xsi:'.
                        ComprobanteInfo.CFDXML = MemoryMap.ToString.Replace("xsi-", "xsi:")
                        Return True
                    End If
                Else
                    Throw New Exception(My.Resources.XMLEnBlanco)
                End If
            Catch ex As Exception
                Dim msg As String = String.Format(My.Resources.RemoveAddendaNodeError, ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

#End Region

        ''' <summary>
        ''' Class-level name and version constants. GetBookStructure takes its name and version from
        ''' resources instead.
        ''' </summary>
        Public Const BookName As String = "eFact_Addendas"
        Public Const TemplateVersion As String = "4.2.0.6"

    End Class
End Namespace
