/*
 * Adds SAT download and paper-related menu actions to the partial CLS_MenuOptions class. Many
 * Perform methods either open a numbered form as a modal dialog or build the static
 * CLS_SATProcess.CurrentSettings from a list of string parameters and then hand the form to
 * performForm, so those shared settings are assigned before the form opens. Report actions check
 * indexed flags of the user's AuditaNet permission set before running. After a download,
 * PerformShowImportResults uses the general configuration to choose between showing the summary
 * and releasing the session tables; tables are kept when a retry is possible, which
 * PerformRetryImport later checks with the same flag-and-counter rule. Errors are mostly shown in
 * message boxes or swallowed.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Data;

using LORVAVEX.PROCNASA.Controls;
using LORVAVEX.PROCNASA.Classes;
using LORVAVEX.PROCNASA.BusinessLayer;

using LORVAVEX.MINETRA.WinForms.Estuder.Forms;

using LORVAVEX.MINETRA.WinForms.Common;

using LORVAVEX.MINETRA.WinForms.eBOOK;


using LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects;

using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects;

using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer;

using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.Paper;
using AuditaNET.Forms.Paper;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.Paper;


using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.SATProcess;

using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.DataLayer.SATProcess;


using AuditaNET.Forms.SATProcess;
using LORVAVEX.MINETRA.WinForms.Paper;
using AuditaNET;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.DataLayer;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.SATProcess;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer;

using DevExpress.XtraSplashScreen;

using LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.DataLayer.Paper;
using AuditaNET.Forms;

namespace AuditaNET.Classes
{
    public partial class CLS_MenuOptions: BaseMenuOptions
    {
        private CTRL_LoadingSplash LoadingSplash;
      

        #region Perform methods

        /// <summary>
        /// Runs the book-structure verification only when the header table name for gMaestraSAT
        /// resolves to a non-empty value; a null or empty name is reported as AuditaNET not being
        /// installed and nothing else happens.
        /// </summary>
        public void PerformBookVerificationPaper()
        { 
            CLS_MAESTRA cMaestra = new CLS_MAESTRA();
            string htable = cMaestra.GetHeaderTableName("gMaestraSAT");

            if (String.IsNullOrEmpty(htable))
            {
                MessageBox.Show("No se Encuentra Auditanet Instalado", "Auditanet", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            else
            {

                DialogResult Question = MessageBox.Show("¿Confirma que desea ejecutar el proceso de verificación de tabla?", "Pregunta", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                if (Question == DialogResult.Yes)
                {
                    ChkPaper cChkPaper = new ChkPaper();
                    // The progress form is constructed with the checker's ProgressTable and shown
                    // modelessly before the work starts, and the verification then runs
                    // synchronously on the calling thread; if ExecuteAssemblyBookStructure throws,
                    // Close and the success message are skipped, the using block still disposes
                    // the progress form, and the exception leaves this method.
                    using (LORVAVEX.MINETRA.WinForms.xFrmProgress frmProgress = new LORVAVEX.MINETRA.WinForms.xFrmProgress(cChkPaper.ProgressTable))
                    {
                        frmProgress.Show();
                        cChkPaper.ExecuteAssemblyBookStructure();
                        frmProgress.Close();
                        MessageBox.Show("Proceso de verificación terminado correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    }
                }
            }
        }
        /// <summary>
        /// This and the next two methods each open one numbered form as a modal dialog and read no
        /// result back from it.
        /// </summary>
        public void PerformConfAutomatica()
        {
            xANP100015 frm = new xANP100015();
            frm.ShowDialog();
        }

        public void PerformFitrosNuevos()
        {
            xANP100016 frm = new xANP100016();
            frm.ShowDialog();
        }

        public void PerformMenuImportarExcelPaper()
        {
            xANP100018 frm = new xANP100018();
            frm.ShowDialog();
        }

        /// <summary>
        /// Opens the per-worker payroll subset for the given RFC only when the user's AuditaNet
        /// permission set has both flag 2 and flag 3 set; a null permission set shows nothing at
        /// all, and any exception, including one thrown while the subset runs, ends in a message
        /// box prefixed with the method name.
        /// </summary>
        public void PerformNominaXTrabajador(string RFC)
        {
            try
            {
                CLS_PermissionBAL cPermissionBal = new CLS_PermissionBAL();
                CLS_PERMISOS result = cPermissionBal.GetUserPermissionsOverAuditaNet();
                if (result != null)
                {
                    if (result[2] && result[3])
                    {
                        PerformSubset(RFC);
                    }
                    else
                    {
                        MessageBox.Show("No tiene los permisos para visualizar las nóminas de los trabajadores.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("PerformNominaXTrabajador: {0}", ex.Message));
            }
        }

        /// <summary>
        /// The report for this RFC is got or created before the default per-worker subset runs with
        /// an empty parameter table, and the second call with an empty string happens only after
        /// PerformSubSet returns; if PerformSubSet throws, that second call is skipped and the
        /// exception reaches the handler in PerformNominaXTrabajador.
        /// </summary>
        private void PerformSubset(string rfc)
        {
            CLS_EmployeeSAT_BAL cemployeeSatBal = new CLS_EmployeeSAT_BAL();
            cemployeeSatBal.GetOrCreateReportNominaXTrabajador(rfc);
            var cSubset = new CLS_Subset();
            cSubset.PerformSubSet(cemployeeSatBal.GetOrCreateDefaultSubsetNominaXTrabajador().Id, new System.Collections.Hashtable(), true);
            cemployeeSatBal.GetOrCreateReportNominaXTrabajador("");
        }

        /// <summary>
        /// After the user confirms, asks the gMaestraSAT business layer to assign automatic codes
        /// to unclassified products; its boolean result only picks which message is shown, both
        /// with the information icon. Declining the question does nothing.
        /// </summary>
        private void PerformAsignarClavesProductosSinClasificar()
        {
            DialogResult Question = MessageBox.Show("Este proceso asignará claves automáticas a los productos sin clasificar, por lo tanto también los conceptos de los comprobantes serán afectados. ¿Desea Continuar?", "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
            if (Question == DialogResult.Yes)
            {
                CLS_gMaestraSAT_BAL cgmaestrasat_bal = new CLS_gMaestraSAT_BAL();
                if (cgmaestrasat_bal.SetCodesToProducts()) MessageBox.Show("Proceso terminado correctamente", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
                else MessageBox.Show("Proceso con errores", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Método que muestra el formulario de configuración de proyectos.
        /// </summary>
        private void ExecuteProjectSwitchForm()
        {
            xESP110011 Frm = new xESP110011();
            LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer.CLS_Project bProject = new LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer.CLS_Project();
            LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer.CLS_LicenseServiceProxy proxyService = new LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer.CLS_LicenseServiceProxy();
            LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo CurrentProject_Info = new LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo();

            try
            {
                // The project list is deserialized into the form before it is shown, so a failure
                // here reaches the catch below and only the generic error box appears.
                Frm.Projects = bProject.DeserializeProjects();

                if (Frm.ShowDialog() == DialogResult.OK)
                {
                    if (Frm.SelectedProject != null)
                    {
                        // Connection strings are built for the chosen project before its databases
                        // are checked; when VerifyConnectionToProjectDatabases returns false the
                        // method ends without any message.
                        CLS_Config99 Conn_Info = bProject.GetConnectionStringsObject(Frm.SelectedProject);

                        if (bProject.VerifyConnectionToProjectDatabases(Frm.SelectedProject))
                        {
                            // The product information is read through the selected project's
                            // Estuder connection string, not through the current global
                            // configuration.
                            LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer.CLS_ProductInfo librBal = new LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer.CLS_ProductInfo();
                            librBal.ConnectionString = Conn_Info.EstuderConnectionString;
                            LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_ProductInfo ProductInfo = librBal.GetEntityObject();

                            int iPK_Connection = Frm.SelectedProject.Id;

                            // The schema is loaded, the configuration saved and then read back
                            // before the three CONN_STRING values are copied, so those assignments
                            // take the values as they stand after Read.
                            Conn_Info.LoadXMLSchema();
                            Conn_Info.Save();
                            Conn_Info.Read();
                            Conn_Info.CONN_STRING_BOOK = Conn_Info.SystemConnectionString;
                            Conn_Info.CONN_STRING_PASS = Conn_Info.PassConnectionString;
                            Conn_Info.CONN_STRING_SIST = Conn_Info.EstuderConnectionString;

                            CurrentProject_Info = Frm.SelectedProject;
                            MessageBox.Show("Proyecto seleccionado correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);

                            LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects.CLS_LicenseInfo CurrentLicense_Info = proxyService.GetLicense(LORVAVEX.PROCNASA.GLOBAL.CONFIG.LicenseSerial);
                        }
                    }
                }
            }
            catch
            {
                // Any failure above, whether in deserializing, verifying, reading product
                // information or saving, is reported only as a bare error box without the
                // exception text.
                MessageBox.Show("error", "", MessageBoxButtons.OK);
            }
        }

        public void PerformSATProcessValidarSAT(int anio, int mes=0)
        {
            // Creates a DevExpress splash manager tied to ParentForm with WaitForm1 as its wait
            // form; this local manager, not the LoadingSplash field, is the one handed to the
            // business layer before ValidarXMLSAT runs. The month argument defaults to 0 when only
            // the year is given.
            SplashScreenManager LoadingSplash = new SplashScreenManager(ParentForm, typeof(LORVAVEX.MINETRA.WinForms.WaitForm1), false, false);

            CLS_SATProcess_BAL satProcessBal = new CLS_SATProcess_BAL();
            satProcessBal.LoadingSplash = LoadingSplash;
            satProcessBal.ValidarXMLSAT(anio, mes);
        }

        /// <summary>
        /// Abre la ventana para editar las plantillas.
        /// </summary>
        public void PerformPlantillasPaper()
        {            
            xANP100019 frm=new xANP100019();
            frm.ShowDialog();
        }        

        /// <summary>
        /// Runs the report registered under the name AuditaNet_ActualizarIdPago against the global
        /// system connection string; a missing report, or one whose Id is zero or negative, ends
        /// the method silently, while exceptions are shown with the method name as prefix.
        /// </summary>
        public void PerformUpdatePaymentId()
        {
            try
            {
                CLS_ReportBAL cReportBal = new CLS_ReportBAL();
                CLS_ReportInfo cReportInfo = cReportBal.GetReport("AuditaNet_ActualizarIdPago");
                if (cReportInfo == null) return;
                if (cReportInfo.Id <= 0) return;

                LORVAVEX.MINETRA.WinForms.eBook.CLS_Report Reporte = new LORVAVEX.MINETRA.WinForms.eBook.CLS_Report();
                Reporte.connectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString;
                Reporte.PerformReport(cReportInfo.Id, 0);                         
            }
            catch(Exception ex)
            {
                MessageBox.Show(String.Format("PerformUpdatePaymentId:{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Opens the xANR130010 report form as a modal dialog.
        /// </summary>
        public void PerformReporteResultados()
        {
            xANR130010 frm=new xANR130010();
            frm.ShowDialog();
        }

        /// <summary>
        /// Muestra el resumen de la descarga o libera las tablas de la sesión.
        /// </summary>
        /// <param name="SessionId">Id Session de la descarga.</param>
        /// <param name="IsAutoImport">Indicador de la descarga automática: 0=Manual, 1=Automática</param>
        public void PerformShowImportResults(int SessionId,int IsAutoImport)
        {            
            // When the configuration does not allow the summary, the session goes to
            // ResumenDescargaDisposeTables, which may still keep its tables if a retry is
            // possible.
            if(!AllowShowReport())
            {
                ResumenDescargaDisposeTables(SessionId);
            }
            else
            {
                // Results are loaded into the form in every case, but the dialog is shown only
                // when IsAutoImport is 0; any other value, not only 1, is treated as automatic and
                // the form is disposed unseen at the end of the using block.
                using (xANR120011 frm = new xANR120011())
                {
                    frm.Text = "RESUMEN DE LA DESCARGA";
                    frm.ShowImportedResults(SessionId);
                    if (IsAutoImport == 0)
                        frm.ShowDialog();
                }
            }
        }

        /// <summary>
        /// Returns the VisualizarResumen flag of the general configuration; a null configuration or
        /// any exception while reading it yields false, so failures fall to the table-release path
        /// instead of showing the summary.
        /// </summary>
        private bool AllowShowReport()
        {
            try
            {
                CLS_GeneralConfig_BAL cBal = new CLS_GeneralConfig_BAL();
                CLS_GeneralConfig_Info cInfo = cBal.GetGeneralConfigInfo();
                if (cInfo != null) 
                {
                    return cInfo.VisualizarResumen;
                }
                return false;
            }
            catch 
            {
                return false;
            }
        }

        /// <summary>
        /// Releases the download tables of a session unless the first result row shows that a retry
        /// is still possible: Comments must be non-empty and either SaveInvoice is true with
        /// RetryImport above zero or SaveReceived is true with RetryImportReceived above zero, the
        /// same test PerformRetryImport applies before retrying.
        /// </summary>
        private void ResumenDescargaDisposeTables(int SessionId)
        {
            try
            {
                CLS_RegistroComprobantesDescargados_DAL cDal = new CLS_RegistroComprobantesDescargados_DAL();
                DataTable results = cDal.GetReportResults(SessionId);
                bool validacionDescarga = false;
                if (results != null)
                {
                    if (results.Rows.Count > 0)
                    {
                        // Any error while reading these columns, such as a missing column or a
                        // value Convert.ToInt32 cannot convert, is swallowed and leaves
                        // validacionDescarga false, so the tables are released.
                        try
                        {
                            if (!String.IsNullOrEmpty(results.Rows[0]["Comments"].ToString()))
                            { 
                                // Equals(true) holds only for a boxed bool true; a DBNull or a
                                // numeric 1 in the column compares false. For example SaveInvoice
                                // true with RetryImport 2 keeps the tables, while SaveInvoice true
                                // with RetryImport 0 and SaveReceived false lets them be released.
                                bool saveInvoice = results.Rows[0]["SaveInvoice"].Equals(true);
                                bool saveReceived = results.Rows[0]["SaveReceived"].Equals(true);
                                int retryImport = Convert.ToInt32(results.Rows[0]["RetryImport"]);
                                int retryImportReceived = Convert.ToInt32(results.Rows[0]["RetryImportReceived"]);
                                if (saveInvoice && retryImport > 0)
                                    validacionDescarga = true;
                                if (saveReceived && retryImportReceived > 0)
                                    validacionDescarga = true;
                            }
                        }
                        catch
                        { }
                    }
                }
                // Null results, no rows or blank Comments also reach this point with the flag
                // false; a failure inside DisposeTables is swallowed by the outer catch.
                if (!validacionDescarga)
                {
                    CLS_RegistroComprobantesDescargados_DAL layer = new CLS_RegistroComprobantesDescargados_DAL();
                    layer.DisposeTables(SessionId);
                }
            }
            catch { }
        }

        /// <summary>
        /// Shows the summary form built from a statistics string rather than from a session id,
        /// always as a modal dialog.
        /// </summary>
        public void PerformShowCancelledResults(String Stadistics)
        {
            using (xANR120011 frm = new xANR120011())
            {
                frm.Text = "RESUMEN DE LA DESCARGA";
                frm.ShowResults(Stadistics);
                frm.ShowDialog();
            }
        }

        /// <summary>
        /// Same summary form, loaded from a book folio instead of a session id and always shown
        /// modally.
        /// </summary>
        public void PerformShowImportResultsFromBook(int folio)
        {
            using(xANR120011 frm=new xANR120011())
            {
                frm.Text = "RESUMEN DE LA DESCARGA";
                frm.ShowImportedResultsFromBook(folio);
                frm.ShowDialog();
            }
        }



        /// <summary>
        /// Gets or creates the default download-log subset, loads its process list only while it is
        /// still null, and then runs it with an empty parameter table; PerformSubSet receives only
        /// the subset id, not the object whose Processes were just filled.
        /// </summary>
        private void PerformBitacoraDescargas()
        {
            CLS_ResultSATProcess_BAL bal = new CLS_ResultSATProcess_BAL();
            var subset = bal.GetOrCreateDefaultSubset();
            LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_SubSet subsetBal = new LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_SubSet();
            if (subset.Processes == null)
                subset.Processes = subsetBal.GetSubsetProcessList(subset.Id);

            CLS_Subset cSubset = new CLS_Subset();
            cSubset.PerformSubSet(subset.Id, new System.Collections.Hashtable(), true);
        }

        public void PerformBandejaCorreosPaper()
        {
            xANP100022 frm=new xANP100022();
            frm.ShowDialog();
        }

        /// <summary>
        /// Builds the shared CLS_SATProcess settings from the parameter list and opens the download
        /// form. A null or empty list skips all of this and opens the form without marking it
        /// automatic and with CurrentSettings untouched; a list of one to five items shows a
        /// message and returns without opening anything.
        /// </summary>
        public void PerformSATProcess(List<String> m_ParameterList)
        {
            xANC210015 frm = new xANC210015();

            if(m_ParameterList != null)
            {
                if (m_ParameterList.Count > 0)
                {
                    if (m_ParameterList.Count < 6)
                    {
                        MessageBox.Show("No se recibieron todos los parámetros necesarios", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        return;
                    }

                    CLS_SATProcess.CurrentSettings = new CLS_SATProcess_Info();
                    // Items 0 and 1 go through Convert.ToDateTime, which follows the current
                    // culture, and items 2 to 4 are flags that are true only for the exact string
                    // "1".
                    CLS_SATProcess.CurrentSettings.InitialDate = Convert.ToDateTime(m_ParameterList[0]);
                    CLS_SATProcess.CurrentSettings.FinalDate = Convert.ToDateTime(m_ParameterList[1]);
                    CLS_SATProcess.CurrentSettings.SaveInvoice = m_ParameterList[2] == "1" ? true : false;
                    CLS_SATProcess.CurrentSettings.SaveReceived = m_ParameterList[3] == "1" ? true : false;
                    CLS_SATProcess.CurrentSettings.Overwrite = m_ParameterList[4] == "1" ? true : false;
                    // A positive day count in item 5 replaces both dates: FinalDate becomes
                    // yesterday and InitialDate today minus that many days, so 7 gives the seven
                    // days ending yesterday; 0 or a negative value keeps the parsed dates, and a
                    // non-numeric value throws.
                    if (Convert.ToInt32(m_ParameterList[5]) > 0)
                    {
                        CLS_SATProcess.CurrentSettings.FinalDate = DateTime.Today.AddDays(-1);
                        CLS_SATProcess.CurrentSettings.InitialDate = DateTime.Today.AddDays(Convert.ToInt32(m_ParameterList[5]) * -1);
                    }
                    // Both the form flag and the static CLS_SATProcess.IsAutoImport are set only
                    // on this parameterized path.
                    frm.IsAuto = true;
                    CLS_SATProcess.IsAutoImport = true;
                    // Items 6 to 8 are optional: a number above zero in item 6 sets KeepFiles,
                    // item 7 is copied as the complement text, and "1" in item 8 collapses the
                    // range to the single day InitialDate; that runs after the day-count rule, so
                    // with 7 in item 5 only the day seven days ago remains.
                    if (m_ParameterList.Count >= 7)
                        CLS_SATProcess.CurrentSettings.KeepFiles = Convert.ToInt32(m_ParameterList[6])>0;
                    if (m_ParameterList.Count >= 8)
                        CLS_SATProcess.CurrentSettings.Complement = m_ParameterList[7].ToString();
                    if (m_ParameterList.Count >= 9)
                    {
                        if (m_ParameterList[8] == "1")
                            CLS_SATProcess.CurrentSettings.FinalDate = CLS_SATProcess.CurrentSettings.InitialDate;
                    }
                }
            }

            performForm(frm);
        }

        /// <summary>
        /// Opens the RFC-based download form through performForm, leaving CurrentSettings as it
        /// already is.
        /// </summary>
        public void PerformSATProcessWithRFC(List<String> m_ParameterList)
        {
            xANC210016 frm = new xANC210016();
            performForm(frm);
        }

        public void PerformRetryImport(List<String> m_ParameterList)
        {
            // Retries a stored download: item 0 is the id of a result record, whose SessionId
            // locates the saved process settings. A null or empty list shows the
            // missing-parameters message, and a session with no stored settings shows that the
            // process is no longer available.
            if (m_ParameterList != null && m_ParameterList.Count > 0)
            {
                CLS_ResultSATProcess_BAL bal = new CLS_ResultSATProcess_BAL();
                CLS_ResultSATProcess_Info resultInfo = bal.GetEntityObject(Convert.ToInt32(m_ParameterList[0]));
                int Session_PK = resultInfo.SessionId;

                CLS_SATProcess_Info SATProcessInfo = CLS_SATProcess_DAL.GetEntiyObject(Session_PK);
                if (SATProcessInfo == null)
                {
                    MessageBox.Show("El proceso seleccionado ya no se encuentra disponible, no se puede reintentar el proceso.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                else
                {
                    // A retry is allowed when invoices were saved with RetryImport above zero or
                    // received documents were saved with RetryImportReceived above zero; for
                    // example SaveInvoice true with RetryImport 0 and SaveReceived true with
                    // RetryImportReceived 2 still passes.
                    bool puederesetar = false;

                    if ((SATProcessInfo.SaveInvoice) && (SATProcessInfo.RetryImport > 0))
                        puederesetar = true;
                    if ((SATProcessInfo.SaveReceived) && (SATProcessInfo.RetryImportReceived > 0))
                        puederesetar = true;

                    if (!puederesetar)
                    {
                        MessageBox.Show("No se puede reintentar el proceso.\nCondiciones: La búsqueda y descarga deben haber concluido correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        return;
                    }

                    // The stored settings are assigned to the shared CurrentSettings before either
                    // form opens.
                    CLS_SATProcess.CurrentSettings = SATProcessInfo;
                    // A counter value of 1 opens the standard download form and 2 the RFC-based
                    // one; the two checks are independent, so RetryImport 1 with
                    // RetryImportReceived 2 opens both in turn, while values that pass the test
                    // above but are neither 1 nor 2, such as 3, open no form.
                    if ((SATProcessInfo.RetryImport == 1) || (SATProcessInfo.RetryImportReceived == 1))
                    {
                        xANC210015 frm = new xANC210015();
                        frm.RetryProcess = true;
                        performForm(frm);
                    }

                    if ((SATProcessInfo.RetryImport == 2) || (SATProcessInfo.RetryImportReceived == 2))
                    {
                        xANC210016 frm = new xANC210016();
                        frm.RetryProcess = true;
                        performForm(frm);
                    }
                }
            }
            else
            {
                MessageBox.Show("No se recibieron todos los parámetros necesarios", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        public void PerformSATProcessCancelled(List<String> m_ParameterList, Boolean TestMode, Boolean SearchInconsistent)
        {
            // TestMode and SearchCancelledInProcess are set before the parameter checks, so they
            // apply even when the list is null or empty and the cancelled-documents form opens
            // without preset dates; one to four items show a message and return.
            xANC240010 frm = new xANC240010();
            frm.TestMode = TestMode;
            frm.SearchCancelledInProcess = SearchInconsistent;
            if (m_ParameterList != null)
            {
                if (m_ParameterList.Count > 0)
                {
                    if (m_ParameterList.Count < 5)
                    {
                        MessageBox.Show("No se recibieron todos los parámetros necesarios", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        return;
                    }

                    CLS_SATProcess.CurrentSettings = new CLS_SATProcess_Info();
                    CLS_SATProcess.CurrentSettings.InitialDate = Convert.ToDateTime(m_ParameterList[0]);
                    CLS_SATProcess.CurrentSettings.FinalDate = Convert.ToDateTime(m_ParameterList[1]);
                    CLS_SATProcess.CurrentSettings.SaveInvoice = m_ParameterList[2] == "1" ? true : false;
                    CLS_SATProcess.CurrentSettings.SaveReceived = m_ParameterList[3] == "1" ? true : false;
                    // Item 4 counts whole months back: when it is 0 or more, FinalDate becomes
                    // yesterday and InitialDate the first day of yesterday's month moved back that
                    // many months, so 0 covers yesterday's month up to yesterday and 2 also
                    // includes the two months before it; on the first day of a month yesterday
                    // lies in the previous month, which then becomes the base. A value of -1 or
                    // lower keeps the parsed dates.
                    if (Convert.ToInt32(m_ParameterList[4]) > -1)
                    {
                        CLS_SATProcess.CurrentSettings.FinalDate = DateTime.Today.AddDays(-1);
                        DateTime initialDate = new DateTime(CLS_SATProcess.CurrentSettings.FinalDate.Year, CLS_SATProcess.CurrentSettings.FinalDate.Month, 1);
                        CLS_SATProcess.CurrentSettings.InitialDate = initialDate.AddMonths(Convert.ToInt32(m_ParameterList[4]) * -1);
                    }
                    // Unlike PerformSATProcess, this path does not set
                    // CLS_SATProcess.IsAutoImport.
                    frm.IsAuto = true;
                }
            }

            performForm(frm);
        }

        /// <summary>
        /// Same month-based rules as PerformSATProcessCancelled, but tied to a download request: at
        /// least six items are needed, TestMode and SearchCancelledInProcess are not set here, and
        /// the form is told not to show its result.
        /// </summary>
        public void PerformSATProcessCancelledByDownload(List<String> m_ParameterList)
        {
            xANC240010 frm = new xANC240010();
            if (m_ParameterList != null)
            {
                if (m_ParameterList.Count > 0)
                {
                    if (m_ParameterList.Count < 6)
                    {
                        MessageBox.Show("No se recibieron todos los parámetros necesarios", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        return;
                    }

                    CLS_SATProcess.CurrentSettings = new CLS_SATProcess_Info();
                    // Dates here must be exactly day-month-year with dashes, parsed with the
                    // invariant culture; any other layout throws FormatException, which this
                    // method does not catch.
                    CLS_SATProcess.CurrentSettings.InitialDate = DateTime.ParseExact(m_ParameterList[0], "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture);
                    CLS_SATProcess.CurrentSettings.FinalDate = DateTime.ParseExact(m_ParameterList[1], "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture);
                    CLS_SATProcess.CurrentSettings.SaveInvoice = m_ParameterList[2] == "1" ? true : false;
                    CLS_SATProcess.CurrentSettings.SaveReceived = m_ParameterList[3] == "1" ? true : false;
                    if (Convert.ToInt32(m_ParameterList[4]) > -1)
                    {
                        CLS_SATProcess.CurrentSettings.FinalDate = DateTime.Today.AddDays(-1);
                        DateTime initialDate = new DateTime(CLS_SATProcess.CurrentSettings.FinalDate.Year, CLS_SATProcess.CurrentSettings.FinalDate.Month, 1);
                        CLS_SATProcess.CurrentSettings.InitialDate = initialDate.AddMonths(Convert.ToInt32(m_ParameterList[4]) * -1);
                    }
                    frm.IsAuto = true;
                    frm.showResult = false;
                    // Item 5 is the request id and must parse as an int, or int.Parse throws
                    // before the form opens.
                    frm.SolicitudId = int.Parse(m_ParameterList[5]);
                }
            }

            performForm(frm);
        }

        public void PerformBitacoraPaper()
        {
            xANP100024 frm=new xANP100024();
            frm.ShowDialog();
        }

        /// <summary>
        /// Opens the payments form for imported documents; a non-null list must hold at least one
        /// item, where "1" selects AuditaNET and "0" Guardata, while any other value leaves the
        /// form's default satellite. A null list shows the missing-parameters message.
        /// </summary>
        private void performComprobantesImportadosConPagos(List<String> m_ParameterList)
        {
            if (m_ParameterList != null)
            {
                xANC250010 frmImportBankPayments = new xANC250010();
                if (m_ParameterList[0].ToString() == "1") frmImportBankPayments.CurrentSatellite = xANC250010.SatelliteType.AuditaNET;
                if (m_ParameterList[0].ToString() == "0") frmImportBankPayments.CurrentSatellite = xANC250010.SatelliteType.Guardata;
                performForm(frmImportBankPayments);
            }
            else
            {
                MessageBox.Show("No se recibieron todos los parámetros necesarios", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }


        public void PerformEliminarRegSAP()
        {
            xANP100026 frm=new xANP100026();
            frm.ShowDialog();
        }

        /// <summary>
        /// Same satellite selection and null handling as performComprobantesImportadosConPagos,
        /// applied to the status form.
        /// </summary>
        private void performComprobantesImportadosConEstatus(List<String> m_ParameterList)
        {
            if (m_ParameterList != null)
            {
                xANC260011 frmImportBankPayments = new xANC260011();
                if (m_ParameterList[0].ToString() == "1") frmImportBankPayments.CurrentSatellite = xANC260011.SatelliteType.AuditaNET;
                if (m_ParameterList[0].ToString() == "0") frmImportBankPayments.CurrentSatellite = xANC260011.SatelliteType.Guardata;
                performForm(frmImportBankPayments);
            }
            else
            {
                MessageBox.Show("No se recibieron todos los parámetros necesarios", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

         /// <summary>
         /// Same selection and null handling again, for the high-volume status form.
         /// </summary>
         private void performComprobantesImportadosConEstatus_AltoVolumen(List<String> m_ParameterList)
        {
            if (m_ParameterList != null)
            {
                xANC260111 frmImportBankPayments = new xANC260111();
                if (m_ParameterList[0].ToString() == "1") frmImportBankPayments.CurrentSatellite = xANC260111.SatelliteType.AuditaNET;
                if (m_ParameterList[0].ToString() == "0") frmImportBankPayments.CurrentSatellite = xANC260111.SatelliteType.Guardata;
                performForm(frmImportBankPayments);
            }
            else
            {
                MessageBox.Show("No se recibieron todos los parámetros necesarios", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Same satellite selection for the cancelled-documents form, except that a null list opens
        /// nothing and shows no message.
        /// </summary>
        private void performComprobantesCancelados(List<String> m_ParameterList)
        {
            if (m_ParameterList != null)
            {
                xANC280010 frmComprobantesCancelados = new xANC280010();
                if (m_ParameterList[0].ToString() == "1") frmComprobantesCancelados.CurrentSatellite = xANC280010.SatelliteType.AuditaNET;
                if (m_ParameterList[0].ToString() == "0") frmComprobantesCancelados.CurrentSatellite = xANC280010.SatelliteType.Guardata;
                performForm(frmComprobantesCancelados);
            }
        }

        /// <summary>
        /// Runs the AuditaNET_RecibosDuplicados report through performReport when permission flag 2
        /// is set; unlike PerformNominaXTrabajador, flag 3 is not required, and a null permission
        /// set shows nothing.
        /// </summary>
        private void performReporteRecibosDuplicados()
        {
            CLS_PermissionBAL cPermissionBal = new CLS_PermissionBAL();
            CLS_PERMISOS result = cPermissionBal.GetUserPermissionsOverAuditaNet();
            if (result != null)
            {
                if (result[2]) performReport("AuditaNET_RecibosDuplicados");
                else MessageBox.Show("No tiene los permisos para visualizar los recibos de nómina.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Same flag-2 permission check as the duplicate-receipts report, here for the
        /// AuditaNET_NomiExcel report.
        /// </summary>
        private void performReporteNomiExcel()
        {
            CLS_PermissionBAL cPermissionBal = new CLS_PermissionBAL();
            CLS_PERMISOS result = cPermissionBal.GetUserPermissionsOverAuditaNet();
            if (result != null)
            {
                if (result[2]) performReport("AuditaNET_NomiExcel");
                else MessageBox.Show("No tiene los permisos para visualizar los recibos de nómina.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Opens the high-volume payroll export form behind the same flag-2 check; a null
        /// permission set shows nothing.
        /// </summary>
        private void performReporteNomiExcel_AltoVolumen(List<String> m_ParameterList)
        {
            CLS_PermissionBAL cPermissionBal = new CLS_PermissionBAL();
            CLS_PERMISOS result = cPermissionBal.GetUserPermissionsOverAuditaNet();
            if (result != null)
            {
                if (result[2])
                {
                    RecibosNominaExcelSAT frmreciboNominaExcelSAT = new RecibosNominaExcelSAT();
                    // A null or empty list, or "1", selects AuditaNET and "0" selects Guardata,
                    // while any other first item leaves the form's default; the null and count
                    // checks come first, so item 0 is read only when the list has one.
                    if (m_ParameterList == null) frmreciboNominaExcelSAT.CurrentSatellite = RecibosNominaExcelSAT.SatelliteType.AuditaNET;
                    else if (m_ParameterList.Count == 0) frmreciboNominaExcelSAT.CurrentSatellite = RecibosNominaExcelSAT.SatelliteType.AuditaNET;
                    else if (m_ParameterList[0] == "1") frmreciboNominaExcelSAT.CurrentSatellite = RecibosNominaExcelSAT.SatelliteType.AuditaNET;
                    else if (m_ParameterList[0] == "0") frmreciboNominaExcelSAT.CurrentSatellite = RecibosNominaExcelSAT.SatelliteType.Guardata;

                    performForm(frmreciboNominaExcelSAT);
                }
                else MessageBox.Show("No tiene los permisos para visualizar los recibos de nómina.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        #endregion
    }
}
