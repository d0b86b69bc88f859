' Wraps a data-access object for invoice records and adds the rules for deciding between insert
' and update, for marking invoices paid, and for finding related accounting operations. Each save
' first asks whether the invoice already exists, then inserts or updates through the data-access
' object, optionally inside a transaction the caller passes in. Several methods replace the shared
' data-access field with a fresh instance built from the current connection string, so later
' pass-through calls use that instance. ConnectionString should therefore be set before any call,
' because every data-access and book object here takes its connection from it.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Namespace BusinessLayer

    Partial Public Class CLS_ComprobanteBAL

#Region "Propiedades"

        ''' <summary>
        ''' Pass-through query and status methods use this instance directly; Save by book name,
        ''' SaveValInterna, SaveListanegra and PagaComprobante replace it with a new one that
        ''' carries the same connection string.
        ''' </summary>
        Protected m_ComprobanteDAO As New CLS_ComprobanteDAO()
        Private checkFileName As Boolean = True
        Private fileName As String = String.Empty
        Public Reader As Xml.XmlTextReader
        ''' <summary>
        ''' Shared, so every instance of the class reads and writes the same flag.
        ''' </summary>
        Private Shared _CanceloDocumento As Boolean
        Private m_Estado As Boolean = False

        ''' <summary>
        ''' Exposed as String over a Boolean field, so VB converts on each access: the getter yields
        ''' "True" or "False", and the setter parses the string it is given.
        ''' </summary>
        Public Property CanceloDocumento() As String
            Get
                Return _CanceloDocumento
            End Get
            Set(ByVal value As String)
                _CanceloDocumento = value
            End Set
        End Property


        Private _EsSolicitudCancelacion As Boolean

        Public Property EsSolicitudCancelacion() As Boolean
            Get
                Return _EsSolicitudCancelacion
            End Get
            Set(ByVal value As Boolean)
                _EsSolicitudCancelacion = value
            End Set
        End Property

        Private _FileName As String

        Public Property IFileName() As String
            Get
                Return _FileName
            End Get
            Set(ByVal value As String)
                _FileName = value
            End Set
        End Property

        ''' <summary>
        ''' The connection string is stored on the current data-access object rather than in a field
        ''' here, so a DAO replacement must copy it forward, which each replacing method does.
        ''' </summary>
        Public Property ConnectionString() As String
            Get
                Return m_ComprobanteDAO.ConnectionString
            End Get
            Set(ByVal value As String)
                m_ComprobanteDAO.ConnectionString = value
            End Set
        End Property

        Private _Transaction As CLS_SqlCommandWithTransaction

        Public Property Transaction() As CLS_SqlCommandWithTransaction
            Get
                Return _Transaction
            End Get
            Set(ByVal value As CLS_SqlCommandWithTransaction)
                _Transaction = value
            End Set
        End Property

#End Region

