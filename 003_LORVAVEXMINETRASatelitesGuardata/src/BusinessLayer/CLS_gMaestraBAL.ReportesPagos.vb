' Creates or reuses reporting records: an OLAP cube with its definition file attached, a chart
' dashboard, and dynamic SQL reports with their filter questions. It also runs a data warehouse
' migration stored procedure as a background step that reports progress through callbacks. Each
' get-or-create method looks up a record by name and starts a blank one if none is found. It then
' overwrites the record's fields, builds a fresh list of filter questions, and saves both
' together, returning the stored id. Many other members pass their arguments unchanged to fp or
' gMaestraDAL and return what those give back. Cube creation calls
' GetOrCreateReportClientSuplierGeneric first, so the report source id exists before the cube is
' saved.
Imports CFDLib
Imports LORVAVEX.MINETRA.Core.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.Util
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.Satelites.eFacturas.Core
Imports LORVAVEX.MINETRA.Satelites.Facturak.Data
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.DataAccess

Namespace BusinessLayer

Partial Public Class CLS_gMaestraBAL

    ''' <summary>
    ''' Looks up the cube by name. A Satellite of 0 picks the supplier cube name, and any other
    ''' value picks the client one. The cube is built only when the lookup finds nothing. Any
    ''' exception thrown during lookup or creation is caught and ignored.
    ''' </summary>
    Public Function GetCreateClientSupplierCube(ByVal Satellite As Integer, ByVal FieldMaestra As CLS_gMaestraInfo.FieldNames)

        Try
            Dim Book As New CLS_OLAPCubeInfo
            With Book
                .Name = (If(Satellite = 0, DictionaryOlap.GuardataProveedores, DictionaryOlap.GuardataClientes))
            End With
            Dim BAL As New CLS_OLAPCube
            Dim LB As List(Of CLS_OLAPCubeInfo) = BAL.FindBy(Book)
            ' An existing cube is left as it is, and so is its attachment. Creation runs only when
            ' FindBy returns Nothing or an empty list.
            If (LB Is Nothing OrElse LB.Count <= 0) Then
                Dim id As Integer = 0
                Book = New CLS_OLAPCubeInfo
                Book.Name = If(Satellite = 0, DictionaryOlap.GuardataProveedores, DictionaryOlap.GuardataClientes)
                Book.Description = Book.Name
                ' Creates or reuses the client/supplier report and takes its id, so the cube
                ' points at a saved report source before the cube itself is saved.
                Book.ReportSourceId = GetOrCreateReportClientSuplierGeneric(Satellite, FieldMaestra)
                Book.AllowExportExcel = True
                Book.AllowPrintPreview = True
                ' Save returns the new cube id. That id is copied back onto Book and used as
                ' IdSec, which ties the attachment below to this cube.
                id = BAL.Save(Book)
                Book.Id = id
                Book.AllowExportExcel = True
                Book.AllowPrintPreview = True
                Dim balF As New CLS_FileAttach
                Dim f As New CLS_FileAttachInfo
                ' ProgramSec together with IdSec identify which record owns the attachment. The
                ' cube definition text is stored as UTF-8 bytes under a fixed file name.
                f.ProgramSec = MyDic.CLIENTSELECTMAPS
                f.IdSec = id
                f.AttachDate = DateTime.Now
                f.FileName = "CubeDes.xml"
                f.FileData = (System.Text.Encoding.UTF8.GetBytes(DictionaryOlap.sCubeCustom))
                balF.Save(f)

            End If
        Catch
        End Try

    End Function

    ''' <summary>
    ''' Finds the dashboard by its fixed name, or starts a new one. It then overwrites the name,
    ''' description, XML layout and chart type, and rebuilds three mandatory filters: year, period
    ''' and company id.
    ''' </summary>
    Public Function GetOrCreateReportDashBoardEmpresasVsSATAnual() As Integer
        Dim id As Integer = 0

        Dim h As New CLS_MAESTRA
        Dim value As String = gMaestraDAL.GetReporteEmpresaVsSATAnualGenericScript()

        Dim balDashboard As New CLS_DashboardBAL

        Dim regDashboard As CLS_DashboardInfo
        Dim FilterForm As CLS_DashboardQuestionInfo
        Dim DashboardFilters As List(Of CLS_DashboardQuestionInfo)
        Dim NameDashboard As String = "Empresas vs SAT Anual"

        Dim Idinict As Integer = balDashboard.GetId(NameDashboard)
        regDashboard = balDashboard.GetEntityObject(Idinict)

        ' A missing dashboard shows up either as Nothing or as a record whose Id is 0 or less, and
        ' both cases start from a blank record.
        If regDashboard Is Nothing OrElse regDashboard.Id <= 0 Then
            regDashboard = New CLS_DashboardInfo
        End If

        regDashboard.Name = NameDashboard
        regDashboard.Description = "Data Warehouce > Empresas vs SAT Anual"
        regDashboard.XMLName = "Reporte Empresas vs SAT Anual" + ".xml"
        regDashboard.XMLContent = DictionaryGuardata.xReporteEmpresasVsSATAnual
        regDashboard.DashboardType = CLS_DashboardInfo.eDashboardType.CHART

        DashboardFilters = New List(Of CLS_DashboardQuestionInfo)
        'Anio
        FilterForm = New CLS_DashboardQuestionInfo
        FilterForm.FilterName = MyDic.YEAR
        FilterForm.FilterPrompt = DictionaryGuardata.SelectAnio
        FilterForm.FieldType = "List"
        FilterForm.CompareOperator = CFD.fEqual
        FilterForm.Obligatorio = True
        DashboardFilters.Add(FilterForm)
        'Periodo
        FilterForm = New CLS_DashboardQuestionInfo
        FilterForm.FilterName = MyDic.IdPeriodo
        FilterForm.FilterPrompt = DictionaryGuardata.SelectPeriodo
        FilterForm.FieldType = "S"
        FilterForm.CompareOperator = CFD.fEqual
        FilterForm.Obligatorio = True
        DashboardFilters.Add(FilterForm)
        'Obtener Razon Social
        FilterForm = New CLS_DashboardQuestionInfo
        FilterForm.FilterName = MyDic.CompanyId
        FilterForm.FilterPrompt = MyDic.CompanyId
        FilterForm.FieldType = CFD.fInteger
        FilterForm.CompareOperator = CFD.fEqual
        FilterForm.Obligatorio = True
        DashboardFilters.Add(FilterForm)

        ' Saving depends on the record's UpdateByChk flag. When the flag is off, the filters built
        ' above are not stored.
        If regDashboard.UpdateByChk Then
            id = balDashboard.Save(regDashboard, DashboardFilters)
        End If
        ' A stored dashboard's own Id takes precedence over what Save returned. So a record that
        ' was neither saved now nor stored before yields 0.
        If regDashboard.Id > 0 Then
            id = regDashboard.Id
        End If

        Return id

    End Function

    ''' <summary>
    ''' Chooses the report name from the satellite and the origin. It then stores the SQL generated
    ''' by gMaestraDAL as a dynamic report with four mandatory filters: year, month, and two title
    ''' lines.
    ''' </summary>
    Public Function GetOrCreateGenericFacturasPagosProveedoresClientes(ByVal Satellite As Integer, ByVal Origen As String, ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsPagosPago As CLS_Pago.FieldNames, ByVal FieldsDocumenRel As CLS_DoctoRelacionado.FieldNames)

        Dim id As Integer = 0

        Dim h As New CLS_MAESTRA
        Dim value As String = gMaestraDAL.GetFacturasPagosProveedoresClientesScript(Satellite, Origen, FieldsMaestra, FieldsPagosPago, FieldsDocumenRel)

        Dim balReportes As New CLS_ReportBAL

        Dim regReporte As CLS_ReportInfo
        Dim FilterForm As CLS_ReportQuestionInfo
        Dim ReportFilters As List(Of CLS_ReportQuestionInfo)

        Dim ReportName As String = String.Empty

        ' Origen is compared exactly with "FacturasPagosProveedores". Any other text selects the
        ' client report name for the same satellite.
        If Satellite = Satellites.Guardata Then
            If Origen = "FacturasPagosProveedores" Then
                ReportName = DictionaryGuardata.FacturasPagosProveedores
            Else
                ReportName = DictionaryGuardata.FacturasPagosClientes
            End If
        End If

        If Satellite = Satellites.Facturak Then
            If Origen = "FacturasPagosProveedores" Then
                ReportName = DictionaryFacturak.PagosProveedores
            Else
                ReportName = DictionaryFacturak.PagosClientes
            End If
        End If

        regReporte = balReportes.GetReport(ReportName)

        If regReporte Is Nothing OrElse regReporte.Id <= 0 Then
            regReporte = New CLS_ReportInfo
        End If

        regReporte.Name = ReportName
        ' The description template gets three arguments. The first is the supplier or client
        ' label. The second is a suffix added only for Facturak. The third is the RFC source
        ' label, which is the Guardata one for Guardata and the Facturak one for any other
        ' satellite.
        regReporte.Description = String.Format(DictionaryGuardata.ReportDesc, If(Origen = "FacturasPagosProveedores", DictionaryGuardata.ReportProveedores, DictionaryGuardata.ReportClientes), If(Satellite = Satellites.Facturak, DictionaryGuardata.FromRFCF, String.Empty), If(Satellite = Satellites.Guardata, DictionaryGuardata.FromRFCG, DictionaryGuardata.FromRFCF))
        regReporte.ReportType = CLS_ReportInfo.eReportType.Dynamic
        regReporte.SQLStatement = value
        ' The flag is set to True here and cleared just before the save below. As a result this
        ' method saves on every call, and the stored record carries False.
        regReporte.ActualizarPorChk = True

        ReportFilters = New List(Of CLS_ReportQuestionInfo)

        'Anio
        FilterForm = New CLS_ReportQuestionInfo
        FilterForm.FilterName = MyDic.YEAR
        FilterForm.FilterPrompt = DictionaryGuardata.SelectAnio
        FilterForm.FieldType = "List"
        FilterForm.CompareOperator = CFD.fEqual
        ' The year and month filters offer their choices from the help lists returned by
        ' CLS_AniosBAL and CLS_MesesBAL.
        FilterForm.HelpId = CLS_AniosBAL.GetHelp_Anios()
        FilterForm.Obligatorio = True

        ReportFilters.Add(FilterForm)

        'Meses
        FilterForm = New CLS_ReportQuestionInfo
        FilterForm.FilterName = MyDic.STR_Meses
        FilterForm.FilterPrompt = DictionaryGuardata.SelectMes
        FilterForm.FieldType = "List"
        FilterForm.CompareOperator = CFD.fEqual
        FilterForm.HelpId = CLS_MesesBAL.GetHelp_Meses()
        FilterForm.Obligatorio = True
        ReportFilters.Add(FilterForm)

        'filter Titulo
        FilterForm = New CLS_ReportQuestionInfo
        FilterForm.FilterName = MyDic.TitleReport
        FilterForm.FilterPrompt = DictionaryGuardata.TitleL1
        FilterForm.FieldType = "S"
        FilterForm.CompareOperator = CFD.fEqual
        FilterForm.Obligatorio = True
        ' Both title filters come with defaults: the first title line uses MyDic.ReportName, and
        ' the second uses the "$$FiltroRFC$$ " placeholder text.
        FilterForm.DefaultValue = MyDic.ReportName
        ReportFilters.Add(FilterForm)

        FilterForm = New CLS_ReportQuestionInfo
        FilterForm.FilterName = MyDic.TitleReportL2
        FilterForm.FilterPrompt = DictionaryGuardata.TitleL2
        FilterForm.FieldType = "S"
        FilterForm.CompareOperator = CFD.fEqual
        FilterForm.Obligatorio = True
        FilterForm.DefaultValue = "$$FiltroRFC$$ "
        ReportFilters.Add(FilterForm)

        If regReporte.ActualizarPorChk Then
            regReporte.ActualizarPorChk = False

            id = balReportes.Save(regReporte, ReportFilters)

        End If

        ' If the report was already stored, its existing Id is returned even when Save produced a
        ' different value.
        If regReporte.Id > 0 Then
            id = regReporte.Id
        End If

        Return id

    End Function
    ''' <summary>
    ''' Returns the id of the TabEst entry whose description is the supplier invoice-payment report
    ''' name, and creates one when the search finds none. It returns 0 when no header table name is
    ''' found for the book named by MyDic.ClaimBook.
    ''' </summary>
    Private Function GetTabEstClientesProveedores() As Integer


