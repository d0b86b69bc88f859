' Reads and writes records of the gMaestraObservaciones book, mapping each row to a
' CLS_gMaestraObservaciones_Info that holds a UUID and five observation text fields. Each lookup
' first asks CLS_MAESTRA for the book's header table name, then runs a SELECT on that table by Id
' or by UUID and turns the first row into an entity through LoadEntityInfo. Writes go the other
' way: GetFieldValues turns an entity into a field list, which the shared book functions then
' insert or update. Methods that take a CLS_SqlCommandWithTransaction run on it when one is given,
' and otherwise use ConnectionString, which the constructor copies from global configuration.
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer

    Public Class CLS_gMaestraObservaciones_DAL

        ''' <summary>
        ''' Insert and Update pass this name to the shared book functions, while the lookups below
        ''' spell out the same literal themselves.
        ''' </summary>
        Public Const BookName As String = "gMaestraObservaciones"

        ''' <summary>
        ''' Every database call in this class uses this value. It stays Nothing unless the
        ''' constructor finds a configured value or a caller assigns one.
        ''' </summary>
        Public Property ConnectionString As String

        Sub New()
            ' A missing CONFIG or an empty SystemConnectionString leaves ConnectionString as
            ' Nothing, so a caller must set the property before using the class.
            If LORVAVEX.PROCNASA.[GLOBAL].CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString) Then
                ConnectionString = LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString
            End If
        End Sub

