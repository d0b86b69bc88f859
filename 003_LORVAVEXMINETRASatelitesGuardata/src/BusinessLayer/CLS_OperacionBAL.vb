' Saves and looks up operation records through the single DAO held in m_OperacionDAO, and builds
' or adjusts eBook structures through the CoreFoundation eBook layer. Each Save overload first
' calls a matching private ActualizarDatosOperacion overload to find any stored record. That call
' copies the stored Id, BookId and status flags onto the caller's object, and its result decides
' between insert and update. The lookup methods GetOperacion, GetOperacionByComprobante,
' GetOperacionByComprobantePago and GetLastOperacion replace the DAO with a new instance that gets
' only this object's connection string, and the replacement stays in place for later calls.
' TempPath is separate state that defaults to the application's startup folder.
Imports Minetra.Componentes
Imports LORVAVEX.Minetra.Componentes
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace BusinessLayer
    ''' <summary>
    ''' Business wrapper over a single CLS_OperacionDAO. Some lookup methods swap that DAO for a new
    ''' instance that carries the same connection string.
    ''' </summary>
    Public Class CLS_OperacionBAL

#Region " Declaraciones "

        ''' <summary>
        ''' Created in the constructor and reassigned by the four Get lookups above. Those lookups
        ''' copy the connection string into the new instance, so ConnectionString reads the same
        ''' before and after a lookup. Every other method calls whatever instance is current at that
        ''' moment.
        ''' </summary>
        Protected m_OperacionDAO As DataLayer.CLS_OperacionDAO

#End Region

