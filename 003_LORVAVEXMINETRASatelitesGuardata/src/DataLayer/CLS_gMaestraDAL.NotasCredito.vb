' Builds T-SQL batches for credit notes, invoice totals and header-table lookups, runs each one
' through SqlHelper, and returns the resulting DataTable. The three credit-note methods share one
' pattern. Each resolves two table names through CLS_MAESTRA.GetHeaderTableName, appends
' table-variable declarations and a year/month filter, and ends with a SELECT joined to the
' @tNotas table variable. The book-specific lookups depend on BookName, and GetDTPagosByUUIDs also
' writes the resolved header name into Me.hm before querying. Errors are rethrown as a new
' Exception that carries only the original message, so the inner exception and its stack trace are
' not kept.
Imports Ionic.Zip
Imports LORVAVEX.CFDLib
Imports LORVAVEX.CFDLib.CFDiRelated
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Logic
Imports LORVAVEX.MINETRA.Logic.CatGPartidas.Info
Imports LORVAVEX.MINETRA.Satelites.eFacturas.Core
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace DataLayer
    Partial Public Class CLS_gMaestraDAL


#Region "Miembros"

#End Region

#Region "Metodos"

        ''' <summary>
        ''' Runs against the book connection string from
        ''' LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_BOOK. The two variants below instead run on
        ''' a connection the caller passes in.
        ''' </summary>
        Public Function GetNCDtByUUIDs(Anio As Integer, Mes As Integer, UUIDs As String, FieldsMaestra As CLS_gMaestraInfo.FieldNames, FieldsComprobante As CLS_gComprobanteInfo.FieldNames) As DataTable
            Dim sb As New System.Text.StringBuilder()

            Try

                Dim gEbook_Maestra As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
                Dim _HeadersTable As String = String.Empty
                Dim HNCTableName As String = String.Empty

                ' INFONAVIT books read the "RC_"-prefixed credit-note account and the
                ' SYS.gPOL_AREA header. Every other book uses the plain credit-note account and
                ' the update-poliza header. Both names are spliced straight into the SQL text, so
                ' GetHeaderTableName must return valid table names.
                If BookName = SYS.INFONAVIT Then
                    _HeadersTable = gEbook_Maestra.GetHeaderTableName(String.Format("RC_{0}", CLS_gDatosGenerales.Polizas.Cuentas.NotasCredito))
                    HNCTableName = gEbook_Maestra.GetHeaderTableName(SYS.gPOL_AREA)
                Else
                    _HeadersTable = gEbook_Maestra.GetHeaderTableName(CLS_gDatosGenerales.Polizas.Cuentas.NotasCredito)
                    HNCTableName = gEbook_Maestra.GetHeaderTableName(CLS_gDatosGenerales.Polizas.Actualizaciones.Poliza)
                End If

                sb.AppendLine(String.Format(""))

                ' The @GUIDs and @tNotas declarations are emitted only when UUIDs is neither null
                ' nor empty; otherwise the batch skips straight to the final SELECT.
                If Not String.IsNullOrEmpty(UUIDs) Then

                    sb.AppendLine(String.Format("Declare @GUIDs As Table (ID uniqueidentifier)"))
                    sb.AppendLine(String.Format("declare @tNotas as Table([UUID] varchar(50), UUIDIngreso varchar(50), fechaactualizacionuuid DATETIME, TipoRelacion varchar(50), id uniqueidentifier)"))
                    sb.AppendLine(String.Format(""))
                    ' Anio and Mes are Integers, so they go into the text unquoted. With Mes = 3,
                    ' only IDs whose FechaActualizacionUUID falls in month 3 of year Anio land in
                    ' @GUIDs.
                    sb.AppendLine(String.Format("INSERT INTO @GUIDs(ID) SELECT ID FROM dbo.tGEN_POLIZAS_ACTUALIZAR WHERE YEAR(FechaActualizacionUUID)= {0} AND MONTH(FechaActualizacionUUID)= {1}", Anio, Mes))
                    sb.AppendLine(String.Format("", HNCTableName, FieldsComprobante.UUID, FieldsComprobante.CfdiRelacionadoUUID, FieldsComprobante.FechaTimbrado, FieldsComprobante.CfdiRelacionadoTipoRelacion, FieldsComprobante.Id))
                    sb.AppendLine(String.Format(""))
                    sb.AppendLine(String.Format("-- Traer los UUID que no tengan NC por el mismo monto"))
                    sb.AppendLine(String.Format("", UUIDs))
                    sb.AppendLine(String.Format(""))
                    sb.AppendLine(String.Format(""))
                    sb.AppendLine(String.Format(""))
                    sb.AppendLine(String.Format(""))
                    sb.AppendLine(String.Format("", _HeadersTable, FieldsMaestra.uuid, FieldsMaestra.Total))
                    sb.AppendLine(String.Format("", _HeadersTable, FieldsMaestra.uuid, FieldsMaestra.Total))
                    sb.AppendLine(String.Format(""))
                    sb.AppendLine(String.Format(""))

                End If


                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format("", FieldsMaestra.FechaFacturacion))
                sb.AppendLine(String.Format("", FieldsMaestra.uuid))
                sb.AppendLine(String.Format("", FieldsMaestra.Serie))
                sb.AppendLine(String.Format("", FieldsMaestra.Folio))
                sb.AppendLine(String.Format("", FieldsMaestra.Total))
                sb.AppendLine(String.Format("", FieldsMaestra.Total))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format("", FieldsMaestra.Cancelado))
                sb.AppendLine(String.Format("", FieldsMaestra.Moneda))
                sb.AppendLine(String.Format("", FieldsMaestra.TipoDeCambio))
                ' Only placeholder {1} is used, so both sides of the join name the uuid field of
                ' FieldsMaestra; the header-table name passed as {0} does not reach this line. The
                ' join keeps only header rows whose uuid also appears in @tNotas.
                sb.AppendLine(String.Format("INNER JOIN @tNotas tNotas ON tNotas.{1} = tMaestra.{1}", _HeadersTable, FieldsMaestra.uuid))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format(""))

                ' The whole batch is sent as one command text, so its table variables exist only
                ' for this call.
                Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sb.ToString(), LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_BOOK, 900)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Builds the same query as GetNCDtByUUIDs but runs it on the caller's Connection, which is
        ''' passed ByRef and not reassigned here. A non-empty TableNameUUID decides both whether the
        ''' declarations are emitted and whether that table is dropped at the end.
        ''' </summary>
        Public Function GetNCDtByUUIDs2(Anio As Integer, Mes As Integer, TableNameUUID As String, FieldsMaestra As CLS_gMaestraInfo.FieldNames, FieldsComprobante As CLS_gComprobanteInfo.FieldNames, ByRef Connection As SqlClient.SqlConnection) As DataTable
            Dim sb As System.Text.StringBuilder
            Try
                Dim gEbook_Maestra As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
                Dim _HeadersTable As String = String.Empty
                Dim HNCTableName As String = String.Empty

                If BookName = SYS.INFONAVIT Then
                    _HeadersTable = gEbook_Maestra.GetHeaderTableName(String.Format("RC_{0}", CLS_gDatosGenerales.Polizas.Cuentas.NotasCredito))
                    HNCTableName = gEbook_Maestra.GetHeaderTableName(SYS.gPOL_AREA)
                Else
                    _HeadersTable = gEbook_Maestra.GetHeaderTableName(CLS_gDatosGenerales.Polizas.Cuentas.NotasCredito)
                    HNCTableName = gEbook_Maestra.GetHeaderTableName(CLS_gDatosGenerales.Polizas.Actualizaciones.Poliza)
                End If

                sb = New System.Text.StringBuilder


                ' @UUIDs is declared whether or not TableNameUUID is given.
                sb.AppendLine(String.Format("DECLARE @UUIDs As Nvarchar(MAX)"))

                ' TableNameUUID is only tested for emptiness, here and again before the final
                ' DROP; its text is used solely as a table name in that DROP.
                If Not String.IsNullOrEmpty(TableNameUUID) Then

                    sb.AppendLine(String.Format("Declare @GUIDs As Table (ID uniqueidentifier)"))
                    sb.AppendLine(String.Format("declare @tNotas as Table([UUID] varchar(50), UUIDIngreso varchar(50), fechaactualizacionuuid DATETIME, TipoRelacion varchar(50), id uniqueidentifier)"))
                    sb.AppendLine(String.Format(""))
                    sb.AppendLine(String.Format("INSERT INTO @GUIDs(ID) SELECT ID FROM dbo.tGEN_POLIZAS_ACTUALIZAR WHERE YEAR(FechaActualizacionUUID)= {0} AND MONTH(FechaActualizacionUUID)= {1}", Anio, Mes))
                    sb.AppendLine(String.Format("", FieldsComprobante.UUID, FieldsComprobante.CfdiRelacionadoUUID, HNCTableName, FieldsComprobante.FechaTimbrado, FieldsComprobante.CfdiRelacionadoTipoRelacion))
                    sb.AppendLine(String.Format("", FieldsComprobante.UUID, FieldsComprobante.CfdiRelacionadoUUID, HNCTableName, FieldsComprobante.FechaTimbrado, FieldsComprobante.CfdiRelacionadoTipoRelacion))
                    sb.AppendLine(String.Format(""))
                    sb.AppendLine(String.Format("-- Traer los UUID que no tengan NC por el mismo monto"))
                    sb.AppendLine(String.Format(""))
                    sb.AppendLine(String.Format(""))
                    sb.AppendLine(String.Format(""))
                    sb.AppendLine(String.Format(""))
                    sb.AppendLine(String.Format(""))
                    sb.AppendLine(String.Format(""))
                    sb.AppendLine(String.Format("", FieldsComprobante.UUID))
                    sb.AppendLine(String.Format(""))
                    sb.AppendLine(String.Format("", FieldsComprobante.CfdiRelacionadoUUID, FieldsComprobante.UUID))
                    sb.AppendLine(String.Format("", _HeadersTable, FieldsMaestra.uuid, FieldsMaestra.Total))
                    sb.AppendLine(String.Format("", _HeadersTable, FieldsMaestra.uuid, FieldsMaestra.Total))
                    sb.AppendLine(String.Format(""))
                    sb.AppendLine(String.Format(""))

                End If

                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format("", FieldsMaestra.FechaFacturacion))
                sb.AppendLine(String.Format("", FieldsMaestra.uuid))
                sb.AppendLine(String.Format("", FieldsMaestra.Serie))
                sb.AppendLine(String.Format("", FieldsMaestra.Folio))
                sb.AppendLine(String.Format("", FieldsMaestra.Total))
                sb.AppendLine(String.Format("", FieldsMaestra.Total))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format("", FieldsMaestra.Cancelado))
                sb.AppendLine(String.Format("", FieldsMaestra.Moneda))
                sb.AppendLine(String.Format("", FieldsMaestra.TipoDeCambio))
                ' As in GetNCDtByUUIDs, both sides of the join use the FieldsMaestra uuid field,
                ' and the header-table name is not used on this line.
                sb.AppendLine(String.Format("INNER JOIN @tNotas tNotas ON tNotas.{1} = tMaestra.{1}", _HeadersTable, FieldsMaestra.uuid))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format(""))

                ' The DROP comes after the SELECT in the same batch, so the table stays readable
                ' for the whole query and is gone once the call returns. For example,
                ' TableNameUUID = "#tUUIDs" appends "drop table #tUUIDs". The name is spliced in
                ' unquoted and must exist on this Connection, or the DROP fails and the call
                ' throws.
                If Not String.IsNullOrEmpty(TableNameUUID) Then
                    sb.AppendLine(String.Format("drop table {0}", TableNameUUID))
                End If


                ' Runs on the caller's connection with 1800 as the last SqlHelper argument, where
                ' GetNCDtByUUIDs passes 900.
                Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sb.ToString(), Connection, 1800)
            Catch ex As Exception
                Throw New Exception(String.Format("No se pudieron cargar las notas de credito por UUIDs. {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Always emits the declarations, then in the same batch deletes matched rows, including
        ''' rows of the permanent table dbo.tGEN_POLIZAS_ACTUALIZAR. Calling it therefore changes
        ''' stored data as well as reading it.
        ''' </summary>
        Public Function GetNCDtByUUIDsCalculado(Anio As Integer, Mes As Integer, FieldsMaestra As CLS_gMaestraInfo.FieldNames, FieldsComprobante As CLS_gComprobanteInfo.FieldNames, ByRef Connection As SqlClient.SqlConnection) As DataTable
            Dim sb As System.Text.StringBuilder
            Try

                Dim gEbook_Maestra As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
                Dim _HeadersTable As String = String.Empty
                Dim HNCTableName As String = String.Empty

                If BookName = SYS.INFONAVIT Then
                    _HeadersTable = gEbook_Maestra.GetHeaderTableName(String.Format("RC_{0}", CLS_gDatosGenerales.Polizas.Cuentas.NotasCredito))
                    HNCTableName = gEbook_Maestra.GetHeaderTableName(SYS.gPOL_AREA)
                Else
                    _HeadersTable = gEbook_Maestra.GetHeaderTableName(CLS_gDatosGenerales.Polizas.Cuentas.NotasCredito)
                    HNCTableName = gEbook_Maestra.GetHeaderTableName(CLS_gDatosGenerales.Polizas.Actualizaciones.Poliza)
                End If

                sb = New System.Text.StringBuilder
                ' The line starts with "--", so SQL Server ignores it; it only records the uuid
                ' field name in the batch text.
                sb.AppendLine(String.Format("-- TbMaestra.{0},", FieldsMaestra.uuid))
                sb.AppendLine(String.Format("DECLARE @UUIDs As Nvarchar(MAX)"))

                sb.AppendLine(String.Format("Declare @GUIDs As Table (ID uniqueidentifier)"))
                sb.AppendLine(String.Format("declare @tNotas as Table([UUID] varchar(50), UUIDIngreso varchar(50), fechaactualizacionuuid DATETIME, TipoRelacion varchar(50), id uniqueidentifier)"))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format("INSERT INTO @GUIDs(ID) SELECT ID FROM dbo.tGEN_POLIZAS_ACTUALIZAR WHERE YEAR(FechaActualizacionUUID)= {0} AND MONTH(FechaActualizacionUUID)= {1}", Anio, Mes))
                sb.AppendLine(String.Format("", FieldsComprobante.UUID, FieldsComprobante.CfdiRelacionadoUUID, HNCTableName, FieldsComprobante.FechaTimbrado, FieldsComprobante.CfdiRelacionadoTipoRelacion))
                sb.AppendLine(String.Format("", FieldsComprobante.UUID, FieldsComprobante.CfdiRelacionadoUUID, HNCTableName, FieldsComprobante.FechaTimbrado, FieldsComprobante.CfdiRelacionadoTipoRelacion))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format("-- Traer los UUID que no tengan NC por el mismo monto"))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format("", FieldsComprobante.UUID))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format("", FieldsComprobante.CfdiRelacionadoUUID, FieldsComprobante.UUID))
                sb.AppendLine(String.Format("", _HeadersTable, FieldsMaestra.uuid, FieldsMaestra.Total))
                sb.AppendLine(String.Format("", _HeadersTable, FieldsMaestra.uuid, FieldsMaestra.Total))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format(""))

                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format("", FieldsMaestra.FechaFacturacion))
                sb.AppendLine(String.Format("", FieldsMaestra.uuid))
                sb.AppendLine(String.Format("", FieldsMaestra.Serie))
                sb.AppendLine(String.Format("", FieldsMaestra.Folio))
                sb.AppendLine(String.Format("", FieldsMaestra.Total))
                sb.AppendLine(String.Format("", FieldsMaestra.Total))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format("", FieldsMaestra.Cancelado))
                sb.AppendLine(String.Format("", FieldsMaestra.Moneda))
                sb.AppendLine(String.Format("", FieldsMaestra.TipoDeCambio))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format("INNER JOIN @tNotas tNotas ON tNotas.{1} = tMaestra.{1}", _HeadersTable, FieldsMaestra.uuid))
                ' Closes a parenthesis opened earlier in the batch, before the deletes begin.
                sb.AppendLine(String.Format(")"))
                ' Order matters. Matching ingresos are removed from @TBL_POLIZAS first, so the
                ' next DELETE removes from tGEN_POLIZAS_ACTUALIZAR only the IDs still left in
                ' @TBL_POLIZAS. @POLIZAS_LOG is then pruned with the same @tNotas match.
                sb.AppendLine(String.Format("DELETE FROM @TBL_POLIZAS WHERE Ingreso IN(SELECT UUIDIngreso FROM @tNotas)"))
                sb.AppendLine(String.Format("DELETE FROM tGEN_POLIZAS_ACTUALIZAR WHERE ID IN (SELECT ID FROM @TBL_POLIZAS)"))
                sb.AppendLine(String.Format("DELETE FROM @POLIZAS_LOG WHERE Ingreso IN(SELECT UUIDIngreso FROM @tNotas)"))

                ' The returned DataTable comes from the result set the batch produces; the DELETE
                ' statements return no rows.
                Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sb.ToString(), Connection, 1800)
            Catch ex As Exception
                Throw New Exception(String.Format("No se pudieron cargar las NC x UUIDs. {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' The batch reads the books of the connection's own database. The function has no
        ''' declared return type, so it returns Object.
        ''' </summary>
        Public Function GetDtTotalesCalculado(ByRef Connection As SqlClient.SqlConnection)
            Try
                Dim sb As New System.Text.StringBuilder
                ' #tDatos holds, per pending poliza ID, the poliza total (TotalPol) and the ebook
                ' master total for the same ID (TotalFact). Only IDs present in all three tables
                ' survive the inner joins.
                sb.AppendLine(String.Format("SELECT PA.[ID], P.[Total] as 'TotalPol',PM.[Total] as 'TotalFact'"))
                sb.AppendLine(String.Format("  INTO #tDatos"))
                sb.AppendLine(String.Format("  FROM [dbo].[tGEN_POLIZAS_ACTUALIZAR] PA"))
                sb.AppendLine(String.Format("  INNER JOIN [dbo].tGEN_POLIZAS P ON P.ID = PA.ID "))
                sb.AppendLine(String.Format("  INNER JOIN [dbo].[tEBOOK_MAESTRA] PM ON PM.ID = PA.ID"))
                sb.AppendLine(String.Format(""))
                ' The nested join is applied to detail lines first, so a line is kept only when
                ' its UUID exists in tEBOOK_MAESTRA; the result is then left-joined to #tDatos. A
                ' poliza without such lines still yields one row, with NULL ID_POLIZA and UUID.
                ' TotalFact here is the master total for the detail's UUID, not for the poliza.
                ' DISTINCT collapses repeated lines that share poliza, UUID and totals.
                sb.AppendLine(String.Format("SELECT DISTINCT D.[ID_POLIZA], D.[UUID], TotalPol,pm.[Total] as 'TotalFact'"))
                sb.AppendLine(String.Format("  INTO #tDatosDetalles"))
                sb.AppendLine(String.Format("  FROM #tDatos PA Left JOIN [dbo].[tGEN_POLIZAS_DETALLE] D"))
                sb.AppendLine(String.Format("  INNER JOIN [dbo].[tEBOOK_MAESTRA] PM ON PM.[UUID] = D.[UUID] ON D.ID_POLIZA = PA.ID"))
                sb.AppendLine(String.Format(""))
                ' Removes every detail UUID whose comprobante has at least one tGEN_REL_PAGOS row
                ' with a non-null UUID_CFDI_RELACIONADO. The And line belongs to that join's ON
                ' condition.
                sb.AppendLine(String.Format("DELETE FROM #tDatosDetalles WHERE [UUID] IN ("))
                sb.AppendLine(String.Format("SELECT C.UUID"))
                sb.AppendLine(String.Format("FROM [dbo].[tEBOOK_MAESTRA] M"))
                sb.AppendLine(String.Format("INNER JOIN [dbo].[tGEN_COMPROBANTES] C ON C.UUID = M.UUID"))
                sb.AppendLine(String.Format("INNER JOIN [dbo].[tGEN_REL_PAGOS] R ON R.ID_COMPROBANTE = C.ID"))
                sb.AppendLine(String.Format("And R.UUID_CFDI_RELACIONADO IS NOT NULL"))
                sb.AppendLine(String.Format(")"))
                sb.AppendLine(String.Format(""))
                ' Where a detail row shows differing totals, for example TotalPol 100 against
                ' TotalFact 90, that poliza's row in #tDatos has its TotalPol replaced by its
                ' TotalFact. Rows with a NULL total never satisfy the <> test. The update touches
                ' #tDatos only, and the SELECT below reads #tDatosDetalles, so the returned totals
                ' are those computed before the update.
                sb.AppendLine(String.Format("UPDATE #tDatos SET TotalPol = TotalFact"))
                sb.AppendLine(String.Format("  FROM #tDatos PA"))
                sb.AppendLine(String.Format("  INNER JOIN #tDatosDetalles D ON D.ID_POLIZA = PA.ID"))
                sb.AppendLine(String.Format("  WHERE D.TotalPol <> D.TotalFact"))
                sb.AppendLine(String.Format(""))
                ' The result set is one row per remaining detail UUID, ordered by poliza.
                sb.AppendLine(String.Format("SELECT * FROM #tDatosDetalles ORDER BY ID_POLIZA"))
                sb.AppendLine(String.Format(""))
                ' Both temp tables are dropped inside the batch, so a later call on the same
                ' connection can SELECT INTO them again without a name clash.
                sb.AppendLine(String.Format("DROP TABLE #tDatos"))
                sb.AppendLine(String.Format("DROP TABLE #tDatosDetalles"))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format(""))
                sb.AppendLine(String.Format(""))

                Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sb.ToString(), Connection, 900)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Obtiene la Version actual de la Base de Datos de Guardata FiscalCore
        ''' </summary>
        Public Function getVersionAud_Sucursal() As String

            Dim SQL As String

            ' Only the first column of the first returned row is used. If tGEN_AUDITOR_CONT has no
            ' rows, Rows(0) throws. If it has several, which row comes back first is not fixed by
            ' the query.
            SQL = "SELECT [Version] from dbo.tGEN_AUDITOR_CONT"

            ' Uses Me.ConnectionString, not the book connection string from the global config.
            Dim DT = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(SQL, Me.ConnectionString)
            Dim strVersion As String =
            DT.Rows(0).Item(0).ToString

            Return strVersion

        End Function

        ''' <summary>
        ''' Actualiza el numero de Version en la tabla de Auditor de Sucursal
        ''' </summary>
        ''' <param name="Version"></param>
        Public Function UpdateVersionAud_Suc(version As String)

            ' There is no WHERE clause, so every row of tGEN_AUDITOR_CONT gets the new version,
            ' which String.Format places inside single quotes.
            Dim SQL As String =
            "UPDATE dbo.tGEN_AUDITOR_CONT SET [Version] ='{0}'"

            SQL = String.Format(SQL, version)

            ' The affected-row count is stored in rows but never returned. With no Return
            ' statement, the function gives back Nothing.
            Dim rows As New Integer
            rows =
            LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(SQL, Me.ConnectionString)

        End Function

        ''' <summary>
        ''' Reads from the header table of the current BookName. If GetHeaderTableName returns null
        ''' or empty, no query runs and the function returns Nothing. The LEFT JOIN keeps the row
        ''' even without a matching template, leaving PrimerCuentaMayor NULL. Id is an Integer, so
        ''' it is spliced in unquoted.
        ''' </summary>
        Public Function GetDtMaestraById(Id As Integer)
            Dim _gEbook_Maestra As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
            Dim _HeadersTable As String = _gEbook_Maestra.GetHeaderTableName(BookName)
            If Not String.IsNullOrEmpty(_HeadersTable) Then
                Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT mh.*,t.PrimerCuentaMayor FROM {0} mh LEFT JOIN dbo.tGEN_PLANTILLAS t ON mh.PlantillaId = t.ID WHERE mh.ID = {1}", _HeadersTable, Id), ConnectionString, 0)
            End If
        End Function

        ''' <summary>
        ''' Returns a table only when the query yields at least one row. If the header name is
        ''' empty, or the query gives Nothing or zero rows, execution falls through and the function
        ''' returns Nothing, so callers must test for Nothing rather than for an empty table.
        ''' </summary>
        Public Function GetDTPagosByUUIDs(UUIDs As String, FieldName As CLS_gMaestraInfo.FieldNames) As DataTable
            Try


                Dim dtComprobantes As DataTable = Nothing
                Dim ModuleDAL As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
                ' The header lookup runs with Me.ho as its connection string. Its result is kept
                ' in Me.hm, which is overwritten on every call and used as the FROM table below.
                ModuleDAL.ConnectionString = Me.ho
                Me.hm = ModuleDAL.GetHeaderTableName(BookName)

                If Not (String.IsNullOrEmpty(Me.hm)) Then

                    Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder()
                    ' Parametros is handed to CondicionEn and then to ExecuteDatatable, so any
                    ' parameters it holds are sent with the same command.
                    Dim Parametros As New List(Of SqlClient.SqlParameter)
                    ' The placeholder order differs from the argument order, so the columns come
                    ' out as AgrupacionId, ID, CanceladoContabilizado, Cancelado, Año.
                    sb.AppendLine(String.Format("SELECT {1},{0},{4},{3},{2}", FieldName.ID, FieldName.AgrupacionId, FieldName.Año, FieldName.Cancelado, FieldName.CanceladoContabilizado))
                    sb.AppendLine(String.Format("{2}, {0},{1}, {3}", FieldName.ClaveNomina, FieldName.FechaFacturacion, FieldName.FechaGeneracionPoliza, FieldName.FechaPago))
                    ' Only the rows of the header table whose uuid is in the UUIDs list.
                    sb.AppendLine(String.Format("FROM {0} WHERE {1}", Me.hm, CondicionEn(FieldName.uuid, UUIDs, "@UUID", Parametros)))

                    dtComprobantes = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sb.ToString(), ConnectionString, Parametros.ToArray)

                    If dtComprobantes IsNot Nothing Then
                        If dtComprobantes.Rows.Count > 0 Then
                            Return dtComprobantes
                        End If
                    End If

                End If

            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function
#End Region

    End Class

End Namespace
