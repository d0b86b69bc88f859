' Stores and reads receipt-type (comprobante) records in the header table of one book. The
' physical table name is looked up on every call through CLS_MAESTRA.GetHeaderTableName, using the
' book prefix. Writes build a list of CLS_FieldValues keyed by column code and pass it to
' Functions.InsertinBook or UpdateinBook; the report-layout columns are set by a separate
' parameterised UPDATE. Every read path (by operation type, by description, by filter object or
' over the full table) turns rows into CLS_TipoComprobanteInfo through the one row-mapping
' overload of GetTipoComprobante. The two Verify methods load the whole list once, insert each
' built-in type only when a FindBy predicate finds no match, and attach a bundled report file to
' the CXC payment type.
Imports System.Data.Odbc
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace DataLayer

    ''' <summary>
    ''' Most methods read ConnectionString, which is not declared in this class. The two
    ''' operation-type lookups use CONFIG.SystemConnectionString instead, so they can read a
    ''' different database than the rest of the class.
    ''' </summary>
    Public Class CLS_TipoComprobanteDAO
        Inherits CLS_BaseDataObject
        ''' <summary>
        ''' This prefix is the book's logical name; the header table name is resolved from it on
        ''' each call, so no table name is cached here.
        ''' </summary>
        Public Const m_BookNamePrefix As String = "eFact_OperType"
        Public Shared ReadOnly Property BookName() As String
            Get
                Return m_BookNamePrefix
            End Get
        End Property
        ''' <summary>
        ''' Writes five columns: description (VC001), CFD type (N1100), direction (N1101),
        ''' withholding flag (N1102) and operation type (N2110). The report columns VC028, VC504 and
        ''' VC505 are left untouched; only InsertReportLayout writes them. VerifyDefaultCFDTypes
        ''' treats the returned value as the new row's Id.
        ''' </summary>
        Public Function Insert(ByVal TipoInfo As CLS_TipoComprobanteInfo) As Integer
            Try
                Dim FieldValue As New List(Of CLS_FieldValues)
                Dim _IdOper As Integer

                With FieldValue
                    .Add(New CLS_FieldValues("VC001", TipoInfo.Descripcion))
                    .Add(New CLS_FieldValues("N1100", TipoInfo.TipoCfd, FieldType.FT_INTEGER))
                    .Add(New CLS_FieldValues("N1101", TipoInfo.CFDDirection, FieldType.FT_INTEGER))
                    ' The Boolean is sent as FT_INTEGER, and the row mapper reads it back with
                    ' Convert.ToBoolean, so any nonzero stored value comes back as True.
                    .Add(New CLS_FieldValues("N1102", TipoInfo.IsRetencion, FieldType.FT_INTEGER))
                    .Add(New CLS_FieldValues("N2110", TipoInfo.TipoOperacion, FieldType.FT_INTEGER))
                End With

                _IdOper = Functions.InsertinBook(m_BookNamePrefix, FieldValue, Nothing, ConnectionString)

                Return _IdOper
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Sends exactly the same field set as Insert, so a new column must be added to both. The
        ''' row is chosen by TipoInfo.Id, and the result is whatever UpdateinBook returns.
        ''' </summary>
        Public Function Update(ByVal TipoInfo As CLS_TipoComprobanteInfo) As Integer
            Try
                Dim FieldValue As New List(Of CLS_FieldValues)
                Dim _IdOper As Integer

                With FieldValue
                    .Add(New CLS_FieldValues("VC001", TipoInfo.Descripcion))
                    .Add(New CLS_FieldValues("N1100", TipoInfo.TipoCfd, FieldType.FT_INTEGER))
                    .Add(New CLS_FieldValues("N1101", TipoInfo.CFDDirection, FieldType.FT_INTEGER))
                    .Add(New CLS_FieldValues("N1102", TipoInfo.IsRetencion, FieldType.FT_INTEGER))
                    .Add(New CLS_FieldValues("N2110", TipoInfo.TipoOperacion, FieldType.FT_INTEGER))
                End With

                _IdOper = Functions.UpdateinBook(m_BookNamePrefix, FieldValue, Nothing, TipoInfo.Id, ConnectionString)

                Return _IdOper
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Writes only the three report columns. Campos names each ? placeholder in order, so
        ''' Campos and Valores must keep the same length and order as the ? markers in the
        ''' statement. VerifyDefaultCFDTypes passes an empty stream here and keeps the report file
        ''' in the attachment store.
        ''' </summary>
        Public Function InsertReportLayout(ByVal TipoInfo As CLS_TipoComprobanteInfo, ByVal StreamReport As String) As Integer
            Try
                Dim mDataLayer = New CLS_MAESTRA With {.ConnectionString = ConnectionString}

                Dim mTableName = mDataLayer.GetHeaderTableName(m_BookNamePrefix)

                Dim sQuery As String
                Dim Campos() As String
                sQuery = String.Format("UPDATE {0} SET VC028 = ?, VC504 = ?, VC505 = ? WHERE ID = ?", mTableName)
                Campos = {"VC028", "VC504", "VC505", "ID"}
                Dim Valores() As Object
                Valores = {TipoInfo.ReportName, StreamReport, TipoInfo.ReportType, TipoInfo.Id}
                Return ExecuteNonQuery(sQuery, Campos, Valores)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Returns the lowest-ID row whose N2110 equals the given operation type, or Nothing when
        ''' none match. For example, with rows ID 4 and ID 9 both holding N2110 = 2, passing 2
        ''' returns the ID 4 row.
        ''' </summary>
        Public Function GetTipoComprobante(ByVal TipoOperacion As Integer) As CLS_TipoComprobanteInfo
            Try

                Dim _TipComprobante As CLS_TipoComprobanteInfo = Nothing
                Dim GlobalTable As DataTable
                Dim _IdOper As Integer
                Dim BookHeaderTable As String


                _IdOper = TipoOperacion

                ' Both the table-name lookup and the query use the system connection string, not
                ' this instance's ConnectionString.
                BookHeaderTable = New CLS_MAESTRA With {.ConnectionString = CONFIG.SystemConnectionString.ToString()}.GetHeaderTableName(m_BookNamePrefix)

                GlobalTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE N2110 = {1} order by ID ", BookHeaderTable, _IdOper), CONFIG.SystemConnectionString.ToString())

                If GlobalTable IsNot Nothing Then
                    If GlobalTable.Rows.Count > 0 Then
                        Dim currentRow As DataRow = GlobalTable.Rows(0)
                        _TipComprobante = GetTipoComprobante(currentRow)
                    End If
                End If

                Return _TipComprobante

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Same lookup and ordering as the one-argument overload, but the SELECT runs on the
        ''' caller's transaction object. The table name is still resolved outside it, on the system
        ''' connection.
        ''' </summary>
        Public Function GetTipoComprobante(ByVal TipoOperacion As Integer, ByVal Transaction As CLS_SqlCommandWithTransaction) As CLS_TipoComprobanteInfo
            Try

                Dim _TipComprobante As CLS_TipoComprobanteInfo = Nothing
                Dim GlobalTable As DataTable
                Dim _IdOper As Integer
                Dim BookHeaderTable As String


                _IdOper = TipoOperacion

                BookHeaderTable = New CLS_MAESTRA With {.ConnectionString = CONFIG.SystemConnectionString.ToString()}.GetHeaderTableName(m_BookNamePrefix)
                Dim mQuery As String = String.Format("SELECT * FROM {0} WHERE N2110 = {1} order by ID ", BookHeaderTable, _IdOper)
                GlobalTable = Transaction.ExecuteDatable(mQuery)

                If GlobalTable IsNot Nothing Then
                    If GlobalTable.Rows.Count > 0 Then
                        Dim currentRow As DataRow = GlobalTable.Rows(0)
                        _TipComprobante = GetTipoComprobante(currentRow)
                    End If
                End If

                Return _TipComprobante

            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Exact match on VC001, returning the first row in whatever order the database gives,
        ''' since there is no ORDER BY. Returns Nothing when no row matches.
        ''' </summary>
        Public Function GetTipoComprobanteByDescription(ByVal Description As String) As CLS_TipoComprobanteInfo
            Try
                Dim _TipComprobante As CLS_TipoComprobanteInfo = Nothing
                Dim GlobalTable As DataTable
                Dim BookHeaderTable As String

                BookHeaderTable = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(m_BookNamePrefix)

                ' A Nothing description becomes an empty string, and single quotes are doubled, so
                ' A'B is sent as 'A''B'.
                GlobalTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1} = '{2}' ", BookHeaderTable, "VC001", If(Description, String.Empty).Replace("'", "''")), ConnectionString)

                If GlobalTable IsNot Nothing Then
                    If GlobalTable.Rows.Count > 0 Then
                        Dim currentRow As DataRow = GlobalTable.Rows(0)
                        _TipComprobante = GetTipoComprobante(currentRow)
                    End If
                End If

                Return _TipComprobante

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Loads the whole table and then filters in memory with DataTable.Select on the fixed
        ''' description that VerifyReciboNEtCFDTypes inserts. An empty table gives Nothing.
        ''' </summary>
        Public Function GetReciboNetTipoComprobante() As CLS_TipoComprobanteInfo
            Try
                Dim _TipoComprobante As CLS_TipoComprobanteInfo = Nothing
                Dim GlobalTable As DataTable
                Dim BookHeaderTable As String

                BookHeaderTable = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(m_BookNamePrefix)

                GlobalTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} ", BookHeaderTable), ConnectionString)

                If GlobalTable IsNot Nothing Then
                    If GlobalTable.Rows.Count > 0 Then
                        ' When no row matches, indexing YearRows(0) throws, and the exception is
                        ' rethrown below.
                        Dim YearRows() As DataRow = GlobalTable.Select("VC001 = 'Recibos Netpool'")
                        _TipoComprobante = GetTipoComprobante(YearRows(0))
                    End If
                End If
                Return _TipoComprobante

            Catch ex As Exception
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' The single mapping point from a header row to CLS_TipoComprobanteInfo, used by every
        ''' reader in this class. The row must contain all nine columns read here, or indexing
        ''' throws.
        ''' </summary>
        Public Function GetTipoComprobante(ByVal Row As DataRow) As CLS_TipoComprobanteInfo
            Try
                Dim _TipComprobante As CLS_TipoComprobanteInfo = Nothing
                Dim _TipoComprobante As New CLS_TipoComprobanteInfo
                With _TipoComprobante
                    ' Numeric columns are copied only when not DBNull, so a null column keeps the
                    ' info object's default value.
                    If Not IsDBNull(Row("ID")) Then .Id = Row("ID")
                    If Not IsDBNull(Row("N2110")) Then .TipoOperacion = CType(Row("N2110"), TipoOperacion)
                    ' Text columns go through ToString.Trim, so DBNull becomes an empty string
                    ' rather than Nothing.
                    .Descripcion = Row("VC001").ToString.Trim
                    If Not IsDBNull(Row("N1100")) Then .TipoCfd = CType(Row("N1100"), TypeCFD)
                    ' The stored integer is cast straight to the enum; the cast does not check
                    ' that the value is a defined member.
                    If Not IsDBNull(Row("N1101")) Then .CFDDirection = CType(Row("N1101"), CLS_ComprobanteInfo.eCFDDirection)
                    .ReportName = Row("VC028").ToString.Trim
                    .Report = Row("VC504").ToString.Trim
                    .ReportType = Row("VC505").ToString.Trim
                    ' Convert.ToBoolean maps 0 to False and any other number to True.
                    If Not IsDBNull(Row("N1102")) Then .IsRetencion = Convert.ToBoolean(Row("N1102"))

                End With

                Return _TipoComprobante

            Catch ex As Exception
                ' The error is written to the console and rethrown as a plain Exception carrying
                ' only the original message. A caller catching a specific exception type therefore
                ' sees a generic Exception here.
                Dim mMSG As String = String.Format("Ocurrio el siguiente Error: {0}.", ex.Message)
                Console.WriteLine(mMSG)
                Throw New Exception(mMSG)
            End Try
        End Function

        ''' <summary>
        ''' Maps every row in database order. Returns an empty list, never Nothing, when the table
        ''' is empty or the query returns Nothing. The Verify methods use this list as the snapshot
        ''' they check before inserting.
        ''' </summary>
        Public Function GetTiposComprobante() As List(Of CLS_TipoComprobanteInfo)
            Try
                Dim _Lista As New List(Of CLS_TipoComprobanteInfo)

                Dim GlobalTable As DataTable = GetTiposComprobanteTable()

                If GlobalTable IsNot Nothing Then
                    If GlobalTable.Rows.Count > 0 Then
                        ' Get all rows.
                        For Each row As DataRow In GlobalTable.Rows
                            Dim item As CLS_TipoComprobanteInfo = GetTipoComprobante(row)
                            _Lista.Add(item)
                        Next
                    End If
                End If

                Return _Lista

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Keeps only rows whose direction column holds the enum value 0. Rows are built from the
        ''' same full-table read as GetTiposComprobante.
        ''' </summary>
        Public Function GetTiposComprobanteParaEmision() As List(Of CLS_TipoComprobanteInfo)
            Try
                Dim _Lista As New List(Of CLS_TipoComprobanteInfo)

                Dim GlobalTable As DataTable = GetTiposComprobanteTable()

                If GlobalTable IsNot Nothing Then
                    If GlobalTable.Rows.Count > 0 Then

                        ' The interpolation resolves to the filter text "N1101 = 0". The empty
                        ' sort string keeps table order, and CurrentRows skips rows marked
                        ' deleted.
                        Dim DropDownDataRows() As DataRow = GlobalTable.Select($"{"N1101"} = {0}", String.Empty, DataViewRowState.CurrentRows)

                        For i As Integer = 0 To DropDownDataRows.Length - 1
                            Dim row As DataRow = DropDownDataRows(i)
                            Dim item As CLS_TipoComprobanteInfo = GetTipoComprobante(row)
                            _Lista.Add(item)
                        Next

                    End If
                End If

                Return _Lista

            Catch ex As Exception
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' The raw, unfiltered table that both list builders read. The table name is resolved again
        ''' on each call.
        ''' </summary>
        Public Function GetTiposComprobanteTable() As DataTable
            Try
                Dim mDataLayer = New CLS_MAESTRA With {.ConnectionString = ConnectionString}

                Dim mTableName = mDataLayer.GetHeaderTableName(m_BookNamePrefix)

                Dim GlobalTable As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} ", mTableName), ConnectionString)
                Return GlobalTable
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Excludes only rows whose VC028 is NULL, so a row with an empty-string report name is
        ''' still returned.
        ''' </summary>
        Public Function GetTiposComprobanteTableWhitReport() As DataTable
            Try
                Dim mDataLayer = New CLS_MAESTRA With {.ConnectionString = ConnectionString}

                Dim mTableName = mDataLayer.GetHeaderTableName(m_BookNamePrefix)

                Dim GlobalTable As DataTable = SqlHelper.ExecuteDatatable("SELECT * FROM " + mTableName + " WHERE VC028 IS NOT NULL", ConnectionString)
                Return GlobalTable
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Seeds the built-in types. It takes one snapshot of existing rows, then for each of the
        ''' eight defaults builds an info object and inserts it only when Find with that object's
        ''' FindBy returns Nothing. The snapshot is not refreshed, so a row inserted early in this
        ''' call is not seen by later checks in the same call.
        ''' </summary>
        Public Sub VerifyDefaultCFDTypes()
            Try
                ' _Dao is a fresh instance; nothing here copies this instance's ConnectionString
                ' onto it. InsertReportLayout further down runs on this instance instead.
                Dim _Dao As New CLS_TipoComprobanteDAO

                Dim _Lista As List(Of CLS_TipoComprobanteInfo) = _Dao.GetTiposComprobante()

                Dim TipComprobante As New CLS_TipoComprobanteInfo
                TipComprobante.TipoCfd = TypeCFD.Ingreso
                TipComprobante.TipoOperacion = TipoOperacion.Factura
                TipComprobante.CFDDirection = CLS_ComprobanteInfo.eCFDDirection.FacturasEmitidas
                TipComprobante.Descripcion = CLS_ComprobanteInfo.eCFDDirection.FacturasEmitidas.ToString
                TipComprobante.IsRetencion = False

                ' Find returns the first list item for which TipComprobante.FindBy returns True;
                ' the matching rule lives in CLS_TipoComprobanteInfo.
                Dim Finded As CLS_TipoComprobanteInfo = _Lista.Find(AddressOf TipComprobante.FindBy)

                ' InsertStatus starts at 0 and takes Insert's return value only when an insert
                ' actually happens.
                Dim InsertStatus As Integer = 0
                If Finded Is Nothing Then
                    InsertStatus = _Dao.Insert(TipComprobante)
                End If

                Dim TipComprobanteNC As New CLS_TipoComprobanteInfo
                TipComprobanteNC.TipoCfd = TypeCFD.Egreso
                TipComprobanteNC.TipoOperacion = TipoOperacion.NotaCredito
                TipComprobanteNC.CFDDirection = CLS_ComprobanteInfo.eCFDDirection.FacturasEmitidas
                TipComprobanteNC.Descripcion = CLS_ComprobanteInfo.eCFDDirection.FacturasEmitidas.ToString + " Notas de Credito"
                TipComprobanteNC.IsRetencion = False
                Dim FindedNC As CLS_TipoComprobanteInfo = _Lista.Find(AddressOf TipComprobanteNC.FindBy)
                If FindedNC Is Nothing Then
                    _Dao.Insert(TipComprobanteNC)
                End If

                ' No TipoOperacion is set for the received-invoice type, so the info object's
                ' default is written to N2110.
                Dim TipComprobanteFR As New CLS_TipoComprobanteInfo
                TipComprobanteFR.TipoCfd = TypeCFD.Ingreso
                TipComprobanteFR.CFDDirection = CLS_ComprobanteInfo.eCFDDirection.FacturasRecibidas
                TipComprobanteFR.Descripcion = CLS_ComprobanteInfo.eCFDDirection.FacturasRecibidas.ToString
                TipComprobanteFR.IsRetencion = False
                Dim FindedFR As CLS_TipoComprobanteInfo = _Lista.Find(AddressOf TipComprobanteFR.FindBy)
                If FindedFR Is Nothing Then
                    InsertStatus = _Dao.Insert(TipComprobanteFR)
                End If

                ' Differs from the previous type only by its description suffix and IsRetencion =
                ' True, so FindBy can tell the two apart.
                Dim TipComprobanteRT As New CLS_TipoComprobanteInfo
                TipComprobanteRT.TipoCfd = TypeCFD.Ingreso
                TipComprobanteRT.CFDDirection = CLS_ComprobanteInfo.eCFDDirection.FacturasRecibidas
                TipComprobanteRT.Descripcion = CLS_ComprobanteInfo.eCFDDirection.FacturasRecibidas.ToString + " Retencion"
                TipComprobanteRT.IsRetencion = True
                Dim FindedRT As CLS_TipoComprobanteInfo = _Lista.Find(AddressOf TipComprobanteRT.FindBy)
                If FindedRT Is Nothing Then
                    _Dao.Insert(TipComprobanteRT)
                End If

                Dim TipTraslado As New CLS_TipoComprobanteInfo
                TipTraslado.TipoCfd = TypeCFD.Traslado
                TipTraslado.TipoOperacion = TipoOperacion.Traslado
                TipTraslado.CFDDirection = CLS_ComprobanteInfo.eCFDDirection.FacturasEmitidas
                TipTraslado.Descripcion = "Traslado e Ingresos"
                TipTraslado.IsRetencion = False
                Dim FindedTraslado As CLS_TipoComprobanteInfo = _Lista.Find(AddressOf TipTraslado.FindBy)
                If FindedTraslado Is Nothing Then
                    _Dao.Insert(TipTraslado)
                End If

                Dim TipPago As New CLS_TipoComprobanteInfo
                TipPago.TipoCfd = TypeCFD.Pago
                TipPago.TipoOperacion = TipoOperacion.Pago
                TipPago.CFDDirection = CLS_ComprobanteInfo.eCFDDirection.FacturasEmitidas
                TipPago.Descripcion = "Pagos y Complementos CXC"
                TipPago.IsRetencion = False
                Dim FindedPago As CLS_TipoComprobanteInfo = _Lista.Find(AddressOf TipPago.FindBy)
                If FindedPago Is Nothing Then
                    InsertStatus = _Dao.Insert(TipPago)
                End If

                ' The report bytes come from the project resources. They are stored as a file
                ' attachment keyed by the "frmTipoComprobante" section and the CXC payment row id,
                ' not in VC504.
                Dim ReportByte() As Byte = My.Resources.ReporteFacturas

                Dim _FileAttachDAO As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_FileAttach
                Dim mFileAttachInfo As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_FileAttachInfo

                ' InsertStatus holds the id of the CXC payment row inserted above. When that row
                ' already existed, its Id is taken instead, whatever an earlier insert returned.
                If FindedPago IsNot Nothing Then
                    InsertStatus = FindedPago.Id
                End If
                mFileAttachInfo.ProgramSec = "frmTipoComprobante"
                mFileAttachInfo.IdSec = InsertStatus
                mFileAttachInfo.AttachDate = Now
                mFileAttachInfo.FileName = "ReporteFacturas.rpt"
                mFileAttachInfo.FileData = ReportByte

                ' The returned object's FileData is read directly, so this relies on GetFileAttach
                ' returning an object even when nothing is stored. The attachment is saved only
                ' when no data exists yet, which keeps repeated runs from saving it again.
                Dim ExistFileAttach As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_FileAttachInfo = _FileAttachDAO.GetFileAttach(mFileAttachInfo.ProgramSec, mFileAttachInfo.IdSec, True)
                If ExistFileAttach.FileData Is Nothing Then
                    _FileAttachDAO.Save(mFileAttachInfo)
                End If

                If InsertStatus = 0 Then
                    InsertStatus = FindedPago.Id
                End If
                ' The report name, the ".rpt" type and an empty stream are written to the CXC
                ' payment row on every run, whether that row was just inserted or already existed.
                TipPago.ReportName = mFileAttachInfo.FileName
                TipPago.ReportType = ".rpt"
                TipPago.Id = InsertStatus
                InsertReportLayout(TipPago, String.Empty)

                ' TipPago and FindedPago are reused for the CXP payment type, which gets no report
                ' layout or attachment.
                TipPago = New CLS_TipoComprobanteInfo
                TipPago.TipoCfd = TypeCFD.Pago
                TipPago.TipoOperacion = TipoOperacion.Pago
                TipPago.CFDDirection = CLS_ComprobanteInfo.eCFDDirection.FacturasRecibidas
                TipPago.Descripcion = "Pagos y Complementos CXP"
                TipPago.IsRetencion = False
                FindedPago = _Lista.Find(AddressOf TipPago.FindBy)
                If FindedPago Is Nothing Then
                    InsertStatus = _Dao.Insert(TipPago)
                End If

                ' Customer advances are the last default; the InsertStatus they set is not read
                ' afterwards.
                Dim TipAnticipos As New CLS_TipoComprobanteInfo
                TipAnticipos.TipoCfd = TypeCFD.Ingreso
                TipAnticipos.TipoOperacion = TipoOperacion.Anticipos
                TipAnticipos.CFDDirection = CLS_ComprobanteInfo.eCFDDirection.FacturasEmitidas
                TipAnticipos.Descripcion = "Anticipos de Clientes"
                TipAnticipos.IsRetencion = False
                Dim FindedAnticipos As CLS_TipoComprobanteInfo = _Lista.Find(AddressOf TipAnticipos.FindBy)
                If FindedAnticipos Is Nothing Then
                    InsertStatus = _Dao.Insert(TipAnticipos)
                End If

            Catch ex As Exception
                ' Failures anywhere in seeding are logged to the console and rethrown with only
                ' their message, so inserts completed before the failure stay in place.
                Dim mMSG As String = String.Format("Ocurrio el siguiente Error: {0}.", ex.Message)
                Console.WriteLine(mMSG)
                Throw New Exception(mMSG)
            End Try
        End Sub


        ''' <summary>
        ''' Seeds one receipt type whose description is the exact text GetReciboNetTipoComprobante
        ''' looks for. TipoOperacion and IsRetencion are not set, so their defaults are written.
        ''' </summary>
        Public Sub VerifyReciboNEtCFDTypes()

            Try
                Dim _Dao As New CLS_TipoComprobanteDAO

                Dim _Lista As List(Of CLS_TipoComprobanteInfo) = _Dao.GetTiposComprobante()

                Dim TipComprobante As New CLS_TipoComprobanteInfo
                TipComprobante.TipoCfd = TypeCFD.Egreso
                TipComprobante.CFDDirection = CLS_ComprobanteInfo.eCFDDirection.RecibosEmitidos
                TipComprobante.Descripcion = "Recibos Netpool"
                Dim Finded As CLS_TipoComprobanteInfo = _Lista.Find(AddressOf TipComprobante.FindBy)
                If Finded Is Nothing Then
                    _Dao.Insert(TipComprobante)
                End If

            Catch ex As Exception
                Dim mMSG As String = String.Format("Ocurrio el siguiente Error: {0}.", ex.Message)
                Console.WriteLine(mMSG)
                Throw New Exception(mMSG)
            End Try
        End Sub

        ''' <summary>
        ''' Builds a WHERE clause from the fields of TipoComprobante that differ from a freshly
        ''' constructed CLS_TipoComprobanteInfo, so a field left at its default is not filtered on.
        ''' Returns Nothing, not an empty list, when no row matches or the table name is empty. A
        ''' Nothing argument throws "Objeto Nulo", wrapped by the catch.
        ''' </summary>
        Public Function FindBy(ByVal TipoComprobante As CLS_TipoComprobanteInfo) As List(Of CLS_TipoComprobanteInfo)
            Try
                Dim _Lista As List(Of CLS_TipoComprobanteInfo) = Nothing
                If TipoComprobante IsNot Nothing Then

                    Dim otherData As New CLS_TipoComprobanteInfo()
                    ' Starting with "1 = 1" lets every condition be appended as " AND ..."; when
                    ' no field differs, all rows are returned. For example, with only Descripcion
                    ' = "X" and a TipoCfd whose integer value is 2, the clause becomes "1 = 1 AND
                    ' VC001 = 'X' AND N1100 = 2".
                    Dim filter As New System.Text.StringBuilder("1 = 1")

                    Dim valueString As String


                    With TipoComprobante

                        If .CFDDirection <> otherData.CFDDirection Then
                            ' The direction is stored as its enum value (N1101), so it filters
                            ' on that value.
                            filter.Append(String.Format(" AND {0} = {1}", "N1101", Convert.ToInt32(.CFDDirection)))
                        End If

                        ' The comparison ignores case and surrounding spaces, but the value
                        ' written into the SQL is not trimmed. Calling .Trim requires Descripcion,
                        ' ReportName and ReportType to be non-Nothing on both objects.
                        If String.Compare(.Descripcion.Trim, otherData.Descripcion.Trim, True) <> 0 Then
                            filter.Append(String.Format(" AND {0} = '{1}'", "VC001", .Descripcion.Replace("'", "''")))
                        End If

                        If .Id <> otherData.Id Then
                            filter.Append(String.Format(" AND {0} = {1}", "ID", .Id))
                        End If

                        If String.Compare(.ReportName.Trim, otherData.ReportName.Trim, True) <> 0 Then
                            filter.Append(String.Format(" AND {0} = '{1}'", "VC028", .ReportName.Replace("'", "''")))
                        End If

                        If String.Compare(.ReportType.Trim, otherData.ReportType.Trim, True) <> 0 Then
                            filter.Append(String.Format(" AND {0} = '{1}'", "VC505", .ReportType.Replace("'", "''")))
                        End If

                        If (.TipoCfd <> otherData.TipoCfd) Then
                            ' The integer result of CInt is assigned to a String, so the enum
                            ' appears in the filter as its digits.
                            valueString = CInt(.TipoCfd)
                            filter.Append(String.Format(" AND {0} = {1}", "N1100", valueString))
                        End If

                        If .TipoOperacion <> otherData.TipoOperacion Then
                            filter.Append(String.Format(" AND {0} = {1}", "N2110", Convert.ToInt32(.TipoOperacion)))
                        End If

                    End With

                    Dim GlobalTable As DataTable = Nothing

                    ' BookName returns the same prefix as m_BookNamePrefix, so this resolves the
                    ' same table as the other methods.
                    Dim BookHeaderTable As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)

                    If Not String.IsNullOrEmpty(BookHeaderTable) Then

                        GlobalTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1}", BookHeaderTable, filter.ToString), ConnectionString)

                        If GlobalTable IsNot Nothing Then
                            If GlobalTable.Rows.Count > 0 Then
                                _Lista = New List(Of CLS_TipoComprobanteInfo)
                                For Each row As DataRow In GlobalTable.Rows
                                    Dim item As CLS_TipoComprobanteInfo = GetTipoComprobante(row)
                                    _Lista.Add(item)
                                Next
                            End If
                        End If
                    End If
                Else
                    Throw New Exception("Objeto Nulo")
                End If
                Return _Lista
            Catch ex As Exception
                Dim mMSG As String = String.Format("Ocurrio el siguiente Error: {0}.", ex.Message)
                Console.WriteLine(mMSG)
                Throw New Exception(mMSG)
            End Try
        End Function

        ''' <summary>
        ''' Adds VC504 to the header table as VARBINARY(MAX). If the column already exists, SQL
        ''' Server rejects the ALTER and the exception is rethrown.
        ''' </summary>
        Public Sub AlterTableFieldReport()
            Try
                Dim mTableName = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(m_BookNamePrefix)

                SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE {0} Add {1} VARBINARY(MAX)", mTableName, "VC504"), ConnectionString)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

    End Class

End Namespace