#Region " Propiedades "
        ''' <summary>
        ''' Stored on the DAO rather than here.
        ''' </summary>
        Public Property ConnectionString() As String
            Get
                Return Me.m_OperacionDAO.ConnectionString
            End Get
            Set(ByVal value As String)
                Me.m_OperacionDAO.ConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' Ruta de Acceso temporal
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property TempPath() As String
            Get
                Return Me._TempPath
            End Get
            Set(ByVal value As String)
                Me._TempPath = value
            End Set
        End Property

#End Region

#Region " Variables "
        ''' <summary>
        ''' Set once per instance from Application.StartupPath, so TempPath returns the folder the
        ''' Windows Forms application started from until a caller changes it.
        ''' </summary>
        Private _TempPath As String = Application.StartupPath
#End Region

#Region " Constructores "
        Sub New()
            ' ConnectionString reads and writes through this instance, so it must exist before the
            ' property is touched; the constructor guarantees that.
            Me.m_OperacionDAO = New DataLayer.CLS_OperacionDAO
        End Sub
#End Region

#Region "CRUD"
        '''' <summary>
        '''' Inserta o Actualiza un objeto de tipo CLS_OperacionInfo en la base de datos
        '''' </summary>
        '''' <param name="OperacionInfo">Objeto de tipo CLS_OperacionInfo a insertar o actualizar</param>
        '''' <returns>Llave primaria del objeto CLS_OperacionInfo insertado o actualizado</returns>
        '''' <remarks></remarks>
        Public Overridable Function Save(ByVal SerieInfo As CLS_SerieInfo, ByVal OperacionInfo As CLS_OperacionInfo) As Integer
            ' ActualizarDatosOperacion returns False when no record matches the control number or
            ' when the match is cancelled, and a new row is inserted. Otherwise the stored Id is
            ' copied onto OperacionInfo. For a stored record with Id 15 that is not cancelled,
            ' IsGenerated False leads to Update with Id 15. IsGenerated True returns 15 with no
            ' database write.
            Try
                If Not ActualizarDatosOperacion(SerieInfo, OperacionInfo) Then
                    Return Me.m_OperacionDAO.Insert(SerieInfo, OperacionInfo)
                Else
                    If Not OperacionInfo.IsGenerated Then
                        Return Me.m_OperacionDAO.Update(OperacionInfo)
                    Else
                        Return OperacionInfo.Id
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Overridable Function ActualizarUUID(ByVal SerieInfo As CLS_SerieInfo, ByVal OperacionInfo As CLS_OperacionInfo) As Integer
            Try
                ' The series' BookId overwrites whatever BookId the caller set, so UpdateUUID
                ' always works against the series' book.
                OperacionInfo.BookId = SerieInfo.BookId
                Return Me.m_OperacionDAO.UpdateUUID(OperacionInfo)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Inserta o Actualiza un objeto de tipo CLS_OperacionInfo en la base de datos
        ''' </summary>
        ''' <param name="OperacionInfo">Objeto de tipo CLS_OperacionInfo a insertar o actualizar</param>
        ''' <returns>Llave primaria del objeto CLS_OperacionInfo insertado o actualizado</returns>
        ''' <remarks></remarks>
        Public Overridable Function Save(ByVal OperacionInfo As CLS_OperacionInfo) As Integer
            Try
                Dim Id As Integer
                ' Unlike the series overload, this lookup is keyed by TipoComprobante. Any stored
                ' match, even a cancelled one, leads to Update, and IsGenerated does not skip the
                ' write.
                If Not ActualizarDatosOperacion(OperacionInfo) Then
                    Id = Me.m_OperacionDAO.Insert(OperacionInfo)
                Else
                    Id = Me.m_OperacionDAO.Update(OperacionInfo)
                End If
                Return Id
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Overridable Function UpdateOperacionComprobante(ByVal OperacionInfo As CLS_OperacionInfo) As Integer
            Try
                Return Me.m_OperacionDAO.UpdateOperacionComprobante(OperacionInfo)
            Catch ex As Exception
                Throw ex
            End Try
        End Function


#End Region

#Region "Métodos Especiales"
        Public Function SavePDFFile(ByVal OperacionInfo As CLS_OperacionInfo) As Integer
            Dim Result As Integer
            Try

                Result = Me.m_OperacionDAO.UpdatePDFFile(OperacionInfo)

                Return Result
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function GetOperacion(ByVal SerieInfo As CLS_SerieInfo, ByVal OperacionId As Integer) As CLS_OperacionInfo
            Try
                ' The fresh DAO replaces m_OperacionDAO for good, so later calls such as Save run
                ' against it rather than the instance made by the constructor.
                Dim loDataAcces As New DataLayer.CLS_OperacionDAO
                loDataAcces.ConnectionString = Me.ConnectionString
                Me.m_OperacionDAO = loDataAcces

                ' Only Id is set on this probe object; its other fields keep the defaults of a new
                ' CLS_OperacionInfo when the DAO receives it.
                Dim oOperacion As New CLS_OperacionInfo()
                oOperacion.Id = OperacionId
                Return Me.m_OperacionDAO.GetOperacion(SerieInfo, oOperacion)

            Catch ex As Exception
                Throw ex
            End Try

        End Function


        Public Function GetOperacionByComprobante(ByVal SerieInfo As CLS_SerieInfo, ByVal OperationBookId As Integer, ByVal OperationId As Integer) As CLS_OperacionInfo
            Try

                Dim loDataAcces As New DataLayer.CLS_OperacionDAO
                loDataAcces.ConnectionString = Me.ConnectionString
                Me.m_OperacionDAO = loDataAcces

                Dim oOperacion As New CLS_OperacionInfo()
                oOperacion.Id = OperationId
                ' oOperacion.Id holds OperationId here, so the DAO receives the same number the
                ' caller passed in.
                Return Me.m_OperacionDAO.GetOperacionByComprobante(SerieInfo, OperationBookId, oOperacion.Id)

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        Public Function GetOperacionByComprobantePago(ByVal Num_Doc As String, Optional ByVal ConnString As String = "") As CLS_OperacionInfo
            Try
                Dim loDataAcces As New DataLayer.CLS_OperacionDAO
                loDataAcces.ConnectionString = Me.ConnectionString
                Me.m_OperacionDAO = loDataAcces

                Dim oOperacion As New CLS_OperacionInfo()
                ' CInt throws InvalidCastException for a non-numeric Num_Doc such as "A12", so
                ' that input fails before any DAO query runs. The DAO itself receives the original
                ' string together with ConnString.
                oOperacion.Id = CInt(Num_Doc)
                Return Me.m_OperacionDAO.GetOperacionByComprobantePago(Num_Doc, ConnString)

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        Public Function GetLastOperacion(ByVal serie As String) As Integer
            Try
                Dim loDataAcces As New DataLayer.CLS_OperacionDAO
                loDataAcces.ConnectionString = Me.ConnectionString
                Me.m_OperacionDAO = loDataAcces

                ' Queried with the series name as given; the Integer result comes straight from
                ' the DAO.
                Return Me.m_OperacionDAO.GetLastOperacion(serie)
            Catch ex As Exception
                Throw ex
            End Try

        End Function
        
        ''' <summary>
        ''' Actualiza los Datos de Operacion, en conjunto con el eDocument si es que pertenece al mismo
        ''' </summary>
        ''' <param name="OperacionInfo"></param>
        ''' <returns></returns>
        ''' <remarks>
        ''' </remarks>
        Private Function ActualizarDatosOperacion(ByVal SerieInfo As CLS_SerieInfo, ByVal OperacionInfo As CLS_OperacionInfo) As Boolean
            Try
                'Verificando si ya ha sido guardada en base
                Dim TempOperacion As CLS_OperacionInfo = Me.m_OperacionDAO.GetOperacionByNumeroControl(SerieInfo, OperacionInfo)
                If Not TempOperacion Is Nothing Then
                    If Not TempOperacion.IsCancelled Then
                        ' The stored identity and flags overwrite the caller's values, so the
                        ' Update that follows in Save targets the existing row and sees its
                        ' generated state.
                        OperacionInfo.Id = TempOperacion.Id
                        OperacionInfo.BookId = TempOperacion.BookId
                        OperacionInfo.IsGenerated = TempOperacion.IsGenerated
                        OperacionInfo.IsCancelled = TempOperacion.IsCancelled
                        Return True
                    End If
                End If

                ' Reached when nothing is stored, or when the stored record is cancelled. For a
                ' cancelled stored record with Id 9, OperacionInfo ends with Id 0 and IsCancelled
                ' True, and Save inserts a new row carrying that flag.
                OperacionInfo.Id = 0
                If Not TempOperacion Is Nothing Then
                    OperacionInfo.IsCancelled = TempOperacion.IsCancelled
                End If
                Return False
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Actualiza los Datos de Operacion, en conjunto con el eDocument si es que pertenece al mismo
        ''' </summary>
        ''' <param name="OperacionInfo"></param>
        ''' <returns></returns>
        ''' <remarks>
        ''' </remarks>
        Private Function ActualizarDatosOperacion(ByVal OperacionInfo As CLS_OperacionInfo) As Boolean
            Try
                'Verificando si ya ha sido guardada en base

                Dim TempOperacion As CLS_OperacionInfo = Me.m_OperacionDAO.GetOperacion(OperacionInfo.TipoComprobante, OperacionInfo)

                If Not TempOperacion Is Nothing Then

                    OperacionInfo.Id = TempOperacion.Id
                    OperacionInfo.BookId = TempOperacion.BookId
                    OperacionInfo.IsGenerated = TempOperacion.IsGenerated
                    OperacionInfo.IsCancelled = TempOperacion.IsCancelled
                    Return True
                End If

                ' Reached only when no stored record exists; Id 0 tells the following Insert to
                ' create a new row.
                OperacionInfo.Id = 0
                If Not TempOperacion Is Nothing Then
                    OperacionInfo.IsCancelled = TempOperacion.IsCancelled
                End If
                Return False
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function UpdateStatusGenerado(ByVal OperacionInfo As CLS_OperacionInfo) As Boolean
            ' This wrapper always passes String.Empty as the second argument to the DAO.
            Return Me.m_OperacionDAO.UpdateStatusGenerado(OperacionInfo, String.Empty)
        End Function

        Public Function UpdateFolioPolizaCXC(ByVal OperacionInfo As CLS_OperacionInfo, ByVal EsCancelacion As Boolean) As Boolean
            ' EsCancelacion is forwarded unchanged; this method has no Try block, so DAO
            ' exceptions reach the caller as thrown.
            Return Me.m_OperacionDAO.UpdateFolioPolizaCXC(OperacionInfo, EsCancelacion)
        End Function

        ''' <summary>
        ''' Devuelve la estructura para insertar Facturas
        ''' </summary>
        ''' <param name="BookId"></param>
        ''' <returns>CLS_BookStructure</returns>
        ''' <remarks> 
        ''' </remarks>
        Public Function GetConfigurationIvaEnDetalle(ByVal BookId As Integer) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
            Dim oBookStructure As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure = Nothing
            Try
                ' A BookId of 0 or less throws MissingBookID. The Catch below rewraps it, so the
                ' caller sees StructureErrorMsg with that text inside it.
                If BookId > 0 Then
                    Dim oBook As CoreFoundation.eBook.EntityObjects.CLS_BookInfo = New CoreFoundation.eBook.BusinessLayer.CLS_Book().GetBook(BookId)
                    Dim ootemplate As New CoreFoundation.eBook.BusinessLayer.CLS_Template(oBook.TemplateId)

                    ' A template Id of 0 or less skips building the structure, and the method then
                    ' returns Nothing without an error.
                    If ootemplate.Id > 0 Then
                        Dim _Fields As CoreFoundation.eBook.BusinessLayer.CLS_Template_Field_Collection
                        Dim _Field As CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                        _Fields = ootemplate.Fields

                        ' Both fields are looked up in the detail section 'D'. OrdenVenta becomes
                        ' visible, optional and editable at tab index 56. Pedido becomes visible,
                        ' mandatory and read-only at tab index 64. A field that is missing is
                        ' simply left out.
                        _Field = _Fields.GetField("OrdenVenta", "D"c)
                        If Not _Field Is Nothing Then
                            _Field.DefaultValue = 0
                            _Field.Hide = False
                            _Field.isMandatory = False
                            _Field.Read_Only = False
                            _Field.TabIndex = 56
                        End If

                        _Field = _Fields.GetField("Pedido", "D"c)
                        If Not _Field Is Nothing Then
                            _Field.DefaultValue = 0
                            _Field.Hide = False
                            _Field.isMandatory = True
                            _Field.Read_Only = True
                            _Field.TabIndex = 64
                        End If

                        ' The structure is built from the modified in-memory template; nothing in
                        ' this method calls Save on the edited fields.
                        oBookStructure = New CoreFoundation.eBook.BusinessLayer.CLS_BookStructure(LORVAVEX.MINETRA.Resources.Constants.ELEMENT_GUARDATA_ROOT, oBook, String.Empty, ootemplate)
                    End If
                Else
                    Throw New Exception(CoreFoundation.Constants.Messages.MissingBookID)
                End If
            Catch ex As Exception
                ' Every failure, including MissingBookID and errors from loading the book, is
                ' written to the console and rethrown as a plain Exception. Only the original
                ' message text survives, placed into StructureErrorMsg.
                Dim Message As String = String.Format(CoreFoundation.Constants.Messages.StructureErrorMsg, ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
            Return oBookStructure
        End Function

        ''' <summary>
        ''' Devuelve la estructura para insertar ADDENDA Soriana
        ''' </summary>
        ''' <param name="BookId"></param>
        ''' <returns>CLS_BookStructure</returns>
        ''' <remarks> 
        ''' </remarks>
        Public Function GetConfigurationAddendaSoriana(ByVal BookId As Integer) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure

            Dim oBookStructure As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure = Nothing
            Try
                ' Follows the same validation and template loading as
                ' GetConfigurationIvaEnDetalle; only the handling of the OrdenVenta field differs.
                If BookId > 0 Then
                    Dim oBook As CoreFoundation.eBook.EntityObjects.CLS_BookInfo = New CoreFoundation.eBook.BusinessLayer.CLS_Book().GetBook(BookId)
                    Dim ootemplate As New CoreFoundation.eBook.BusinessLayer.CLS_Template(oBook.TemplateId)

                    If ootemplate.Id > 0 Then
                        Dim _Fields As CoreFoundation.eBook.BusinessLayer.CLS_Template_Field_Collection
                        Dim _Field As CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                        _Fields = ootemplate.Fields

                        _Field = _Fields.GetField("OrdenVenta", "D"c)
                        ' A missing OrdenVenta field is replaced by a new detail field of that name. An Id of 0 marks
                        ' a field not yet persisted, and such a field is added to the collection
                        ' so the structure includes it.
                        If _Field Is Nothing Then
                            _Field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                            _Field.FieldName = "OrdenVenta"
                            _Field.SectionType = "D"c
                        End If
                        If _Field.Id = 0 Then
                            _Fields.Add(_Field)
                        End If

                        ' The structure is built from a template whose field collection now holds
                        ' an OrdenVenta detail field in every case.
                        oBookStructure = New CoreFoundation.eBook.BusinessLayer.CLS_BookStructure(LORVAVEX.MINETRA.Resources.Constants.ELEMENT_GUARDATA_ROOT, oBook, String.Empty, ootemplate)
                    End If
                Else
                    Throw New Exception(CoreFoundation.Constants.Messages.MissingBookID)
                End If
            Catch ex As Exception
                ' Errors here are formatted with GenericErrorMsg from the MINETRA resources, not
                ' StructureErrorMsg, so callers see different wording from the IVA structure
                ' method.
                Dim Message As String = String.Format(LORVAVEX.MINETRA.Resources.Messages.GenericErrorMsg, ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
            Return oBookStructure

        End Function

        Public Function Delete(ByVal BookId As Integer, ByVal DocumentNumber As Integer) As Boolean
            Try
                ' Loads the book by Id, wraps it as a book document, and selects the document by
                ' number before deleting it.
                Dim oBook As New CoreFoundation.eBook.BusinessLayer.CLS_Book_Document(New CoreFoundation.eBook.BusinessLayer.CLS_Book().GetBook(BookId))
                oBook.SetNumDocto(DocumentNumber)
                oBook.Delete()

                ' Success always returns True; the method never returns False, because any failure
                ' comes out as an exception instead.
                Return True
            Catch ex As Exception
                ' The DeleteErrorMsg text is resolved through GetResourceValue before formatting,
                ' unlike the two structure methods above, which format their message constants
                ' directly.
                Dim Message As String = String.Format(CoreFoundation.GetResourceValue(CoreFoundation.Constants.Messages.DeleteErrorMsg), ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function

        Public Function GetOperacionByNumeroControl(ByVal SerieInfo As CLS_SerieInfo, ByVal OperacionInfo As CLS_OperacionInfo) As CLS_OperacionInfo
            ' This method and the pass-throughs below use the current DAO without replacing it, so
            ' they run against the instance set by the constructor or by the last Get lookup.
            Return Me.m_OperacionDAO.GetOperacionByNumeroControl(SerieInfo, OperacionInfo)
        End Function

        Public Function GetOperacionPolizaCXCByUUID(ByVal SerieInfo As CLS_SerieInfo, ByVal UUID As String) As CLS_OperacionInfo
            Return Me.m_OperacionDAO.GetOperacionPolizaCXCByUUID(SerieInfo, UUID)
        End Function

        Public Function GetOperacionByFolioNumber(ByVal SerieInfo As CLS_SerieInfo, ByVal FolioNumber As String) As String
            ' The DAO returns a String here, not an operation object, for the folio number given.
            Return Me.m_OperacionDAO.getOperacionByFolioNumber(SerieInfo, FolioNumber)
        End Function

        Public Function GetOperacionPolizaCXCByFolioNumber(ByVal SerieInfo As CLS_SerieInfo, ByVal FolioNumber As String) As CLS_OperacionInfo
            Return Me.m_OperacionDAO.GetOperacionPolizaCXCByFolioNumber(SerieInfo, FolioNumber)
        End Function

        Public Function UpdatePrepagoTEMP(ByVal SerieInfo As CLS_SerieInfo, ByVal ComprobanteInfo As CLS_ComprobanteInfo) As Integer
            ' The comprobante info is passed along with the series; the Integer result comes
            ' straight from the DAO.
            Return Me.m_OperacionDAO.UpdatePrepagoTEMP(SerieInfo, ComprobanteInfo)
        End Function


        Public Function AlterObservacionesPagos() As Integer
            Return Me.m_OperacionDAO.AlterObservacionesPagos()
        End Function
        Public Function UpdatePedidoPreFactura(ByVal OperacionId As Integer, ByVal SerieName As String, ByVal Pedido As Integer) As Integer
            Return Me.m_OperacionDAO.UpdatePedidoPreFactura(OperacionId, SerieName, Pedido)
        End Function

        Public Sub cxcCampo_StatusSemaforo(ByVal bookName As String)
            ' Unlike the other eBook methods, the book is looked up by name rather than by Id.
            ' This lookup and the help search run before the Try block.
            Dim oBook As CoreFoundation.eBook.EntityObjects.CLS_BookInfo = New CoreFoundation.eBook.BusinessLayer.CLS_Book().GetBook(bookName)
            Dim field As New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            ' helpID stays 0 when the help search returns Nothing or an empty list, and then the
            ' method changes nothing.
            Dim helpID As Integer = 0
            Dim oHelp As New CoreFoundation.eBook.BusinessLayer.CLS_HELP
            Dim oTabEstInfo As CoreFoundation.eBook.EntityObjects.CLS_TabEstInfo
            Dim oTabEstInfoList As Generic.List(Of CoreFoundation.eBook.EntityObjects.CLS_TabEstInfo)
            oTabEstInfo = New CoreFoundation.eBook.EntityObjects.CLS_TabEstInfo()
            oTabEstInfo.Description = "SEMÁFORO DE PAGOS" ' en Descripcion viene el Titulo del Tab
            ' The search matches on Description, which holds the tab title. Only the first
            ' matching entry's Id is used.
            oTabEstInfoList = oHelp.FindBy(oTabEstInfo)
            If Not oTabEstInfoList Is Nothing Then
                If oTabEstInfoList.Count > 0 Then
                    helpID = oTabEstInfoList(0).Id
                End If
            End If
            Try
                If helpID > 0 Then
                    ' Searches the book's template for the header-section ('E') field FEmision.
                    ' Only the first match is changed.
                    field.FieldName = "FEmision"
                    field.SectionType = "E"c
                    field.TemplateId = oBook.TemplateId
                    Dim collectionFields As CoreFoundation.eBook.BusinessLayer.CLS_Template_Field_Collection = CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields.FindBy(field)
                    If Not collectionFields Is Nothing Then
                        If collectionFields.Count > 0 Then
                            field = collectionFields(0)
                            ' Attaches the payments help tab to the field and hides it, then
                            ' persists the change with Save. Running the method again rewrites the
                            ' same values.
                            field.HelpId = helpID
                            field.Hide = True
                            field.Save()
                        End If
                    End If

                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

#End Region

    End Class
End Namespace
