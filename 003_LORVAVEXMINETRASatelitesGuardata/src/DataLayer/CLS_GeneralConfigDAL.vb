' Reads and writes the general configuration record, kept in a table whose physical name is looked
' up from the book name "gGeneralConfig" through CLS_MAESTRA. The GetEntityObjects overloads
' select every row and map only the first one to a CLS_GeneralConfigInfo, either over
' ConnectionString or through a caller's transaction. Insert and Update build an ordered list of
' column, value and field-type entries and pass it to the book helper functions, while Delete and
' IsGeneralConfigEmpty run SQL directly. Every method except the row mapper resolves the table
' name first and falls back to Nothing, 0 or False when that name is empty. Failures are rethrown
' as a plain Exception.
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports DS = LORVAVEX.PROCNASA.DataAccess
Imports GlD = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports GLDR = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums

Namespace DataLayer
Public Class CLS_GeneralConfigDAL

    ''' <summary>
    ''' Book key that every lookup in this class passes to GetHeaderTableName, and to InsertinBook
    ''' and UpdateinBook. The physical table name comes from that lookup, not from this constant.
    ''' </summary>
    Public Const m_BookName As String = "gGeneralConfig"


    ''' <summary>
    ''' Holds the last resolved table name. The transaction overload, Insert, Update, Delete and
    ''' IsGeneralConfigEmpty each overwrite it, while the parameterless GetEntityObjects uses a
    ''' local variable instead.
    ''' </summary>
    Dim m_TableName As String = String.Empty
    ''' <summary>
    ''' The global system connection string is copied only when it is not blank, so otherwise
    ''' ConnectionString stays Nothing until a caller sets it.
    ''' </summary>
    Public Sub New()
        If Not String.IsNullOrWhiteSpace(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then
            ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        End If
    End Sub

    Private _ConnectionString As String
    Public Property ConnectionString As String
        Get
            Return _ConnectionString
        End Get
        Set(value As String)
            _ConnectionString = value
        End Set
    End Property

    ''' <summary>
    ''' Maps one row to a new info object. Columns holding DBNull are skipped, so those properties
    ''' keep whatever default CLS_GeneralConfigInfo gives them. The row must contain every column
    ''' named here, because the DataRow indexer throws for a missing column and the Catch below
    ''' rethrows it.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Row As DataRow) As CLS_GeneralConfigInfo
        Try
            Dim oCLS_GeneralConfigInfo As New CLS_GeneralConfigInfo
            With oCLS_GeneralConfigInfo
                ' Only ID and ORIGEN_DATOS go through CInt. The other columns are assigned from
                ' the raw Object value.
                If Not IsDBNull(Row("ID")) Then .Id = CInt(Row("ID"))
                If Not IsDBNull(Row("RUTA_IMPORTACION_ERROR")) Then .ImportErrorPath = Row("RUTA_IMPORTACION_ERROR")
                If Not IsDBNull(Row("RUTA_IMPORTACION_PROCESADO")) Then .ImportProcesedPath = Row("RUTA_IMPORTACION_PROCESADO")
                If Not IsDBNull(Row("RUTA_IMPORTACION_XML")) Then .ImportXmlPath = Row("RUTA_IMPORTACION_XML")
                ' The two account columns are not checked for DBNull. DBNull.ToString returns an
                ' empty string, so a null account becomes "" after Trim.
                .CtaIvaXCobrar = Row("N_CUENTA_IVA_X_COBRAR").ToString.Trim
                .CtaIvaXPagar = Row("N_CUENTA_IVA_X_PAGAR").ToString.Trim
                If Not IsDBNull(Row("TIPO_FECHA")) Then .TipoFecha = Row("TIPO_FECHA")
                If Not IsDBNull(Row("MOSTRAR_IMPUESTOS")) Then .MostrarImpuestos = Row("MOSTRAR_IMPUESTOS")
                If Not IsDBNull(Row("MOSTRAR_IMPUESTOS_SUM")) Then .MostrarImpuestosSum = Row("MOSTRAR_IMPUESTOS_SUM")
                If Not IsDBNull(Row("MOSTRAR_IMPUESTOS_DET")) Then .MostrarImpuestosDet = Row("MOSTRAR_IMPUESTOS_DET")
                If Not IsDBNull(Row("ORIGEN_DATOS")) Then .ImportSource = CInt(Row("ORIGEN_DATOS"))
                If Not IsDBNull(Row("IMPORTAR_CLIENTE_AUTO")) Then .AutoImportClient = Row("IMPORTAR_CLIENTE_AUTO")
                If Not IsDBNull(Row("IMPORTAR_PROVEEDOR_AUTO")) Then .AutoImportSupplier = Row("IMPORTAR_PROVEEDOR_AUTO")
                If Not IsDBNull(Row("IMPORTAR_TRABAJADOR_AUTO")) Then .AutoImportTrabajador = Row("IMPORTAR_TRABAJADOR_AUTO")
                If Not IsDBNull(Row("IMPORTAR_PRODUCTO_AUTO")) Then .AutoImportProducts = Row("IMPORTAR_PRODUCTO_AUTO")
                If Not IsDBNull(Row("IMPORTAR_PRODUCTO_PROVEEDOR")) Then .AutoImportSupplierProducts = Row("IMPORTAR_PRODUCTO_PROVEEDOR")
                If Not IsDBNull(Row("IMPORTAR_PRODUCTO_TRABAJADOR")) Then .AutoImportTrabajadorProducts = Row("IMPORTAR_PRODUCTO_TRABAJADOR")

                If Not IsDBNull(Row("IMPORTAR_ESPIRIT")) Then .ImportarEspirit = Row("IMPORTAR_ESPIRIT")
                If Not IsDBNull(Row("ID_PROYECTO_ESPIRIT")) Then .IDProyEspirit = Row("ID_PROYECTO_ESPIRIT")
                If Not IsDBNull(Row("FORMATO_NOMBRES_EXPORT")) Then .ExportNameFormat = Row("FORMATO_NOMBRES_EXPORT")
                If Not IsDBNull(Row("VALIDAR_ESTATUS_SAT")) Then .ValidarEstatusSAT = Row("VALIDAR_ESTATUS_SAT")
                If Not IsDBNull(Row("LAYOUT_TO_USE")) Then .LayoutToUse = Row("LAYOUT_TO_USE")
                If Not IsDBNull(Row("TIPO_MIGRACION")) Then .TipoMigracion = Row("TIPO_MIGRACION")
            End With
            Return oCLS_GeneralConfigInfo
        Catch ex As Exception
            ' Callers get a new plain Exception with the same message. The original exception type
            ' and stack are not attached as an inner exception.
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses a fresh CLS_MAESTRA carrying this instance's connection string to resolve the name,
    ''' then selects all rows. For example, if the table holds three rows, the query has no ORDER
    ''' BY, so the first row the server returns is the one mapped. If the name is empty or the table
    ''' has no rows, the method falls through to Nothing.
    ''' </summary>
    Public Function GetEntityObjects() As CLS_GeneralConfigInfo
        Try
            Dim tableName As String = New GlD.CLS_MAESTRA() With {
                                                    .ConnectionString = Me.ConnectionString
                                                    }.GetHeaderTableName(m_BookName)
            If Not String.IsNullOrEmpty(tableName) Then
                ' The resolved name is placed inside square brackets in the SQL text.
                Dim dataTable = DS.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}]", tableName), ConnectionString)
                If dataTable IsNot Nothing Then
                    If dataTable.Rows.Count > 0 Then
                        Return GetEntityObjects(dataTable.Rows(0))
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Both the name lookup and the SELECT run through the caller's transaction object rather than
    ''' ConnectionString, so CLS_MAESTRA is not given a connection string here. The result is kept
    ''' in m_TableName.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Transaction As DS.CLS_SqlCommandWithTransaction) As CLS_GeneralConfigInfo
        Try
            m_TableName = New GlD.CLS_MAESTRA() _
                                            .GetHeaderTableName(m_BookName, Transaction)
            If Not String.IsNullOrEmpty(m_TableName) Then
                Dim dataTable = Transaction.ExecuteDatable(String.Format("SELECT * FROM [{0}]", m_TableName))
                If dataTable IsNot Nothing Then
                    If dataTable.Rows.Count > 0 Then
                        Return GetEntityObjects(dataTable.Rows(0))
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns whatever InsertinBook returns. It returns 0 when the info object is Nothing or the
    ''' table name is blank. The table name is only a guard: InsertinBook receives the book name,
    ''' not m_TableName. Id is not in the list.
    ''' </summary>
    Public Function Insert(ByVal GeneralConfigInfo As CLS_GeneralConfigInfo) As Integer
        Try
            If GeneralConfigInfo IsNot Nothing Then
                With GeneralConfigInfo

                    Dim oValList As New List(Of CLS_FieldValues)

                    ' Entry order and column names match Update. A column added to the mapper
                    ' above also needs an entry here and in Update to be saved.
                    oValList.Add(New CLS_FieldValues("RUTA_IMPORTACION_ERROR", .ImportErrorPath, GLDR.FieldType.AlfaNumerico))
                    oValList.Add(New CLS_FieldValues("RUTA_IMPORTACION_PROCESADO", .ImportProcesedPath, GLDR.FieldType.AlfaNumerico))
                    oValList.Add(New CLS_FieldValues("RUTA_IMPORTACION_XML", .ImportXmlPath, GLDR.FieldType.AlfaNumerico))
                    ' Account numbers are tagged FieldType.Cuentas, paths and text fields
                    ' AlfaNumerico, and flags and numeric codes Entero.
                    oValList.Add(New CLS_FieldValues("N_CUENTA_IVA_X_PAGAR", .CtaIvaXPagar, GLDR.FieldType.Cuentas))
                    oValList.Add(New CLS_FieldValues("N_CUENTA_IVA_X_COBRAR", .CtaIvaXCobrar, GLDR.FieldType.Cuentas))
                    oValList.Add(New CLS_FieldValues("TIPO_FECHA", .TipoFecha, GLDR.FieldType.AlfaNumerico))
                    ' Booleans are stored as integers. For example, MostrarImpuestos = True adds
                    ' the value 1 and False adds 0. IIf returns Object, and both branches here are
                    ' constants.
                    oValList.Add(New CLS_FieldValues("MOSTRAR_IMPUESTOS", IIf(.MostrarImpuestos, 1, 0), GLDR.FieldType.Entero))
                    oValList.Add(New CLS_FieldValues("MOSTRAR_IMPUESTOS_SUM", IIf(.MostrarImpuestosSum, 1, 0), GLDR.FieldType.Entero))
                    oValList.Add(New CLS_FieldValues("MOSTRAR_IMPUESTOS_DET", IIf(.MostrarImpuestosDet, 1, 0), GLDR.FieldType.Entero))
                    oValList.Add(New CLS_FieldValues("ORIGEN_DATOS", .ImportSource, GLDR.FieldType.Entero))
                    oValList.Add(New CLS_FieldValues("IMPORTAR_CLIENTE_AUTO", IIf(.AutoImportClient, 1, 0), GLDR.FieldType.Entero))
                    oValList.Add(New CLS_FieldValues("IMPORTAR_PROVEEDOR_AUTO", IIf(.AutoImportSupplier, 1, 0), GLDR.FieldType.Entero))
                    oValList.Add(New CLS_FieldValues("IMPORTAR_TRABAJADOR_AUTO", IIf(.AutoImportTrabajador, 1, 0), GLDR.FieldType.Entero))
                    oValList.Add(New CLS_FieldValues("IMPORTAR_PRODUCTO_AUTO", IIf(.AutoImportProducts, 1, 0), GLDR.FieldType.Entero))
                    oValList.Add(New CLS_FieldValues("IMPORTAR_PRODUCTO_PROVEEDOR", IIf(.AutoImportSupplierProducts, 1, 0), GLDR.FieldType.Entero))
                    oValList.Add(New CLS_FieldValues("IMPORTAR_PRODUCTO_TRABAJADOR", IIf(.AutoImportTrabajadorProducts, 1, 0), GLDR.FieldType.Entero))
                    oValList.Add(New CLS_FieldValues("IMPORTAR_ESPIRIT", IIf(.ImportarEspirit, 1, 0), GLDR.FieldType.Entero))
                    oValList.Add(New CLS_FieldValues("ID_PROYECTO_ESPIRIT", .IDProyEspirit, GLDR.FieldType.AlfaNumerico))
                    oValList.Add(New CLS_FieldValues("FORMATO_NOMBRES_EXPORT", .ExportNameFormat, GLDR.FieldType.AlfaNumerico))
                    oValList.Add(New CLS_FieldValues("VALIDAR_ESTATUS_SAT", IIf(.ValidarEstatusSAT, 1, 0), GLDR.FieldType.Entero))
                    oValList.Add(New CLS_FieldValues("LAYOUT_TO_USE", .LayoutToUse, GLDR.FieldType.Entero))
                    oValList.Add(New CLS_FieldValues("TIPO_MIGRACION", .TipoMigracion, GLDR.FieldType.Entero))

                    m_TableName = New GlD.CLS_MAESTRA() With {
                                                            .ConnectionString = ConnectionString
                                                            }.GetHeaderTableName(m_BookName)

                    ' Writes test the name with IsNullOrWhiteSpace, while the reads and Delete use
                    ' IsNullOrEmpty. A name made only of spaces therefore passes those checks but
                    ' not this one.
                    If Not String.IsNullOrWhiteSpace(m_TableName) Then
                        Return GlD.Functions.InsertinBook(m_BookName, oValList, Nothing, ConnectionString)
                    End If
                End With
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Sends the same column list as Insert to UpdateinBook, keyed on the object's Id. It returns
    ''' that call's result, or 0 when the info object is Nothing or the table name is blank.
    ''' </summary>
    Public Function Update(ByVal GeneralConfigInfo As CLS_GeneralConfigInfo) As Integer
        Try
            If GeneralConfigInfo IsNot Nothing Then
                With GeneralConfigInfo

                    Dim oValList As New List(Of CLS_FieldValues)

                    oValList.Add(New CLS_FieldValues("RUTA_IMPORTACION_ERROR", .ImportErrorPath, GLDR.FieldType.AlfaNumerico))
                    oValList.Add(New CLS_FieldValues("RUTA_IMPORTACION_PROCESADO", .ImportProcesedPath, GLDR.FieldType.AlfaNumerico))
                    oValList.Add(New CLS_FieldValues("RUTA_IMPORTACION_XML", .ImportXmlPath, GLDR.FieldType.AlfaNumerico))
                    oValList.Add(New CLS_FieldValues("N_CUENTA_IVA_X_PAGAR", .CtaIvaXPagar, GLDR.FieldType.Cuentas))
                    oValList.Add(New CLS_FieldValues("N_CUENTA_IVA_X_COBRAR", .CtaIvaXCobrar, GLDR.FieldType.Cuentas))
                    oValList.Add(New CLS_FieldValues("TIPO_FECHA", .TipoFecha, GLDR.FieldType.AlfaNumerico))
                    ' These three entries read the m_-prefixed members of the info object, where
                    ' Insert reads the MostrarImpuestos properties.
                    oValList.Add(New CLS_FieldValues("MOSTRAR_IMPUESTOS", IIf(.m_MostrarImpuestos, 1, 0), GLDR.FieldType.Entero))
                    oValList.Add(New CLS_FieldValues("MOSTRAR_IMPUESTOS_SUM", IIf(.m_MostrarImpuestosSum, 1, 0), GLDR.FieldType.Entero))
                    oValList.Add(New CLS_FieldValues("MOSTRAR_IMPUESTOS_DET", IIf(.m_MostrarImpuestosDet, 1, 0), GLDR.FieldType.Entero))
                    oValList.Add(New CLS_FieldValues("ORIGEN_DATOS", .ImportSource, GLDR.FieldType.Entero))
                    oValList.Add(New CLS_FieldValues("IMPORTAR_CLIENTE_AUTO", IIf(.AutoImportClient, 1, 0), GLDR.FieldType.Entero))
                    oValList.Add(New CLS_FieldValues("IMPORTAR_PROVEEDOR_AUTO", IIf(.AutoImportSupplier, 1, 0), GLDR.FieldType.Entero))
                    oValList.Add(New CLS_FieldValues("IMPORTAR_TRABAJADOR_AUTO", IIf(.AutoImportTrabajador, 1, 0), GLDR.FieldType.Entero))
                    oValList.Add(New CLS_FieldValues("IMPORTAR_PRODUCTO_AUTO", IIf(.AutoImportProducts, 1, 0), GLDR.FieldType.Entero))
                    oValList.Add(New CLS_FieldValues("IMPORTAR_PRODUCTO_PROVEEDOR", IIf(.AutoImportSupplierProducts, 1, 0), GLDR.FieldType.Entero))
                    oValList.Add(New CLS_FieldValues("IMPORTAR_PRODUCTO_TRABAJADOR", IIf(.AutoImportTrabajadorProducts, 1, 0), GLDR.FieldType.Entero))
                    oValList.Add(New CLS_FieldValues("IMPORTAR_ESPIRIT", IIf(.ImportarEspirit, 1, 0), GLDR.FieldType.Entero))
                    oValList.Add(New CLS_FieldValues("ID_PROYECTO_ESPIRIT", .IDProyEspirit, GLDR.FieldType.AlfaNumerico))
                    oValList.Add(New CLS_FieldValues("FORMATO_NOMBRES_EXPORT", .ExportNameFormat, GLDR.FieldType.AlfaNumerico))
                    oValList.Add(New CLS_FieldValues("VALIDAR_ESTATUS_SAT", IIf(.ValidarEstatusSAT, 1, 0), GLDR.FieldType.Entero))
                    oValList.Add(New CLS_FieldValues("LAYOUT_TO_USE", .LayoutToUse, GLDR.FieldType.Entero))
                    oValList.Add(New CLS_FieldValues("TIPO_MIGRACION", .TipoMigracion, GLDR.FieldType.Entero))

                    m_TableName = New GlD.CLS_MAESTRA() With {
                                                            .ConnectionString = ConnectionString
                                                            }.GetHeaderTableName(m_BookName)

                    If Not String.IsNullOrWhiteSpace(m_TableName) Then
                        ' .Id is the row key. It holds whatever the mapper read from ID, or the
                        ' object's default when that column was DBNull.
                        Return GlD.Functions.UpdateinBook(m_BookName, oValList, Nothing, .Id, ConnectionString)
                    End If
                End With
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Id is an Integer, so the formatted WHERE clause contains only digits. For example, Id 5
    ''' matching one row returns 1, and an unmatched Id returns 0.
    ''' </summary>
    Public Function Delete(ByVal Id As Integer) As Integer
        Try
            m_TableName = New GlD.CLS_MAESTRA() With {
                                                    .ConnectionString = ConnectionString
                                                    }.GetHeaderTableName(m_BookName)

            If Not String.IsNullOrEmpty(m_TableName) Then
                ' The result is the @@ROWCOUNT selected after the DELETE in the same batch,
                ' converted with CInt.
                Return CInt(DS.SqlHelper.ExecuteScalar(String.Format("DELETE FROM [{0}] WHERE Id = {1}; SELECT @@ROWCOUNT", m_TableName, Id), ConnectionString, 0))
            End If
            ' An unresolved table name returns 0, the same value as a delete that matched no row.
            Return 0
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the table name resolves and the query returns Nothing or zero rows.
    ''' It returns False when at least one row exists, and also when the name cannot be resolved, so
    ''' False alone does not prove a record exists. All rows are fetched just to count them.
    ''' </summary>
    Public Function IsGeneralConfigEmpty() As Boolean
        Try
            m_TableName = New GlD.CLS_MAESTRA() With {
                                                    .ConnectionString = ConnectionString
                                                    }.GetHeaderTableName(m_BookName)

            If Not String.IsNullOrEmpty(m_TableName) Then
                Dim dataTable = DS.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}]", m_TableName), ConnectionString)
                If dataTable IsNot Nothing Then
                    If dataTable.Rows.Count > 0 Then
                        Return False
                    End If
                End If
                ' Reached for a resolved table whose query gave Nothing or an empty result.
                Return True
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        ' Reached only when GetHeaderTableName returned an empty name.
        Return False
    End Function

End Class
End Namespace