#Region "con tab_est"

        Dim bal As New CLS_Book()
        bal.GetBookId(MyDic.ClaimBook)
        Dim h As New CLS_MAESTRA

        Dim Origen As String = MyDic.ClaimBook
        Dim HeaderTableName As String = h.GetHeaderTableName(Origen)

        Dim TabEstId As Integer = 0
        If Not String.IsNullOrEmpty(HeaderTableName) Then
            Dim balTabEst As New CLS_HELP
            Dim regTabEst As New CLS_TabEstInfo
            regTabEst.Description = DictionaryGuardata.FacturasPagosProveedores
            Dim TabsEst As List(Of CLS_TabEstInfo) = balTabEst.FindBy(regTabEst)
            ' When several entries share that description, the first one returned is used.
            If TabsEst IsNot Nothing AndAlso TabsEst.Count > 0 Then
                TabEstId = TabsEst(0).Id
            Else
                'Crear el Tabest
                regTabEst.Field1 = "FechaPago"
                regTabEst.Field2 = "FechaComprobante"
                ' {0} is the book id column that GetBookIdbyTableName resolves for the header
                ' table. It appears twice, so both the CODIGO and the DESCRIPCION functions are
                ' applied to the same column.
                regTabEst.Code = String.Format("SELECT dbo.ufTotalProv(a.{0}) as CODIGO, dbo.ufTotalProvDes(a.{0}) as DESCRIPCION,PagoTipoCambio AS TIPOCAMBIO", h.GetBookIdbyTableName(HeaderTableName))
                regTabEst.Header1 = "FechaPago"
                regTabEst.Header2 = "FechaComprobante"
                regTabEst.TableName = HeaderTableName
                regTabEst.Id = balTabEst.Insert(regTabEst)
                TabEstId = regTabEst.Id
            End If

        End If

