Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace BusinessLayer
Public Class CLS_InterfazSql_BAL

    ''' <summary>
    ''' The data-access object that receives every query, update and delete this class issues; it is
    ''' created once per instance, so all calls on one instance share its connection settings.
    ''' </summary>
    Private bo As DataLayer.CLS_InterfazSql_DAL

    ''' <summary>
    ''' Creates the data-access object up front, so ConnectionString and every query method can be
    ''' used right after construction without a separate setup call.
    ''' </summary>
    Public Sub New()
        bo = New DataLayer.CLS_InterfazSql_DAL
    End Sub

    ''' <summary>
    ''' Pass-through to the data-access object: reading returns whatever it holds, and writing
    ''' changes the connection used by every later call on this instance, because this class keeps
    ''' no copy of its own.
    ''' </summary>
    Public Property ConnectionString As String
        Get
            Return bo.ConnectionString
        End Get
        Set(value As String)
            bo.ConnectionString = value
        End Set
    End Property

    ''' <summary>
    ''' Same query with no row limit; the -1 passed as SqlTop falls below the zero threshold, so no
    ''' TOP clause is added.
    ''' </summary>
    Public Function GetComprobantes(TableName As String, BindingFieldsInfo As CLS_ExternalTable_InfoBindingFields, Filter As String) As DataTable
        GetComprobantes = GetComprobantes(TableName, BindingFieldsInfo, Filter, -1)
    End Function

    ''' <summary>
    ''' Builds a SELECT column list from the binding fields and lets the data-access layer run it
    ''' against TableName with Filter. Each entry becomes "BindingFieldName as FieldName", so result
    ''' columns carry the logical names. An entry with a blank BindingFieldName is selected by
    ''' FieldName alone. For example, {FieldName "importe", BindingFieldName "amt"} yields "amt as
    ''' importe", and with SqlTop 5 the list becomes "TOP (5) amt as importe".
    ''' </summary>
    Public Function GetComprobantes(TableName As String, BindingFieldsInfo As CLS_ExternalTable_InfoBindingFields, Filter As String, SqlTop As Integer) As DataTable
        Try
            ' A missing binding object or an empty field list is rejected before anything is
            ' built, so the data layer never receives an empty column list.
            If BindingFieldsInfo Is Nothing Then
                Throw New Exception("The binding fields information is required, not specified.")
            End If
            If BindingFieldsInfo.Field Is Nothing OrElse BindingFieldsInfo.Field.Count <= 0 Then
                Throw New Exception("No fields to query, they have not been specified.")
            End If
            Dim sFields As String = String.Empty
            For Each goField As CLS_ExternalTable_InfoBindingFieldsField In BindingFieldsInfo.Field
                ' The separator is added before every entry except the first, so the list has no
                ' leading or trailing comma.
                If String.IsNullOrWhiteSpace(sFields) = False Then sFields += ", "
                If String.IsNullOrWhiteSpace(goField.BindingFieldName) Then
                    sFields += String.Format("{0}", goField.FieldName)
                Else
                    ' For "banco", the alias is the binding name itself rather than the logical
                    ' name. For example, {FieldName "banco", BindingFieldName "bank_col"} produces
                    ' "bank_col as bank_col", so that result column keeps its database name.
                    Select Case goField.FieldName
                        Case "banco"
                            sFields += String.Format("{0} as {0}", goField.BindingFieldName, goField.FieldName)
                        Case Else
                            sFields += String.Format("{0} as {1}", goField.BindingFieldName, goField.FieldName)
                    End Select
                End If
            Next
            ' Zero counts as a limit here: SqlTop 0 gives "TOP (0)", which returns no rows. Only
            ' negative values mean no limit.
            If SqlTop >= 0 Then
                sFields = String.Format("TOP ({0}) {1}", SqlTop, sFields)
            End If
            GetComprobantes = bo.GetComprobantes(TableName, sFields, Filter)
        Catch ex As Exception
            ' Rethrows as a plain Exception that carries only the message, so callers lose the
            ' original exception type and stack trace.
            Throw New Exception(String.Format("{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Returns a fresh list of the 31 logical fields that a "layout" configuration must bind, each
    ''' mapped to a column with the same name. LayoutCheckConfig uses it as the required set for the
    ''' "layout" key, so adding an entry here makes that field mandatory in every layout
    ''' configuration.
    ''' </summary>
    Public Shared Function GetLayoutBindingFields() As CLS_ExternalTable_InfoBindingFields
        Dim gFields As CLS_ExternalTable_InfoBindingFields = New CLS_ExternalTable_InfoBindingFields() With {.Field = New List(Of CLS_ExternalTable_InfoBindingFieldsField)()}
        Dim gField As CLS_ExternalTable_InfoBindingFieldsField

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "id", .BindingFieldName = "id"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "directorio", .BindingFieldName = "directorio"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "UUID", .BindingFieldName = "UUID"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "feccom", .BindingFieldName = "feccom"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "folfiscal", .BindingFieldName = "folfiscal"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "serie", .BindingFieldName = "serie"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "importe", .BindingFieldName = "importe"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "iva", .BindingFieldName = "iva"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "exportada", .BindingFieldName = "exportada"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "rfc", .BindingFieldName = "rfc"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "enviado", .BindingFieldName = "enviado"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "version", .BindingFieldName = "version"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "efectocom", .BindingFieldName = "efectocom"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "condpago", .BindingFieldName = "condpago"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "accion", .BindingFieldName = "accion"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "cadorig", .BindingFieldName = "cadorig"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "regimen", .BindingFieldName = "regimen"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "tipocam", .BindingFieldName = "tipocam"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "efisico", .BindingFieldName = "efisico"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "moac", .BindingFieldName = "moac"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "pacid", .BindingFieldName = "pacid"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "status", .BindingFieldName = "status"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "dfiscal", .BindingFieldName = "dfiscal"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "enviar", .BindingFieldName = "enviar"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "empresa", .BindingFieldName = "empresa"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "estacion", .BindingFieldName = "estacion"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "faccliente", .BindingFieldName = "faccliente"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "clione", .BindingFieldName = "clione"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "folio", .BindingFieldName = "folio"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "direccion", .BindingFieldName = "direccion"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "colonia", .BindingFieldName = "colonia"}
        gFields.Field.Add(gField)
        Return gFields
    End Function

    ''' <summary>
    ''' Resolves a logical field name to its database column name. The function has no declared
    ''' return type, so it returns Object, and callers convert the result with CType. List.Find
    ''' returns the first match, so if a name appears twice, the later entries are ignored. A
    ''' missing entry and an entry with a blank column name both throw, each with its own message.
    ''' </summary>
    Public Shared Function FindBindingField(BindingFieldsInfo As CLS_ExternalTable_InfoBindingFields, FieldName As String)
        Dim gField As CLS_ExternalTable_InfoBindingFieldsField = BindingFieldsInfo.Field.Find(Function(value As CLS_ExternalTable_InfoBindingFieldsField) value.FieldName = FieldName)
        If gField Is Nothing Then
            Throw New Exception(String.Format("Layout binding field, the field is required, '{0}'.", FieldName))
        End If
        If String.IsNullOrWhiteSpace(gField.BindingFieldName) Then
            Throw New Exception(String.Format("Layout binding field, the database field is required, '{0}'.", FieldName))
        End If
        Return gField.BindingFieldName
    End Function

    ''' <summary>
    ''' Loads the external-table configuration from FileConfigName and reports whether any server
    ''' configuration matches both ConfigId and ConfigKey. A missing or empty ServerConfig list
    ''' gives False rather than an error.
    ''' </summary>
    Public Shared Function ConfigExists(FileConfigName As String, ConfigId As Integer, ConfigKey As String) As Boolean
        Dim ExternalTableInfo As CLS_ExternalTable_Info = New CLS_ExternalTable_Info
        If ExternalTableInfo Is Nothing Then
            ExternalTableInfo = New CLS_ExternalTable_Info
        End If
        ' The object returned by LoadOrSaveFromFile replaces the instance created above, so only
        ' the loaded result is searched.
        ExternalTableInfo = ExternalTableInfo.LoadOrSaveFromFile(FileConfigName)
        Dim gConfig As CLS_ExternalTable_InfoServerConfig = Nothing
        If ExternalTableInfo.ServerConfig IsNot Nothing AndAlso ExternalTableInfo.ServerConfig.Count > 0 Then
            gConfig = ExternalTableInfo.ServerConfig.Find(Function(value As CLS_ExternalTable_InfoServerConfig) value.Id = ConfigId AndAlso
                                                          value.Key = ConfigKey)
        End If
        Return gConfig IsNot Nothing
    End Function

    ''' <summary>
    ''' Returns the table's column names from the data-access layer. An empty vConnectionString is
    ''' passed through unchanged, and the data-access layer decides which connection to use in that
    ''' case. Failures are rethrown with a message prefix.
    ''' </summary>
    Public Function GetTableColumns(TableName As String, Optional vConnectionString As String = "") As List(Of String)
        Try
            Return bo.GetTableColumns(TableName, vConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("Error getting the table columns, '{0}'.", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Confirms that every binding column exists in the table, collecting all missing names into
    ''' one comma-separated error instead of stopping at the first. For example, bindings "id" and
    ''' "foo" against columns {id, bar} throw with "(foo)". A Nothing BindingFieldName fails at
    ''' Trim, and that failure is rethrown like the others.
    ''' </summary>
    Public Function CheckColumns(TableName As String, BindingFields As CLS_ExternalTable_InfoBindingFields) As Boolean
        Try
            ' No connection string is passed, so the lookup uses the default that GetTableColumns
            ' forwards to the data-access layer.
            Dim glTableColumns As List(Of String) = GetTableColumns(TableName)
            If glTableColumns Is Nothing OrElse glTableColumns.Count <= 0 Then
                Throw New Exception(String.Format("The table is required and no table columns were obtained, '{0}'.", TableName))
            End If
            Dim sColumnsNotDefined = String.Empty
            For Each gfield As CLS_ExternalTable_InfoBindingFieldsField In BindingFields.Field
                ' List.Contains compares strings exactly, so a column must match the trimmed
                ' binding name including letter case.
                If glTableColumns.Contains(gfield.BindingFieldName.Trim) = False Then
                    If String.IsNullOrWhiteSpace(sColumnsNotDefined) = False Then sColumnsNotDefined += ", "
                    sColumnsNotDefined += gfield.BindingFieldName.Trim
                End If
            Next
            If String.IsNullOrWhiteSpace(sColumnsNotDefined) = False Then
                Throw New Exception(String.Format("The '{0}' table is missing columns ({1}), please verify the columns of the table.", TableName, sColumnsNotDefined))
            End If
            Return True
        Catch ex As Exception
            Throw New Exception(String.Format("{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Validates one stored configuration in stages, and the first failing stage throws. It checks
    ''' that server configs and binding sets exist, finds the server config and binding set that
    ''' match ConfigId and ConfigKey, reads the real table's columns, confirms that every required
    ''' logical field is bound, and confirms that every bound column exists. All errors are
    ''' rewrapped with ConfigId in the message.
    ''' </summary>
    Public Function LayoutCheckConfig(ExternalTableInfo As CLS_ExternalTable_Info, ConfigId As Integer, ConfigKey As String) As Boolean
        Try
            If ExternalTableInfo Is Nothing Then
                Throw New Exception("Invalid configuration, no information provided.")
            End If
            If ExternalTableInfo.ServerConfig Is Nothing OrElse ExternalTableInfo.ServerConfig.Count <= 0 Then
                Throw New Exception("Invalid configuration, the server configuration is required.")
            End If
            If ExternalTableInfo.BindingFields Is Nothing OrElse ExternalTableInfo.BindingFields.Count <= 0 Then
                Throw New Exception("Invalid configuration, you must specify layout binding fields.")
            End If
            ' Both Id and Key must match; the first match wins if several entries qualify.
            Dim gConfig As CLS_ExternalTable_InfoServerConfig = ExternalTableInfo.ServerConfig.Find(Function(value As CLS_ExternalTable_InfoServerConfig) value.Id = ConfigId AndAlso value.Key = ConfigKey)
            If gConfig Is Nothing Then
                Throw New Exception("Invalid server configuration, no server configuration information was found.")
            End If
            Dim gFieldsBinding As CLS_ExternalTable_InfoBindingFields = ExternalTableInfo.BindingFields.Find(Function(value As CLS_ExternalTable_InfoBindingFields) value.ConfigId = ConfigId AndAlso value.ConfigKey = ConfigKey)
            If gFieldsBinding Is Nothing Then
                Throw New Exception("Invalid layout configuration, the binding fields for the table were not found.")
            End If
            ' The column lookup connects to the server named in this configuration rather than to
            ' the instance's ConnectionString, so the check reflects the external database itself.
            Dim sConnectionString As String = SqlHelper.BuildSQLConnectionString(gConfig.Server, gConfig.UserName, gConfig.Password, gConfig.DataBaseName)
            Dim glTableColumns As List(Of String) = GetTableColumns(gConfig.TableName, sConnectionString)
            If glTableColumns Is Nothing OrElse glTableColumns.Count <= 0 Then
                Throw New Exception(String.Format("Invalid layout configuration, the table is required, columns '{0}' columns, no columns were found.", gConfig.TableName))
            End If
            Dim gBindingFields As CLS_ExternalTable_InfoBindingFields
            ' The key chooses the required field set: 31 fields for "layout" and 8 for "xml". Any
            ' other key gets an empty set, so the required-field check below always passes for it
            ' and only the column check applies.
            Select Case ConfigKey
                Case "layout"
                    gBindingFields = GetLayoutBindingFields()
                Case "xml"
                    gBindingFields = GetXmlBindingFields()
                Case Else
                    gBindingFields = New CLS_ExternalTable_InfoBindingFields() With {.Field = New List(Of CLS_ExternalTable_InfoBindingFieldsField)()}
            End Select
            Dim sFieldsBindingLayoutNotDefined = String.Empty
            For Each gField As CLS_ExternalTable_InfoBindingFieldsField In gBindingFields.Field
                ' This compares logical FieldName values only; a field counts as defined even when
                ' its BindingFieldName is blank, and that blank name is then caught by the column
                ' check below.
                If gFieldsBinding.Field.Find(Function(valor As CLS_ExternalTable_InfoBindingFieldsField) valor.FieldName = gField.FieldName) Is Nothing Then
                    If String.IsNullOrWhiteSpace(sFieldsBindingLayoutNotDefined) = False Then sFieldsBindingLayoutNotDefined += ", "
                    sFieldsBindingLayoutNotDefined += gField.FieldName
                End If
            Next
            If String.IsNullOrWhiteSpace(sFieldsBindingLayoutNotDefined) = False Then
                Throw New Exception(String.Format("Invalid layout binding fields, there are required fields that were not defined, FileConfigId = {0}, fields = '{1}'.", gConfig.Id, sFieldsBindingLayoutNotDefined))
            End If
            Dim sColumnsNotDefined = String.Empty
            For Each gField As CLS_ExternalTable_InfoBindingFieldsField In gFieldsBinding.Field
                ' The binding for "directorio" is checked against the table only when
                ' CustomField1, trimmed and upper-cased, equals "DIRECTORIO"; otherwise the empty
                ' Then branch skips it. With CustomField1 "directorio " the column is required;
                ' with CustomField1 blank it is not.
                If gField.FieldName = "directorio" AndAlso (String.IsNullOrWhiteSpace(gConfig.CustomField1) = False AndAlso gConfig.CustomField1.Trim.ToUpper = "DIRECTORIO") = False Then
                Else
                    If glTableColumns.Contains(gField.BindingFieldName.Trim) = False Then
                        If String.IsNullOrWhiteSpace(sColumnsNotDefined) = False Then sColumnsNotDefined += ", "
                        sColumnsNotDefined += gField.BindingFieldName.Trim
                    End If
                End If
            Next
            If String.IsNullOrWhiteSpace(sColumnsNotDefined) = False Then
                Throw New Exception(String.Format("Invalid layout configuration, the '{0}' table is missing columns ({1}), please verify the columns of the table.", gConfig.TableName, sColumnsNotDefined))
            End If
            Return True
        Catch ex As Exception
            Throw New Exception(String.Format("Error validating the ({0}) configuration, '{1}'.", ConfigId, ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Resolves the real column names for the logical "UUID" and "status" fields, then asks the
    ''' data-access layer to set that status column to Status on the row whose UUID column equals
    ''' UUID. It returns the data layer's integer result, and a missing binding for either field
    ''' throws before any update is attempted.
    ''' </summary>
    Public Function UpdateExternalImportationStatus(TableName As String, BindingFields As CLS_ExternalTable_InfoBindingFields, UUID As String, Status As String) As Integer
        Try
            If String.IsNullOrWhiteSpace(TableName) Then
                Throw New Exception("You must specify the table.")
            End If
            Dim glUUID = CType(FindBindingField(BindingFields, "UUID"), String)
            Dim glStatus = CType(FindBindingField(BindingFields, "status"), String)
            Return bo.UpdateExternalImportationStatus(TableName, glUUID, UUID, glStatus, Status)
        Catch ex As Exception
            Throw New Exception(String.Format("Error updating the concept import status, detail = '{0}'.", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Delegates to the data-access layer with the status column name and returns its integer
    ''' result; failures are rewrapped with a message prefix.
    ''' </summary>
    Public Function DeleteProcessed(TableName As String, FieldStatus As String) As Integer
        Try
            Return bo.DeleteProcessed(TableName, FieldStatus)
        Catch ex As Exception
            Throw New Exception(String.Format("Error deleting processed concepts, '{0}'.", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Returns the 8 logical fields that an "xml" configuration must bind, with identical column
    ''' names. It includes "banco", the one name GetComprobantes aliases by its binding name instead
    ''' of its logical name.
    ''' </summary>
    Public Shared Function GetXmlBindingFields() As CLS_ExternalTable_InfoBindingFields
        Dim gFields As CLS_ExternalTable_InfoBindingFields = New CLS_ExternalTable_InfoBindingFields() With {.Field = New List(Of CLS_ExternalTable_InfoBindingFieldsField)()}
        Dim gField As CLS_ExternalTable_InfoBindingFieldsField

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "Archivo", .BindingFieldName = "Archivo"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "Estado", .BindingFieldName = "Estado"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "directorio", .BindingFieldName = "directorio"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "UUID", .BindingFieldName = "UUID"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "folfiscal", .BindingFieldName = "folfiscal"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "feccom", .BindingFieldName = "feccom"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "serie", .BindingFieldName = "serie"}
        gFields.Field.Add(gField)

        gField = New CLS_ExternalTable_InfoBindingFieldsField() With {.FieldName = "banco", .BindingFieldName = "banco"}
        gFields.Field.Add(gField)

        Return gFields
    End Function

    ''' <summary>
    ''' Loads the configuration file and returns the Id of the first server config whose Key
    ''' matches. It returns 0 when the list is empty, missing or has no match, so a real config with
    ''' Id 0 cannot be told apart from no match.
    ''' </summary>
    Public Shared Function FindFirstConfigIdByKey(FileConfigName As String, ConfigKey As String) As Integer
        Dim ExternalTableInfo As CLS_ExternalTable_Info = New CLS_ExternalTable_Info
        If ExternalTableInfo Is Nothing Then
            ExternalTableInfo = New CLS_ExternalTable_Info
        End If
        ExternalTableInfo = ExternalTableInfo.LoadOrSaveFromFile(FileConfigName)
        Dim gConfig As CLS_ExternalTable_InfoServerConfig = Nothing
        If ExternalTableInfo.ServerConfig IsNot Nothing AndAlso ExternalTableInfo.ServerConfig.Count > 0 Then
            gConfig = ExternalTableInfo.ServerConfig.Find(Function(value As CLS_ExternalTable_InfoServerConfig) value.Key = ConfigKey)
        End If
        If gConfig IsNot Nothing Then
            Return gConfig.Id
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Builds a bracketed SQL date condition on FieldDate. A bound below the cutoff, such as an
    ''' unset Date (whose default is 0001-01-01), is treated as absent. Both bounds valid gives "[f]
    ''' &gt;= 'min' AND [f] &lt;= 'max'", one valid bound gives just that half, and neither gives an
    ''' empty string. Dates are written as yyyy-MM-dd, so the time part is dropped.
    ''' </summary>
    Public Shared Function GetFilterByDateRange(FieldDate As String, MinDate As Date, Maxdate As Date) As String
        Dim minDateValid = New DateTime(1753, 1, 1)
        Dim sFilterMin = String.Empty
        If MinDate >= minDateValid Then
            sFilterMin = String.Format("[{0}] >= '{1}'", FieldDate, MinDate.ToString("yyyy-MM-dd"))
        End If
        Dim sFilterMax = String.Empty
        If Maxdate >= minDateValid Then
            sFilterMax = String.Format("[{0}] <= '{1}'", FieldDate, Maxdate.ToString("yyyy-MM-dd"))
        End If
        Dim sFilter As String = sFilterMin
        ' " AND " is inserted only when both halves exist, so a single bound never leaves a
        ' dangling operator.
        If String.IsNullOrEmpty(sFilter) = False AndAlso String.IsNullOrEmpty(sFilterMax) = False Then
            sFilter += " AND "
        End If
        sFilter += sFilterMax
        Return sFilter
    End Function

    ''' <summary>
    ''' Reads the date column, ignoring null values, and returns the value in the first row the data
    ''' layer gives back. When no row comes back, Return Nothing yields Date's default value, not a
    ''' null.
    ''' </summary>
    Public Function GetCfdFirstDate(TableName As String, BindingFieldDate As String) As Date
        Try
            Dim sFilter = String.Format("[{0}] is not null", BindingFieldDate)
            ' The column is passed bracketed as the whole select list, so column 0 of the result
            ' is that date.
            Dim dtData As DataTable = bo.GetComprobantes(TableName, String.Format("[{0}]", BindingFieldDate), sFilter)
            If dtData IsNot Nothing Then
                If dtData.Rows.Count > 0 Then
                    Return CDate(dtData.Rows(0).Item(0))
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(String.Format("{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Uses the general query with "COUNT(*)" as the select list, so the single cell of the first
    ''' row is the row count under Filter. It returns 0 if no table or row comes back.
    ''' </summary>
    Public Function GetTotalRegisters(TableName As String, Filter As String) As Integer
        Try
            Dim dtData As DataTable = bo.GetComprobantes(TableName, "COUNT(*)", Filter)
            If dtData IsNot Nothing Then
                If dtData.Rows.Count > 0 Then
                    Return CType(dtData.Rows(0).Item(0), Integer)
                End If
            End If
            Return 0
        Catch ex As Exception
            Throw New Exception(String.Format("Error getting the total records, '{0}'.", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Forwards to the data-access layer, adding context to the error message while keeping the
    ''' original message text.
    ''' </summary>
    Public Function GetDatabases() As DataTable
        Try
            Return bo.GetDatabases()
        Catch ex As Exception
            Throw New Exception(String.Format("Error the databases, '{0}'.", ex.Message))
        End Try
    End Function

    Public Function GetTablesName() As DataTable
        Try
            Return bo.GetTablesName()
        Catch ex As Exception
            Throw New Exception(String.Format("Error getting table names, '{0}'.", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Like the other wrappers below, this passes its arguments to the data-access method of the
    ''' same name unchanged and only rewraps the failure message.
    ''' </summary>
    Public Function GetColumnsNameByExternalTable(TableName As String) As DataTable
        Try
            Return bo.GetColumnsNameByExternalTable(TableName)
        Catch ex As Exception
            Throw New Exception(String.Format("Error getting the column name based on a table, '{0}'.", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' The optional _ConnectionString defaults to empty, and the data-access layer decides what an
    ''' empty value means. GetCFDIByRange and GetXMLCFDIByRange below follow the same pattern.
    ''' </summary>
    Public Function GetTotalCFDI(TableName As String, Filter As String, Optional _ConnectionString As String = "") As Integer
        Try
            Return bo.GetTotalCFDI(TableName, Filter, _ConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("Error getting all CFDIs, '{0}'.", ex.Message))
        End Try
    End Function

    Public Function GetCFDIByRange(TableName As String, Offset As Integer, Top As Integer, Filter As String, ColumnOrder As String, Optional _ConnectionString As String = "") As DataTable
        Try
            Return bo.GetCFDIByRange(TableName, Offset, Top, Filter, ColumnOrder, _ConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("Error getting all CFDIs, '{0}'.", ex.Message))
        End Try
    End Function

    Public Function GetXMLCFDIByRange(TableName As String, Offset As Integer, Top As Integer, Columns As String, Filter As String, ColumnOrder As String, Optional _ConnectionString As String = "") As DataTable
        Try
            Return bo.GetXMLCFDIByRange(TableName, Offset, Top, Columns, Filter, ColumnOrder, _ConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("Error getting all CFDIs, '{0}'.", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Joins the keys into one comma-separated string, e.g. {"1","2","3"} becomes "1,2,3" after the
    ''' trailing comma is removed. It then has the data-access layer set ColumnUpdate on rows whose
    ''' ColumnKey is in that list. An empty or Nothing list does nothing.
    ''' </summary>
    Public Sub UpdateStatuImport(TableName As String, List As List(Of String), ColumnUpdate As String, ColumnKey As String, ValueUpdate As String, Optional _ConnectionString As String = "")
        Try
            Dim ListUpdate As String
            If Not List Is Nothing AndAlso List.Count > 0 Then
                ListUpdate = String.Empty
                For Each Dato As String In List
                    ListUpdate += String.Format("{0},", Dato)
                Next
                ' Only the exact quoted text "'OK'" passes through; any other value, including
                ' unquoted OK, is replaced by the fixed error status, so only two values can ever
                ' be written.
                If ValueUpdate <> "'OK'" Then
                    ValueUpdate = "'ERROR VALIDA CFD'"
                End If
                ' The loop always appends a comma, and the list is known to be non-empty here, so
                ' dropping the last character is safe from an empty-string error.
                ListUpdate = ListUpdate.Remove(ListUpdate.Length - 1, 1)
                bo.UpdateStatuImport(TableName, ListUpdate, ColumnUpdate, ColumnKey, ValueUpdate, _ConnectionString)
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("Error updating the CFDI's import status, detail = '{0}'.", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Simple holder that carries a master record and its observations record together so both can
    ''' be passed as one object.
    ''' </summary>
    Public Class gMaestraExInfo

        Private _MaestraInfo As CLS_gMaestraInfo
        Private _MaestraObservacionesInfo As CLS_gMaestraObservaciones_Info

        Public Property gMaestraInfo() As CLS_gMaestraInfo
            Get
                Return _MaestraInfo
            End Get
            Set(ByVal Value As CLS_gMaestraInfo)
                _MaestraInfo = Value
            End Set
        End Property

        Public Property gMaestraObservacionesInfo() As CLS_gMaestraObservaciones_Info
            Get
                Return _MaestraObservacionesInfo
            End Get
            Set(ByVal Value As CLS_gMaestraObservaciones_Info)
                _MaestraObservacionesInfo = Value
            End Set
        End Property

    End Class

End Class
End Namespace