#Region "Metodos Publicos"

        ''' <summary>
        ''' Any exception is rethrown to the caller.
        ''' </summary>
        Public Function UpdateEmail(ByVal ComprobanteInfo As CLS_ComprobanteInfo) As Integer
            Try
                Return m_ComprobanteDAO.UpdateEmail(ComprobanteInfo)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Opens its own transaction, delegates to the transactional overload, and commits only
        ''' after that returns; if it throws, the Using block disposes the transaction without
        ''' committing.
        ''' </summary>
        Public Overloads Function Save(ByVal ComprobanteInfo As CLS_ComprobanteInfo, Optional ByVal Fechafacturacion As DateTime = Nothing) As Integer

            Using t As New CLS_SqlCommandWithTransaction(Me.ConnectionString)
                Dim id As Integer = Save(ComprobanteInfo, t, Fechafacturacion)
                t.CommitTransaction()

                Return id
            End Using

        End Function

        ''' <summary>
        ''' The existence check is not given the Transaction, so it does not see rows written
        ''' earlier in the same uncommitted transaction. A new invoice returns the id from Insert;
        ''' an existing one returns rows affected from Update, so the meaning of the result depends
        ''' on the path taken.
        ''' </summary>
        Public Overloads Function Save(ByVal ComprobanteInfo As CLS_ComprobanteInfo, ByVal Transaction As CLS_SqlCommandWithTransaction, Optional ByVal Fechafacturacion As DateTime = Nothing) As Integer
            Try

                Dim rowsAffected As Integer

                If Not ExisteComprobante(ComprobanteInfo, Fechafacturacion) Then
                    Dim id As Integer = 0
                    id = m_ComprobanteDAO.Insert(ComprobanteInfo, Transaction)
                    Return id
                End If

                ' Series containing "_DE" take a stricter path. When the folio repeats in the
                ' invoice's month, the UUID decides: a UUID not yet seen that month (as reported
                ' by UniqueUUIDBMes) is inserted as a separate row, and a known one updates the
                ' existing row. When the folio does not repeat, neither branch writes, and
                ' rowsAffected stays at 0, which is returned.
                If ComprobanteInfo.FolioSeries.Contains("_DE") Then

                    'de= direcciones eventuales, Validar folios repetidos y UUID avierigua si ya funciono una ves para no incluir otro registro
                    If FolioRepetidoMensual(ComprobanteInfo.FolioNumber, ComprobanteInfo.InvoiceDate) Then
                        If UniqueUUIDBMes(ComprobanteInfo.UUID, ComprobanteInfo.InvoiceDate) Then
                            ' Resetting Id to 0 stops the insert from carrying over the id of the
                            ' record that matched.
                            ComprobanteInfo.Id = 0
                            rowsAffected = m_ComprobanteDAO.Insert(ComprobanteInfo, Transaction)
                            Return rowsAffected
                        Else
                            rowsAffected = m_ComprobanteDAO.Update(ComprobanteInfo, Transaction, Fechafacturacion)
                            Return rowsAffected
                        End If


                    Else

                    End If
                Else

                    ' Series without "_DE" always update once the invoice is known to exist.
                    rowsAffected = m_ComprobanteDAO.Update(ComprobanteInfo, Transaction, Fechafacturacion)
                End If


                Return rowsAffected
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Book-scoped variant with no transaction; it returns rows affected from either Insert or
        ''' Update.
        ''' </summary>
        Public Overloads Function Save(ByVal ComprobanteInfo As CLS_ComprobanteInfo, ByVal Book_Name As String) As Integer
            Try

                Dim rowsAffected As Integer

                m_ComprobanteDAO = New CLS_ComprobanteDAO() With {.ConnectionString = Me.ConnectionString}

                If Not ExisteComprobante(ComprobanteInfo, Book_Name) Then
                    rowsAffected = m_ComprobanteDAO.Insert(ComprobanteInfo, Book_Name)
                Else
                    rowsAffected = m_ComprobanteDAO.Update(ComprobanteInfo, Book_Name)
                End If

                Return rowsAffected
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Writes a single value to the record with this Id in the named book and returns the rows
        ''' affected.
        ''' </summary>
        Public Function SaveValInterna(ByVal Valor As String, ByVal Id As Long, ByVal Book_Name As String) As Integer
            Try

                Dim rowffeceted As Integer

                m_ComprobanteDAO = New CLS_ComprobanteDAO With {.ConnectionString = Me.ConnectionString}
                rowffeceted = m_ComprobanteDAO.Update(Valor, Id, Book_Name)

                Return rowffeceted
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Same pattern as SaveValInterna, but it goes through the DAO's UpdateLista method.
        ''' </summary>
        Public Function SaveListanegra(ByVal Valor As String, ByVal Id As Long, ByVal Book_Name As String) As Integer
            Try

                Dim rowffeceted As Integer

                m_ComprobanteDAO = New CLS_ComprobanteDAO With {.ConnectionString = Me.ConnectionString}
                rowffeceted = m_ComprobanteDAO.UpdateLista(Valor, Id, Book_Name)

                Return rowffeceted
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Overloads Function Save(ByVal ComprobanteInfo As CLS_ComprobanteInfo, ByVal Book_Name As String, _
                                       ByVal Transaction As CLS_SqlCommandWithTransaction) As Integer

            ' This DAO keeps the instance's connection string. The insert runs inside the
            ' Transaction; the update by book name has no overload that takes one.
            m_ComprobanteDAO = New CLS_ComprobanteDAO() With {.ConnectionString = Me.ConnectionString}

            If Not ExisteComprobante(ComprobanteInfo, Book_Name) Then
                Return m_ComprobanteDAO.Insert(ComprobanteInfo, Book_Name, Transaction)
            Else
                Return m_ComprobanteDAO.Update(ComprobanteInfo, Book_Name)
            End If

        End Function

        ''' <summary>
        ''' Because of the fresh DAO, the state of the field does not affect this search.
        ''' </summary>
        Public Function FindBy(ByVal ComprobanteInfo As CLS_ComprobanteInfo) As List(Of CLS_ComprobanteInfo)
            ' A new DAO is used here as well, independent of the field but on its connection string.
            Return New CLS_ComprobanteDAO() With {.ConnectionString = Me.ConnectionString}.FindBy(ComprobanteInfo)
        End Function

        ''' <summary>
        ''' Uses the field DAO as it currently stands, so it depends on ConnectionString having been
        ''' set.
        ''' </summary>
        Public Function SetStatusEnvio(ByVal ComprobanteInfo As CLS_ComprobanteInfo) As Integer
            Return Me.m_ComprobanteDAO.UpdateStatusEnvio(ComprobanteInfo)
        End Function

        Public Function SetStatusCancelled(ByVal ComprobanteInfo As CLS_ComprobanteInfo) As Integer
            Return Me.m_ComprobanteDAO.UpdateStatusCancelado(ComprobanteInfo)
        End Function

        ''' <summary>
        ''' An exception from the DAO is rethrown to the caller unchanged.
        ''' </summary>
        Public Function SetEstatusComprobante(ByVal ComprobanteInfo As CLS_ComprobanteInfo) As Integer
            Try
                ' A null invoice returns 0 without reaching the DAO.
                If ComprobanteInfo IsNot Nothing Then
                    Return Me.m_ComprobanteDAO.UpdateStatusComprobante(ComprobanteInfo)
                Else

                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' True only when the book name returned for OperationBookId equals
        ''' "eBook_Cuentas_Por_Cobrar". Any other name gives False. A failure is rethrown as a new
        ''' exception that keeps only the original message.
        ''' </summary>
        Public Function IsInvoiceReceived(ByVal OperationBookId As Integer) As Boolean

            Try
                Dim IsReceived As Boolean = (New CLS_Book() With {.ConnectionString = Me.ConnectionString}).GetBookName(OperationBookId) = "eBook_Cuentas_Por_Cobrar"

                Return IsReceived
            Catch ex As Exception
                Throw New System.Exception(String.Format("ocurrio un error al verificar si el comprobante existe en la bandeja de eBooks: {0}", ex.Message))
            End Try

        End Function

        ''' <summary>
        ''' A blank or whitespace UUID looks the operation up by folio number; otherwise the UUID is
        ''' used and the folio is ignored. When no operation is found, the function returns
        ''' Integer's default of 0. Errors come back as a new exception carrying only the inner
        ''' message.
        ''' </summary>
        Public Function GetOperationIdByPoliza(ByVal FolioNumber As String, UUID As String, ByVal m_serieInfo As CLS_SerieInfo,
                                               ByVal m_operacionDAO As CLS_OperacionDAO) As Integer
            Dim operacionInfo As CLS_OperacionInfo
            Try
                If (String.IsNullOrWhiteSpace(UUID)) Then
                    operacionInfo = m_operacionDAO.GetOperacionPolizaCXCByFolioNumber(m_serieInfo, FolioNumber)
                Else
                    operacionInfo = m_operacionDAO.GetOperacionPolizaCXCByUUID(m_serieInfo, UUID)

                End If

                If (operacionInfo IsNot Nothing) Then
                    Return operacionInfo.Id
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("Ocurrio un error la obtener la operacion asociada a la POLIZA {0}", ex.Message))
            End Try
        End Function


        ''' <summary>
        ''' Marks the invoice paid, then copies the payment state onto its linked operation.
        ''' </summary>
        Public Function PagaComprobante(ByVal ComprobanteInfo As CLS_ComprobanteInfo) As Integer
            Try
                m_ComprobanteDAO = New CLS_ComprobanteDAO() With {.ConnectionString = Me.ConnectionString}

                ' When PaidOn equals Nothing (the default for its type), it is stamped with the
                ' current local time, so the invoice and the operation get the same timestamp.
                If (ComprobanteInfo.PaidOn = Nothing) Then
                    ComprobanteInfo.PaidOn = Now()
                End If

                Dim id As Integer
                ' Both paid-status updates run. id keeps only the second result, and that result
                ' is written back to ComprobanteInfo.Id and returned.
                id = m_ComprobanteDAO.UpdateStatusPagado(ComprobanteInfo)
                id = m_ComprobanteDAO.UpdateStatusPagado2(ComprobanteInfo)
                ComprobanteInfo.Id = id


                ''Actualiza Operación MIXTA
                Dim operacioninfo As New CLS_OperacionInfo
                Dim m_operacionDAO As New CLS_OperacionDAO() With {.ConnectionString = Me.ConnectionString}
                Dim m_operacionDAO2 As New CLS_OperacionDAO With {.ConnectionString = Me.ConnectionString}
                Dim m_merieInfo As New CLS_SerieInfo
                Dim m_SerieBal As New CLS_SerieBAL
                ' The series record is resolved from the invoice's FolioSeries and, together with
                ' OperationBookId and OperationId, locates the operation that gets the payment
                ' fields.
                m_merieInfo = m_SerieBal.GetSeriesBySerie(ComprobanteInfo.FolioSeries)
                operacioninfo = m_operacionDAO2.GetOperacionByComprobante(m_merieInfo, ComprobanteInfo.OperationBookId, _
                                                                          ComprobanteInfo.OperationId)
                operacioninfo.IsProgramado = ComprobanteInfo.IsProgramado
                operacioninfo.IsPaid = ComprobanteInfo.IsPaid
                operacioninfo.PaidOn = ComprobanteInfo.PaidOn
                operacioninfo.EstadoPagado = ComprobanteInfo.EstadoPagado
                ' The operation gets the same two-step paid update as the invoice. These calls are
                ' not inside a transaction, so a failure here leaves the invoice updates above
                ' already applied.
                m_operacionDAO2.UpdateStatusPagado(operacioninfo)
                m_operacionDAO2.UpdateStatusPagado2(operacioninfo)
                Return id

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' The date bounds are passed to the DAO as strings, unparsed.
        ''' </summary>
        Public Function GetComprobantesTable2(ByVal Book_Name As String, ByVal fini As String, ByVal ffin As String, ByVal usr As String) As DataTable
            Return Me.m_ComprobanteDAO.GetComprobantesTable2(Book_Name, fini, ffin, usr)
        End Function

        ''' <summary>
        ''' These update methods pass straight through to the field DAO and return its Boolean
        ''' result.
        ''' </summary>
        Public Function UpdateValInterna(ByVal Book_Name As String, ByVal Id As Integer) As Boolean
            Return Me.m_ComprobanteDAO.UpdateValInterna(Book_Name, Id)
        End Function
        Public Function UpdateSAP(ByVal Book_Name As String, ByVal UUID As String, ByVal DocSAP As String, ByVal MonSAP As String, ByVal ImporteSAP As String) As Boolean
            Return Me.m_ComprobanteDAO.UpdateSAP(Book_Name, UUID, DocSAP, MonSAP, ImporteSAP)
        End Function
        Public Function UpdateComentario(ByVal Book_Name As String, ByVal Id As Integer, ByVal Comment As String) As Boolean
            Return Me.m_ComprobanteDAO.UpdateComentario(Book_Name, Id, Comment)
        End Function
        Public Function UpdateReferencia(ByVal Book_Name As String, ByVal Id As Integer, ByVal Comment As String) As Boolean
            Return Me.m_ComprobanteDAO.UpdateReferencia(Book_Name, Id, Comment)
        End Function
        Public Function GetComprobantesTableEx(ByVal Book_Name As String, ByVal Anio As Integer, ByVal Mes As Integer) As DataTable
            ' The local variable shadows the field, so this query uses a fresh DAO with the
            ' instance's connection string and leaves the field unchanged.
            Dim m_ComprobanteDAO As New CLS_ComprobanteDAO() With {.ConnectionString = Me.ConnectionString}
            Return m_ComprobanteDAO.GetComprobantesTableEx(Book_Name, Anio, Mes)
        End Function


        ''' <summary>
        ''' Overloaded by key: a String is treated as a folio number, and an Integer as the invoice
        ''' id.
        ''' </summary>
        Public Function GetComprobanteRecibido(ByVal FolioNumber As String) As CLS_ComprobanteInfo
            Return Me.m_ComprobanteDAO.GetComprobanteRecibido(FolioNumber)
        End Function

        Public Function GetComprobanteRecibido(ByVal ComprobanteId As Integer) As CLS_ComprobanteInfo
            Return Me.m_ComprobanteDAO.GetComprobanteRecibido(ComprobanteId)
        End Function

        Public Function GetComprobantesEmitidosTable(ByVal ClientRFC As String) As DataTable
            Return Me.m_ComprobanteDAO.GetComprobantesEmitidosTable(ClientRFC)
        End Function
        ''' <summary>
        ''' Overloaded by filter: the second form narrows the results by year and month.
        ''' </summary>
        Public Function GetComprobantesEmitidosTable_ByClaveCliente(ByVal ClaveCliente As String) As DataTable
            Return Me.m_ComprobanteDAO.GetComprobantesEmitidosTable_ByClaveCliente(ClaveCliente)
        End Function
        Public Function GetComprobantesEmitidosTable_ByClaveCliente(ByVal ClaveCliente As String, ByVal Anio As Integer, ByVal Mes As Integer) As DataTable
            Return Me.m_ComprobanteDAO.GetComprobantesEmitidosTable_ByClaveCliente(ClaveCliente, Anio, Mes)
        End Function
        Public Function GetComprobantesEmitidosTable_ByRFCCliente(ByVal RFCCliente As String) As DataTable
            Return Me.m_ComprobanteDAO.GetComprobantesEmitidosTable_ByRFCCliente(RFCCliente)
        End Function

        ''' <summary>
        ''' Passes the DateTime to the DAO unchanged; any handling of the time part happens in the
        ''' DAO.
        ''' </summary>
        Public Function GetComprobantesEmitidosByFecha(ByVal Fecha As DateTime) As DataTable
            Return Me.m_ComprobanteDAO.GetComprobantesEmitidosByFecha(Fecha)
        End Function


#End Region

    End Class

End Namespace
