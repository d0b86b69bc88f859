' Brings the Guardata module's database structure, default data and UI registrations up to date.
' ExecuteAssemblyBookStructure opens connections and runs the base structure step. It then runs a
' fixed sequence: table alterations, default rows, subsets, stored procedures, functions, indexes,
' menus, ribbon entries, permissions and default registers, and it commits only when every step
' returns without an exception. GetDefaultBookStruct supplies the list of book structures tagged
' with the assembly name, and the other overrides return fixed metadata. The menu and ribbon
' helpers share one pattern: load existing rows once, look an element up by caption or
' description, and insert only when the lookup yields 0, so a rerun reuses ids instead of adding
' rows. Progress goes to a DevExpress wait form reached through the shared
' SplashScreenManager.Default, which Finally blocks close.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace BusinessLayer
    ''' <summary>
    ''' Every menu, ribbon and book-structure record created here carries m_AssemblyName as its
    ''' program code or owner, and the lookup helpers below filter on that value to find rows from
    ''' earlier runs.
    ''' </summary>
    Public Class CLS_Guardata
        Inherits CLS_AssemblyStructure

        ''' <summary>
        ''' Used as the root menu caption, the ribbon parent description, the ProgramCode on every
        ''' menu and ribbon row, and the argument to every GetBookStructure call. Changing it stops
        ''' the lookups from matching rows written under the old value, so the next run would insert
        ''' a second set instead of reusing the first.
        ''' </summary>
        Public Const m_AssemblyName As String = "Guardata"

        ''' <summary>
        ''' Returns 1 after a normal run, including the case where the connection check below skips
        ''' all the work. On any failure it rolls back and throws, so callers never see any other
        ''' return value.
        ''' </summary>
        Public Overrides Function ExecuteAssemblyBookStructure() As Integer
            ' Created outside the Try so that both the Catch block and its rollback test can still
            ' reach it when StartConnectionsAndTransactions itself fails.
            Dim oCHKConnections As New PROCNASA.Clases.CLS_CHKConnections
            Try
                oCHKConnections.StartConnectionsAndTransactions()
                ' Uses reflection over the connections object's properties. The structure work
                ' runs only if at least one property holds a value after
                ' StartConnectionsAndTransactions; if every property is Nothing, the whole block
                ' is skipped and the method still returns 1.
                If Not oCHKConnections.GetType.GetProperties().All(Function(p) p.GetValue(oCHKConnections) Is Nothing) Then
                    Dim oBALVersionLocal As New CLS_gMaestraBAL
                    ' Read before any structure step changes the database, then passed unchanged
                    ' to UpdateVersionAud_Suc after the commit.
                    Dim vstrVersionLocal As String = oBALVersionLocal.getVersionAud_Sucursal()

                    ' The catch block tests this shared property, or the connections object
                    ' itself, to decide whether to roll back, so it is set before the first
                    ' structure step.
                    PROCNASA.DataAccess.SqlHelper.CHKConnections = oCHKConnections
                    ' The base class step runs first, so everything below can rely on whatever
                    ' structure it lays down; an exception here goes straight to the rollback in
                    ' Catch.
                    MyBase.ExecuteAssemblyBookStructure()
                    ' A new, never-shown form serves only as the owner argument ShowForm requires.
                    ' The final False asks DevExpress not to throw if a wait form is already open.
                    Dim newForm As New System.Windows.Forms.Form()
                    DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(newForm, GetType(CoreFoundation.WaitForm1), True, True, False)
                    ' In VB, Is and = share precedence and evaluate left to right, so this reads
                    ' as (Default Is Nothing) = False, that is, Default IsNot Nothing. The same
                    ' idiom guards every wait-form call in this class.
                    If DevExpress.XtraSplashScreen.SplashScreenManager.Default Is Nothing = False Then
                        ' ShowForm may already have made the form visible; ShowWaitForm is called
                        ' only when it has not, so the form is never shown twice.
                        If Not DevExpress.XtraSplashScreen.SplashScreenManager.Default.IsSplashFormVisible Then
                            DevExpress.XtraSplashScreen.SplashScreenManager.Default.ShowWaitForm()
                        End If
                        DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Configurando estructura...")
                    End If
                    ' Alters the QR code field before any default data or subset is created, so
                    ' the steps that follow see the altered table.
                    Guardata.Core.BusinessLayer.CLS_QRCodeBAL.AlterTableFieldQRCode()
                    ' Each step from here to InsertDefaultRegisters runs between
                    ' StartConnectionsAndTransactions and CloseWithCommit with no guard of its
                    ' own. The first exception skips everything after it and reaches the Catch, so
                    ' the order of these calls is also the order in which failures stop the
                    ' install.
                    InsertDefaultData()
                    ' Default rows from InsertDefaultData exist before the print formats,
                    ' summaries and report procedures in VerifyDefaultStore are created.
                    VerifyDefaultStore()
                    ' Subsets are built after VerifyDefaultStore. That step creates the generic
                    ' payment objects for the PPD and PUE keys, and InsertInternalSubsets then
                    ' builds subsets keyed on the same two constants.
                    InsertInternalSubsets()
                    CreateDefaultStoreIndex()
                    VerifyDefaultStoredProcedures()
                    VerifyFunctions()
                    Dim oBALgMaestra As New CLS_gMaestraBAL
                    ' The gMaestra, gBitacora, gComprobante and product-supplier alterations run
                    ' after the functions and procedures above.
                    oBALgMaestra.AltergMaestra()
                    Dim oBalBitacora As New CLS_BitacoraBAL
                    oBalBitacora.AltergBitacora()
                    ' Checked again because the wait form may no longer be visible at this point;
                    ' SetWaitFormDescription is only called on a visible form.
                    If DevExpress.XtraSplashScreen.SplashScreenManager.Default Is Nothing = False AndAlso DevExpress.XtraSplashScreen.SplashScreenManager.Default.IsSplashFormVisible Then
                        DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Configurando AddoCubo gComprobante ...")
                    End If
                    Dim oBALgComprobante As New CLS_gComprobanteBAL
                    oBALgComprobante.AltergComprobante()
                    Dim oBALProdSup As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_ProductSupplier
                    oBALProdSup.AltergProductSupplier()
                    ' VerifyDefaultIndexs closes the wait form in its own Finally through the
                    ' shared SplashScreenManager.Default. The remaining steps therefore run
                    ' without a visible wait form, and the outer Finally finds nothing left to
                    ' close.
                    VerifyDefaultIndexs()
                    InsertDefaultFunctionPrintFormat()
                    ' Must stay ahead of CreateRibbonConfiguration. The ribbon step looks up
                    ' option names such as "Importador Generico" and "Saldos de Centro de Costos",
                    ' which CreateMenus registers, and CreateRibbonOptions throws when a name is
                    ' missing from the option table.
                    CreateMenus()
                    CreateRibbonConfiguration()
                    ' Writes a file into the process working directory and installs it through
                    ' CLS_ClientConfiguration. A file-system failure here also rolls back
                    ' everything done above.
                    DefaultDataBase()
                    Dim oPermissionBAL As New CLS_PermissionBAL
                    oPermissionBAL.VerifyGuardataPermissions()
                    InsertDefaultRegisters() ''CLS_gTipoDocumentoBAL Y CLS_gConfiguracionWS_BAL
                    ' Commit is reached only after every step above has returned, so a partial run
                    ' never commits.
                    oCHKConnections.CloseWithCommit()

                    ' Runs only after a successful commit, storing the version string read at the
                    ' start.
                    oBALVersionLocal.UpdateVersionAud_Suc(vstrVersionLocal)
                End If

                Return 1
            Catch ex As Exception
                If Not PROCNASA.DataAccess.SqlHelper.CHKConnections Is Nothing OrElse Not oCHKConnections.GetType.GetProperties().All(Function(p) p.GetValue(oCHKConnections) Is Nothing) Then oCHKConnections.CloseWithRollBack()
                ' Callers receive a new plain Exception that carries only the original message
                ' text.
                Throw New Exception(ex.Message)
            Finally
                ' Runs on success and on failure alike; the visibility test keeps this from
                ' closing a form that VerifyDefaultIndexs has already closed.
                If DevExpress.XtraSplashScreen.SplashScreenManager.Default Is Nothing = False AndAlso DevExpress.XtraSplashScreen.SplashScreenManager.Default.IsSplashFormVisible Then DevExpress.XtraSplashScreen.SplashScreenManager.Default.CloseWaitForm()
            End Try
        End Function

        ''' <summary>
        ''' Obtiene los libros de la estructura
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetDefaultBookStruct() As List(Of CLS_BookStructure)
            ' Entries are appended in a fixed order and nothing is filtered or deduplicated, so
            ' whatever each GetBookStructure call returns, including Nothing, lands in the list.
            ' Every call receives m_AssemblyName.
            Dim oBookStruct As New List(Of CLS_BookStructure)
            Dim oBALgComprobante As New CLS_gComprobanteBAL
            oBookStruct.Add(oBALgComprobante.GetBookStructure(m_AssemblyName))
            Dim oBALBitacora As New CLS_BitacoraBAL
            oBookStruct.Add(oBALBitacora.GetBookStructure(m_AssemblyName))

            Dim oBALgMaestra As New CLS_gMaestraBAL
            oBookStruct.Add(oBALgMaestra.GetBookStructure(m_AssemblyName))
            ' gMaestra contributes two structures: its main one and the one returned by
            ' GetBookStructureAud_suc.
            oBookStruct.Add(oBALgMaestra.GetBookStructureAud_suc(m_AssemblyName))

            Dim oBALObservaciones As New CLS_gMaestraObservaciones_BAL
            oBookStruct.Add(oBALObservaciones.GetBookStructure(m_AssemblyName))

            Dim oBALgImportFail As New CLS_gImportFail_BAL
            oBookStruct.Add(oBALgImportFail.GetBookStructure(m_AssemblyName))

            Dim oBALCompania As New eBook.BusinessLayer.DefaultBooks.CLS_CompaniaBAL
            oBookStruct.Add(oBALCompania.GetCompanyInfoBookStructure(m_AssemblyName))

            Dim oBALAgrupaciones As New CLS_AgrupacionesBAL
            oBookStruct.Add(oBALAgrupaciones.GetBookStructure(m_AssemblyName))

            Dim oBALgTipoComprobante As New CLS_gTipoComprobante
            oBookStruct.Add(oBALgTipoComprobante.GetBookStructure(m_AssemblyName))

            Dim oBALgOrigen As New CLS_gOrigen
            oBookStruct.Add(oBALgOrigen.GetBookStructure(m_AssemblyName))

            Dim oBALGeneralConfig As New CLS_GeneralConfigBAL
            oBookStruct.Add(oBALGeneralConfig.GetBookStructure(m_AssemblyName))

            Dim oBALFilesAttached As New CLS_FilesAttachedBAL
            oBookStruct.Add(oBALFilesAttached.GetBookStructure(m_AssemblyName))

            Dim oBalRecibo As New CLS_ReciboBAL
            oBookStruct.Add(oBalRecibo.GetBookStructure(m_AssemblyName))

            Dim oBALClients As New eBook.BusinessLayer.DefaultBooks.Client
            oBookStruct.Add(oBALClients.GetClientsBookStructure(m_AssemblyName))

            ''Libro Productos...
            Dim oBALProducts As New eBook.BusinessLayer.DefaultBooks.CLS_ProductBAL
            oBookStruct.Add(oBALProducts.GetBookStructure(m_AssemblyName))

            ''Libro Proveedores...
            Dim oBALSupplier As New eBook.BusinessLayer.DefaultBooks.CLS_SupplierBAL
            oBookStruct.Add(oBALSupplier.GetBookStructure(m_AssemblyName))

            Dim oBALProdSupplier As New eBook.BusinessLayer.DefaultBooks.CLS_ProductSupplier
            oBookStruct.Add(oBALProdSupplier.GetBookStructure(m_AssemblyName))

            'Catalogo de Trabajadores
            Dim oBALEmployee As New eBook.BusinessLayer.DefaultBooks.CLS_EmployeeBAL
            oBookStruct.Add(oBALEmployee.GetEmployeeBookStructure(m_AssemblyName))

            'Catalogo de Centro de Costos
            Dim oBALEndUserEmployee As New eBook.BusinessLayer.DefaultBooks.CLS_EndUserEmployeeBAL
            oBookStruct.Add(oBALEndUserEmployee.GetEndUserEmployeeBookStructure(m_AssemblyName))

            Dim oBALProductTrabajadorBAL As New eBook.BusinessLayer.DefaultBooks.CLS_ProductTrabajadorBAL
            oBookStruct.Add(oBALProductTrabajadorBAL.GetBookStructure(m_AssemblyName))

            Dim oBALGruposComprobantes As New CLS_GruposComprobantesBAL
            oBookStruct.Add(oBALGruposComprobantes.GetBookStructure(m_AssemblyName))

            Dim oBALGruposNombres As New CLS_GruposNombresBAL
            oBookStruct.Add(oBALGruposNombres.GetBookStructure(m_AssemblyName))

            Dim oBALserieUser As New CLS_UserSerieBAL
            oBookStruct.Add(oBALserieUser.GetBookStructure(m_AssemblyName))

            Dim oBalSucursalUser As New CLS_UserSucursalBAL
            oBookStruct.Add(oBalSucursalUser.GetBookStructure(m_AssemblyName))

            Dim oBALgTraslados As New CLS_gTrasladosBAL
            oBookStruct.Add(oBALgTraslados.GetBookStructure(m_AssemblyName))
            Dim oBALgRetenciones As New CLS_gRetencionesBAL
            oBookStruct.Add(oBALgRetenciones.GetBookStructure(m_AssemblyName))

            Dim oBALgCompPagosPago As New CLS_ComplementosPagosBAL
            ' Six separate CLS_ComplementosPagosBAL instances are created. Each is asked for a
            ' different numbered structure (GetBookStructure through GetBookStructure6), so this
            ' block adds six entries in that numeric order.
            oBookStruct.Add(oBALgCompPagosPago.GetBookStructure(m_AssemblyName))
            Dim oBALgCompPagosRelacionado As New CLS_ComplementosPagosBAL
            oBookStruct.Add(oBALgCompPagosRelacionado.GetBookStructure2(m_AssemblyName))
            Dim oBALgCompPagosTraslado As New CLS_ComplementosPagosBAL
            oBookStruct.Add(oBALgCompPagosTraslado.GetBookStructure3(m_AssemblyName))
            Dim oBALgCompPagosImpuestos As New CLS_ComplementosPagosBAL
            oBookStruct.Add(oBALgCompPagosImpuestos.GetBookStructure4(m_AssemblyName))
            Dim oBALgCompPagosImpuestosRet As New CLS_ComplementosPagosBAL
            oBookStruct.Add(oBALgCompPagosImpuestosRet.GetBookStructure5(m_AssemblyName))
            Dim oBALgCompPagosTR As New CLS_ComplementosPagosBAL
            oBookStruct.Add(oBALgCompPagosTR.GetBookStructure6(m_AssemblyName))

            Dim oBALgComConColMetParBAL As New CLS_ComConBAL
            oBookStruct.Add(oBALgComConColMetParBAL.GetBookStructure(m_AssemblyName))

            Dim oBalQRCode As New CLS_QRCodeBAL
            oBookStruct.Add(oBalQRCode.GetBookStructure(m_AssemblyName))

            Dim oBALTipoDocumento As New CLS_gTipoDocumentoBAL
            oBookStruct.Add(oBALTipoDocumento.GetBookStructure(m_AssemblyName))

            Dim oBALConfigWS As New CLS_gConfiguracionWS_BAL
            oBookStruct.Add(oBALConfigWS.GetBookStructure(m_AssemblyName))

            'Comercio Exterior
            Dim oBALComercioExterior = New CLS_gComercioExteriorBAL()
            ' One CLS_gComercioExteriorBAL instance supplies three structures, added in the order
            ' GetBookStructure, GetBookStructure2, GetBookStructure3.
            oBookStruct.Add(oBALComercioExterior.GetBookStructure(m_AssemblyName))
            oBookStruct.Add(oBALComercioExterior.GetBookStructure2(m_AssemblyName))
            oBookStruct.Add(oBALComercioExterior.GetBookStructure3(m_AssemblyName))

            'Reportes Virtuales
            Dim oBALConfImportVirtual As New CLS_gConf_ImportVirtualBAL
            oBookStruct.Add(oBALConfImportVirtual.GetBookStructure(m_AssemblyName))

            'Conf_Import_SP
            Dim oBALConfImportSP As New CLS_Conf_Import_SPBAL
            oBookStruct.Add(oBALConfImportSP.GetBookStructure(m_AssemblyName))

            Dim oBALConfigMultiempresa = New CLS_gConfigMultiempresa_BAL()
            oBookStruct.Add(oBALConfigMultiempresa.GetBookStructure(m_AssemblyName))

            'Bitacora de Importacion 
            Dim oBALBitacoraImportacion = New CLS_BitacoraImportacion_BAL()
            oBookStruct.Add(oBALBitacoraImportacion.GetBookStructure(m_AssemblyName))

            'Bitacora Multiempresa
            Dim oBALBitacoraMultiEmp = New Multiempresa.CLS_BitacoraMultiempresa_BAL()
            oBookStruct.Add(oBALBitacoraMultiEmp.GetBookStructure(m_AssemblyName))

            'Vales de Despensa
            Dim oBALValesDespensa = New Complementos.CLS_ValesDeDespensa_BAL()
            oBookStruct.Add(oBALValesDespensa.GetBookStructure(m_AssemblyName))

            Dim oBALgAddendaNumOrden = New CLS_AddendaNumOrden_BAL()
            oBookStruct.Add(oBALgAddendaNumOrden.GetBookStructure(m_AssemblyName))

            '-------------------------------------------DIOT--
            'Datos Generales DIOT
            Dim oBALDatosGenerales = New DIOT.CLS_DatosGenerales_BAL()
            ' From here to the product-tax entry, each structure comes from a class in the DIOT
            ' namespace, one Add per class.
            oBookStruct.Add(oBALDatosGenerales.GetBookStructure(m_AssemblyName))

            'TransporteMercancias DIOT
            Dim oBALTransporteMercancias = New DIOT.CLS_TransporteMercancias_BAL()
            oBookStruct.Add(oBALTransporteMercancias.GetBookStructure(m_AssemblyName))

            'Guias DIOT
            Dim oBALGuias = New DIOT.CLS_Guias_BAL()
            oBookStruct.Add(oBALGuias.GetBookStructure(m_AssemblyName))

            'Contenedores DIOT
            Dim oBALContenedores = New DIOT.CLS_Contenedores_BAL()
            oBookStruct.Add(oBALContenedores.GetBookStructure(m_AssemblyName))

            'Facturas DIOT
            Dim oBALFacturas = New DIOT.CLS_Facturas_BAL()
            oBookStruct.Add(oBALFacturas.GetBookStructure(m_AssemblyName))

            'FechaPedimento DIOT
            Dim oBALFechaPedimento = New DIOT.CLS_FechaPedimento_BAL()
            oBookStruct.Add(oBALFechaPedimento.GetBookStructure(m_AssemblyName))

            'CasosPedimento DIOT
            Dim oBALCasosPedimento = New DIOT.CLS_CasosPedimento_BAL()
            oBookStruct.Add(oBALCasosPedimento.GetBookStructure(m_AssemblyName))

            'CuentasAduanerasGarantia DIOT
            Dim oBALCuentasAduanerasGarantia = New DIOT.CLS_CuentasAduanerasGarantia_BAL()
            oBookStruct.Add(oBALCuentasAduanerasGarantia.GetBookStructure(m_AssemblyName))

            'TasasPedimento DIOT
            Dim oBALTasasPedimento = New DIOT.CLS_TasasPedimento_BAL()
            oBookStruct.Add(oBALTasasPedimento.GetBookStructure(m_AssemblyName))

            'ContribucionesPedimento DIOT
            Dim oBALContribucionesPedimento = New DIOT.CLS_ContribucionesPedimento_BAL()
            oBookStruct.Add(oBALContribucionesPedimento.GetBookStructure(m_AssemblyName))

            'ObservacionesPedimento DIOT
            Dim oBALObservacionesPedimento = New DIOT.CLS_ObservacionesPedimento_BAL()
            oBookStruct.Add(oBALObservacionesPedimento.GetBookStructure(m_AssemblyName))

            'DescargoMercancias DIOT
            Dim oBALDescargoMercancias = New DIOT.CLS_DescargoMercancias_BAL()
            oBookStruct.Add(oBALDescargoMercancias.GetBookStructure(m_AssemblyName))

            'DestinatariosMercancia DIOT
            Dim oBALDestinatariosMercancia = New DIOT.CLS_DestinatariosMercancia_BAL()
            oBookStruct.Add(oBALDestinatariosMercancia.GetBookStructure(m_AssemblyName))

            'Partidas DIOT
            Dim oBALPartidas = New DIOT.CLS_Partidas_BAL()
            oBookStruct.Add(oBALPartidas.GetBookStructure(m_AssemblyName))

            'Mercancias DIOT
            Dim oBALMercancias = New DIOT.CLS_Mercancias_BAL()
            oBookStruct.Add(oBALMercancias.GetBookStructure(m_AssemblyName))

            'Permisos DIOT
            Dim oBALPermisos = New DIOT.CLS_Permisos_BAL()
            oBookStruct.Add(oBALPermisos.GetBookStructure(m_AssemblyName))

            'IdentificadoresNivelPartida DIOT
            Dim oBALIdentificadoresNivelPartida = New DIOT.CLS_IdentificadoresNivelPartida_BAL()
            oBookStruct.Add(oBALIdentificadoresNivelPartida.GetBookStructure(m_AssemblyName))

            'CuentasAduanerasGarantiaPedimento DIOT
            Dim oBALCuentasAduanerasGarantiaPedimento = New DIOT.CLS_CuentasAduanerasGarantiaPedimento_BAL()
            oBookStruct.Add(oBALCuentasAduanerasGarantiaPedimento.GetBookStructure(m_AssemblyName))

            'TasasNivelPartida DIOT
            Dim oBALTasasNivelPartida = New DIOT.CLS_TasasNivelPartida_BAL()
            oBookStruct.Add(oBALTasasNivelPartida.GetBookStructure(m_AssemblyName))

            'ContribucionesNivelPartida DIOT
            Dim oBALContribucionesNivelPartida = New DIOT.CLS_ContribucionesNivelPartida_BAL()
            oBookStruct.Add(oBALContribucionesNivelPartida.GetBookStructure(m_AssemblyName))

            'ObservacionesNivelPartida DIOT
            Dim oBALObservacionesNivelPartida = New DIOT.CLS_ObservacionesNivelPartida_BAL()
            oBookStruct.Add(oBALObservacionesNivelPartida.GetBookStructure(m_AssemblyName))

            'Rectificaciones DIOT
            Dim oBALRectificaciones = New DIOT.CLS_Rectificaciones_BAL()
            oBookStruct.Add(oBALRectificaciones.GetBookStructure(m_AssemblyName))

            'DiferenciasContribucionesPedimento DIOT
            Dim oBALDiferenciasContribucionesPedimento = New DIOT.CLS_DiferenciasContribucionesPedimento_BAL()
            oBookStruct.Add(oBALDiferenciasContribucionesPedimento.GetBookStructure(m_AssemblyName))

            'IncidenciasReconocimientoAduanero DIOT
            Dim oBALIncidenciasReconocimientoAduanero = New DIOT.CLS_IncidenciasReconocimientoAduanero_BAL()
            oBookStruct.Add(oBALIncidenciasReconocimientoAduanero.GetBookStructure(m_AssemblyName))

            'SeleccionAutomatizada DIOT
            Dim oBALSeleccionAutomatizada = New DIOT.CLS_SeleccionAutomatizada_BAL()
            oBookStruct.Add(oBALSeleccionAutomatizada.GetBookStructure(m_AssemblyName))

            'Resumen DIOT
            Dim oBALResumen = New DIOT.CLS_Resumen_BAL()
            oBookStruct.Add(oBALResumen.GetBookStructure(m_AssemblyName))

            'Impuesto Producto 
            Dim oBALImpuestoProducto = New CLS_ImpuestoProducto_BAL()
            oBookStruct.Add(oBALImpuestoProducto.GetBookStructure(m_AssemblyName))

            ' Cuentas para terceros
            Dim oBALCuentasTerceros = New DIOT.CLS_CuentasTerceros_BAL()
            oBookStruct.Add(oBALCuentasTerceros.GetBookStructure(m_AssemblyName))

            ' The caller receives this new list; nothing in this class holds a reference to it
            ' afterwards.
            Return oBookStruct
        End Function


        ''' <summary>
        ''' Devuelve la descripción del Assembly
        ''' </summary>
        ''' <returns>Cadena de texto</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetAssemblyDescription() As String
            Return String.Empty
        End Function

        ''' <summary>
        ''' Devuelve el ícono que se utiliza en el estructura
        ''' </summary>
        ''' <returns>Imagen</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetAssemblyIcon() As Drawing.Image
            ' No icon is provided for this assembly; callers receive Nothing and must handle that.
            Return Nothing
        End Function

        ''' <summary>
        ''' Devuelve el nombre del assembly
        ''' </summary>
        ''' <returns>Cadena de texto</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetAssemblyName() As String
            Return m_AssemblyName
        End Function

        ''' <summary>
        ''' Obtiene la url principal del assembly
        ''' </summary>
        ''' <returns>Cadena de texto</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetAssemblyUrl() As String
            Return String.Empty
        End Function

