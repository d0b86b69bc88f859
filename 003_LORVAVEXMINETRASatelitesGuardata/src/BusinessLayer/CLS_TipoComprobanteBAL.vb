' Serves voucher type (comprobante) records to callers, passing most calls straight to the
' CLS_TipoComprobanteDAO instance created in the constructor, which also holds the connection
' string. A few methods add their own logic: GetTipoComprobanteByClave maps a text key to an
' operation id, Save picks update or insert by Id, and CheckIfBookExists and
' GetOrCreateTipoComprobanteHelp query the eBook book and help catalogs for the "eFact_OperType"
' book. GetTipoOperacionBookStructure builds the book definition and its eight-field header
' template in memory and stamps the template with TemplateVersion. ConnectionString lives on the
' DAO, so setting it once on this object configures every later DAO call.
Option Explicit On

Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.PROCNASA.[GLOBAL]


Namespace BusinessLayer

    ''' <summary>
    ''' Holds no state of its own besides the DAO, so one instance can serve many lookups once its
    ''' connection string is set.
    ''' </summary>
    Public Class CLS_TipoComprobanteBAL

#Region "Private Variables"

        ''' <summary>
        ''' Created once in New and never replaced. The ConnectionString property reads and writes
        ''' its value, and all methods except the book and help lookups reach the database through
        ''' it.
        ''' </summary>
        Private mClsDao As CLS_TipoComprobanteDAO

#End Region

#Region "Properties"

        ''' <summary>
        ''' Nombre del libro al que pertenece la plantilla
        ''' </summary>
        Public Const BookName As String = "eFact_OperType"

        ''' <summary>
        ''' Nombre del libro de ayuda al que pertenece el libro de tipos de comprobante CFD.
        ''' </summary>
        Public Const TipoComprobanteHelpName As String = "AYUDA-TipoComprobantes"

        ''' <summary>
        ''' Version de la plantilla de tipos de comprobante
        ''' </summary>
        Public Const TemplateVersion As String = "4.4.8.3"

        ''' <summary>
        ''' Cadena de conexión de la base de datos
        ''' </summary>
        Public Property ConnectionString As String
            Get
                ' Returns the DAO's own value, so this property always reports whatever the DAO
                ' currently holds.
                Return Me.mClsDao.ConnectionString
            End Get
            Set(ByVal Value As String)
                Me.mClsDao.ConnectionString = Value
            End Set
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Creating the DAO here makes ConnectionString and every forwarding method usable right
        ''' after construction. Without it they would fail on a null reference.
        ''' </summary>
        Public Sub New()
            Me.mClsDao = New CLS_TipoComprobanteDAO
        End Sub

        ''' <summary>
        ''' Obtiene un tipo de comprobante con base en el ID
        ''' </summary>
        ''' <param name="TipoOperacion">ID del tipo de comprobante</param>
        ''' <returns>Un tipo de comprobante</returns>
        Public Function GetTipoComprobante(ByVal TipoOperacion As Integer) As CLS_TipoComprobanteInfo
            ' The whole lookup by numeric operation id happens in the DAO, including what comes
            ' back for an unknown id.
            Return Me.mClsDao.GetTipoComprobante(TipoOperacion)
        End Function

        ''' <summary>
        ''' Obtiene un tipo de comprobante con base en el ID
        ''' </summary>
        ''' <param name="TipoOperacion">ID del tipo de comprobante</param>
        ''' <returns>Un tipo de comprobante</returns>
        Public Function GetTipoComprobante(ByVal TipoOperacion As Integer,
                                           ByVal Transaction As PROCNASA.DataAccess.CLS_SqlCommandWithTransaction) As CLS_TipoComprobanteInfo
            ' Same lookup, but the caller's transaction object is passed to the DAO so the read
            ' takes part in that transaction.
            Return Me.mClsDao.GetTipoComprobante(TipoOperacion, Transaction)
        End Function


        ''' <summary>
        ''' Turns a text key into an operation id from eOperacionesTablaTipoComprobante and loads
        ''' that record. For example " notc" becomes "NOTC" and loads the NotaDeCredito type.
        ''' </summary>
        Public Function GetTipoComprobanteByClave(ByVal ClaveTipo As String) As CLS_TipoComprobanteInfo

            Try
                ' Upper-casing and trimming make matching ignore case and surrounding spaces. A
                ' Nothing key throws here, and the Catch rethrows that exception.
                Select Case ClaveTipo.ToUpper().Trim()
                    Case "FACT"
                        Return Me.mClsDao.GetTipoComprobante(CInt(eOperacionesTablaTipoComprobante.Factura))
                    Case "NOTC"
                        Return Me.mClsDao.GetTipoComprobante(CInt(eOperacionesTablaTipoComprobante.NotaDeCredito))
                    Case "NOTD"
                        ' NOTD loads the same Factura record as FACT, not a type of its own.
                        Return Me.mClsDao.GetTipoComprobante(CInt(eOperacionesTablaTipoComprobante.Factura))
                    Case "RECIBO NET"
                        ' RECIBO NET is the only key served by a dedicated DAO query instead of an
                        ' enum id.
                        Return Me.mClsDao.GetReciboNetTipoComprobante
                    Case "CFDI"
                        Return Me.mClsDao.GetTipoComprobante(CInt(eOperacionesTablaTipoComprobante.CFDI))
                    Case "NOT"
                        ' NOT maps to the Traslado type.
                        Return Me.mClsDao.GetTipoComprobante(CInt(eOperacionesTablaTipoComprobante.Traslado))
                    Case Else
                        ' Any unrecognised key falls back to the Factura type instead of raising
                        ' an error.
                        Return Me.mClsDao.GetTipoComprobante(CInt(eOperacionesTablaTipoComprobante.Factura))
                End Select
            Catch ex As Exception
                Throw ex
            End Try


        End Function

        Public Function GetTipoComprobanteByDescription(ByVal Description As String) As CLS_TipoComprobanteInfo
            Try
                Dim TipointoRead As CLS_TipoComprobanteInfo
                ' The DAO alone decides how the description text is matched and what returns when
                ' nothing matches.
                TipointoRead = Me.mClsDao.GetTipoComprobanteByDescription(Description)
                Return TipointoRead
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Obtiene la lista de todos los tipos de comprobantes.
        ''' </summary>
        ''' <returns>Lista de tipos de comprobantes</returns>
        Public Function GetTiposComprobante() As List(Of CLS_TipoComprobanteInfo)
            Return Me.mClsDao.GetTiposComprobante()
        End Function

        ''' <summary>
        ''' Obtiene la lista de todos los tipos de comprobantes que estan disponibles para ser emitidos.
        ''' </summary>
        ''' <returns>Lista de tipos de comprobantes</returns>
        Public Function GetTiposComprobanteParaEmision() As List(Of CLS_TipoComprobanteInfo)
            ' The DAO decides which types count as available for emission.
            Return Me.mClsDao.GetTiposComprobanteParaEmision()
        End Function

        ''' <summary>
        ''' Obtiene la tabla de todos los tipos de comprobantes.
        ''' </summary>
        ''' <returns>Tabla de tipos de comprobantes</returns>
        Public Function GetTiposComprobanteTable() As DataTable
            Return Me.mClsDao.GetTiposComprobanteTable()
        End Function

        ''' <summary>
        ''' Obtiene la tabla de todos los tipos de comprbantes, incluyendo su plantilla de impresion (CrystalReport XML)
        ''' </summary>
        ''' <returns>Tabla de tipos de comprobantes</returns>
        Public Function GetTiposComprobanteWithReportTable() As DataTable
            Return Me.mClsDao.GetTiposComprobanteTableWhitReport()
        End Function

        Public Function SaveReportLayout(ByVal TipoInfo As CLS_TipoComprobanteInfo, ByVal StreamReport As String) As Object
            ' Hands the layout text and its owning type to the DAO's InsertReportLayout and
            ' returns that call's result untyped, as Object.
            Return Me.mClsDao.InsertReportLayout(TipoInfo, StreamReport)
        End Function

        ''' <summary>
        ''' Verifica que los libros en que se guardan las distinatas plantillas existan
        ''' </summary>
        ''' <returns>Existe o no el libro</returns>
        Public Function CheckIfBookExists() As Boolean
            Try
                Dim bReturn As Boolean = True
                ' The name comes from CLS_TipoComprobanteDAO.BookName, not the BookName constant
                ' above, so the check looks for whatever name the DAO defines, filtered to
                ' Tab_Tipo = 3.
                Dim sSQL As String = String.Format("SELECT [NAME]  FROM TAB_EST WHERE  Tab_Tipo = 3 AND [NAME] = '{0}' ", CLS_TipoComprobanteDAO.BookName)

                ' bReturn starts True, so the AND leaves the result equal to ChkifBookExists. The
                ' new CLS_Book receives this object's connection string, which is read from the
                ' DAO.
                bReturn = bReturn And New CLS_Book() With {.ConnectionString = ConnectionString}.ChkifBookExists(sSQL)
                Return bReturn

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Both Verify methods only forward to the DAO, which holds the checks for the default and
        ''' Recibo NET types.
        ''' </summary>
        Public Sub VerifyDefaultCFDTypes()
            Me.mClsDao.VerifyDefaultCFDTypes()
        End Sub

        Public Sub VerifyReciboNEtCFDTypes()
            Me.mClsDao.VerifyReciboNEtCFDTypes()
        End Sub

        ''' <summary>
        ''' Salvar un tipo de comprobante.
        ''' </summary>
        ''' <param name="EntityObject">Tipo de comprobante a salvar</param>
        ''' <returns>ID del tipo de comprobante salvado</returns>
        Public Function Save(ByVal EntityObject As CLS_TipoComprobanteInfo) As Integer
            ' Both branches below assign this before it is returned.
            Dim IDTipoComprobante As Integer = 0
            Try

                If Not EntityObject Is Nothing Then
                    With EntityObject
                        ' Id decides the path. Any non-zero value, negatives included, counts as
                        ' an existing row: it is updated and returned unchanged, so Id 15 updates
                        ' row 15 and returns 15. An Id of 0 means a new row, and the id comes back
                        ' from Insert.
                        If .Id <> 0 Then
                            Me.mClsDao.Update(EntityObject)
                            IDTipoComprobante = .Id
                        Else
                            IDTipoComprobante = Me.mClsDao.Insert(EntityObject)
                        End If
                    End With
                Else
                    ' The method's own Catch below catches this throw, so callers see it wrapped
                    ' with the same prefix as DAO failures.
                    Throw New Exception("Debe proporcionar un valor para el objeto a salvar.")
                End If

                Return IDTipoComprobante
            Catch ex As Exception
                ' Every failure, including the Nothing check, goes to the console and is rethrown
                ' as a plain Exception with only the message text. No inner exception is attached.
                Dim sErrMsg As String = String.Format("Obtuvimos la siguiente excepcion: {0}" & vbCrLf, ex.Message)
                Console.WriteLine(sErrMsg)
                Throw New Exception(sErrMsg)

            End Try
        End Function

        ''' <summary>
        ''' Obtiene el book structure que se utiliza para hacer el panel estático para capturar los
        ''' datos del Header de las facturas.  La construcción de la estructura depende de los valores
        ''' default que se utilizan en la aplicación.
        ''' </summary>
        ''' <returns>Book Structure</returns>
        Public Function GetTipoOperacionBookStructure() As CLS_BookStructure
            ' Builds the definition only in memory. Nothing here saves the book or the template.
            Try
                ' Display name given to CLS_BookStructure, separate from the book's internal Name
                ' set below.
                Dim sBookName As String = "Tipos de Operación"
                Dim Book As CLS_BookInfo
                Book = New CLS_BookInfo
                With Book
                    .ActualFolio = 1
                    .InitialFolio = 1
                    ' The global gUsuario must be set before calling, because its Login is
                    ' recorded as the last user.
                    .LastUser = gUsuario.Login

                    'El Libro de Tipo de Operación no puede tener cambiado el Nombre
                    .Name = "eFact_OperType"
                    .Description = "Tipos de Operación CFD"
                    .Status = CLS_BookInfo.eStatus.Open
                    .IsInternalBook = True
                End With
                ' The fields form one column. X stays 0 and Y grows by 20 per field, giving 0, 20,
                ' 40, 60, 80, 100, 120 and 140 for the eight fields in order.
                Dim iXCoordinate As Integer
                Dim iCoordinate As Integer
                Dim TemplateFields As New CLS_Template_Field_Collection
                Dim Field As CLS_Template_Fields
                With TemplateFields
                    Field = New CLS_Template_Fields

                    iXCoordinate = 0
                    iCoordinate = 0

                    With Field
                        .Coord_X = iXCoordinate
                        .Coord_Y = iCoordinate
                        .Description = "Clave del Tipo de Comprobante"
                        .Documentation = "Clave para identificar al tipo de comprobante."
                        .FieldName = "F1"
                        .FieldType = "Text"
                        .isMandatory = True
                        .Length = 50
                        .Letter = String.Empty
                        .Read_Only = False
                        .SectionType = "E"c
                        .TabIndex = 0
                        .Width = 112
                        ' Only F1 is marked BaseField. It is also the column the help query in
                        ' GetOrCreateTipoComprobanteHelp sorts by.
                        .BaseField = 1
                        .ActualizaChecka = True
                    End With

                    .Add(Field)

                    Field = New CLS_Template_Fields
                    iCoordinate += 20
                    With Field
                        .Coord_X = iXCoordinate
                        .Coord_Y = iCoordinate
                        .Description = "Header1"
                        .Documentation = "Descripción del tipo de comprobante."
                        .FieldName = "Header1"
                        .FieldType = "Text"
                        .isMandatory = True
                        ' Only Header1, Header2 and Header9 get letters, A, B and C. The other
                        ' fields are left empty or unset.
                        .Letter = "A"
                        .Read_Only = False
                        .SectionType = "E"c
                        .TabIndex = 2
                        .Width = 112
                        .ActualizaChecka = True
                    End With

                    .Add(Field)

                    Field = New CLS_Template_Fields
                    iCoordinate += 20

                    With Field
                        .Coord_X = iXCoordinate
                        .Coord_Y = iCoordinate
                        .Description = "Formato Impresión"
                        .Documentation = "Formato de Impresión para facturas."
                        .FieldName = "Header2"
                        .FieldType = "Text"
                        .isMandatory = True
                        .Letter = "B"
                        .Read_Only = False
                        .SectionType = "E"c
                        .TabIndex = 4
                        .Width = 112
                        .ActualizaChecka = True
                    End With

                    .Add(Field)

                    Field = New CLS_Template_Fields
                    iCoordinate += 20

                    With Field
                        .Coord_X = iXCoordinate
                        .Coord_Y = iCoordinate
                        .Description = "Certificado"
                        .Documentation = "Certificado CSD a utilizar para facturar."
                        .FieldName = "Header3"
                        .FieldType = "Text"
                        .isMandatory = False
                        .Length = 100
                        .Letter = String.Empty
                        .Read_Only = False
                        .SectionType = "E"c
                        .TabIndex = 8
                        .Width = 300
                        ' Hidden from the panel but kept in the template. Header5, Header6 and
                        ' Header9 are hidden the same way.
                        .Hide = True
                        .ActualizaChecka = True
                    End With

                    .Add(Field)

                    Field = New CLS_Template_Fields
                    iCoordinate += 20

                    With Field
                        .Coord_X = iXCoordinate
                        .Coord_Y = iCoordinate
                        .Description = "Tamaño de Papel"
                        .Documentation = "Tamaño de Papel a utilizar para imprimir la factura."
                        .FieldName = "Header4"
                        .FieldType = "Combo"
                        .isMandatory = False
                        .Read_Only = False
                        .SectionType = "E"c
                        ' TabIndex runs 0, 2, 4, 8, 24, 12, 16, 20 in field order, so this combo
                        ' comes last in tab order even though it sits fifth on screen.
                        .TabIndex = 24
                        .Width = 300
                        .Hide = False
                        .ActualizaChecka = True
                    End With

                    .Add(Field)

                    Field = New CLS_Template_Fields
                    iCoordinate += 20

                    With Field
                        .Coord_X = iXCoordinate
                        .Coord_Y = iCoordinate
                        .Description = "Nombre de reporte de impresion"
                        .Documentation = "Se agrega para definir el reporte de Impresión por tipo de operación."
                        .FieldName = "Header5"
                        .FieldType = "Text"
                        .isMandatory = False
                        .Length = 4000
                        .Read_Only = False
                        .SectionType = "E"c
                        .TabIndex = 12
                        .Width = 112
                        .Hide = True
                        .ActualizaChecka = True
                    End With

                    .Add(Field)

                    Field = New CLS_Template_Fields
                    iCoordinate += 20

                    With Field
                        .Coord_X = iXCoordinate
                        .Coord_Y = iCoordinate
                        .Description = "Reporte Physicial File"
                        .Documentation = ""
                        .FieldName = "Header6"
                        ' The template's only File field, and it is read-only.
                        .FieldType = "File"
                        .isMandatory = False
                        .Read_Only = True
                        .SectionType = "E"c
                        .TabIndex = 16
                        .Width = 112
                        .Hide = True
                        .ActualizaChecka = True
                    End With

                    .Add(Field)

                    ' For this last field Y is advanced before the field is created, unlike the
                    ' others, but the offset is still 140.
                    iCoordinate += 20

                    Field = New CLS_Template_Fields
                    With Field
                        .Coord_X = iXCoordinate
                        .Coord_Y = iCoordinate
                        ' Starts at 0 and is hidden and read-only, so it cannot be edited through
                        ' the panel.
                        .DefaultValue = 0
                        .Description = "Tipo de Comprobante"
                        .Documentation = "Seleccionar el tipo de Comprobante al que aplicara para el registro"
                        .FieldName = "Header9"
                        .FieldType = "Text"
                        .Hide = True
                        .isMandatory = False
                        .Letter = "C"
                        .Read_Only = True
                        .SectionType = "E"c
                        .TabIndex = 20
                        .Width = 112
                        .ActualizaChecka = True
                    End With

                    .Add(Field)
                End With

                'Regresar la estructura para la impresión.

                Dim book2 As CLS_Template
                ' The template's Description is the book's internal Name and its Version is
                ' TemplateVersion, which ties it to the eFact_OperType book.
                book2 = New CLS_Template()
                book2.Description = Book.Name
                book2.Fields = TemplateFields
                book2.Version = CLS_TipoComprobanteBAL.TemplateVersion

                ' Combines the global gPs with the book, the display name and the template.
                Return New CLS_BookStructure(gPs, Book, sBookName, book2)

            Catch ex As Exception
                ' Any failure here, such as an unset gUsuario, is logged to the console and
                ' rethrown with only the wrapped message.
                Dim sMsg As String = String.Format("no se pudo construir el tipo de operación debido a la siguiente excepcion: {0}", ex.Message)
                Console.WriteLine(sMsg)
                Throw New Exception(sMsg)
            End Try
        End Function
        ''' <summary>
        ''' Passes a sample TipoComprobante object to the DAO's FindBy and returns the list it
        ''' builds.
        ''' </summary>
        Public Function FindBy(ByVal TipoComprobante As CLS_TipoComprobanteInfo) As List(Of CLS_TipoComprobanteInfo)
            Return Me.mClsDao.FindBy(TipoComprobante)
        End Function


        ''' <summary>
        ''' A schema change done by the DAO, against whatever connection string the DAO currently
        ''' holds.
        ''' </summary>
        Public Sub AlterTableFieldReport()
            Me.mClsDao.AlterTableFieldReport()
        End Sub

        ''' <summary>
        ''' Regresa el Id del Libro con la tabla de selección de 
        ''' tipos de comprobantes
        ''' </summary>
        ''' <returns>Id del HELP</returns>
        Public Function GetOrCreateTipoComprobanteHelp() As Integer
            ' Both lookups use the fixed name "eFact_OperType", the same literal the book
            ' structure above uses.
            Dim iBookIdTipoOperacion As Integer = New CLS_Book().GetId("eFact_OperType")
            Dim TableName As String = New CLS_MAESTRA().GetHeaderTableName("eFact_OperType")
            Dim iReturn As Integer = 0

            ' If the book is not found (id 0 or less), no help entry is looked up or created and 0
            ' is returned.
            If iBookIdTipoOperacion > 0 Then
                Dim Help As New CLS_HELP
                Dim Tab As New CLS_TabEstInfo() With {.Description = CLS_TipoComprobanteBAL.TipoComprobanteHelpName}
                ' Searches existing help entries by the TipoComprobanteHelpName description, so
                ' repeated calls reuse one entry instead of adding duplicates.
                Dim OHelpDesc As List(Of CLS_TabEstInfo) = Help.FindBy(Tab)

                If Not OHelpDesc Is Nothing AndAlso OHelpDesc.Count > 0 Then
                    ' When several entries match, the first one's Id is returned.
                    iReturn = OHelpDesc.Item(0).Id
                Else
                    Tab.Field1 = "F1"
                    ' The help query reads the book's data table, named B plus the book id. For id
                    ' 57 it becomes SELECT * FROM B57 ORDER BY F1.
                    Tab.Code = String.Format("SELECT * FROM B{0} ORDER BY F1", iBookIdTipoOperacion)
                    Tab.Header1 = "Header1"
                    Tab.TableName = TableName
                    ' Insert returns the new help id, which is stored on Tab and returned to the
                    ' caller.
                    Tab.Id = Help.Insert(Tab)
                    iReturn = Tab.Id
                End If
            End If

            Return iReturn
        End Function

#End Region

    End Class


End Namespace