#Region "Common Functions"

        ''' <summary>
        ''' Returns Nothing when no row has the given Id and maps only the first matching row.
        ''' Because Id is an Integer, it formats as a plain number, so Id 42 gives Where Id = 42.
        ''' This lookup never takes a transaction.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.CLS_gMaestraObservaciones_Info
            Try

                Dim HeaderTable As String = New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = ConnectionString}.
                    GetHeaderTableName("gMaestraObservaciones")


                ' A blank table name is thrown as an error here, and the catch below wraps it with
                ' the load-error text.
                If String.IsNullOrWhiteSpace(HeaderTable) Then
                    Throw New Exception(String.Format("No se puede obtener el nombre de la Tabla para el libro {0}", "gMaestraObservaciones"))
                End If

                Dim Detail As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} Where Id = {1}", HeaderTable, Id), ConnectionString)

                If Detail IsNot Nothing AndAlso Detail.Rows.Count > 0 Then
                    Return LoadEntityInfo(Detail.Rows(0))
                Else
                    Return Nothing
                End If

            Catch ex As Exception
                ' Any failure, including the one thrown above, is rethrown as a new Exception that
                ' carries only the original message, not the original type or stack trace.
                Throw New Exception(String.Format("Error al cargar el detalle del libro de Observaciones de Gastos: {0}", ex.Message))
            End Try
        End Function


        ''' <summary>
        ''' Columns that hold DBNull are skipped, so those properties keep the entity's own
        ''' defaults. Every named column must exist in the row, because DataRow.Item throws
        ''' ArgumentException for an unknown column name, and the catch below wraps that error.
        ''' </summary>
        Private Function LoadEntityInfo(ByVal iRow As DataRow) As EntityObjects.CLS_gMaestraObservaciones_Info
            Try

                If iRow Is Nothing Then
                    Return Nothing
                End If

                Dim NewEntity = New EntityObjects.CLS_gMaestraObservaciones_Info

                With NewEntity

                    If Not IsDBNull(iRow.Item("Id")) Then .Id = CType(iRow.Item("Id"), Integer)
                    If Not IsDBNull(iRow.Item("UUID")) Then .UUID = CType(iRow.Item("UUID"), String)
                    If Not IsDBNull(iRow.Item("Observaciones1")) Then .Observaciones1 = CType(iRow.Item("Observaciones1"), String)
                    If Not IsDBNull(iRow.Item("Observaciones2")) Then .Observaciones2 = CType(iRow.Item("Observaciones2"), String)
                    If Not IsDBNull(iRow.Item("Observaciones3")) Then .Observaciones3 = CType(iRow.Item("Observaciones3"), String)
                    If Not IsDBNull(iRow.Item("Observaciones4")) Then .Observaciones4 = CType(iRow.Item("Observaciones4"), String)
                    If Not IsDBNull(iRow.Item("Observaciones5")) Then .Observaciones5 = CType(iRow.Item("Observaciones5"), String)

                End With

                Return NewEntity

            Catch ex As Exception
                Throw New Exception(String.Format("Error al cargar el detalle del libro de Observaciones de Gastos: {0}", ex.Message))
            End Try
        End Function


        ''' <summary>
        ''' Picks the InsertinBook overload by whether a transaction was given, so the insert joins
        ''' the caller's transaction when there is one. The Integer result is whatever InsertinBook
        ''' returns. A Nothing entity throws, and the catch turns that into the insert error
        ''' message.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As EntityObjects.CLS_gMaestraObservaciones_Info,
                                                  ByVal Transaction As CLS_SqlCommandWithTransaction) As Integer
            Try

                If EntityObject IsNot Nothing Then

                    If Transaction Is Nothing Then
                        Return CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, GetFieldValues(EntityObject), Nothing, ConnectionString)
                    Else
                        Return CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, GetFieldValues(EntityObject), Nothing, Transaction)
                    End If

                Else
                    Throw New Exception("No se tiene una instancia de Datos para Insertar en la Base")
                End If

            Catch ex As Exception
                ' The message is written to the console before it is rethrown, so it appears even
                ' if a caller later swallows the exception.
                Dim Ms As String = String.Format("Error al Insertar en la Base de Datos Las Observaciones al Gasto {0}", ex.Message)
                Console.WriteLine(Ms)
                Throw New Exception(Ms)
            End Try
        End Function


        ''' <summary>
        ''' Branches the same way as Insert, but selects the target row by EntityObject.Id. The Id
        ''' is passed apart from the field list because GetFieldValues does not include it.
        ''' </summary>
        Public Function Update(ByVal EntityObject As EntityObjects.CLS_gMaestraObservaciones_Info,
                                                  ByVal Transaction As CLS_SqlCommandWithTransaction) As Integer
            Try

                If EntityObject IsNot Nothing Then

                    If Transaction Is Nothing Then
                        Return CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, GetFieldValues(EntityObject), Nothing, EntityObject.Id, ConnectionString)
                    Else
                        Return CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, GetFieldValues(EntityObject), Nothing, EntityObject.Id, Transaction)
                    End If

                Else
                    Throw New Exception("No se tiene una instancia de Datos para Insertar en la Base")
                End If

            Catch ex As Exception
                Dim Ms As String = String.Format("Error al Actualizar en la Base de Datos Las Observaciones al Gasto {0}", ex.Message)
                Console.WriteLine(Ms)
                Throw New Exception(Ms)
            End Try
        End Function


        ''' <summary>
        ''' Builds the column list in a fixed order: UUID typed as String, then Observaciones1 to
        ''' Observaciones5 typed as Text. Id is not part of the list.
        ''' </summary>
        Private Function GetFieldValues(ByVal EntityObject As EntityObjects.CLS_gMaestraObservaciones_Info) As List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
            Try

                Dim NewFieldValuesList = New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)

                Dim DefaultDate As New Date(1753, 1, 1)

                With EntityObject

                    NewFieldValuesList.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("UUID", .UUID, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.String))
                    NewFieldValuesList.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("Observaciones1", .Observaciones1, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Text))
                    NewFieldValuesList.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("Observaciones2", .Observaciones2, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Text))
                    NewFieldValuesList.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("Observaciones3", .Observaciones3, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Text))
                    NewFieldValuesList.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("Observaciones4", .Observaciones4, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Text))
                    NewFieldValuesList.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("Observaciones5", .Observaciones5, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Text))

                End With

                Return NewFieldValuesList

            Catch ex As Exception
                Throw New Exception(String.Format("Error al crear los campos del libro de Observaciones de Gastos: {0}", ex.Message))
            End Try
        End Function

#End Region