#Region "Initial Registers"

#Region "Menu"
        Private Sub CreateMenus()
            Try
                ' The filter entity selects menu rows whose ProgramCode is this assembly and whose
                ' ParentId is 0. Every caption lookup below searches only the list FindBy returns
                ' here.
                Dim oMenuFrame As New CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo
                Dim oMenus As CoreFoundation.Estuder.BusinessLayer.CLS_MENU
                Dim oMenuList As List(Of CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo)
                oMenuFrame.ProgramCode = m_AssemblyName
                oMenuFrame.ParentId = 0
                oMenus = New CoreFoundation.Estuder.BusinessLayer.CLS_MENU
                ' Snapshot taken once. Items created later in this method are not added to it,
                ' because oMenuList is never passed to CLS_MENU. On a first run, a caption
                ' repeated under two parents, such as "Comprobantes Emitidos" under Reportes and
                ' Centro de Costos, creates two rows. On later runs, both calls resolve to the
                ' first row in the snapshot with that caption.
                oMenuList = oMenus.FindBy(oMenuFrame)
                Dim oRptBal As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
                Dim oBook As New CoreFoundation.eBook.BusinessLayer.CLS_Book
                Dim oSubSet As New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_SubSet
                ' The Integrador config entity is loaded up front because its Id becomes the
                ' "ID=n" parameter of the "Importador Generico" option below.
                Dim oIntegrador As CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_IntegradorConfigInfo = New eBook.BusinessLayer.InternalBooks.CLS_IntegradorConfigBAL().GetEntityObject(eBook.m_InternalBook_Integrador)
                Dim prevId As Integer
                ' Root item under ParentId 0, captioned with the assembly name. Every other item
                ' hangs from prevId or from one of its descendants.
                prevId = CreateMenuItem(oMenus, oMenuList, 0, m_AssemblyName, String.Empty, m_AssemblyName)

                ' Captura sits under the root and Reportes under Captura. Each call returns either
                ' the existing id from the snapshot or the id CLS_MENU returns on insert, and that
                ' id becomes the parent argument of the next level.
                Dim menuCaptura As Integer = CreateMenuItem(oMenus, oMenuList, prevId, "Captura", String.Empty, m_AssemblyName)
                Dim menuReportes As Integer = CreateMenuItem(oMenus, oMenuList, menuCaptura, "Reportes", String.Empty, m_AssemblyName)

                ' This is the string overload: option type "WindowsUI", the Frm_gComprobante
                ' button panel name as assembly path, a parameter string, and the resource image
                ' converted to PNG bytes as the icon.
                CreateMenuOption(oMenus, oMenuList, menuReportes, "Comprobantes Emitidos", String.Empty, "WindowsUI", String.Format("{0}", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName), "Registrar Comprobantes", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.document_1, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuReportes, "Recepcion de Pagos Emitidos", String.Empty, "WindowsUI", String.Format("{0}", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName), "Registrar Pago Emitido", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.PaymentMade, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuReportes, "Pagos Emitidos Generica", String.Empty, "WindowsUI", String.Format("{0}", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName), "Pago por Emitir", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Suppliers_Payment_white1, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                ' Centro de Costos is a sibling of Reportes under Captura, and several of its
                ' options reuse Reportes captions. For how those repeats resolve, see the snapshot
                ' rule above.
                Dim menuCentroCostos As Integer = CreateMenuItem(oMenus, oMenuList, menuCaptura, "Centro de Costos", String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuCentroCostos, "Comprobantes Emitidos", String.Empty, "WindowsUI", String.Format("{0}", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName), "Registrar Comprobantes", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.document_1, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuCentroCostos, "Recepcion de Pagos Emitidos", String.Empty, "WindowsUI", String.Format("{0}", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName), "Registrar Pago Emitido", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.PaymentMade, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                ' These captions come from the Frm_gComprobante PPD and PUE constants. The same
                ' constants name the ribbon items and the payment subsets, so all three places
                ' stay aligned when the constants change.
                CreateMenuOption(oMenus, oMenuList, menuCentroCostos, Forms.Frm_gComprobante.GenericosClaveMetodoPagoPUE, String.Empty, "WindowsUI", "", "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Payment_White, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuCentroCostos, Forms.Frm_gComprobante.GenericosClaveMetodoPagoPPD, String.Empty, "WindowsUI", "", "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Payment_White, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                ' Uses the "Integrador" option type with the internal Integrador book name as
                ' path. Worked example: an Integrador config whose Id is 5 produces the parameter
                ' string "ID=5".
                CreateMenuOption(oMenus, oMenuList, menuCentroCostos, "Importador Generico", String.Empty, "Integrador", eBook.m_InternalBook_Integrador, String.Format("ID={0}", oIntegrador.Id.ToString()), PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Payment_White, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)

                'Menu Centro de Costos
                CreateMenuOption(oMenus, oMenuList, menuCentroCostos, "Saldos de Centro de Costos", String.Empty, "WindowsUI", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName, "Registrar Pago", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Sync_White, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                ' Same parent and option type as the line above; the caption is the value the
                ' snapshot lookup compares against.
                CreateMenuOption(oMenus, oMenuList, menuCentroCostos, "", String.Empty, "WindowsUI", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName, "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Sync_White, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuCentroCostos, "", String.Empty, "WindowsUI", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName, "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Sync_White, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)

                ' A second child item under Captura, with its own single option below.
                Dim menuCaptura2 As Integer = CreateMenuItem(oMenus, oMenuList, menuCaptura, "", String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuCaptura2, "", String.Empty, "WindowsUI", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName, "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Store, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)

                ' menuGrupo1, menuGrupo2 and menuGrupo3 hang directly from the root, alongside
                ' Captura. The A and B items are one level deeper.
                Dim menuGrupo1 As Integer = CreateMenuItem(oMenus, oMenuList, prevId, "", String.Empty, m_AssemblyName)
                Dim menuGrupo1A As Integer = CreateMenuItem(oMenus, oMenuList, menuGrupo1, "", String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuGrupo1A, "", String.Empty, "WindowsUI", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName, "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.atm, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuGrupo1A, "", String.Empty, "WindowsUI", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName, "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Report_Details_white, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuGrupo1A, "", String.Empty, "WindowsUI", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName, "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Report_Details_white, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuGrupo1A, "", String.Empty, "WindowsUI", "", "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Report_Details_white, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuGrupo1A, "", String.Empty, "WindowsUI", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName, "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.app_order_status_delaying, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuGrupo1A, "", String.Empty, "WindowsUI", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName, "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.app_order_status_delaying, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuGrupo1A, "", String.Empty, "WindowsUI", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName, "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Storage, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuGrupo1A, "", String.Empty, "WindowsUI", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName, "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.XLS16x16_2, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuGrupo1A, "", String.Empty, "WindowsUI", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName, "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.XLS16x16_2, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuGrupo1A, "", String.Empty, "WindowsUI", "", "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Settings, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)

                ' In this group, options are attached both to menuGrupo2 itself and to its two
                ' sub-items, menuGrupo2A and menuGrupo2B.
                Dim menuGrupo2 As Integer = CreateMenuItem(oMenus, oMenuList, prevId, "", String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuGrupo2, "", String.Empty, "WindowsUI", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName, "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.folder_blue, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                Dim menuGrupo2A As Integer = CreateMenuItem(oMenus, oMenuList, menuGrupo2, "", String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuGrupo2A, "", String.Empty, "WindowsUI", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName, "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.folder_blue, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuGrupo2A, "", String.Empty, "WindowsUI", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName, "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.folder_blue, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                Dim menuGrupo2B As Integer = CreateMenuItem(oMenus, oMenuList, menuGrupo2, "", String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuGrupo2B, "", String.Empty, "WindowsUI", "", "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.folder_blue, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuGrupo2, "", String.Empty, "WindowsUI", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName, "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Sync_White, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuGrupo2, "", String.Empty, "WindowsUI", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName, "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Sync_White, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuGrupo2, "", String.Empty, "WindowsUI", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName, "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Sync_White, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuGrupo2, "", String.Empty, "WindowsUI", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName, "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Sync_White, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuGrupo2, "", String.Empty, "WindowsUI", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName, "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Sync_White, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuGrupo2, "", String.Empty, "WindowsUI", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName, "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Sync_White, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuGrupo2, "", String.Empty, "WindowsUI", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName, "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Sync_White, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuGrupo2, "", String.Empty, "WindowsUI", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName, "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Sync_White, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuGrupo2, "", String.Empty, "WindowsUI", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName, "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Sync_White, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuGrupo2, "", String.Empty, "WindowsUI", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName, "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Sync_White, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)
                CreateMenuOption(oMenus, oMenuList, menuGrupo2, "", String.Empty, "WindowsUI", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName, "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Sync_White, Drawing.Imaging.ImageFormat.Png), String.Empty, m_AssemblyName)

                Dim menuGrupo3 As Integer = CreateMenuItem(oMenus, oMenuList, prevId, "", String.Empty, m_AssemblyName)
                ' Passes Nothing as the icon, unlike every other option here, which passes PNG
                ' bytes.
                CreateMenuOption(oMenus, oMenuList, menuGrupo3, "", String.Empty, "WindowsUI", Forms.Frm_gComprobante.m_WindowsUIButtonPanelName, "", Nothing, String.Empty, m_AssemblyName)

                ' Runs only after every menu row above has been looked up or created.
                FixMenuOptions()
            Catch ex As Exception
                ' Only the message text of the inner failure is kept in the rethrown exception.
                Throw New Exception(ex.Message)
            End Try
        End Sub

        Private Sub FixMenuOptions()
            Try
                Dim sbQuery As New Text.StringBuilder("")
                sbQuery.AppendLine()
                sbQuery.AppendLine("")
                ' Executed directly against the Estuder connection string, not through the
                ' connections object opened by ExecuteAssemblyBookStructure.
                PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(sbQuery.ToString(), PROCNASA.GLOBAL.CONFIG.EstuderConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("", ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Returns True after installation; every failure is turned into an exception that names
        ''' the path, so the function never returns False.
        ''' </summary>
        Private Function DefaultDataBase() As Boolean
            Dim strCommand As String = "Resguardar Base de Datos"
            Dim strRutaActualApp As String
            ' Built from Environment.CurrentDirectory, the process working directory, which need
            ' not be the executable's folder. The file name has no extension.
            strRutaActualApp = IO.Path.Combine(Environment.CurrentDirectory, strCommand)
            Try
                ' The resource image is written only if no file exists at the path, so an existing
                ' file, whatever its content, is kept and reused.
                If Not IO.File.Exists(strRutaActualApp) Then
                    Dim bytes As Byte()
                    bytes = PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Save, System.Drawing.Imaging.ImageFormat.Png)
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(strRutaActualApp, bytes)

                End If

                Dim oConfig As New CoreFoundation.Estuder.BusinessLayer.CLS_ClientConfiguration
                ' Called on every run, including when the file already existed.
                oConfig.InstallBackgroundImage(strRutaActualApp)
                Return True

            Catch ex As Exception
                Throw New Exception(String.Format("No se pudo instalar el comando de resguardo {0}, {1}", strRutaActualApp, ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Overload taking prepared entity objects. The caption used for the lookup is
        ''' MenuConfig.OptionName, and both entities are passed on only when no existing row
        ''' matches.
        ''' </summary>
        Public Function CreateMenuItem(ByVal MenuBAL As CoreFoundation.Estuder.BusinessLayer.CLS_MENU,
                                       ByVal Menus As List(Of CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo),
                                       ByVal MenuConfig As CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo,
                                       ByVal OptionConfig As CoreFoundation.Estuder.EntityObjects.CLS_MenuOptionInfo) As Integer
            ' Any id greater than 0 counts as found; MenuFindOptionId returns 0 for both an empty
            ' list and no match.
            Dim id As Integer = MenuFindOptionId(MenuConfig.OptionName, Menus)
            If id > 0 Then
                Return id
            Else
                Return MenuBAL.CreateMenuItem(MenuConfig, OptionConfig)
            End If
        End Function

        ''' <summary>
        ''' The id it returns is used as ParentId by later calls, so callers build the tree
        ''' top-down: each parent is created or found before its children.
        ''' </summary>
        Public Function CreateMenuItem(ByVal MenuBAL As CoreFoundation.Estuder.BusinessLayer.CLS_MENU,
                                       ByVal Menus As List(Of CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo),
                                       ByVal ParentId As Integer, ByVal Caption As String,
                                       ByVal Description As String, ByVal ProgramCode As String) As Integer
            ' Matching is by caption alone, not by parent. A caption already present anywhere in
            ' the snapshot returns that row's id even when ParentId differs.
            Dim id As Integer = MenuFindOptionId(Caption, Menus)
            If id > 0 Then
                Return id
            Else
                Return MenuBAL.CreateMenuItem(ParentId, Caption, Description, ProgramCode)
            End If
        End Function

        ''' <summary>
        ''' Integer-id overload. It applies the same caption-only lookup before delegating to
        ''' CLS_MENU.
        ''' </summary>
        Public Function CreateMenuOption(ByVal MenuBAL As CoreFoundation.Estuder.BusinessLayer.CLS_MENU,
                                         ByVal Menus As List(Of CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo),
                                         ByVal ParentId As Integer, ByVal Caption As String, ByVal Description As String,
                                         ByVal OptionType As String, ByVal OptionId As Integer, ByVal Icon As Byte(),
                                         ByVal UrlDocumentation As String, ByVal ProgramCode As String) As Integer
            Dim id As Integer = MenuFindOptionId(Caption, Menus)
            If id > 0 Then
                Return id
            Else
                Return MenuBAL.CreateMenuOption(ParentId, Caption, Description, OptionType, OptionId, Icon, UrlDocumentation, ProgramCode)
            End If
        End Function

        ''' <summary>
        ''' String overload used by CreateMenus. AssemblyPath and Parameters are handed to CLS_MENU
        ''' unchanged when no row matches the caption.
        ''' </summary>
        Public Function CreateMenuOption(ByVal MenuBAL As CoreFoundation.Estuder.BusinessLayer.CLS_MENU,
                                         ByVal Menus As List(Of CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo),
                                         ByVal ParentId As Integer, ByVal Caption As String, ByVal Description As String,
                                         ByVal OptionType As String, ByVal AssemblyPath As String, ByVal Parameters As String,
                                         ByVal Icon As Byte(), ByVal UrlDocumentacion As String, ByVal ProgramCode As String) As Integer
            Dim id As Integer = MenuFindOptionId(Caption, Menus)
            If id > 0 Then
                Return id
            Else
                Return MenuBAL.CreateMenuOption(ParentId, Caption, Description, OptionType, AssemblyPath, Parameters, Icon, UrlDocumentacion, ProgramCode)
            End If
        End Function

        ''' <summary>
        ''' Returns the Id of the first entry whose OptionName equals the given name under VB's =
        ''' string comparison, or 0 when Menus is Nothing or nothing matches.
        ''' </summary>
        Public Function MenuFindOptionId(ByVal OptionName As String,
                                         ByVal Menus As List(Of CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo)) As Integer
            If Menus IsNot Nothing Then
                ' List.Find stops at the first match, so when the snapshot holds several rows with
                ' the same OptionName, the earliest one wins.
                Dim menuFound As CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo = Menus.Find(Function(menu) menu.OptionName = OptionName)
                If menuFound IsNot Nothing Then
                    Return menuFound.Id
                End If
            End If
            Return 0
        End Function
#End Region

#Region "RibbonBar"
        Private Sub CreateRibbonConfiguration()
            Dim ribbonBal As New CoreFoundation.Estuder.BusinessLayer.CLS_RibbonConfiguration
            ' Loaded once, before the Try. Every parent, page and option lookup in this method
            ' searches this same table, so a failure loading it escapes without the "[...]"
            ' wrapping in the Catch below.
            Dim dtRibbonConfig As DataTable = ribbonBal.GetSimpleTable()
            Try
                ' The parent's description is the assembly name. Its id is reused as the ParentId
                ' of every page created below.
                Dim ParentId As Integer = CreateRibbonParent(m_AssemblyName, ribbonBal, dtRibbonConfig)
                ' Must run before the pages are looked up. It rewrites ProgramCode on this
                ' parent's child rows in the in-memory table, so the following lookups, which
                ' filter on ProgramCode, find existing pages instead of inserting duplicates.
                RibbonFixProgramCode(ParentId, dtRibbonConfig)
                Dim pageId As Integer
                ' Each page is created or found, then handed a list of option captions. Every
                ' caption must already exist as a menu option, or CreateRibbonOptions throws.
                pageId = CreateRibbonPage("", ParentId, ribbonBal, dtRibbonConfig)
                Dim itemsToAdd As List(Of String) = New List(Of String)
                itemsToAdd.Add("Pagos Emitidos Generica")
                itemsToAdd.Add("")
                itemsToAdd.Add("")
                itemsToAdd.Add("")
                itemsToAdd.Add("")
                itemsToAdd.Add("")
                CreateRibbonOptions(itemsToAdd, pageId, ribbonBal, dtRibbonConfig)

                pageId = CreateRibbonPage("", ParentId, ribbonBal, dtRibbonConfig)
                itemsToAdd = New List(Of String)
                itemsToAdd.Add("")
                itemsToAdd.Add("")
                itemsToAdd.Add("")
                itemsToAdd.Add("")
                CreateRibbonOptions(itemsToAdd, pageId, ribbonBal, dtRibbonConfig)

                pageId = CreateRibbonPage("", ParentId, ribbonBal, dtRibbonConfig)
                itemsToAdd = New List(Of String)
                itemsToAdd.Add("")
                CreateRibbonOptions(itemsToAdd, pageId, ribbonBal, dtRibbonConfig)

                ' The Captura page reuses the same Frm_gComprobante PPD and PUE constants that
                ' CreateMenus registered as option captions, so the two stay matched.
                pageId = CreateRibbonPage("Captura", ParentId, ribbonBal, dtRibbonConfig)
                itemsToAdd = New List(Of String)
                itemsToAdd.Add(Forms.Frm_gComprobante.GenericosClaveMetodoPagoPUE)
                itemsToAdd.Add(Forms.Frm_gComprobante.GenericosClaveMetodoPagoPPD)
                itemsToAdd.Add("Importador Generico")
                itemsToAdd.Add("Saldos de Centro de Costos")
                itemsToAdd.Add("")
                itemsToAdd.Add("")
                CreateRibbonOptions(itemsToAdd, pageId, ribbonBal, dtRibbonConfig)

            Catch ex As Exception
                ' Any failure in the ribbon helpers, including a caption missing from the option
                ' table, surfaces with only its message.
                Throw New Exception(ex.Message)
            End Try
        End Sub
#End Region

        ''' <summary>
        ''' Seeds default rows for origins, voucher types, general configuration and groupings. It
        ''' runs before VerifyDefaultStore and the subset step, which come after it in
        ''' ExecuteAssemblyBookStructure.
        ''' </summary>
        Private Sub InsertDefaultData()
            Dim ogOrigen As New CLS_gOrigen
            ogOrigen.FillDefaulDataBase()
            Dim ogTipoComprobante As New CLS_gTipoComprobante
            ogTipoComprobante.FillDefaulDataBase()
            Dim oGeneralConfig As New CLS_GeneralConfigBAL
            oGeneralConfig.FillDefaulDataBase()
            Dim oAgrupacion As New CLS_AgrupacionesBAL
            oAgrupacion.FillDefaulDataBase()
        End Sub

        Private Sub InsertInternalSubsets()
            Try
                Dim oBALBitacora As New CLS_BitacoraBAL
                ' Each GetOrCreate call returns an existing subset when one is found and creates
                ' it otherwise; the argument 0 is passed as the calls require.
                oBALBitacora.GetOrCreateBitacoraSubset(0)

                Dim oClientsBAL As New CLS_AdditionalComponentsBAL.eClient()
                oClientsBAL.GetOrCreateDefaultSubset()

                Dim oProductsBAL As New CLS_AdditionalComponentsBAL.eProduct()
                oProductsBAL.GetOrCreateDefaultSubset()

                Dim oSupplierBAL As New CLS_AdditionalComponentsBAL.eSupplier()
                oSupplierBAL.GetOrCreateDefaultSubset()

                Dim oProductSupplierBAL As New CLS_AdditionalComponentsBAL.eProductSupplier()
                oProductSupplierBAL.GetOrCreateDefaultSubset()

                Dim oTrabajadorBAL As New CLS_AdditionalComponentsBAL.eTrabajador()
                oTrabajadorBAL.GetOrCreateDefaultSubset()

                Dim oProductTrabajadorBAL As New CLS_AdditionalComponentsBAL.eProductTrabajador()
                oProductTrabajadorBAL.GetOrCreateDefaultSubset()

                'RecepcionPagos
                Dim oBALRecepcionPagosBAL As New Complementos.CLS_RecepcionPagosBAL
                ' Two generic payment subsets are built, one keyed on the PPD constant and one on
                ' the PUE constant. Their Ids are needed immediately below, so these calls must
                ' succeed before buttons can be attached.
                Dim oCubeComprobantes = oBALRecepcionPagosBAL.GetOrCreateSubsetGenericPagosProveedoresClientes(0,
                                                                                                               Forms.Frm_gComprobante.GenericosClaveMetodoPagoPPD)

                Dim oCubeComprobantesPue = oBALRecepcionPagosBAL.GetOrCreateSubsetGenericPagosProveedoresClientes(0,
                                                                                                               Forms.Frm_gComprobante.GenericosClaveMetodoPagoPUE)
                ' Visual buttons are added to each of the two subsets by the Id just returned;
                ' reordering these after the creation calls would leave no Id to pass.
                oBALRecepcionPagosBAL.AddBotonesVisualesToSubsetPagosProveedoresClientes(oCubeComprobantes.Id, 0)
                oBALRecepcionPagosBAL.AddBotonesVisualesToSubsetPagosProveedoresClientes(oCubeComprobantesPue.Id, 0)

                ''BITÁCORA MULTIEMPRESA
                Dim oBALBitacoraMultiempresa As New Multiempresa.CLS_BitacoraMultiempresa_BAL
                ' The multi-company log subset is created last in this method.
                oBALBitacoraMultiempresa.GetOrCreateSubsetGenericBitacoraMultiempresa()

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Not wrapped in Try, so any failure propagates unchanged to ExecuteAssemblyBookStructure
        ''' and triggers the rollback there.
        ''' </summary>
        Private Sub VerifyDefaultStore()
            Dim oPrintFormat As New CLS_gComprobanteBAL
            ' Default print formats for vouchers and receipts are ensured first.
            oPrintFormat.GetOrCreateDefaultFormatPrint()

            Dim oReciboBAL As New CLS_ReciboBAL
            oReciboBAL.GetOrCreateDefaultFormatPrint()

            Dim oBALgMaestras As New CLS_gMaestraBAL
            ' Monthly, yearly and cancelled-voucher summaries, plus the generic payments object,
            ' are ensured before the field-name-driven reports.
            oBALgMaestras.GetOrCreateResumenMensual()
            oBALgMaestras.GetOrCreateResumenAnual()
            oBALgMaestras.GetOrCreateResumenMensualCancelados()
            oBALgMaestras.GetOrCreateGetGenericPayments(0)

            ' These FieldNames objects are created once and shared by every report call below.
            ' Each call receives the subset of them it needs.
            Dim oFieldNames As CLS_gMaestraInfo.FieldNames = New CLS_gMaestraInfo.FieldNames()
            Dim oFieldNamesComprobante As CLS_gComprobanteInfo.FieldNames = New CLS_gComprobanteInfo.FieldNames
            Dim oFieldNamesConceptos As CLS_gComprobanteDetalleInfo.FieldNames = New CLS_gComprobanteDetalleInfo.FieldNames
            Dim ofieldNamesRecibo As CLS_ReciboInfo.FieldNames = New CLS_ReciboInfo.FieldNames
            Dim oFieldNamesPago As CLS_Pago.FieldNames = New CLS_Pago.FieldNames
            Dim oFieldNamesDocto As CLS_DoctoRelacionado.FieldNames = New CLS_DoctoRelacionado.FieldNames

            oBALgMaestras.GetOrCreateGetGenericRecibosDuplicados(0, oFieldNames, oFieldNamesComprobante, ofieldNamesRecibo)
            oBALgMaestras.GetOrCreateGetGenericGetNominaExcel(0, oFieldNames, oFieldNamesComprobante, ofieldNamesRecibo)
            ' Called twice with identical field-name arguments, differing only in the PPD or PUE
            ' key. The same pairing repeats for GetOrCreateGenericFacturasPagosProveedoresClientes
            ' further down.
            oBALgMaestras.GetOrCreateGenericPagosProveedoresClientes(0, Forms.Frm_gComprobante.GenericosClaveMetodoPagoPPD, oFieldNames, oFieldNamesPago, oFieldNamesDocto)
            oBALgMaestras.GetOrCreateGenericPagosProveedoresClientes(0, Forms.Frm_gComprobante.GenericosClaveMetodoPagoPUE, oFieldNames, oFieldNamesPago, oFieldNamesDocto)
            oBALgMaestras.GetOrCreateResumenAnualPagosG()
            ' Most calls in this run pass 0 as their first argument together with the shared
            ' field-name objects.
            oBALgMaestras.GerCreateGenericComprobantes(0, oFieldNames, oFieldNamesComprobante)
            oBALgMaestras.GetOrCreateGetReporteFacturasDetallado(0, oFieldNames, oFieldNamesComprobante, oFieldNamesConceptos)
            oBALgMaestras.GetOrCreateGetReporteFacturasResumen(0, oFieldNames, oFieldNamesComprobante)
            oBALgMaestras.GetOrCreateGetReporteGetVentasCliente_100(0, oFieldNames, oFieldNamesComprobante)
            oBALgMaestras.GetOrCreateGetReporteGetComprasProveedor_100(0, oFieldNames, oFieldNamesComprobante)
            oBALgMaestras.GetOrCreateGetReporteGetComprasProducto_100(0, oFieldNames, oFieldNamesComprobante, oFieldNamesConceptos)
            oBALgMaestras.GetOrCreateGetReporteGetVentasProducto_100(0, oFieldNames)
            oBALgMaestras.GetOrCreateGetReporteGetFacturasDuplicadas(0, oFieldNames)
            oBALgMaestras.GetOrCreateGetReporteVentasAnualGeneric(0, oFieldNames, oFieldNamesComprobante)
            oBALgMaestras.GetOrCreateGetReporteComprasAnualGeneric(0, oFieldNames, oFieldNamesComprobante)
            oBALgMaestras.GetOrCreateReportVentasCliente8020Generic(0, oFieldNames)
            oBALgMaestras.GetOrCreateReportComprasProveedores8020Generic(0, oFieldNames, oFieldNamesComprobante)
            oBALgMaestras.GetOrCreateReportComprasProductos8020Generic(0, oFieldNames, oFieldNamesComprobante, oFieldNamesConceptos)
            oBALgMaestras.GetOrCreateReportIngresosVsEgresosGeneric(0)
            oBALgMaestras.GetOrCreateReportVentasProducto8020Generic(0, oFieldNames, oFieldNamesConceptos)
            oBALgMaestras.GetOrCreateReportProductsAnual2Generic(0, oFieldNames, oFieldNamesComprobante, oFieldNamesConceptos)
            ' Builds the client and supplier cube from the gMaestra field names only.
            oBALgMaestras.GetCreateClientSupplierCube(0, oFieldNames)
            oBALgMaestras.GetOrCreateReportDashBoardEmpresasVsSATAnual()
            oBALgMaestras.GetOrCreateGenericFacturasPagosProveedoresClientes(0, Forms.Frm_gComprobante.GenericosClaveMetodoPagoPPD, oFieldNames, oFieldNamesPago, oFieldNamesDocto)
            oBALgMaestras.GetOrCreateGenericFacturasPagosProveedoresClientes(0, Forms.Frm_gComprobante.GenericosClaveMetodoPagoPUE, oFieldNames, oFieldNamesPago, oFieldNamesDocto)


            'Bitacora de Importacion 
            Dim blBitacoraImportacion = New CLS_BitacoraImportacion_BAL()
            ' Report objects for the import log and for the multi-company log header and detail
            ' follow the gMaestra reports.
            blBitacoraImportacion.GetOrCreateReporteBitacora()

            'Bitacora Multiempresa
            Dim blBitacoraMulti = New Multiempresa.CLS_BitacoraMultiempresa_BAL()
            blBitacoraMulti.GetOrCreateReporteBitacoraEnc()
            blBitacoraMulti.GetOrCreateReporteBitacoraDet()

            'DIOT
            Dim blDIOT = New DIOT.CLS_DIOT_BAL()
            ' Prepares the DIOT invoice, payment and customs-entry reports.
            blDIOT.GetFacturasDIOT()
            blDIOT.GetPayments()
            blDIOT.GetOrCreateReportPedimentosPartidas()

            '-------------------------SPs para Pagos 
            oBALgMaestras.GetOrCreateGetGenericGetNomina(0, oFieldNames, oFieldNamesComprobante, ofieldNamesRecibo)
            ' Payroll objects are created last, after the DIOT reports, from the same shared
            ' field-name instances.
            oBALgMaestras.GetOrCreateGetGenericGetNominaExcelRFC(0, oFieldNames, oFieldNamesComprobante, ofieldNamesRecibo)

        End Sub

        ''' <summary>
        ''' Both verifications run in order. A failure in the receipt check skips the DIOT check,
        ''' and either failure is reported with the "Verificando SP" prefix.
        ''' </summary>
        Private Sub VerifyDefaultStoredProcedures()
            Try
                'Verificamos si se encuentra instalado el SP de 'GetRecibosNomina_SP' con la finalidad de poder recuperar las carcteristicas del recibo de nomina en SAC
                Dim oReciboBAL As New CLS_ReciboBAL
                ' Checks that the receipt-related stored procedure is installed, installing it
                ' otherwise.
                oReciboBAL.VerifyDefaultStored()

                'Verificamos si se encuentra instalado el SP relacionado a los reportes DIOT
                Dim objDiotBal As New DIOT.CLS_DIOT_BAL()
                objDiotBal.VerifyDefaultStoredProcedures()

            Catch ex As Exception
                ' Prefixes the inner message so the caller's Catch, which keeps only messages,
                ' still shows which step failed.
                Throw New Exception(String.Format("Verificando SP, {0}", ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Verifica si las funciones del sistema estan instaladas, de lo contrario, las genera.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub VerifyFunctions()
            ' Receipt functions are verified before gMaestra functions, and there is no local Try:
            ' a failure in the first skips the second and propagates as is.
            Dim oReciboBAL As New CLS_ReciboBAL
            oReciboBAL.VerifyDefaultFunctions()

            Dim oBALgMaestras As New CLS_gMaestraBAL
            oBALgMaestras.VerifyDefaultFunctions()
        End Sub

        ''' <summary>
        ''' Ensures the default Integrador for clients, suppliers and employees, in that order. Each
        ''' call either finds the existing one or creates it.
        ''' </summary>
        Private Sub CreateDefaultStoreIndex()
            Dim BalClients As New eBook.BusinessLayer.DefaultBooks.Client
            BalClients.GetOrCreateDefaultIntegrador()
            Dim BalSuppliers As New eBook.BusinessLayer.DefaultBooks.CLS_SupplierBAL
            BalSuppliers.GetOrCreateDefaultIntegrador()
            Dim BalEmployees As New eBook.BusinessLayer.DefaultBooks.CLS_EmployeeBAL
            BalEmployees.GetOrCreateDefaultIntegrador()
        End Sub

        Private Sub InsertDefaultFunctionPrintFormat()
            Try
                ' Resolves the physical header table of the GENERAL library. It is later
                ' concatenated into the company query, so the value must be a valid table name.
                Dim dataSource As String = New eBOOK.DataLayer.CLS_MAESTRA().GetHeaderTableName(eBook.Data.SubNames.General)
                Dim companySQL As DataTable = Nothing

                ' Loads the print-format subset rows of the GENERAL book into HeaderTable. The
                ' loop edits those rows in memory, and Update writes them back once at the end.
                Dim objGeneral As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset = New CoreFoundation.eBook.BusinessLayer.CLS_BookDataset(eBook.Data.LibraryNames.GENERAL, m_subSet_FormatosImpresion)
                If objGeneral IsNot Nothing Then
                    If objGeneral.HeaderTable.Rows.Count > 0 Then
                        For Each row As DataRow In objGeneral.HeaderTable.Rows
                            ' Each print-format row holds a company id in the field named by
                            ' readField_FormatosImpresion_Id. CInt fails if that cell is DBNull,
                            ' which aborts the whole method.
                            Dim idCompany As Integer = CInt(row(readField_FormatosImpresion_Id))

                            ' Looks up one company per row by Id through the system connection
                            ' string. Worked example: a row whose id is 7 runs "SELECT * FROM
                            ' <header table> WHERE (Id = 7)".
                            companySQL = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("SELECT * FROM " & dataSource & " WHERE (Id = " & CStr(idCompany) & ")", PROCNASA.GLOBAL.CONFIG.SystemConnectionString.Trim())

                            ' Rows whose company lookup returns no rows keep their existing
                            ' function and company values.
                            If companySQL IsNot Nothing AndAlso companySQL.Rows.Count > 0 Then
                                Dim razonSocial As String = companySQL.Rows(0).Item("RazonSocial")
                                Dim idEntidadFiscal As Integer = companySQL.Rows(0).Item(BusinessLayer.DataTables.Fields.m_idEntidadFiscal)
                                ' The function number comes from GetDefaultFunctionPrint on the
                                ' company's legal name, and the company column is filled from the
                                ' fiscal entity id of the same record.
                                row(readField_FormatosImpresion_funcion) = GetDefaultFunctionPrint(razonSocial)
                                row(readField_FormatosImpresion_idEmpresa) = idEntidadFiscal
                            End If


                        Next

                        ' Called once after the loop, so all edited rows are written together. It
                        ' is skipped entirely when the subset has no rows.
                        objGeneral.Update()
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Maps a legal name to a print-function number. The name is upper-cased and trimmed first,
        ''' so letter case and surrounding spaces do not affect the match.
        ''' </summary>
        Private Function GetDefaultFunctionPrint(ByVal razonSocial As String) As Integer
            Try
                ' Select Case takes the first Case whose value matches and returns its number,
                ' from 1 to 12 in listing order.
                Select Case razonSocial.ToUpper().Trim()
                    Case ""
                        Return 1
                    Case ""
                        Return 2
                    Case ""
                        Return 3
                    Case ""
                        Return 4
                    Case ""
                        Return 5
                    Case ""
                        Return 6
                    Case ""
                        Return 7
                    Case ""
                        Return 8
                    Case ""
                        Return 9
                    Case ""
                        Return 10
                    Case ""
                        Return 11
                    Case ""
                        Return 12
                End Select
            Catch ex As Exception
                Throw ex
            End Try
            ' Reached when no Case matched; callers store this 0 as the function number.
            Return 0
        End Function

        ''' <summary>
        ''' Opens its own wait form, creates indexes, and closes the form in Finally. Since
        ''' SplashScreenManager.Default is shared, that close also ends the wait form opened by
        ''' ExecuteAssemblyBookStructure.
        ''' </summary>
        Private Sub VerifyDefaultIndexs()
            Try
                ' A second ShowForm call while the outer method's form may still be open; the
                ' final False keeps DevExpress from throwing in that case.
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(New System.Windows.Forms.Form(), GetType(CoreFoundation.WaitForm1), True, True, False)
                If DevExpress.XtraSplashScreen.SplashScreenManager.Default Is Nothing = False Then
                    If Not DevExpress.XtraSplashScreen.SplashScreenManager.Default.IsSplashFormVisible Then
                        DevExpress.XtraSplashScreen.SplashScreenManager.Default.ShowWaitForm()
                    End If
                    DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Configurando estructura...")
                End If
                Dim oBALgComprobante As New CLS_gComprobanteBAL
                ' Voucher indexes are created before receipt, summary and product indexes. Any
                ' failure stops the remaining index creation and is rethrown.
                oBALgComprobante.CreateIdgMaestraIndex()
                If DevExpress.XtraSplashScreen.SplashScreenManager.Default Is Nothing = False AndAlso DevExpress.XtraSplashScreen.SplashScreenManager.Default.IsSplashFormVisible Then
                    DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("")
                End If
                oBALgComprobante.CreateIndexComprobanteCFDIRelacionado()
                Dim oReciboBAL As New CLS_ReciboBAL
                oReciboBAL.CreateIdComprobanteIndex()
                oReciboBAL.CreateClaveNominaIndex()
                Dim oBALgMaestra As New CLS_gMaestraBAL
                Dim oProductBAL As New eBook.BusinessLayer.DefaultBooks.CLS_ProductBAL
                If DevExpress.XtraSplashScreen.SplashScreenManager.Default Is Nothing = False AndAlso DevExpress.XtraSplashScreen.SplashScreenManager.Default.IsSplashFormVisible Then
                    DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("")
                End If
                ' Each gMaestra index is preceded by a description update, guarded so it only
                ' touches a visible form.
                oBALgMaestra.CreateResumenAnualIndex()
                If DevExpress.XtraSplashScreen.SplashScreenManager.Default Is Nothing = False AndAlso DevExpress.XtraSplashScreen.SplashScreenManager.Default.IsSplashFormVisible Then
                    DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("")
                End If
                oBALgMaestra.CreateComprobantesImportadosIndex()
                If DevExpress.XtraSplashScreen.SplashScreenManager.Default Is Nothing = False AndAlso DevExpress.XtraSplashScreen.SplashScreenManager.Default.IsSplashFormVisible Then
                    DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("")
                End If
                oBALgMaestra.CreateComprobantesConPagoIndex()
                If DevExpress.XtraSplashScreen.SplashScreenManager.Default Is Nothing = False AndAlso DevExpress.XtraSplashScreen.SplashScreenManager.Default.IsSplashFormVisible Then
                    DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("")
                End If
                ' The product index is created on the book connection string passed explicitly,
                ' unlike the other index calls, which take no connection argument.
                oProductBAL.CreateIndexProductosNUM_DOCAndClave(PROCNASA.GLOBAL.CONFIG.CONN_STRING_BOOK)
            Catch ex As Exception
                Throw ex
            Finally
                ' Runs whether or not index creation succeeded, so the wait form never stays open
                ' after a failure here.
                If DevExpress.XtraSplashScreen.SplashScreenManager.Default Is Nothing = False AndAlso DevExpress.XtraSplashScreen.SplashScreenManager.Default.IsSplashFormVisible Then DevExpress.XtraSplashScreen.SplashScreenManager.Default.CloseWaitForm()
            End Try
        End Sub
#End Region

#Region "DefaultRegisters"
        ''' <summary>
        ''' Inserta información por default relacionada con las tablas 'gTipoDocumento' y 'gConfiguracionWS'
        ''' </summary>
        Public Sub InsertDefaultRegisters()
            ' Document types are inserted before web-service configuration. A failure in the first
            ' skips the second and is rethrown with the method name in its message.
            Try
                Dim oTipoDocumentoBal As New CLS_gTipoDocumentoBAL
                oTipoDocumentoBal.InsertDefaultRegisters()

                Dim oConfigWSBal As New CLS_gConfiguracionWS_BAL
                oConfigWSBal.InsertDefaultRegisters()
            Catch ex As Exception
                Throw New Exception(String.Format("Error al insertar información por default (InsertDefaultRegisters) {0}", ex.Message))
            End Try
        End Sub
#End Region

#Region "RibbonBar"
        ''' <summary>
        ''' Crear  Parents de Ribbon desde el codigo
        ''' </summary>
        ''' <param name="Name">Titulo del Parent en en Ribbon a Crear </param>
        ''' <param name="ribbonBal">Instancia de Clase CLS_RibbonConfiguration</param>
        ''' <param name="dtRibbonConfig">Datatable de cargado de Tabla de tRibbonConfiguration</param>
        Private Function CreateRibbonParent(ByVal Name As String,
                                                ByVal ribbonBal As CoreFoundation.Estuder.BusinessLayer.CLS_RibbonConfiguration,
                                                ByVal dtRibbonConfig As DataTable) As Integer
            ' A parent is ItemType 0 with ParentId 0 and Order 0. It is inserted only when no row
            ' with the same ProgramCode, description and type exists in the loaded table.
            Dim parent As New CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo
            parent.Descripcion = Name
            parent.ParentId = 0
            parent.Order = 0
            parent.ItemType = 0
            parent.ProgramCode = m_AssemblyName
            Dim id As Integer
            id = RibbonFindElementId(dtRibbonConfig, parent)
            If id > 0 Then Return id
            ' A newly inserted parent is not added to dtRibbonConfig, so within one run, later
            ' lookups in that table cannot see it.
            Return ribbonBal.InsertParent(parent)
        End Function
        Private Function CreateRibbonPage(ByVal PageName As String, ByVal ParentId As Integer,
                                              ByVal ribbonBal As CoreFoundation.Estuder.BusinessLayer.CLS_RibbonConfiguration,
                                              ByVal dtRibbonConfig As DataTable) As Integer
            ' A page is ItemType 1 under the given parent. It is inserted through InsertParent,
            ' the same call used for the top-level parent.
            Dim page As New CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo
            page.Descripcion = PageName
            page.ParentId = ParentId
            page.Order = 0
            page.ItemType = 1
            page.ProgramCode = m_AssemblyName
            Dim id As Integer
            ' ParentId is not part of the lookup key. A page with the same description and program
            ' code is found even if it belongs to a different parent.
            id = RibbonFindElementId(dtRibbonConfig, page)
            If id > 0 Then Return id
            Return ribbonBal.InsertParent(page)
        End Function
        Private Sub CreateRibbonOptions(ByVal ItemsToAdd As List(Of String), ByVal PageId As Integer,
                                                                           ByVal ribbonBal As CoreFoundation.Estuder.BusinessLayer.CLS_RibbonConfiguration,
                                                                           ByVal dtRibbonConfig As DataTable)
            ' Option names are resolved against the table GetOptionMenu returns, read once per
            ' call.
            Dim dtMenuOption As DataTable = ribbonBal.GetOptionMenu()
            Dim ribbonOpt As CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo
            For Each menu As String In ItemsToAdd
                ' Takes the first row matching the caption. If no option has that name, the empty
                ' Select result makes index 0 throw, which aborts the whole ribbon configuration.
                Dim rowOpt As DataRow = dtMenuOption.Select(String.Format("OptionName = '{0}'", menu))(0)
                ' Positional reads: column 0 is used as the option id and column 1 as its name, so
                ' the column order of GetOptionMenu's result must stay as is.
                Dim option_Id As Integer = rowOpt(0)
                Dim OptionName As String = rowOpt(1)
                ribbonOpt = New CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo
                ribbonOpt.MenuOptionId = option_Id
                ribbonOpt.Descripcion = OptionName
                ' Options are ItemType 2 and always carry Order 0 and the current page as
                ' ParentId.
                ribbonOpt.ItemType = 2
                ribbonOpt.Order = 0
                ribbonOpt.ParentId = PageId
                ribbonOpt.ProgramCode = m_AssemblyName
                Dim ribbonid As Integer = RibbonFindElementId(dtRibbonConfig, ribbonOpt)
                ' Dedup ignores ParentId. An option whose name already exists as an ItemType 2 row
                ' for this program code is skipped, even when that row sits under another page.
                If ribbonid > 0 Then Continue For ''si ya existe igual que otra no lo inserta 
                ribbonBal.InsertChild(ribbonOpt)
            Next
        End Sub
        ''' <summary>
        ''' Determina el Id de un elemento del RibbonBar
        ''' </summary>
        ''' <param name="dtRibbonConfig">DataTable del cargado de la tabla de tRibbonConfiguration</param>
        ''' <param name="RibbonConfigurationInfo">Entidad de tRibbonConfiguration</param>
        Public Function RibbonFindElementId(ByVal dtRibbonConfig As DataTable,
                                            ByVal RibbonConfigurationInfo As CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo) As Integer
            ' Returns the Id of the first row matching ProgramCode, Descripcion and ItemType, or 0
            ' when the table is Nothing, empty or has no match.
            If dtRibbonConfig IsNot Nothing Then
                If dtRibbonConfig.Rows.Count > 0 Then
                    ' Values are inserted straight into a DataTable filter expression, so
                    ' descriptions are compared as literal quoted text.
                    Dim regs As DataRow() = dtRibbonConfig.Select(String.Format("ProgramCode = '{0}' AND Descripcion = '{1}' AND ItemType = {2}", RibbonConfigurationInfo.ProgramCode, RibbonConfigurationInfo.Descripcion, RibbonConfigurationInfo.ItemType))
                    If regs IsNot Nothing Then
                        If regs.Length > 0 Then
                            Return CInt(regs(0)("Id"))
                        End If
                    End If
                End If
            End If
            Return 0
        End Function
        ''' <summary>
        ''' Sets ProgramCode to the assembly name on this parent's children, both in the in-memory
        ''' table and in the database, so later lookups that filter on ProgramCode match rows
        ''' written under another code.
        ''' </summary>
        Public Function RibbonFixProgramCode(ByVal ParentId As Integer, ByRef dtRibbonConfig As DataTable) As Integer
            Try
                ' The in-memory change covers every child row with this ParentId, while the UPDATE
                ' below touches only ItemType 1 and 2 in the database.
                Dim regs() As DataRow = dtRibbonConfig.Select(String.Format("ParentId = {0}", ParentId))
                If regs IsNot Nothing Then
                    If regs.Length > 0 Then
                        For i As Integer = 0 To regs.Length - 1
                            regs(i)("ProgramCode") = m_AssemblyName
                        Next i
                        ' Returns the number of rows the UPDATE affected. When the parent has no
                        ' children, no branch returns and the function yields Integer's default,
                        ' 0.
                        Return PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(String.Format("UPDATE tRibbonConfiguration SET ProgramCode='{0}' WHERE ParentId = {1} AND ItemType in (1,2)", m_AssemblyName, ParentId), PROCNASA.GLOBAL.CONFIG.EstuderConnectionString)
                    End If
                End If
            Catch ex As Exception
                ' Wraps any failure with the method name in brackets; CreateRibbonConfiguration's
                ' Catch then keeps only that message.
                Throw New Exception(String.Format("[RibbonFixProgramCode] {0}", ex.Message))
            End Try

        End Function
#End Region

    End Class

End Namespace