#End Region

        Return TabEstId

    End Function

    Public Function GetEntityObjectsByUUID(ByVal Satellite As Integer, ByVal gBookName As String, ByVal UUID As String, ByVal FieldName As CLS_gMaestraInfo.FieldNames) As CLS_gMaestraInfo
        Return gMaestraDAL.GetEntityObjectsByUUID(Satellite, gBookName, UUID, FieldName)
    End Function

    ''' <summary>
    ''' Passes every connection, date-range and package argument unchanged to fp and returns the
    ''' table it gives back.
    ''' </summary>
    Public Function GetComprobantesOracle(FHAINI As Integer, FHAFIN As Integer, m_Servidor As String, m_protocolo As String, m_puerto As String, m_Service_Name As String, m_database As String, m_usuario As String, m_password As String, PaqueteOracle As String, FuncionProveedores As String, TipoComprobante As String) As DataTable
        Return fp.GetComprobantesOracle(FHAINI, FHAFIN, m_Servidor, m_protocolo, m_puerto, m_Service_Name, m_database, m_usuario, m_password, PaqueteOracle, FuncionProveedores, TipoComprobante)
    End Function

    Public Function GetResultados(MaestraTable As String, Origen As String, RFC_Empresa As String, TablaActiva As String, ConexionNueva As String) As DataTable
        Return fp.GetResultados(MaestraTable, Origen, RFC_Empresa, TablaActiva, ConexionNueva)
    End Function

    ''' <summary>
    ''' This method and LoadTableResult below both call fp.LoadTableResult with no arguments.
    ''' </summary>
    Public Function LoadTableConcentrado() As DataTable
        Return fp.LoadTableResult()
    End Function

    Public Function LoadTableResult() As DataTable
        Return fp.LoadTableResult()
    End Function
    Public Function GetResultadosDuplicados(MaestraTable As String, Origen As String, RFC_Empresa As String, TablaActiva As String, ConexionNueva As String) As Integer
        Return fp.GetResultadosDuplicados(MaestraTable, Origen, RFC_Empresa, TablaActiva, ConexionNueva)
    End Function

    ''' <summary>
    ''' Runs the migration procedure for one year and month. Progress is reported through CallBack:
    ''' a start step first, a Duration step on success, an ERROR step carrying the message on any
    ''' failure, and always a closing Finish step.
    ''' </summary>
    Public Sub ImportFromDataBase(ByVal CallBack As CLS_BackgroundCallBack, ByVal Anio As Integer, ByVal Mes As Integer, ByVal BorrarOrigen As Boolean, ByVal Sobrescribir As Boolean)

        Dim sw As New Stopwatch
        Try
            sw.Start()

            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Importar de Otros Sistemas"})

            ' Both flags are sent as 1 or 0 instead of Boolean values.
            Dim hstb As New Hashtable
            hstb.Add(MyDic.YEAR, Anio)
            hstb.Add(MyDic.STR_Meses, Mes)
            hstb.Add("BorrarOrigen", If(BorrarOrigen, 1, 0))
            hstb.Add("Sobrescribir", If(Sobrescribir, 1, 0))

            Dim SpName = "spMigracionDataWarehouse"
            Dim SpName2 = "sp_MigracionDataWarehouse"
            Dim dt As DataTable = Nothing

            ' The underscored procedure name is tried first and the other name is the fallback.
            ' When neither exists, the error message names only the fallback.
            If SqlHelper.StoreProcedureExists(SpName2) Then
                dt = SqlHelper.GetTableFromStoredProcedure(SpName2, hstb, ConnectionString, 36000)
            Else
                If SqlHelper.StoreProcedureExists(SpName) Then
                    dt = SqlHelper.GetTableFromStoredProcedure(SpName, hstb, ConnectionString, 36000)
                Else
                    Throw New Exception(String.Format("No existe el StoredProcedure {0} en la base de datos", SpName))
                End If
            End If

            ' The procedure can report failure through its result set. If the returned table has
            ' an Error column and at least one row, the first row's text becomes the exception
            ' message, which the catch below forwards as the ERROR step.
            If (dt IsNot Nothing AndAlso dt.Columns.Contains("Error")) AndAlso dt.Rows.Count > 0 Then
                Throw New Exception(dt.Rows(0)("Error").ToString())
            End If

            sw.Stop()
            ' The duration is reported only when no exception occurred before this point. A
            ' failure jumps straight to the ERROR step.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Duration", .MssgGral = sw.Elapsed.Duration.ToString()})

        Catch ex As Exception
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .StrValue = String.Format("ERROR: {0}", ex.Message)})
        Finally
            ' Finish fires in Finally, so listeners receive it after either Duration or ERROR.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Finish"})
        End Try
    End Sub

    Public Function ImportarFenreVikGuardataTest(FHAINI As Integer, FHAFIN As Integer, m_Servidor As String, m_protocolo As String, m_puerto As String, m_Service_Name As String, m_database As String, m_usuario As String, m_password As String, Origen As String, PaqueteOracle As String, FuncionProveedores As String, Procedimiento As String, MultiEmpresa As Integer, LicenciaM As String, Id_proyecto As Integer, ConexionStringNuevo As String, TablaActiva As String, RFC_Empresa As String) As DataTable
        Return fp.ImportarFenreVikGuardataTest(FHAINI, FHAFIN, m_Servidor, m_protocolo, m_puerto, m_Service_Name, m_database, m_usuario, m_password, Origen, PaqueteOracle, FuncionProveedores, Procedimiento, MultiEmpresa, LicenciaM, Id_proyecto, ConexionStringNuevo, TablaActiva, RFC_Empresa)
    End Function

    ''' <summary>
    ''' Any exception from the lookup is rethrown as a plain Exception that carries only the
    ''' original message. Callers therefore cannot catch it by its original type.
    ''' </summary>
    Public Function GetEntityObjectsByUUIDFenreVik(ByVal UUID As String, ByVal COnexionFenreVik As String) As CLS_gMaestraInfo
        Try

            Dim gMaestra As CLS_gMaestraInfo = fp.GetEntityObjectsByUUIDFenreVik(UUID, COnexionFenreVik)
            Return gMaestra
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Returns the stored id of the payment-voucher report. When GetReport returns Nothing, the
    ''' report is built by calling CreateReportComprobantes_de_Pago twice, and the id from the
    ''' second call is returned.
    ''' </summary>
    Public Function GetOrCreateReporteComprobantesConPagoLineal() As Integer
        Dim balReportes As New CLS_ReportBAL
        Dim reg As CLS_ReportInfo = balReportes.GetReport(MyDic.Reporte_Comprobantes_de_Pago)

        If Equals(reg, Nothing) Then
            CreateReportComprobantes_de_Pago()
            Return CreateReportComprobantes_de_Pago()
        End If

        Return reg.Id


    End Function

    ''' <summary>
    ''' Builds the payment-voucher report SQL by putting the real header table names of three books
    ''' into the MyDic.CcomplmentosPagoReport template. The report is saved with mandatory year and
    ''' month filters only when its ActualizarPorChk flag is set.
    ''' </summary>
    Public Function CreateReportComprobantes_de_Pago()

        Dim id As Integer = 0

        Dim balReportes As New CLS_ReportBAL
        Dim regReporte As CLS_ReportInfo
        regReporte = balReportes.GetReport(MyDic.Reporte_Comprobantes_de_Pago)

        If regReporte Is Nothing OrElse regReporte.Id <= 0 Then
            regReporte = New CLS_ReportInfo
        End If
        regReporte.Name = MyDic.Reporte_Comprobantes_de_Pago
        regReporte.Description = DictionaryGuardata.ComprobantesconPagoLineal
        regReporte.ReportType = CLS_ReportInfo.eReportType.Dynamic

        Dim balBooks As New CLS_Book
        Dim BookInfo As CLS_BookInfo

        BookInfo = balBooks.GetBook(New CLS_ComplementosPagosDAL().BookName3)
        ' When the BookName3 book cannot be found, this throws, with that book name inserted into
        ' DictionaryGuardata.LabelNoExisteTablaTest.
        If BookInfo Is Nothing Then
            Throw New Exception(String.Format(DictionaryGuardata.LabelNoExisteTablaTest, New CLS_ComplementosPagosDAL().BookName3))
        End If

        Dim TableEst As String = BookInfo.HeaderTableName

        Dim BookInfo_Facturas As CLS_BookInfo = balBooks.GetBook(New CLS_ComplementosPagosDAL().BookName2)
        Dim Tablerel As String = BookInfo_Facturas.HeaderTableName

        Dim BookInfo_gMaestra As CLS_BookInfo = balBooks.GetBook(New Facturak.Data.CLS_gMaestraDAL().BookName)
        Dim Table_gMaestra As String = BookInfo_gMaestra.HeaderTableName

        Dim ScriptSQL As String = MyDic.CcomplmentosPagoReport
        'reporte
        ScriptSQL = ScriptSQL.Replace(DictionaryFacturak.Gen_SCOMPLEMENTO_PAGO, TableEst)
        ScriptSQL = ScriptSQL.Replace(DictionaryFacturak.Gen_SCOMPDOCTO_REL, Tablerel)
        ScriptSQL = ScriptSQL.Replace(DictionaryFacturak.Gen_scomprobante, Table_gMaestra)


        regReporte.SQLStatement = ScriptSQL

        Dim ListaFiltrosXComparar As List(Of CLS_ReportQuestionInfo) = New List(Of CLS_ReportQuestionInfo)
        Dim qyear As New CLS_ReportQuestionInfo
        qyear.FilterName = MyDic.YEAR
        qyear.FilterPrompt = DictionaryGuardata.SelectAnio
        qyear.FieldType = "List"
        qyear.CompareOperator = CFD.fEqual
        qyear.HelpId = CLS_AniosBAL.GetHelp_Anios()
        qyear.Obligatorio = True
        Dim qmes As New CLS_ReportQuestionInfo
        qmes.FilterName = MyDic.STR_Meses
        qmes.FilterPrompt = DictionaryGuardata.SelectMes
        qmes.FieldType = "List"
        qmes.CompareOperator = CFD.fEqual
        qmes.HelpId = CLS_MesesBAL.GetHelp_Meses()
        qmes.Obligatorio = True

        ListaFiltrosXComparar.Add(qyear)
        ListaFiltrosXComparar.Add(qmes)

        ' The flag is not forced on here. A stored report whose ActualizarPorChk is False
        ' therefore keeps its saved SQL and filters, and the method just returns its existing Id.
        If regReporte.ActualizarPorChk Then
            id = balReportes.Save(regReporte, ListaFiltrosXComparar)
        End If

        If regReporte.Id > 0 Then
            id = regReporte.Id
        End If

        Return id

    End Function

    ''' <summary>
    ''' Passes the entity and connection string unchanged to fp and returns the string it gives
    ''' back.
    ''' </summary>
    Public Function InsertarNominaWsFenreVik(gMaestra As CLS_gMaestraInfo, ConexionFenreVik As String) As String
        Return fp.InsertarNominaWsFenreVik(gMaestra, ConexionFenreVik)
    End Function

    ''' <summary>
    ''' Passes the grouping id unchanged to fp and returns the string it gives back.
    ''' </summary>
    Public Function resetAgrupacionByIdAgrupacion(IdAgrupacion As Integer) As String
        Return fp.resetAgrupacionByIdAgrupacion(IdAgrupacion)
    End Function
End Class
End Namespace
