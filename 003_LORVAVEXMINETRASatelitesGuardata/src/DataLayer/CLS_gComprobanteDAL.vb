Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA


Namespace DataLayer


	Partial Public Class CLS_gComprobanteDAL


        ''' <summary>
        ''' The same literal is returned again by the BookName property below instead of through
        ''' this constant, so renaming the book means editing both places. Only AltergComprobante
        ''' reads the constant directly. Every other lookup for this book goes through the
        ''' overridable BookName.
        ''' </summary>
        Public Const m_BookName As String = "gComprobanteENC"
        Public Const m_BookDetailName As String = "gComprobanteDET"

        ''' <summary>
        ''' This is shared scratch state. Almost every method overwrites it with the table it has
        ''' just resolved. GetDetalle sets it to the detail table, so after a header is loaded
        ''' through GetEntityObjects(Row) with a positive Id, it holds the detail table name and not
        ''' the header table.
        ''' </summary>
        Private m_TableName As String = String.Empty
        ''' <summary>
        ''' The field is declared without an As clause, so it is typed Object. The FieldName
        ''' property returns it as CLS_gComprobanteInfo.FieldNames through an implicit conversion,
        ''' and every header column name used in this class is read through that property.
        ''' </summary>
        Private _FieldName = New CLS_gComprobanteInfo.FieldNames
        ''' <summary>
        ''' Same pattern for the detail column names. Every use in this class goes through the
        ''' DetalleFieldName property.
        ''' </summary>
        Private _DetalleFieldName = New CLS_gComprobanteDetalleInfo.FieldNames

        ''' <summary>
        ''' The constructor takes the connection string from the global configuration only when that
        ''' value is not blank. Otherwise m_ConnectionString stays Nothing, and a caller must assign
        ''' ConnectionString before any lookup, because each method passes this value to CLS_MAESTRA
        ''' or SqlHelper.
        ''' </summary>
        Public Sub New()
            If Not String.IsNullOrWhiteSpace(PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then Me.ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        End Sub

        Private m_ConnectionString As String
        ''' <summary>
        ''' Changing this after construction redirects all later table lookups and queries of this
        ''' instance. GetEntityObjects(Filtro, conn) uses its conn argument for its own query, but
        ''' the detail load it triggers still reads this value.
        ''' </summary>
        Public Property ConnectionString() As String
            Get
                Return m_ConnectionString
            End Get
            Set(value As String)
                m_ConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' The property is Overridable, so a derived class can supply a different detail column
        ''' set. Both Insert overloads, both Update overloads and both detail mappers read every
        ''' detail column name through it.
        ''' </summary>
        Public Overridable ReadOnly Property DetalleFieldName As CLS_gComprobanteDetalleInfo.FieldNames
            Get
                Return _DetalleFieldName
            End Get
        End Property

        ''' <summary>
        ''' Header column names read by GetEntityObjects(Row), by the field lists of every write
        ''' method, by the IdgMaestra lookups and by the index scripts.
        ''' </summary>
        Public Overridable ReadOnly Property FieldName As CLS_gComprobanteInfo.FieldNames
            Get
                Return _FieldName
            End Get
        End Property


        ''' <summary>
        ''' There is no As clause, so this returns Object. Because it is Overridable, a subclass
        ''' returning another name redirects every table lookup, insert and update in this class.
        ''' AltergComprobante is the exception: it keeps using m_BookName.
        ''' </summary>
        Public Overridable ReadOnly Property BookName()
            Get
                Return "gComprobanteENC"
            End Get
        End Property

        Public Overridable ReadOnly Property BookDetailName()
            Get
                Return "gComprobanteDET"
            End Get
        End Property

        ''' <summary>
        ''' Maps one header row to an entity. Every referenced column must exist in the row's table;
        ''' otherwise Row.Item throws, and the error surfaces as a plain Exception. Text columns
        ''' fall back to String.Empty on DBNull. Descuento, both postal codes and both exterior
        ''' numbers fall back to the string "0". The remaining columns are skipped on DBNull and
        ''' keep whatever the new entity starts with.
        ''' </summary>
        Public Function GetEntityObjects(ByVal Row As DataRow) As CLS_gComprobanteInfo
			Try
                Dim Entity As New CLS_gComprobanteInfo
                With Entity
                    ' For every column that has an Else branch, a DBNull never leaves the property
                    ' Nothing. Callers can therefore read those properties without a Nothing test
                    ' after loading.
                    If Not IsDBNull(Row.Item(FieldName.CantidadConLetra)) Then .CantidadConLetra = Row.Item(FieldName.CantidadConLetra) Else .CantidadConLetra = String.Empty
                    If Not IsDBNull(Row.Item(FieldName.CondicionesDePago)) Then .CondicionesDePago = Row.Item(FieldName.CondicionesDePago) Else .CondicionesDePago = String.Empty
                    ' The fallback is the string "0", assigned through the property's own type. A
                    ' DBNull discount therefore reads back as zero, not as empty.
                    If Not IsDBNull(Row.Item(FieldName.Descuento)) Then .Descuento = Row.Item(FieldName.Descuento) Else .Descuento = "0"
                    If Not IsDBNull(Row.Item(FieldName.EmisorCalle)) Then .EmisorCalle = Row.Item(FieldName.EmisorCalle) Else .EmisorCalle = String.Empty
                    ' The postal code and exterior number columns, here and on the emisor and
                    ' receptor lines below, also default to "0" rather than String.Empty. After
                    ' loading, a missing value cannot be told apart from a stored "0".
                    If Not IsDBNull(Row.Item(FieldName.EmisorCodigoPostal)) Then .EmisorCodigoPostal = Row.Item(FieldName.EmisorCodigoPostal) Else .EmisorCodigoPostal = "0"
                    If Not IsDBNull(Row.Item(FieldName.EmisorColonia)) Then .EmisorColonia = Row.Item(FieldName.EmisorColonia) Else .EmisorColonia = String.Empty
                    If Not IsDBNull(Row.Item(FieldName.EmisorEstado)) Then .EmisorEstado = Row.Item(FieldName.EmisorEstado) Else .EmisorEstado = String.Empty
                    If Not IsDBNull(Row.Item(FieldName.EmisorMunicipio)) Then .EmisorMunicipio = Row.Item(FieldName.EmisorMunicipio) Else .EmisorMunicipio = String.Empty
                    If Not IsDBNull(Row.Item(FieldName.EmisorNoExterior)) Then .EmisorNoExterior = Row.Item(FieldName.EmisorNoExterior) Else .EmisorNoExterior = "0"
                    If Not IsDBNull(Row.Item(FieldName.EmisorPais)) Then .EmisorPais = Row.Item(FieldName.EmisorPais) Else .EmisorPais = String.Empty
                    If Not IsDBNull(Row.Item(FieldName.EmisorRazonSocial)) Then .EmisorRazonSocial = Row.Item(FieldName.EmisorRazonSocial) Else .EmisorRazonSocial = String.Empty
                    If Not IsDBNull(Row.Item(FieldName.EmisorRFC)) Then .EmisorRFC = Row.Item(FieldName.EmisorRFC) Else .EmisorRFC = String.Empty
                    ' From FechaTimbrado down to CfdiRelacionadoUUID there is no Else branch. A
                    ' DBNull in any of these columns leaves the property at the initial value the
                    ' entity class gives it.
                    If Not IsDBNull(Row.Item(FieldName.FechaTimbrado)) Then .FechaTimbrado = Row.Item(FieldName.FechaTimbrado)
                    If Not IsDBNull(Row.Item(FieldName.Folio)) Then .Folio = Row.Item(FieldName.Folio)
                    If Not IsDBNull(Row.Item(FieldName.FormaDePago)) Then .FormaDePago = Row.Item(FieldName.FormaDePago)
                    ' IdgMaestra is the column that GetEntityObject, GetEntityObject2 and
                    ' CreateIdgMaestraIndex work on. It is skipped on DBNull, and every write
                    ' method sends it back tagged Numerico.
                    If Not IsDBNull(Row.Item(FieldName.IdgMaestra)) Then .IdgMaestra = Row.Item(FieldName.IdgMaestra)
                    If Not IsDBNull(Row.Item(FieldName.Iva)) Then .Iva = Row.Item(FieldName.Iva)
                    If Not IsDBNull(Row.Item(FieldName.NoCertificadoSAT)) Then .NoCertificadoSAT = Row.Item(FieldName.NoCertificadoSAT)
                    If Not IsDBNull(Row.Item(FieldName.Confirmacion)) Then .Confirmacion = Row.Item(FieldName.Confirmacion)
                    If Not IsDBNull(Row.Item(FieldName.CfdiRelacionadoTipoRelacion)) Then .CfdiRelacionadoTipoRelacion = Row.Item(FieldName.CfdiRelacionadoTipoRelacion)
                    If Not IsDBNull(Row.Item(FieldName.CfdiRelacionadoUUID)) Then .CfdiRelacionadoUUID = Row.Item(FieldName.CfdiRelacionadoUUID)
                    If Not IsDBNull(Row.Item(FieldName.ReceptorCalle)) Then .ReceptorCalle = Row.Item(FieldName.ReceptorCalle) Else .ReceptorCalle = String.Empty
                    If Not IsDBNull(Row.Item(FieldName.ReceptorCodigoPostal)) Then .ReceptorCodigoPostal = Row.Item(FieldName.ReceptorCodigoPostal) Else .ReceptorCodigoPostal = "0"
                    If Not IsDBNull(Row.Item(FieldName.ReceptorColonia)) Then .ReceptorColonia = Row.Item(FieldName.ReceptorColonia) Else .ReceptorColonia = String.Empty
                    If Not IsDBNull(Row.Item(FieldName.ReceptorEstado)) Then .ReceptorEstado = Row.Item(FieldName.ReceptorEstado) Else .ReceptorEstado = String.Empty
                    If Not IsDBNull(Row.Item(FieldName.ReceptorMunicipio)) Then .ReceptorMunicipio = Row.Item(FieldName.ReceptorMunicipio) Else .ReceptorMunicipio = String.Empty
                    If Not IsDBNull(Row.Item(FieldName.ReceptorNoExterior)) Then .ReceptorNoExterior = Row.Item(FieldName.ReceptorNoExterior) Else .ReceptorNoExterior = "0"
                    If Not IsDBNull(Row.Item(FieldName.ReceptorPais)) Then .ReceptorPais = Row.Item(FieldName.ReceptorPais) Else .ReceptorPais = String.Empty
                    If Not IsDBNull(Row.Item(FieldName.ReceptorRazonSocial)) Then .ReceptorRazonSocial = Row.Item(FieldName.ReceptorRazonSocial) Else .ReceptorRazonSocial = String.Empty
                    If Not IsDBNull(Row.Item(FieldName.ReceptorRFC)) Then .ReceptorRFC = Row.Item(FieldName.ReceptorRFC) Else .ReceptorRFC = String.Empty
                    If Not IsDBNull(Row.Item(FieldName.ReceptorResidenciafiscal)) Then .ReceptorResidenciafiscal = Row.Item(FieldName.ReceptorResidenciafiscal) Else .ReceptorResidenciafiscal = String.Empty
                    ' This is the only column converted explicitly with CStr. The others are
                    ' assigned straight from Object, which compiles only while Option Strict is
                    ' off.
                    If Not IsDBNull(Row.Item(FieldName.ReceptorNumRegIdTrib)) Then .ReceptorNumregidtrib = CStr(Row.Item(FieldName.ReceptorNumRegIdTrib)) Else .ReceptorNumregidtrib = String.Empty
                    If Not IsDBNull(Row.Item(FieldName.ReceptorUsoCFDI)) Then .ReceptorUsoCFDI = Row.Item(FieldName.ReceptorUsoCFDI) Else .ReceptorUsoCFDI = String.Empty
                    If Not IsDBNull(Row.Item(FieldName.SelloCFD)) Then .SelloCFD = Row.Item(FieldName.SelloCFD)
                    If Not IsDBNull(Row.Item(FieldName.SelloSAT)) Then .SelloSAT = Row.Item(FieldName.SelloSAT)
                    If Not IsDBNull(Row.Item(FieldName.Serie)) Then .Serie = Row.Item(FieldName.Serie)
                    ' Subtotal and Total have no fallback on read. The write methods send them
                    ' tagged Texto, although Iva and Descuento go out as Numerico.
                    If Not IsDBNull(Row.Item(FieldName.Subtotal)) Then .Subtotal = Row.Item(FieldName.Subtotal)
                    If Not IsDBNull(Row.Item(FieldName.Total)) Then .Total = Row.Item(FieldName.Total)
                    ' UUID is read without a fallback. AltergComprobante widens the column behind
                    ' it to varchar(60) NULL.
                    If Not IsDBNull(Row.Item(FieldName.UUID)) Then .UUID = Row.Item(FieldName.UUID)
                    ' Id gates the detail load. A DBNull, or a value of 0 or less, leaves Id at
                    ' its default and Detalle unset. For Id = 12, GetDetalle(12) runs "SELECT *
                    ' FROM <detail table> WHERE ComprobanteId= 12". CInt throws if the stored
                    ' value does not fit in an Integer.
                    If Not IsDBNull(Row.Item(FieldName.Id)) AndAlso CInt(Row.Item(FieldName.Id)) > 0 Then
                        .Id = Row.Item(FieldName.Id)
                        ' This second query runs once per header row, so listing N headers costs N
                        ' detail queries on top of the header query. GetDetalle returns Nothing
                        ' rather than an empty list when no lines exist, so Detalle can be Nothing
                        ' after a successful load.
                        .Detalle = Me.GetDetalle(.Id)
                    End If
                End With
                ' The entity is returned even when Id was missing or not positive. In that case
                ' its Detalle was never queried.
                Return Entity
            Catch ex As Exception
                ' A new Exception is built from the message alone. Callers cannot catch by the
                ' original exception type, and the original is not attached as an inner exception.
                Throw New Exception(ex.Message)
            End Try
		End Function

        ''' <summary>
        ''' Loads one header by primary key. The Id parameter is an Integer, so it is formatted into
        ''' the SQL as plain digits. Returns Nothing when the table name cannot be resolved or no
        ''' row matches.
        ''' </summary>
        Public Function GetEntityObjects(ByVal Id As Integer) As CLS_gComprobanteInfo
            Try
                Dim Entity As New CLS_gComprobanteInfo
                ' The table name is resolved through a CLS_MAESTRA bound to this instance's
                ' connection string. An empty result skips the query entirely.
                Dim MaestraDA As New CLS_MAESTRA With {.ConnectionString = m_ConnectionString}
                m_TableName = MaestraDA.GetTableName(BookName)
                If Not String.IsNullOrEmpty(m_TableName) Then
                    ' The ConnectionString property reads the same field that was handed to
                    ' MaestraDA, so the table lookup and the query go to the same database.
                    Dim Tables As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE Id= {1}", m_TableName, Id), ConnectionString, 0)
                    If Tables IsNot Nothing Then
                        ' Only Rows(0) is mapped. If Id were not unique, any later matching rows
                        ' would be ignored.
                        If Tables.Rows.Count > 0 Then Return Me.GetEntityObjects(Tables.Rows(0))
                    End If
                End If
                ' Reached when the table name is empty, when no DataTable comes back, or when it
                ' has no rows. The caller receives Nothing in all three cases and cannot tell them
                ' apart.
                Return Nothing
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Loads the first header matching a raw SQL fragment, on a connection the caller chooses.
        ''' Filtro is appended verbatim after "WHERE 1 = 1", so it must begin with a connector. For
        ''' example, Filtro = " AND Id &gt; 10" gives "SELECT * FROM &lt;table&gt; WHERE 1 = 1  AND
        ''' Id &gt; 10", and an empty Filtro selects the whole table.
        ''' </summary>
        Public Function GetEntityObjects(Filtro As String, conn As String) As CLS_gComprobanteInfo
            Try
                Dim Entity As New CLS_gComprobanteInfo
                Dim MaestraDA As New CLS_MAESTRA With {.ConnectionString = m_ConnectionString}
                ' This uses the shared Functions.GetTableName with conn rather than the
                ' CLS_MAESTRA created above. The book is therefore looked up in the database that
                ' conn points to, not the one in ConnectionString.
                m_TableName = CoreFoundation.eBOOK.DataLayer.Functions.GetTableName(BookName, conn)
                If Not String.IsNullOrEmpty(m_TableName) Then
                    ' The header query runs on conn. The detail query issued inside
                    ' GetEntityObjects(Row) still runs on this instance's ConnectionString, so
                    ' both connections must see the related rows.
                    Dim Tables As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE 1 = 1 {1}", m_TableName, Filtro), conn, 0)
                    If Tables IsNot Nothing Then
                        ' When the filter matches many rows, only Rows(0) is mapped. The statement
                        ' has no ORDER BY, so which row comes first is decided by the database.
                        If Tables.Rows.Count > 0 Then Return Me.GetEntityObjects(Tables.Rows(0))
                    End If
                End If
                Return Nothing
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Finds the header linked to a given IdgMaestra value, using FieldName.IdgMaestra as the
        ''' column. It is Overridable, so a subclass can change how the link is resolved. If several
        ''' headers share the value, only the first returned row is mapped.
        ''' </summary>
        Public Overridable Function [GetEntityObject](ByVal IdgMaestra As Integer) As CLS_gComprobanteInfo
            Try
                Dim Entity As New CLS_gComprobanteInfo
                Dim MaestraDA As New CLS_MAESTRA With {.ConnectionString = m_ConnectionString}
                ' Functions.GetTableName is called with the book name only, without this
                ' instance's connection string, while the query below runs on m_ConnectionString.
                ' GetEntityObject2 is the variant that resolves the name through a CLS_MAESTRA
                ' bound to m_ConnectionString.
                m_TableName = CoreFoundation.eBOOK.DataLayer.Functions.GetTableName(BookName)
                If Not String.IsNullOrEmpty(m_TableName) Then
                    ' IdgMaestra is an Integer and is formatted as digits. Unlike the Id lookup,
                    ' this call passes no third argument to ExecuteDatatable.
                    Dim Tables As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1}= {2}", m_TableName, FieldName.IdgMaestra, IdgMaestra), m_ConnectionString)
                    If Tables IsNot Nothing Then
                        If Tables.Rows.Count > 0 Then Return Me.GetEntityObjects(Tables.Rows(0))
                    End If
                End If
                ' Nothing covers a missing table, a missing DataTable and no matching row alike.
                Return Nothing
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Loads every header row and, through GetEntityObjects(Row), each row's detail lines. N
        ''' headers therefore cost N + 1 queries. Returns Nothing, not an empty list, when the table
        ''' is missing or empty, so callers must test for Nothing before iterating.
        ''' </summary>
        Public Function [GetEntityObjects]() As List(Of CLS_gComprobanteInfo)
            Try
                Dim MaestraDA As New CLS_MAESTRA
                MaestraDA.ConnectionString = m_ConnectionString
                m_TableName = MaestraDA.GetTableName(BookName)
                If Not String.IsNullOrEmpty(m_TableName) Then
                    ' There is no WHERE or ORDER BY, so the whole header table is read into one
                    ' DataTable in memory before any mapping starts.
                    Dim Tables As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0}", m_TableName), ConnectionString)
                    If Tables IsNot Nothing Then
                        If Tables.Rows.Count > 0 Then
                            Dim Collection As New List(Of CLS_gComprobanteInfo)
                            For Each Row As DataRow In Tables.Rows
                                ' Each call can also run a detail query and rewrite m_TableName to
                                ' the detail table. After the loop, m_TableName no longer names
                                ' the header table.
                                Collection.Add(Me.GetEntityObjects(Row))
                            Next
                            Return Collection
                        End If
                    End If
                End If
                Return Nothing
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Saves a new header and its detail lines through Functions.InsertRows and returns that
        ''' call's Integer result. Returns 0 when the table name cannot be resolved, because Return
        ''' Nothing in an Integer function yields 0. Also returns 0 when gComprobanteInfo is
        ''' Nothing, because that path reaches End Function without a Return. Id is not among the
        ''' fields sent.
        ''' </summary>
        Public Function Insert(ByVal gComprobanteInfo As CLS_gComprobanteInfo) As Integer
            Try
                If gComprobanteInfo IsNot Nothing Then
                    With gComprobanteInfo
                        Dim Fields As New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
                        ' Each CLS_FieldValues pairs a column name with a value and a
                        ' ModEnums.FieldType tag. These 39 header entries follow the read order of
                        ' GetEntityObjects(Row) and repeat identically in the other Insert,
                        ' InsertLayout and both Update overloads. A new column has to be added to
                        ' all five lists and to the mapper.
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.CantidadConLetra, .CantidadConLetra, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.CondicionesDePago, .CondicionesDePago, ModEnums.FieldType.Texto))
                        ' Descuento, IdgMaestra and Iva are the only header fields tagged
                        ' Numerico. FechaTimbrado is tagged Fecha, and everything else, including
                        ' Subtotal and Total, is tagged Texto. How each value is quoted or
                        ' converted therefore depends on how InsertRows treats each tag.
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Descuento, .Descuento, ModEnums.FieldType.Numerico))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorCalle, .EmisorCalle, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorCodigoPostal, .EmisorCodigoPostal, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorColonia, .EmisorColonia, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorEstado, .EmisorEstado, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorMunicipio, .EmisorMunicipio, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorNoExterior, .EmisorNoExterior, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorPais, .EmisorPais, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorRazonSocial, .EmisorRazonSocial, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorRFC, .EmisorRFC, ModEnums.FieldType.Texto))
                        ' FechaTimbrado is sent even when the entity never had it set from a row,
                        ' so whatever initial value the entity holds reaches InsertRows under the
                        ' Fecha tag.
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.FechaTimbrado, .FechaTimbrado, ModEnums.FieldType.Fecha))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Folio, .Folio, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.FormaDePago, .FormaDePago, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.IdgMaestra, .IdgMaestra, ModEnums.FieldType.Numerico))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Iva, .Iva, ModEnums.FieldType.Numerico))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.NoCertificadoSAT, .NoCertificadoSAT, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Confirmacion, .Confirmacion, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.CfdiRelacionadoTipoRelacion, .CfdiRelacionadoTipoRelacion, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.CfdiRelacionadoUUID, .CfdiRelacionadoUUID, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorCalle, .ReceptorCalle, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorCodigoPostal, .ReceptorCodigoPostal, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorColonia, .ReceptorColonia, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorEstado, .ReceptorEstado, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorMunicipio, .ReceptorMunicipio, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorNoExterior, .ReceptorNoExterior, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorPais, .ReceptorPais, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorRazonSocial, .ReceptorRazonSocial, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorRFC, .ReceptorRFC, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorResidenciafiscal, .ReceptorResidenciafiscal, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorNumRegIdTrib, .ReceptorNumregidtrib, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorUsoCFDI, .ReceptorUsoCFDI, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.SelloCFD, .SelloCFD, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.SelloSAT, .SelloSAT, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Serie, .Serie, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Subtotal, .Subtotal, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Total, .Total, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.UUID, .UUID, ModEnums.FieldType.Texto))

                        ' One inner list is built per detail line, in the order of
                        ' gComprobanteInfo.Detalle. ComprobanteId is not among the detail fields.
                        ' The pairing with the header is carried by passing this list as a
                        ' separate InsertRows argument.
                        Dim ComprobanteDetalle As New List(Of List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues))
                        ' If(Detalle, New List) turns a Nothing Detalle into an empty list. A
                        ' header without lines is still inserted, and the loop body is simply
                        ' skipped.
                        For Each Detalle As CLS_gComprobanteDetalleInfo In If(gComprobanteInfo.Detalle, New List(Of CLS_gComprobanteDetalleInfo))
                            Dim DetalleFields As New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Cantidad, Detalle.Cantidad, ModEnums.FieldType.Numerico))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Descripcion, Detalle.Descripcion, ModEnums.FieldType.Texto))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Importe, Detalle.Importe, ModEnums.FieldType.Numerico))
                            ' An empty or Nothing NoIdentificacion is written back into the detail
                            ' object as the literal "SIN IDENTIFICACION" before its field entry is
                            ' built. Blank identifications therefore never reach InsertRows.
                            If String.IsNullOrEmpty(Detalle.NoIdentificacion) Then Detalle.NoIdentificacion = "SIN IDENTIFICACION"
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.NoIdentificacion, Detalle.NoIdentificacion, ModEnums.FieldType.Texto))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Unidad, Detalle.Unidad, ModEnums.FieldType.Texto))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.ValorUnitario, Detalle.valorUnitario, ModEnums.FieldType.Numerico))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.ClaveProdServ, Detalle.ClaveProdServ, ModEnums.FieldType.Texto))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.ClaveUnidad, Detalle.ClaveUnidad, ModEnums.FieldType.Texto))
                            ' Among the Tras_ and Ret_ fields, Impuesto and TipoFactor go out as
                            ' Texto and the rest as Numerico. Clave, which
                            ' GetDetalleComprobanteeFacts reads, is not written by any detail list
                            ' in this class.
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.DescuentoC, Detalle.DescuentoC, ModEnums.FieldType.Numerico))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_Base, Detalle.Tras_Base, ModEnums.FieldType.Numerico))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_Impuesto, Detalle.Tras_Impuesto, ModEnums.FieldType.Texto))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_TipoFactor, Detalle.Tras_TipoFactor, ModEnums.FieldType.Texto))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_TasaoCuota, Detalle.Tras_TasaoCuota, ModEnums.FieldType.Numerico))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_Importe, Detalle.Tras_Importe, ModEnums.FieldType.Numerico))
                            ' Tras_Iva and Tras_IEPS are written here and read back by
                            ' GetDetalleComprobante(Row). GetDetalleComprobanteeFacts does not
                            ' read them.
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_Iva, Detalle.Tras_Iva, ModEnums.FieldType.Numerico))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_IEPS, Detalle.Tras_IEPS, ModEnums.FieldType.Numerico))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Ret_Base, Detalle.Ret_Base, ModEnums.FieldType.Numerico))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Ret_Impuesto, Detalle.Ret_Impuesto, ModEnums.FieldType.Texto))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Ret_TipoFactor, Detalle.Ret_TipoFactor, ModEnums.FieldType.Texto))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Ret_TasaoCuota, Detalle.Ret_TasaoCuota, ModEnums.FieldType.Numerico))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Ret_Importe, Detalle.Ret_Importe, ModEnums.FieldType.Numerico))
                            ' Every inner list has the same 21 entries in the same order, matching
                            ' the detail lists of the other write methods.
                            ComprobanteDetalle.Add(DetalleFields)
                        Next
                        ' The table check runs only after all field lists are built, and the
                        ' resolved name is not passed on. InsertRows receives BookName and works
                        ' out the tables itself.
                        Dim MaestraDA As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
                        MaestraDA.ConnectionString = Me.m_ConnectionString
                        m_TableName = MaestraDA.GetTableName(BookName)
                        ' This check uses IsNullOrWhiteSpace, while the read methods use
                        ' IsNullOrEmpty. A name made only of spaces passes the read checks but
                        ' stops the insert here.
                        If Not String.IsNullOrWhiteSpace(m_TableName) Then
                            ' The result of InsertRows is returned unchanged. Nothing in this
                            ' method copies a new key back into gComprobanteInfo.Id.
                            Return CoreFoundation.eBOOK.DataLayer.Functions.InsertRows(BookName, Fields, ComprobanteDetalle, ConnectionString)
                        Else
                            Return Nothing
                        End If
                    End With
                End If
            Catch ex As Exception
                ' Errors from building the lists or from InsertRows come out as plain Exceptions
                ' that carry only the original message.
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Builds the same field and detail lists as the other Insert, but runs every database step
        ''' on the caller's Transaction. The header table is checked with
        ''' GetHeaderTableName(BookName, Transaction), and InsertRows receives the transaction
        ''' instead of a connection string. There is no Try, so exceptions reach the caller with
        ''' their original type. Returns 0 for a Nothing entity or an unresolved table.
        ''' </summary>
        Public Function Insert(ByVal gComprobanteInfo As CLS_gComprobanteInfo, ByRef Transaction As PROCNASA.DataAccess.CLS_SqlCommandWithTransaction) As Integer
            If gComprobanteInfo IsNot Nothing Then
                With gComprobanteInfo
                    Dim Fields As New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.CantidadConLetra, .CantidadConLetra, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.CondicionesDePago, .CondicionesDePago, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Descuento, .Descuento, ModEnums.FieldType.Numerico))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorCalle, .EmisorCalle, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorCodigoPostal, .EmisorCodigoPostal, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorColonia, .EmisorColonia, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorEstado, .EmisorEstado, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorMunicipio, .EmisorMunicipio, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorNoExterior, .EmisorNoExterior, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorPais, .EmisorPais, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorRazonSocial, .EmisorRazonSocial, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorRFC, .EmisorRFC, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.FechaTimbrado, .FechaTimbrado, ModEnums.FieldType.Fecha))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Folio, .Folio, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.FormaDePago, .FormaDePago, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.IdgMaestra, .IdgMaestra, ModEnums.FieldType.Numerico))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Iva, .Iva, ModEnums.FieldType.Numerico))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.NoCertificadoSAT, .NoCertificadoSAT, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Confirmacion, .Confirmacion, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.CfdiRelacionadoTipoRelacion, .CfdiRelacionadoTipoRelacion, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.CfdiRelacionadoUUID, .CfdiRelacionadoUUID, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorCalle, .ReceptorCalle, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorCodigoPostal, .ReceptorCodigoPostal, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorColonia, .ReceptorColonia, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorEstado, .ReceptorEstado, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorMunicipio, .ReceptorMunicipio, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorNoExterior, .ReceptorNoExterior, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorPais, .ReceptorPais, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorRazonSocial, .ReceptorRazonSocial, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorRFC, .ReceptorRFC, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorResidenciafiscal, .ReceptorResidenciafiscal, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorNumRegIdTrib, .ReceptorNumregidtrib, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorUsoCFDI, .ReceptorUsoCFDI, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.SelloCFD, .SelloCFD, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.SelloSAT, .SelloSAT, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Serie, .Serie, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Subtotal, .Subtotal, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Total, .Total, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.UUID, .UUID, ModEnums.FieldType.Texto))

                    ' The detail lists are built exactly as in the non-transactional Insert,
                    ' including the "SIN IDENTIFICACION" placeholder for blank identifications.
                    Dim ComprobanteDetalle As New List(Of List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues))
                    For Each Detalle As CLS_gComprobanteDetalleInfo In If(gComprobanteInfo.Detalle, New List(Of CLS_gComprobanteDetalleInfo))
                        Dim DetalleFields As New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Cantidad, Detalle.Cantidad, ModEnums.FieldType.Numerico))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Descripcion, Detalle.Descripcion, ModEnums.FieldType.Texto))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Importe, Detalle.Importe, ModEnums.FieldType.Numerico))
                        If String.IsNullOrEmpty(Detalle.NoIdentificacion) Then Detalle.NoIdentificacion = "SIN IDENTIFICACION"
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.NoIdentificacion, Detalle.NoIdentificacion, ModEnums.FieldType.Texto))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Unidad, Detalle.Unidad, ModEnums.FieldType.Texto))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.ValorUnitario, Detalle.valorUnitario, ModEnums.FieldType.Numerico))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.ClaveProdServ, Detalle.ClaveProdServ, ModEnums.FieldType.Texto))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.ClaveUnidad, Detalle.ClaveUnidad, ModEnums.FieldType.Texto))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.DescuentoC, Detalle.DescuentoC, ModEnums.FieldType.Numerico))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_Base, Detalle.Tras_Base, ModEnums.FieldType.Numerico))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_Impuesto, Detalle.Tras_Impuesto, ModEnums.FieldType.Texto))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_TipoFactor, Detalle.Tras_TipoFactor, ModEnums.FieldType.Texto))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_TasaoCuota, Detalle.Tras_TasaoCuota, ModEnums.FieldType.Numerico))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_Importe, Detalle.Tras_Importe, ModEnums.FieldType.Numerico))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_Iva, Detalle.Tras_Iva, ModEnums.FieldType.Numerico))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_IEPS, Detalle.Tras_IEPS, ModEnums.FieldType.Numerico))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Ret_Base, Detalle.Ret_Base, ModEnums.FieldType.Numerico))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Ret_Impuesto, Detalle.Ret_Impuesto, ModEnums.FieldType.Texto))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Ret_TipoFactor, Detalle.Ret_TipoFactor, ModEnums.FieldType.Texto))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Ret_TasaoCuota, Detalle.Ret_TasaoCuota, ModEnums.FieldType.Numerico))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Ret_Importe, Detalle.Ret_Importe, ModEnums.FieldType.Numerico))
                        ComprobanteDetalle.Add(DetalleFields)
                    Next
                    ' This MaestraDA gets no ConnectionString. The header lookup relies only on
                    ' the Transaction passed to GetHeaderTableName.
                    Dim MaestraDA As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
                    m_TableName = MaestraDA.GetHeaderTableName(BookName, Transaction)
                    If Not String.IsNullOrWhiteSpace(m_TableName) Then
                        ' The transactional InsertRows overload is used, and its Integer result is
                        ' returned as is.
                        Return CoreFoundation.eBOOK.DataLayer.Functions.InsertRows(BookName, Fields, ComprobanteDetalle, Transaction)
                    Else
                        Return Nothing
                    End If
                End With
            End If
            ' Reached only when gComprobanteInfo is Nothing. Return Nothing yields 0 for an
            ' Integer.
            Return Nothing
        End Function

        ''' <summary>
        ''' Writes only the header row; the entity's Detalle list is ignored. The InsertRows
        ''' overload called with False and a connection string returns a value that is passed to
        ''' ExecuteNonQuery as command text, so the statement is built first and then executed on
        ''' ConnectionString. Returns ExecuteNonQuery's result, or 0 when the entity is Nothing or
        ''' the table is not found.
        ''' </summary>
        Public Function InsertLayout(ByVal gComprobanteInfo As CLS_gComprobanteInfo) As Integer
            Try
                If gComprobanteInfo IsNot Nothing Then
                    With gComprobanteInfo
                        Dim Fields As New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.CantidadConLetra, .CantidadConLetra, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.CondicionesDePago, .CondicionesDePago, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Descuento, .Descuento, ModEnums.FieldType.Numerico))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorCalle, .EmisorCalle, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorCodigoPostal, .EmisorCodigoPostal, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorColonia, .EmisorColonia, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorEstado, .EmisorEstado, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorMunicipio, .EmisorMunicipio, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorNoExterior, .EmisorNoExterior, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorPais, .EmisorPais, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorRazonSocial, .EmisorRazonSocial, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorRFC, .EmisorRFC, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.FechaTimbrado, .FechaTimbrado, ModEnums.FieldType.Fecha))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Folio, .Folio, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.FormaDePago, .FormaDePago, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.IdgMaestra, .IdgMaestra, ModEnums.FieldType.Numerico))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Iva, .Iva, ModEnums.FieldType.Numerico))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.NoCertificadoSAT, .NoCertificadoSAT, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Confirmacion, .Confirmacion, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.CfdiRelacionadoTipoRelacion, .CfdiRelacionadoTipoRelacion, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.CfdiRelacionadoUUID, .CfdiRelacionadoUUID, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorCalle, .ReceptorCalle, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorCodigoPostal, .ReceptorCodigoPostal, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorColonia, .ReceptorColonia, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorEstado, .ReceptorEstado, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorMunicipio, .ReceptorMunicipio, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorNoExterior, .ReceptorNoExterior, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorPais, .ReceptorPais, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorRazonSocial, .ReceptorRazonSocial, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorRFC, .ReceptorRFC, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorResidenciafiscal, .ReceptorResidenciafiscal, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorNumRegIdTrib, .ReceptorNumregidtrib, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorUsoCFDI, .ReceptorUsoCFDI, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.SelloCFD, .SelloCFD, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.SelloSAT, .SelloSAT, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Serie, .Serie, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Subtotal, .Subtotal, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Total, .Total, ModEnums.FieldType.Texto))
                        ' The header list ends here, and no detail list is built even if
                        ' gComprobanteInfo.Detalle has lines.
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.UUID, .UUID, ModEnums.FieldType.Texto))

                        Dim MaestraDA As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
                        MaestraDA.ConnectionString = Me.m_ConnectionString
                        ' The table is checked through GetHeaderTableName rather than the
                        ' GetTableName used by the non-transactional Insert and Update.
                        m_TableName = MaestraDA.GetHeaderTableName(BookName)
                        If Not String.IsNullOrWhiteSpace(m_TableName) Then
                            ' This runs in two steps: InsertRows with False produces the text, and
                            ' ExecuteNonQuery runs it on the same connection string.
                            Return PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(CoreFoundation.eBOOK.DataLayer.Functions.InsertRows(BookName, Fields, False, ConnectionString), ConnectionString)
                        Else
                            ' An unresolved table yields 0, and nothing is executed.
                            Return Nothing
                        End If
                    End With
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Rewrites the header identified by gComprobanteInfo.Id, together with its detail lines,
        ''' through Functions.UpdateRows. Id is the only key passed, so it must be set. An entity
        ''' loaded through GetEntityObjects has Id set only when the stored Id was greater than 0.
        ''' Returns UpdateRows' result, or 0 for a Nothing entity or missing table.
        ''' </summary>
        Public Function Update(ByVal gComprobanteInfo As CLS_gComprobanteInfo) As Integer
            Try
                If gComprobanteInfo IsNot Nothing Then
                    With gComprobanteInfo
                        Dim Fields As New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.CantidadConLetra, .CantidadConLetra, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.CondicionesDePago, .CondicionesDePago, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Descuento, .Descuento, ModEnums.FieldType.Numerico))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorCalle, .EmisorCalle, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorCodigoPostal, .EmisorCodigoPostal, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorColonia, .EmisorColonia, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorEstado, .EmisorEstado, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorMunicipio, .EmisorMunicipio, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorNoExterior, .EmisorNoExterior, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorPais, .EmisorPais, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorRazonSocial, .EmisorRazonSocial, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorRFC, .EmisorRFC, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.FechaTimbrado, .FechaTimbrado, ModEnums.FieldType.Fecha))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Folio, .Folio, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.FormaDePago, .FormaDePago, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.IdgMaestra, .IdgMaestra, ModEnums.FieldType.Numerico))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Iva, .Iva, ModEnums.FieldType.Numerico))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.NoCertificadoSAT, .NoCertificadoSAT, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Confirmacion, .Confirmacion, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.CfdiRelacionadoTipoRelacion, .CfdiRelacionadoTipoRelacion, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.CfdiRelacionadoUUID, .CfdiRelacionadoUUID, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorCalle, .ReceptorCalle, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorCodigoPostal, .ReceptorCodigoPostal, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorColonia, .ReceptorColonia, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorEstado, .ReceptorEstado, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorMunicipio, .ReceptorMunicipio, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorNoExterior, .ReceptorNoExterior, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorPais, .ReceptorPais, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorRazonSocial, .ReceptorRazonSocial, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorRFC, .ReceptorRFC, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorResidenciafiscal, .ReceptorResidenciafiscal, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorNumRegIdTrib, .ReceptorNumregidtrib, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorUsoCFDI, .ReceptorUsoCFDI, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.SelloCFD, .SelloCFD, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.SelloSAT, .SelloSAT, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Serie, .Serie, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Subtotal, .Subtotal, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Total, .Total, ModEnums.FieldType.Texto))
                        Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.UUID, .UUID, ModEnums.FieldType.Texto))

                        Dim ComprobanteDetalle As New List(Of List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues))
                        ' A Nothing Detalle becomes an empty list, so the header is still sent to
                        ' UpdateRows, with no detail lines.
                        For Each Detalle As CLS_gComprobanteDetalleInfo In If(gComprobanteInfo.Detalle, New List(Of CLS_gComprobanteDetalleInfo))
                            Dim DetalleFields As New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Cantidad, Detalle.Cantidad, ModEnums.FieldType.Numerico))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Descripcion, Detalle.Descripcion, ModEnums.FieldType.Texto))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Importe, Detalle.Importe, ModEnums.FieldType.Numerico))
                            ' Unlike both Insert overloads and the transactional Update, this
                            ' overload does not replace a blank NoIdentificacion. An empty or
                            ' Nothing value is passed to UpdateRows as is.
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.NoIdentificacion, Detalle.NoIdentificacion, ModEnums.FieldType.Texto))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Unidad, Detalle.Unidad, ModEnums.FieldType.Texto))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.ValorUnitario, Detalle.valorUnitario, ModEnums.FieldType.Numerico))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.ClaveProdServ, Detalle.ClaveProdServ, ModEnums.FieldType.Texto))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.ClaveUnidad, Detalle.ClaveUnidad, ModEnums.FieldType.Texto))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.DescuentoC, Detalle.DescuentoC, ModEnums.FieldType.Numerico))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_Base, Detalle.Tras_Base, ModEnums.FieldType.Numerico))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_Impuesto, Detalle.Tras_Impuesto, ModEnums.FieldType.Texto))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_TipoFactor, Detalle.Tras_TipoFactor, ModEnums.FieldType.Texto))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_TasaoCuota, Detalle.Tras_TasaoCuota, ModEnums.FieldType.Numerico))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_Importe, Detalle.Tras_Importe, ModEnums.FieldType.Numerico))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_Iva, Detalle.Tras_Iva, ModEnums.FieldType.Numerico))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_IEPS, Detalle.Tras_IEPS, ModEnums.FieldType.Numerico))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Ret_Base, Detalle.Ret_Base, ModEnums.FieldType.Numerico))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Ret_Impuesto, Detalle.Ret_Impuesto, ModEnums.FieldType.Texto))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Ret_TipoFactor, Detalle.Ret_TipoFactor, ModEnums.FieldType.Texto))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Ret_TasaoCuota, Detalle.Ret_TasaoCuota, ModEnums.FieldType.Numerico))
                            DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Ret_Importe, Detalle.Ret_Importe, ModEnums.FieldType.Numerico))
                            ComprobanteDetalle.Add(DetalleFields)
                        Next
                        Dim MaestraDA As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA()
                        MaestraDA.ConnectionString = Me.m_ConnectionString
                        ' The table check uses GetTableName, the same lookup as the
                        ' non-transactional Insert, not the GetHeaderTableName used by the
                        ' transactional methods.
                        m_TableName = MaestraDA.GetTableName(BookName)
                        If Not String.IsNullOrWhiteSpace(m_TableName) Then
                            ' The detail argument is the complete current Detalle of the entity,
                            ' in list order, paired with the header key taken from
                            ' gComprobanteInfo.Id.
                            Return CoreFoundation.eBOOK.DataLayer.Functions.UpdateRows(BookName, Fields, ComprobanteDetalle, gComprobanteInfo.Id, ConnectionString)
                        Else
                            Return Nothing
                        End If
                    End With
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Transactional counterpart of Update, with the same header and detail lists. The table is
        ''' checked through GetHeaderTableName with the Transaction, and the write is done by
        ''' Functions.UpdateinBook, not UpdateRows, on that transaction. There is no Try, so
        ''' exceptions keep their original type. Returns 0 for a Nothing entity or an unresolved
        ''' table.
        ''' </summary>
        Public Function Update(ByVal gComprobanteInfo As CLS_gComprobanteInfo, ByRef Transaction As PROCNASA.DataAccess.CLS_SqlCommandWithTransaction) As Integer
            If gComprobanteInfo IsNot Nothing Then
                With gComprobanteInfo
                    Dim Fields As New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.CantidadConLetra, .CantidadConLetra, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.CondicionesDePago, .CondicionesDePago, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Descuento, .Descuento, ModEnums.FieldType.Numerico))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorCalle, .EmisorCalle, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorCodigoPostal, .EmisorCodigoPostal, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorColonia, .EmisorColonia, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorEstado, .EmisorEstado, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorMunicipio, .EmisorMunicipio, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorNoExterior, .EmisorNoExterior, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorPais, .EmisorPais, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorRazonSocial, .EmisorRazonSocial, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.EmisorRFC, .EmisorRFC, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.FechaTimbrado, .FechaTimbrado, ModEnums.FieldType.Fecha))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Folio, .Folio, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.FormaDePago, .FormaDePago, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.IdgMaestra, .IdgMaestra, ModEnums.FieldType.Numerico))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Iva, .Iva, ModEnums.FieldType.Numerico))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.NoCertificadoSAT, .NoCertificadoSAT, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Confirmacion, .Confirmacion, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.CfdiRelacionadoTipoRelacion, .CfdiRelacionadoTipoRelacion, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.CfdiRelacionadoUUID, .CfdiRelacionadoUUID, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorCalle, .ReceptorCalle, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorCodigoPostal, .ReceptorCodigoPostal, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorColonia, .ReceptorColonia, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorEstado, .ReceptorEstado, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorMunicipio, .ReceptorMunicipio, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorNoExterior, .ReceptorNoExterior, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorPais, .ReceptorPais, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorRazonSocial, .ReceptorRazonSocial, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorRFC, .ReceptorRFC, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorResidenciafiscal, .ReceptorResidenciafiscal, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorNumRegIdTrib, .ReceptorNumregidtrib, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.ReceptorUsoCFDI, .ReceptorUsoCFDI, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.SelloCFD, .SelloCFD, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.SelloSAT, .SelloSAT, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Serie, .Serie, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Subtotal, .Subtotal, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.Total, .Total, ModEnums.FieldType.Texto))
                    Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(FieldName.UUID, .UUID, ModEnums.FieldType.Texto))

                    Dim ComprobanteDetalle As New List(Of List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues))
                    For Each Detalle As CLS_gComprobanteDetalleInfo In If(gComprobanteInfo.Detalle, New List(Of CLS_gComprobanteDetalleInfo))
                        Dim DetalleFields As New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Cantidad, Detalle.Cantidad, ModEnums.FieldType.Numerico))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Descripcion, Detalle.Descripcion, ModEnums.FieldType.Texto))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Importe, Detalle.Importe, ModEnums.FieldType.Numerico))
                        ' Blank identifications get the "SIN IDENTIFICACION" placeholder here, as
                        ' in both Insert overloads, so this path and the other Update can store
                        ' different values for the same blank input.
                        If String.IsNullOrEmpty(Detalle.NoIdentificacion) Then Detalle.NoIdentificacion = "SIN IDENTIFICACION"
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.NoIdentificacion, Detalle.NoIdentificacion, ModEnums.FieldType.Texto))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Unidad, Detalle.Unidad, ModEnums.FieldType.Texto))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.ValorUnitario, Detalle.valorUnitario, ModEnums.FieldType.Numerico))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.ClaveProdServ, Detalle.ClaveProdServ, ModEnums.FieldType.Texto))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.ClaveUnidad, Detalle.ClaveUnidad, ModEnums.FieldType.Texto))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.DescuentoC, Detalle.DescuentoC, ModEnums.FieldType.Numerico))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_Base, Detalle.Tras_Base, ModEnums.FieldType.Numerico))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_Impuesto, Detalle.Tras_Impuesto, ModEnums.FieldType.Texto))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_TipoFactor, Detalle.Tras_TipoFactor, ModEnums.FieldType.Texto))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_TasaoCuota, Detalle.Tras_TasaoCuota, ModEnums.FieldType.Numerico))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_Importe, Detalle.Tras_Importe, ModEnums.FieldType.Numerico))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_Iva, Detalle.Tras_Iva, ModEnums.FieldType.Numerico))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Tras_IEPS, Detalle.Tras_IEPS, ModEnums.FieldType.Numerico))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Ret_Base, Detalle.Ret_Base, ModEnums.FieldType.Numerico))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Ret_Impuesto, Detalle.Ret_Impuesto, ModEnums.FieldType.Texto))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Ret_TipoFactor, Detalle.Ret_TipoFactor, ModEnums.FieldType.Texto))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Ret_TasaoCuota, Detalle.Ret_TasaoCuota, ModEnums.FieldType.Numerico))
                        DetalleFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(DetalleFieldName.Ret_Importe, Detalle.Ret_Importe, ModEnums.FieldType.Numerico))
                        ComprobanteDetalle.Add(DetalleFields)
                    Next
                    ' Here the CLS_MAESTRA also receives this instance's connection string, while
                    ' the transactional Insert leaves it unset. Both pass the Transaction to
                    ' GetHeaderTableName.
                    Dim MaestraDA As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.m_ConnectionString}
                    m_TableName = MaestraDA.GetHeaderTableName(BookName, Transaction)
                    If Not String.IsNullOrWhiteSpace(m_TableName) Then
                        ' The entity's Id is the key handed to UpdateinBook together with the
                        ' transaction. An Id left at its default is passed along unchanged.
                        Return CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, Fields, ComprobanteDetalle, gComprobanteInfo.Id, Transaction)
                    Else
                        Return Nothing
                    End If
                End With
            End If
            ' Reached only when gComprobanteInfo is Nothing, and yields 0.
            Return Nothing
        End Function

        ''' <summary>
        ''' Deletes one header row by Id with a plain DELETE on the resolved table and returns
        ''' ExecuteNonQuery's result. The statement touches only the header table; rows in the
        ''' detail table whose ComprobanteId equals this Id are not deleted by this method.
        ''' </summary>
        Public Function Delete(ByVal Id As Integer) As Integer
            Try
                Dim Maestra As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
                Maestra.ConnectionString = m_ConnectionString
                m_TableName = Maestra.GetTableName(BookName)
                If Not String.IsNullOrEmpty(m_TableName) Then
                    ' Id is an Integer formatted as digits. The third argument 0 matches the one
                    ' used by the Id lookup in GetEntityObjects(Id).
                    Return PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(String.Format("DELETE FROM {0} WHERE Id= {1}", m_TableName, Id), ConnectionString, 0)
                End If
                ' An unresolved table name yields 0, and nothing is deleted.
                Return Nothing
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        Public Overridable Function GetStoredProcedureScript() As String
            Try
                ' Assigning to the function name sets the default result, so any path that skips
                ' the replacement returns Nothing.
                GetStoredProcedureScript = Nothing
                Dim Maestra As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
                Maestra.ConnectionString = Me.m_ConnectionString
                Dim TablaComprobante As String = Maestra.GetDetailTableName(BookName)
                ' After this method, m_TableName holds the table of BookName, because that is the
                ' last lookup that writes the field.
                m_TableName = Maestra.GetTableName(BookName)
                ' The literal "Comprobante" is used instead of BookName, so this lookup stays the
                ' same even in a subclass that overrides BookName. Its result is not checked. If
                ' it is Nothing, String.Replace removes the <@TABLEFATHER@> placeholder instead of
                ' filling it.
                Dim TablaComprobanteEncabezado As String = Maestra.GetHeaderTableName("Comprobante")
                If Not String.IsNullOrEmpty(TablaComprobante) Then
                    ' The template is only filled when both the detail table and the header table
                    ' of BookName are non-empty.
                    If Not String.IsNullOrEmpty(m_TableName) Then GetStoredProcedureScript = DAL.SPTemplates.StoredProcedureInsertDeleteUpdateTemplate.Replace("<@TABLANAME@>", m_TableName).Replace("<@BOOKNAME@>", TablaComprobante).Replace("<@TABLEFATHER@>", TablaComprobanteEncabezado).ToString()
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Drops idx_IdgMaestra if it exists and recreates it on the IdgMaestra column in one
        ''' batch; that is the column GetEntityObject and GetEntityObject2 filter on. Returns True
        ''' once the batch has run. SQL errors propagate without wrapping, and a missing table
        ''' raises an exception that names the book.
        ''' </summary>
        Public Function CreateIdgMaestraIndex() As Boolean
            Dim Entity As New CLS_gComprobanteInfo, Maestra As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.m_ConnectionString}
            ' The table is resolved with Functions.GetTableName without a connection argument,
            ' while the script itself runs on ConnectionString.
            m_TableName = CoreFoundation.eBOOK.DataLayer.Functions.GetTableName(BookName)
            If Not String.IsNullOrEmpty(m_TableName) Then
                Dim Script As New System.Text.StringBuilder
                ' The index is dropped first, so running the method again does not fail on an
                ' existing index name. The name is fixed, so the DROP and the CREATE always refer
                ' to the same object.
                Script.AppendLine(String.Format("DROP INDEX IF EXISTS {0}.idx_IdgMaestra;", m_TableName))
                Script.AppendLine(String.Format("CREATE INDEX idx_IdgMaestra ON {0}({1} ASC); ", m_TableName, FieldName.IdgMaestra))
                ' The third argument is 15 * 60 = 900, well above the 99 used in AltergComprobante
                ' and the 0 used by the Id lookup and Delete.
                PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(Script.ToString(), ConnectionString, 15 * 60)
                Return True
            Else
                ' The message is in Spanish, embeds BookName in double quotes, and is thrown as a
                ' plain Exception.
                Throw New Exception(String.Format("No existe la tabla del libro de facturas ""{0}""", BookName))
            End If
        End Function

        ''' <summary>
        ''' Uses the same drop-and-create pattern for a five-column ascending index on
        ''' CfdiRelacionadoTipoRelacion, FechaTimbrado, Id, UUID and CfdiRelacionadoUUID, in that
        ''' order. Like CreateIdgMaestraIndex, it returns True after the batch runs and throws when
        ''' the table cannot be resolved.
        ''' </summary>
        Public Function CreateIndexComprobanteCFDIRelacionado() As Boolean
            Dim Entity As New CLS_gComprobanteInfo, Maestra As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.m_ConnectionString}
            m_TableName = CoreFoundation.eBOOK.DataLayer.Functions.GetTableName(BookName)
            If Not String.IsNullOrEmpty(m_TableName) Then
                Dim Script As New System.Text.StringBuilder
                ' The DROP names the index literally, while the CREATE builds the name from
                ' FieldName placeholders {1}, {3}, {4} and {5}. The two names match only while
                ' those members equal CfdiRelacionadoTipoRelacion, Id, UUID and
                ' CfdiRelacionadoUUID. FechaTimbrado ({2}) is a key column but does not appear in
                ' the name.
                Script.AppendLine(String.Format("DROP INDEX IF EXISTS {0}.idx_CfdiRelacionadoTipoRelacion_Id_UUID_CfdiRelacionadoUUID;", m_TableName))
                Script.AppendLine(String.Format("CREATE INDEX idx_{1}_{3}_{4}_{5} ON {0}({1} ASC, {2} ASC, {3} ASC, {4} ASC, {5} ASC); ", m_TableName, FieldName.CfdiRelacionadoTipoRelacion, FieldName.FechaTimbrado, FieldName.Id, FieldName.UUID, FieldName.CfdiRelacionadoUUID))
                ' The same 900 third argument as the other index script is used for this larger
                ' five-column index.
                PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(Script.ToString(), ConnectionString, 15 * 60)
                Return True
            Else
                Throw New Exception(String.Format("No existe la tabla del libro de facturas ""{0}""", BookName))
            End If
        End Function

        ''' <summary>
        ''' Alters the UUID column of the header table to varchar(60) NULL. It uses m_BookName
        ''' rather than the overridable BookName, and the literal column name "UUID" rather than
        ''' FieldName.UUID. Any exception, including a missing connection string or a failed ALTER,
        ''' is caught and the method returns, so callers get no indication of whether the change
        ''' happened.
        ''' </summary>
        Public Overridable Sub AltergComprobante()
            Try
                ' The table is resolved through GetHeaderTableName on a CLS_MAESTRA built inline.
                ' The ALTER is only attempted when the name is not empty; otherwise the method
                ' does nothing.
                Dim TableName As String = New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(m_BookName)
                If Not String.IsNullOrEmpty(TableName) Then
                    ' The third argument here is 99. The statement runs on ConnectionString,
                    ' outside any transaction.
                    PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE {0} ALTER COLUMN {1} varchar(60) NULL; ", TableName, "UUID"), ConnectionString, 99)
                End If
            Catch ex As Exception
                Return
            End Try
        End Sub

        ''' <summary>
        ''' Runs the same query as GetEntityObject, but the table name comes from a CLS_MAESTRA
        ''' bound to m_ConnectionString, so the lookup and the query both use this instance's
        ''' connection. Returns Nothing when nothing matches, and maps only the first row when
        ''' several match.
        ''' </summary>
        Public Overridable Function GetEntityObject2(ByVal IdgMaestra As Integer) As CLS_gComprobanteInfo
            Try
                Dim Entity As New CLS_gComprobanteInfo
                Dim MaestraDA As New CLS_MAESTRA With {.ConnectionString = m_ConnectionString}
                m_TableName = MaestraDA.GetTableName(BookName)
                If Not String.IsNullOrEmpty(m_TableName) Then
                    Dim Tables As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1}= {2}", m_TableName, FieldName.IdgMaestra, IdgMaestra), m_ConnectionString)
                    If Tables IsNot Nothing Then
                        ' Mapping goes through GetEntityObjects(Row), so a matched header with a
                        ' positive Id also gets its detail lines, and m_TableName ends on the
                        ' detail table.
                        If Tables.Rows.Count > 0 Then Return Me.GetEntityObjects(Tables.Rows(0))
                    End If
                End If
                Return Nothing
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Maps a row from the detail table of BookName into a detail entity. No column has a
        ''' fallback: a DBNull leaves the property at the entity's initial value. Every listed
        ''' column must exist in the row, including Tras_Iva and Tras_IEPS, or Row.Item throws.
        ''' Exceptions are rethrown as the same object.
        ''' </summary>
        Private Function GetDetalleComprobante(ByVal Row As DataRow) As CLS_gComprobanteDetalleInfo
            Try
                Dim Entity As New CLS_gComprobanteDetalleInfo
                With Entity
                    If Not IsDBNull(Row.Item(DetalleFieldName.Cantidad)) Then .Cantidad = Row.Item(DetalleFieldName.Cantidad)
                    If Not IsDBNull(Row.Item(DetalleFieldName.ComprobanteId)) Then .ComprobanteId = Row.Item(DetalleFieldName.ComprobanteId)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Descripcion)) Then .Descripcion = Row.Item(DetalleFieldName.Descripcion)
                    ' Id and ComprobanteId are loaded here, although neither appears in the detail
                    ' field lists of the Insert or Update methods.
                    If Not IsDBNull(Row.Item(DetalleFieldName.Id)) Then .Id = Row.Item(DetalleFieldName.Id)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Importe)) Then .Importe = Row.Item(DetalleFieldName.Importe)
                    If Not IsDBNull(Row.Item(DetalleFieldName.NoIdentificacion)) Then .NoIdentificacion = Row.Item(DetalleFieldName.NoIdentificacion)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Unidad)) Then .Unidad = Row.Item(DetalleFieldName.Unidad)
                    If Not IsDBNull(Row.Item(DetalleFieldName.ValorUnitario)) Then .valorUnitario = Row.Item(DetalleFieldName.ValorUnitario)
                    If Not IsDBNull(Row.Item(DetalleFieldName.ClaveProdServ)) Then .ClaveProdServ = Row.Item(DetalleFieldName.ClaveProdServ)
                    If Not IsDBNull(Row.Item(DetalleFieldName.ClaveUnidad)) Then .ClaveUnidad = Row.Item(DetalleFieldName.ClaveUnidad)
                    If Not IsDBNull(Row.Item(DetalleFieldName.DescuentoC)) Then .DescuentoC = Row.Item(DetalleFieldName.DescuentoC)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Tras_Base)) Then .Tras_Base = Row.Item(DetalleFieldName.Tras_Base)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Tras_Impuesto)) Then .Tras_Impuesto = Row.Item(DetalleFieldName.Tras_Impuesto)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Tras_TipoFactor)) Then .Tras_TipoFactor = Row.Item(DetalleFieldName.Tras_TipoFactor)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Tras_TasaoCuota)) Then .Tras_TasaoCuota = Row.Item(DetalleFieldName.Tras_TasaoCuota)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Tras_Importe)) Then .Tras_Importe = Row.Item(DetalleFieldName.Tras_Importe)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Tras_Iva)) Then .Tras_Iva = Row.Item(DetalleFieldName.Tras_Iva)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Tras_IEPS)) Then .Tras_IEPS = Row.Item(DetalleFieldName.Tras_IEPS)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Ret_Base)) Then .Ret_Base = Row.Item(DetalleFieldName.Ret_Base)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Ret_Impuesto)) Then .Ret_Impuesto = Row.Item(DetalleFieldName.Ret_Impuesto)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Ret_TipoFactor)) Then .Ret_TipoFactor = Row.Item(DetalleFieldName.Ret_TipoFactor)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Ret_TasaoCuota)) Then .Ret_TasaoCuota = Row.Item(DetalleFieldName.Ret_TasaoCuota)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Ret_Importe)) Then .Ret_Importe = Row.Item(DetalleFieldName.Ret_Importe)
                End With
                Return Entity
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Loads the detail lines whose ComprobanteId equals the given header Id, from the detail
        ''' table resolved for BookName. Returns Nothing, not an empty list, when the table is
        ''' missing, when gComprobanteId is 0 or negative, or when no lines match. For example,
        ''' GetDetalle(0) returns Nothing without a query, and GetDetalle(7) runs "SELECT * FROM
        ''' &lt;detail table&gt; WHERE ComprobanteId= 7".
        ''' </summary>
        Public Function GetDetalle(gComprobanteId As Integer) As List(Of CLS_gComprobanteDetalleInfo)
            Try
                Dim MaestraDA As New CLS_MAESTRA
                MaestraDA.ConnectionString = m_ConnectionString
                ' Overwrites the shared m_TableName with the detail table name, which is what it
                ' holds after any header load that reaches this method.
                m_TableName = MaestraDA.GetDetailTableName(BookName)
                If Not String.IsNullOrEmpty(m_TableName) Then
                    ' The guard sends no query for keys of 0 or less, matching the check
                    ' GetEntityObjects(Row) makes before calling here.
                    If gComprobanteId > 0 Then
                        ' The column name ComprobanteId is written literally here, not taken from
                        ' DetalleFieldName.ComprobanteId, so both must name the same column.
                        Dim Tables As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE ComprobanteId= {1}", m_TableName, gComprobanteId), ConnectionString)
                        If Tables IsNot Nothing Then
                            If Tables.Rows.Count > 0 Then
                                Dim Collection As New List(Of CLS_gComprobanteDetalleInfo)
                                For Each Row As DataRow In Tables.Rows
                                    ' Rows are mapped in the order the database returns them.
                                    ' There is no ORDER BY, so line order is not fixed by this
                                    ' query.
                                    Collection.Add(Me.GetDetalleComprobante(Row))
                                Next
                                Return Collection
                            End If
                        End If
                    End If
                End If
                Return Nothing
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Runs the same query as GetDetalle, but the detail table comes from a caller-supplied
        ''' book name, and rows go through GetDetalleComprobanteeFacts. That table must have the
        ''' columns this mapper reads, including Clave, while Tras_Iva and Tras_IEPS are not read.
        ''' Returns Nothing in the same cases as GetDetalle.
        ''' </summary>
        Public Function GetDetalleComprobante(gComprobanteId As Integer, NombreTablaeFacts As String) As List(Of CLS_gComprobanteDetalleInfo)
            Try
                Dim MaestraDA As New CLS_MAESTRA
                MaestraDA.ConnectionString = m_ConnectionString
                ' NombreTablaeFacts is passed to GetDetailTableName as a book name, and the result
                ' overwrites the shared m_TableName.
                m_TableName = MaestraDA.GetDetailTableName(NombreTablaeFacts)
                If Not String.IsNullOrEmpty(m_TableName) Then
                    If gComprobanteId > 0 Then
                        Dim Tables As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE ComprobanteId= {1}", m_TableName, gComprobanteId), ConnectionString)
                        If Tables IsNot Nothing Then
                            If Tables.Rows.Count > 0 Then
                                Dim Collection As New List(Of CLS_gComprobanteDetalleInfo)
                                For Each Row As DataRow In Tables.Rows
                                    ' This overload uses the eFacts mapper, not
                                    ' GetDetalleComprobante(Row), which is the private single-row
                                    ' overload of the same name.
                                    Collection.Add(Me.GetDetalleComprobanteeFacts(Row))
                                Next
                                Return Collection
                            End If
                        End If
                    End If
                End If
                Return Nothing
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Mapper for detail rows of the book passed to GetDetalleComprobante(Integer, String). It
        ''' follows the same skip-on-DBNull rule as GetDetalleComprobante(Row), but adds Clave and
        ''' omits Tras_Iva and Tras_IEPS. It can read tables that lack those two columns, but not
        ''' tables that lack Clave.
        ''' </summary>
        Private Function GetDetalleComprobanteeFacts(ByVal Row As DataRow) As CLS_gComprobanteDetalleInfo
            Try
                Dim Entity As New CLS_gComprobanteDetalleInfo
                With Entity
                    If Not IsDBNull(Row.Item(DetalleFieldName.Cantidad)) Then .Cantidad = Row.Item(DetalleFieldName.Cantidad)
                    If Not IsDBNull(Row.Item(DetalleFieldName.ComprobanteId)) Then .ComprobanteId = Row.Item(DetalleFieldName.ComprobanteId)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Descripcion)) Then .Descripcion = Row.Item(DetalleFieldName.Descripcion)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Id)) Then .Id = Row.Item(DetalleFieldName.Id)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Importe)) Then .Importe = Row.Item(DetalleFieldName.Importe)
                    If Not IsDBNull(Row.Item(DetalleFieldName.NoIdentificacion)) Then .NoIdentificacion = Row.Item(DetalleFieldName.NoIdentificacion)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Unidad)) Then .Unidad = Row.Item(DetalleFieldName.Unidad)
                    If Not IsDBNull(Row.Item(DetalleFieldName.ValorUnitario)) Then .valorUnitario = Row.Item(DetalleFieldName.ValorUnitario)
                    ' Clave is read only by this mapper. None of the insert or update detail lists
                    ' write it.
                    If Not IsDBNull(Row.Item(DetalleFieldName.Clave)) Then .Clave = Row.Item(DetalleFieldName.Clave)
                    If Not IsDBNull(Row.Item(DetalleFieldName.ClaveProdServ)) Then .ClaveProdServ = Row.Item(DetalleFieldName.ClaveProdServ)
                    If Not IsDBNull(Row.Item(DetalleFieldName.ClaveUnidad)) Then .ClaveUnidad = Row.Item(DetalleFieldName.ClaveUnidad)
                    If Not IsDBNull(Row.Item(DetalleFieldName.DescuentoC)) Then .DescuentoC = Row.Item(DetalleFieldName.DescuentoC)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Tras_Base)) Then .Tras_Base = Row.Item(DetalleFieldName.Tras_Base)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Tras_Impuesto)) Then .Tras_Impuesto = Row.Item(DetalleFieldName.Tras_Impuesto)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Tras_TipoFactor)) Then .Tras_TipoFactor = Row.Item(DetalleFieldName.Tras_TipoFactor)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Tras_TasaoCuota)) Then .Tras_TasaoCuota = Row.Item(DetalleFieldName.Tras_TasaoCuota)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Tras_Importe)) Then .Tras_Importe = Row.Item(DetalleFieldName.Tras_Importe)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Ret_Base)) Then .Ret_Base = Row.Item(DetalleFieldName.Ret_Base)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Ret_Impuesto)) Then .Ret_Impuesto = Row.Item(DetalleFieldName.Ret_Impuesto)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Ret_TipoFactor)) Then .Ret_TipoFactor = Row.Item(DetalleFieldName.Ret_TipoFactor)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Ret_TasaoCuota)) Then .Ret_TasaoCuota = Row.Item(DetalleFieldName.Ret_TasaoCuota)
                    If Not IsDBNull(Row.Item(DetalleFieldName.Ret_Importe)) Then .Ret_Importe = Row.Item(DetalleFieldName.Ret_Importe)
                End With
                ' The entity is returned with only the non-DBNull columns set. Exceptions from a
                ' missing column are rethrown as the same object.
                Return Entity
            Catch ex As Exception
                Throw ex
            End Try
        End Function
    End Class


End Namespace