#Region "Other Functions"

        ''' <summary>
        ''' When a transaction is given, both the table-name lookup and the SELECT run through it,
        ''' so the read uses the same command object as the caller's writes. With no transaction,
        ''' both steps use ConnectionString.
        ''' </summary>
        Public Function GetEntityObjectByUUID(ByVal UUID As String, ByVal Transaction As CLS_SqlCommandWithTransaction) As EntityObjects.CLS_gMaestraObservaciones_Info
            Try

                Dim GBook = New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                Dim HeaderTable As String

                If Transaction Is Nothing Then
                    HeaderTable = GBook.GetHeaderTableName("gMaestraObservaciones")
                Else
                    HeaderTable = GBook.GetHeaderTableName("gMaestraObservaciones", Transaction)
                End If

                If String.IsNullOrWhiteSpace(HeaderTable) Then
                    Throw New Exception(String.Format("No se puede obtener el nombre de la Tabla para el libro {0}", "gMaestraObservaciones"))
                End If

                ' A Nothing UUID becomes an empty string, and single quotes are doubled, so O'Hara
                ' is sent as 'O''Hara' in the WHERE clause. Only the first matching row is mapped.
                Dim SQLQuery As String = String.Format("Select * from {0} Where UUID = '{1}'", HeaderTable, If(UUID, String.Empty).Replace("'", "''"))

                Dim ObservacionesTable As DataTable

                If Transaction Is Nothing Then
                    ObservacionesTable = SqlHelper.ExecuteDatatable(SQLQuery, Me.ConnectionString)
                Else
                    ObservacionesTable = Transaction.ExecuteDatable(SQLQuery)
                End If

                If ObservacionesTable IsNot Nothing AndAlso ObservacionesTable.Rows.Count > 0 Then
                    Return LoadEntityInfo(ObservacionesTable.Rows(0))
                Else
                    Return Nothing
                End If


            Catch ex As Exception
                Throw New Exception(String.Format("Error al cargar el detalle de las Observaciones del Gasto en la Base {0}", ex.Message))
            End Try
        End Function


        ''' <summary>
        ''' Returns the Id column of the row that has the given UUID. If the scalar call returns
        ''' Nothing, CType gives 0, so a result of 0 can mean no match. A DBNull result fails the
        ''' conversion and is rethrown with the message below.
        ''' </summary>
        Public Function GetObservacionesId(ByVal UUID As String, ByVal Transaction As CLS_SqlCommandWithTransaction) As Integer
            Try

                Dim GBook = New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                Dim HeaderTable As String
                HeaderTable = GBook.GetHeaderTableName("gMaestraObservaciones", Transaction)

                If String.IsNullOrWhiteSpace(HeaderTable) Then
                    Throw New Exception(String.Format("No se puede obtener el nombre de la Tabla para el libro {0}", "gMaestraObservaciones"))
                End If

                ' Quoting works as in GetEntityObjectByUUID, and a Nothing UUID is queried as an
                ' empty string.
                Dim SQLQuery As String = String.Format("Select Id from {0} Where UUID = '{1}'", HeaderTable, If(UUID, String.Empty).Replace("'", "''"))

                If Transaction Is Nothing Then
                    Return CType(SqlHelper.ExecuteScalar(SQLQuery, Me.ConnectionString), Integer)
                Else
                    Return CType(Transaction.ExecuteScalar(SQLQuery), Integer)
                End If

            Catch ex As Exception
                Throw New Exception(String.Format("Error al Obtener el Id de las Observaciones al Gasto en la Base {0}", ex.Message))
            End Try
        End Function


        ''' <summary>
        ''' Reports whether the Estatus stored for a UUID is a paid state. A blank UUID throws, but
        ''' a blank table name returns False rather than throwing as the other lookups do. There is
        ''' no transaction parameter, so the read always goes through ConnectionString.
        ''' </summary>
        Public Function ComprobanteTienePago(ByVal UUID As String) As Boolean
            Try

                If String.IsNullOrWhiteSpace(UUID) Then
                    Throw New Exception("No se tiene la información necesaria para Obtener el Estatus del Gasto en la Base")
                End If

                Dim GBook = New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                Dim HeaderTable As String = GBook.GetHeaderTableName("gMaestraObservaciones")

                If String.IsNullOrWhiteSpace(HeaderTable) Then
                    Return False
                End If

                ' No row, or a NULL Estatus, gives an empty string and ends in False.
                Dim StatusGasto As String = Convert.ToString(SqlHelper.ExecuteScalar(String.Format("Select Estatus from {0} Where UUID = '{1}'", HeaderTable, UUID.Replace("'", "''")), Me.ConnectionString))

                If Not String.IsNullOrWhiteSpace(StatusGasto) Then

                    ' The match ignores case and surrounding spaces. For example, ' pagado
                    ' parcialmente ' becomes 'PAGADO PARCIALMENTE' and returns True, while
                    ' 'Pendiente' or any other text falls through to False.
                    Select Case StatusGasto.Trim().ToUpper()

                        Case "PAGADO", "PAGADO PARCIALMENTE"
                            Return True

                    End Select

                End If

                Return False

            Catch ex As Exception
                ' Errors are rethrown in the same wrapped form as the other methods, so callers
                ' cannot tell a blank-UUID failure from a query failure by exception type alone.
                Throw New Exception(String.Format("Error al obtener el estatus del Gasto en la Base {0}", ex.Message))
            End Try
        End Function


#End Region

    End Class

End Namespace
