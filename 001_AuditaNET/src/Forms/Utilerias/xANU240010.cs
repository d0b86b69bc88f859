/*
 * Merges suppliers and clients from other projects that share the selected company's RFC into that
 * company's own project, and logs each stage in a process log table. On load it records the
 * currently selected project as the destination, finds the database that holds the log table, and
 * in automatic mode starts the import at once. The import reads a multi-company XML. For each
 * listed project with a matching RFC, it loads the destination's suppliers and clients, switches
 * to the source project, buffers the rows whose RFC the destination lacks, and saves them into the
 * destination in batches. Every database call uses the global CONFIG connection strings, which
 * VerifySelectProject rewrites on each project switch, so the order of switches decides which
 * database each read, write or log row reaches.
 */
using System;
using System.Data;
using System.Linq;
using System.Net.Mail;
using System.Windows.Forms;

using AuditaNET.Properties;


using LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects;
using LORVAVEX.MINETRA.CoreFoundation.MinetraLicenseService;
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks;
using LORVAVEX.MINETRA.CoreFoundation.Estuder;
using LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer;
using LORVAVEX.MINETRA.WinForms;
using LORVAVEX.PROCNASA.DataAccess;
using static LORVAVEX.PROCNASA.GLOBAL;

using ClosedXML.Excel;
using System.Globalization;
using System.IO;
using System.Windows.Forms.VisualStyles;
using System.Reflection;
using System.Security.Principal;
using System.Security.Policy;

namespace AuditaNET.Forms.Utilerias
{
    public partial class xANU240010 : eBookGeneralRibbonForm
    {
        /// <summary>
        /// When true, the Load handler starts the import by itself, the missing-XML message box is
        /// suppressed, and the form closes once the import finishes.
        /// </summary>
        public bool isAuto { get; set; }
        public xANU240010()
        {
            InitializeComponent();

        }

        /// <summary>
        /// Business object used only to read the company info of the project selected when the
        /// import starts.
        /// </summary>
        CLS_CompaniaBAL CompanyBALConcentrado;
        /// <summary>
        /// Snapshot of that company; its Rfc picks the XML rows to merge and is compared against
        /// each source project's own company RFC.
        /// </summary>
        CLS_CompaniaInfo CompanyInfoConcentrado;
        /// <summary>
        /// Destination project's supplier rows, reloaded on every loop pass so suppliers saved for
        /// earlier projects are already counted as present.
        /// </summary>
        DataTable dteSupplirConcentrado;
        /// <summary>
        /// Destination project's client rows, reloaded on every loop pass for the same reason as
        /// the supplier table.
        /// </summary>
        DataTable dteClientConcentrado;
        /// <summary>
        /// Project code that was selected when the form loaded; it receives all merged suppliers
        /// and clients.
        /// </summary>
        string idProyectConcentrador;
        /// <summary>
        /// Source project of the current loop pass; DeleteeSupplier and DeleteeClient read from it,
        /// and error entries are tagged with it.
        /// </summary>
        string idProyect;
        /// <summary>
        /// Database name of the project holding BITACORA_PROCESOS_BLACKLISTS; it prefixes the
        /// INSERT in insertBitacoraProcesosBlackLists.
        /// </summary>
        string DBConcentrador = string.Empty;
        /// <summary>
        /// Connection string to that log database, kept apart from CONFIG so log rows land in one
        /// place whatever project is selected.
        /// </summary>
        string StringConectionConcentrador = string.Empty;
        /// <summary>
        /// Pending batch of source suppliers missing from the destination; AddNeweSupplier saves
        /// and clears it.
        /// </summary>
        DataTable NeweSupplier;
        /// <summary>
        /// Pending batch of source clients missing from the destination; AddNeweClient saves and
        /// clears it.
        /// </summary>
        DataTable NeweClient;

        private void xANU240010_Load(object sender, EventArgs e)
        {
            try
            {
                // Must be captured before GetidProjectConcentradora runs, because that method
                // switches projects and uses this value as its fallback log project.
                idProyectConcentrador = CONFIG.ProjectCode;


                // Resolves DBConcentrador and StringConectionConcentrador and then switches back
                // to the current project, so the import's first log row has a target.
                GetidProjectConcentradora();

                if (isAuto)
                {
                    // Raises the same ItemClick handler a user click would, so automatic runs also
                    // get the handler's cleanup and close step.
                    ImportBarButtonItem.PerformClick();
                }
            }
            catch (Exception ex)
            {
                // Each method here wraps failures with its own name, so a nested failure reads
                // like a call path, for example "DeleteeSupplier(): AddNeweSupplier():
                // VerifySelectProject: ...".
                throw new Exception(string.Format("xANU240010_Load() : {0}", ex.Message));
            }
        }

        private void barButtonItem1_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            try
            {
                Import();
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("barButtonItem1_ItemClick() : {0}", ex.Message));
            }
            finally
            {
                // The finally block runs even when Import throws, for example from a log insert
                // outside its try blocks, so the cursor and splash never stay in the busy state.
                this.Cursor = Cursors.Default;
                bEnableEvents = false;
                CloseSplash();

                // Closing here lets an automatic run end without any user action.
                if (isAuto)
                {
                    Close();
                }
            }


        }

        /// <summary>
        /// Writes a start row and an end row for the whole run; failures inside are turned into
        /// ERROR status text rather than exceptions, and only a failing log insert escapes.
        /// </summary>
        private void Import()
        {
            string observaciones = string.Empty;
            string ckEstatus = "OK";
            // Activity 2 maps to the "UNIFICACION: " prefix in insertBitacoraProcesosBlackLists,
            // so every row this run writes is tagged as unification.
            insertBitacoraProcesosBlackLists(2, "INICIO", "OK", "");

            try
            {
                MessageToSplash("Por favor espere...", "");
                bEnableEvents = true;
                this.Cursor = Cursors.WaitCursor;
                saveLog($"Objeto CompanyBALConcentrado ", "info");
                CompanyBALConcentrado = new CLS_CompaniaBAL();
                saveLog($"Objeto CompanyInfoConcentrado ", "info");
                CompanyInfoConcentrado = CompanyBALConcentrado.GetCompaniaInfo();
                saveLog($"Objeto ds", "info");
                DataSet ds = new DataSet("miDataSet");
                //Leer el XML
                MessageToSplash("Por favor espere...", "Obteniendo XML Config");


                // Looked up in the process's current working directory, unlike
                // ConcentradoraInfo.xml, which is looked up next to the executing assembly.
                string rt = Path.Combine(Environment.CurrentDirectory, "MultiEmpresaConfigHUB.xml");

                if (File.Exists(rt))
                {
                    saveLog($"Existe xml", "info");
                    ds.ReadXml(rt);
                }
                else
                {
                    saveLog($"no Existe xml", "info");

                    // In automatic mode no dialog is shown; the run continues with an empty
                    // DataSet.
                    if (!isAuto)
                    {
                        MessageBox.Show("No se encotro el XML config");
                    }
                }
                saveLog($"Ejecutando tablas", "info");
                // Only logs the row count; with no XML, Tables[0] throws here and the error is
                // logged and ignored.
                try
                {
                    saveLog($"total de rows " + ds.Tables[0].Rows.Count.ToString(), "Info");
                }
                catch (Exception)
                {
                    saveLog($"Error al leer DATASET", "ERROR");
                }

                insertBitacoraProcesosBlackLists(2, "CONSULTAR PROYECTOS SEMESTRALES INICIO", "OK", "");

                string lstMesagge = string.Empty;
                string ckEstatusPrincipal = "OK";
                string lstMesaggeError = string.Empty;
                string ckEstatusError = "OK";
                int Numeliminados = 0;
                int proyectRecorridos = 0;

                try
                {

                    saveLog($"Copiando tabla de DataSEt", "info");

                    insertBitacoraProcesosBlackLists(2, "UNIFICACION: VERIFICACION DE RFCs INICIO", "OK", "");

                    // With no XML loaded this line throws, and the outer catch below records the
                    // failure as ERROR for both summary rows.
                    var DT = ds.Tables[0].Copy();

                    saveLog($"filas nueva tabla {DT.Rows.Count}", "Info");

                    saveLog($"Obteniendo Proyectos con el RFC " + CompanyInfoConcentrado.Rfc, "info");
                    // The XML must supply RFC and ProjectId columns; only rows listing the
                    // destination company's RFC become source projects.
                    DataRow[] RFCProyect = DT.Select("RFC ='" + CompanyInfoConcentrado.Rfc + "'");

                    saveLog($"Recorriendo Proyectos", "info");
                    // This is the number of matching XML rows, reported later as the first figure
                    // of "SE UNIFICARON x DE y".
                    Numeliminados = RFCProyect.Count();

                    foreach (DataRow dr in RFCProyect)
                    {
                        // Stored in the field because DeleteeSupplier and DeleteeClient switch to
                        // this project on their own.
                        idProyect = dr["ProjectId"].ToString();

                        try
                        {
                            saveLog("Proveedores de proyecto Concentrador " + CONFIG.ProjectName, "info");
                            // Switches back to the destination before each pass, because the
                            // previous pass may have left another project selected.
                            VerifySelectProject(idProyectConcentrador);
                            //Obtener Supplier

                            MessageToSplash("Por favor espere...", "Obteniendo Proveedores de proyecto Concentrado");
                            dteSupplirConcentrado = GeteSupplier();
                            saveLog("Proveedores de Clientes Concentrador " + CONFIG.ProjectName, "info");
                            MessageToSplash("Por favor espere...", "Obteniendo Cliente de proyecto Concentrado");
                            //Obtener cliente
                            dteClientConcentrado = GeteClient();
                        }
                        catch (Exception ex)
                        {
                            ckEstatusPrincipal = "ERROR";
                            // Failures are appended as "[project-message]" blocks, so three
                            // failures give three bracketed entries in one observation string.
                            lstMesagge = string.IsNullOrWhiteSpace(lstMesagge) ? String.Format("[{0}-{1}]", idProyect, ex.Message) : lstMesagge + String.Format("[{0}-{1}]", idProyect, ex.Message);
                        }
                        try
                        {
                            saveLog("Cambio de Proyecto", "info");
                            // Reads the source project's own company record, so the RFC in the XML
                            // is checked against the database and not trusted as listed.
                            VerifySelectProject(idProyect);
                            saveLog("objeto cLS_Compania ", "info");
                            CLS_CompaniaBAL cLS_Compania = new CLS_CompaniaBAL();

                            saveLog("objeto cLS_CompaniaInfo ", "info");
                            CLS_CompaniaInfo cLS_CompaniaInfo = cLS_Compania.GetCompaniaInfo();

                            saveLog("comparando RFC proyecto  y proyecto concentrado " + cLS_CompaniaInfo.Rfc + " /" + CompanyInfoConcentrado.Rfc + " ", "info");

                            // If the XML lists the destination project itself, every RFC matches
                            // and nothing is added.
                            if (cLS_CompaniaInfo.Rfc == CompanyInfoConcentrado.Rfc)
                            {
                                //Obtener Supplier
                                saveLog("DeleteeSupplier();", "info");
                                DeleteeSupplier();
                                //Obtener cliente
                                saveLog("DeleteeClient();", "info");
                                DeleteeClient();
                            }


                            // Counts every pass whose second block finished, including passes
                            // skipped by the RFC check; it becomes the second figure in the
                            // summary.
                            proyectRecorridos++;
                        }

                        catch (Exception ex)
                        {
                            ckEstatusError = "ERROR";
                            lstMesaggeError = string.IsNullOrWhiteSpace(lstMesaggeError) ? String.Format("[{0}-{1}]", idProyect, ex.Message) : lstMesaggeError + String.Format("[{0}-{1}]", idProyect, ex.Message);
                        }

                    }
                }
                catch (Exception ex)
                {
                    saveLog($"Copiando tabla de DataSEt", "ERROR");
                    ckEstatusError = "ERROR";
                    lstMesaggeError = string.IsNullOrWhiteSpace(lstMesaggeError) ? String.Format("[{0}-{1}]", idProyect, ex.Message) : lstMesaggeError + String.Format("[{0}-{1}]", idProyect, ex.Message);
                    ckEstatusPrincipal = "ERROR";
                    lstMesagge = string.IsNullOrWhiteSpace(lstMesagge) ? String.Format("[{0}-{1}]", idProyect, ex.Message) : lstMesagge + String.Format("[{0}-{1}]", idProyect, ex.Message);
                }
                finally
                {
                    // Both closing rows are written in finally, so they appear even when reading
                    // the XML table failed.
                    insertBitacoraProcesosBlackLists(2, "VERIFICACION DE RFCs FIN", ckEstatusError, lstMesaggeError);

                    // Example: three matching XML rows, two of which finish, give "SE UNIFICARON 3
                    // DE 2" plus any collected observations.
                    insertBitacoraProcesosBlackLists(2, "CONSULTAR PROYECTOS SEMESTRALES FIN", ckEstatusPrincipal, $"SE UNIFICARON {Numeliminados} DE {proyectRecorridos} " + (string.IsNullOrWhiteSpace(lstMesagge) ? "" : "Obs: " + lstMesagge));
                }

            }
            catch (Exception ex)
            {
                ckEstatus = "ERROR";
                observaciones = string.IsNullOrWhiteSpace(observaciones) ? String.Format("[{0}-{1}]", idProyect, ex.Message) : observaciones + String.Format("[{0}-{1}]", idProyect, ex.Message);
            }

            // Reached only if the summary inserts above did not throw; it records the overall
            // status, which stays OK unless an exception reached the outer catch.
            insertBitacoraProcesosBlackLists(2, "FIN", ckEstatus, observaciones);

        }

        /// <summary>
        /// Creates the DevExpress wait form on first use and reuses it afterwards, so repeated
        /// calls only change the caption and description text.
        /// </summary>
        private void MessageToSplash(string _caption, string _description)
        {
            try
            {
                if (splash == null)
                    splash = new DevExpress.XtraSplashScreen.SplashScreenManager(this, typeof(WaitForm1), false, false);

                if (!splash.IsSplashFormVisible)
                    splash.ShowWaitForm();

                splash.SetWaitFormCaption(_caption);
                splash.SetWaitFormDescription(_description);
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("MessageToSplash(): {0}", ex.Message));
            }
        }
        /// <summary>
        /// Null whenever no wait form exists; CloseSplash resets it so that the next
        /// MessageToSplash builds a fresh one.
        /// </summary>
        private DevExpress.XtraSplashScreen.SplashScreenManager splash;
        private DevExpress.XtraBars.BarButtonItem ImportBarButtonItem;
        private DevExpress.XtraBars.Ribbon.RibbonPage ribbonPage1;
        private DevExpress.XtraBars.Ribbon.RibbonPageGroup ribbonPageGroup1;

        /// <summary>
        /// Disposing and clearing the manager lets a later import start with a new wait form
        /// instead of a disposed one.
        /// </summary>
        private void CloseSplash()
        {
            try
            {
                if (splash != null)
                {
                    if (splash.IsSplashFormVisible)
                        splash.CloseWaitForm();

                    splash.Dispose();
                    splash = null;
                }
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("CloseSplash(): {0}", ex.Message));
            }
        }
        #region AGREGAR NUEVOS RFCS
        /// <summary>
        /// Saves the pending supplier batch into the destination project; callers fill NeweSupplier
        /// while the source project is selected, so this switch is what redirects the writes.
        /// </summary>
        private void AddNeweSupplier()
        {
            try
            {
                VerifySelectProject(idProyectConcentrador);

                CLS_SupplierBAL CompanyBAL = new CLS_SupplierBAL();


                // An empty batch does nothing, which makes the final unconditional call in
                // DeleteeSupplier harmless.
                if (NeweSupplier.Rows.Count > 0)
                {

                    MessageToSplash("Por favor espere...", "Agregando " + NeweSupplier.Rows.Count.ToString() + " nuevos Provedores");
                    //Insert
                    foreach (DataRow dr in NeweSupplier.Rows)
                    {
                        // Copies the thirteen address and name columns by name; a row lacking any
                        // of them makes the DataRow indexer throw.
                        var supplierInfo = new CLS_SupplierInfo();

                        supplierInfo.RFC = dr["RFC"].ToString();
                        supplierInfo.NombreComercial = dr["NombreComercial"].ToString();
                        supplierInfo.RazonSocial = dr["RazonSocial"].ToString();
                        supplierInfo.Calle = dr["Calle"].ToString();
                        supplierInfo.NoExterior = dr["NoExterior"].ToString();
                        supplierInfo.NoInterior = dr["NoInterior"].ToString();
                        supplierInfo.Referencia = dr["Referencia"].ToString();
                        supplierInfo.Colonia = dr["Colonia"].ToString();
                        supplierInfo.Localidad = dr["Localidad"].ToString();
                        supplierInfo.Municipio = dr["Municipio"].ToString();
                        supplierInfo.Estado = dr["Estado"].ToString();
                        supplierInfo.Pais = dr["Pais"].ToString();
                        supplierInfo.CodigoPostal = dr["CodigoPostal"].ToString();

                        MessageToSplash("Por favor espere...", "Agregando " + supplierInfo.RFC + " nuevo Provedore");
                        CompanyBAL.Save(supplierInfo);
                    }
                    // Clearing keeps the buffer's schema, so DeleteeSupplier can keep importing
                    // rows after a flush at 1000.
                    NeweSupplier.Clear();
                }
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("AddNeweSupplier(): {0}", ex.Message));

            }
        }

        /// <summary>
        /// Same batch save as AddNeweSupplier, for the client table and the client business object.
        /// </summary>
        private void AddNeweClient()
        {
            try
            {
                VerifySelectProject(idProyectConcentrador);
                LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.DefaultBooks.Client CompanyBAL = new LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.DefaultBooks.Client();


                if (NeweClient.Rows.Count > 0)
                {

                    MessageToSplash("Por favor espere...", "Agregando " + NeweClient.Rows.Count.ToString() + " nuevos Clientes");
                    //Insert
                    foreach (DataRow dr in NeweClient.Rows)
                    {
                        var clientInfo = new LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.DefaultBooks.CLS_ClientInfo();

                        clientInfo.RFC = dr["RFC"].ToString();
                        clientInfo.NombreComercial = dr["NombreComercial"].ToString();
                        clientInfo.RazonSocial = dr["RazonSocial"].ToString();
                        clientInfo.Calle = dr["Calle"].ToString();
                        clientInfo.NoExterior = dr["NoExterior"].ToString();
                        clientInfo.NoInterior = dr["NoInterior"].ToString();
                        clientInfo.Referencia = dr["Referencia"].ToString();
                        clientInfo.Colonia = dr["Colonia"].ToString();
                        clientInfo.Localidad = dr["Localidad"].ToString();
                        clientInfo.Municipio = dr["Municipio"].ToString();
                        clientInfo.Estado = dr["Estado"].ToString();
                        clientInfo.Pais = dr["Pais"].ToString();
                        clientInfo.CodigoPostal = dr["CodigoPostal"].ToString();

                        MessageToSplash("Por favor espere...", "Agregando " + clientInfo.RFC + " nuevo Cliesi nte");
                        CompanyBAL.Save(clientInfo);
                    }
                    // Emptied after saving so that rows are not saved twice by the later flush in
                    // DeleteeClient.
                    NeweClient.Clear();
                }
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("AddNeweClient(): {0}", ex.Message));

            }
        }
        #endregion
        /**************************************************************************/
        #region Verificar Proyecto Select
        public void VerifySelectProject(string ProjectId)
        {
            // Makes the given project the active one by rewriting the global CONFIG settings and
            // connection strings; every later SqlHelper call that uses CONFIG then reaches that
            // project's databases until the next call.
            try
            {
                CLS_Project project = new CLS_Project();

                // A non-numeric project code makes Convert.ToInt32 throw, which surfaces as
                // "VerifySelectProject: ...".
                LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo cLS_Project = project.GetProjectFromSys(Convert.ToInt32(ProjectId));
                // Only when the local project list lacks the code is the license web service asked
                // for it.
                if (cLS_Project == null)
                {
                    using (var service = new LORVAVEX.MINETRA.CoreFoundation.MinetraLicenseService.Service())
                    {
                        service.AuthSoapHdValue = new LORVAVEX.MINETRA.CoreFoundation.MinetraLicenseService.AuthSoapHd();
                        // The header credentials are decrypted with AES256_Decrypt and then passed
                        // through Encrypt before they are sent.
                        service.AuthSoapHdValue.UserName = LORVAVEX.PROCNASA.BusinessLayer.CLS_Encryption.Encrypt(LORVAVEX.PROCNASA.BusinessLayer.CLS_Encryption.AES256_Decrypt("ENCRYPTED_SERVICE_USERNAME_PLACEHOLDER"));
                        service.AuthSoapHdValue.Password = LORVAVEX.PROCNASA.BusinessLayer.CLS_Encryption.Encrypt(LORVAVEX.PROCNASA.BusinessLayer.CLS_Encryption.AES256_Decrypt("ENCRYPTED_SERVICE_PASSWORD_PLACEHOLDER"));

                        LORVAVEX.MINETRA.CoreFoundation.MinetraLicenseService.CLS_ProjectInfo relationProject = service.GetProject(Convert.ToInt32(ProjectId));

                        if (relationProject == null)
                        {
                            // The service also lacks the project, so the switch fails and CONFIG
                            // keeps its previous project.
                            throw new Exception(string.Format("No fue posible encontrar al proyecto [{0}] especificado en el Projects.sys", ProjectId));
                        }

                        // Builds the local project record from the service's fields; the serial
                        // fields have no service counterpart here and are set to 0 and empty.
                        cLS_Project = new LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo();
                        cLS_Project.EstuderDatabase = relationProject.EstuderDatabsase;
                        cLS_Project.PasswordDatabase = relationProject.PasswordDatabase;
                        cLS_Project.EbookDatabase = relationProject.EbookDatabase;
                        cLS_Project.PasswordPassword = relationProject.PasswordPassword;
                        cLS_Project.ConfigurationName = relationProject.ConfigurationName;
                        cLS_Project.PasswordServer = relationProject.PasswordServer;
                        cLS_Project.PasswordUser = relationProject.PasswordUser;
                        cLS_Project.IdSerial = 0;
                        cLS_Project.Id = relationProject.Id;

                        cLS_Project.LicenseObjectId = relationProject.LicenseObjectId;
                        cLS_Project.LicenseSerial = string.Empty;
                    }
                }



                // From this point CONFIG is overwritten field by field, so a failure below can
                // leave it half switched.
                CONFIG.DbEstuder = cLS_Project.EstuderDatabase;
                CONFIG.DbPass = cLS_Project.PasswordDatabase;
                CONFIG.DbSystem = cLS_Project.EbookDatabase;
                CONFIG.Password = cLS_Project.PasswordPassword;
                CONFIG.ProjectName = cLS_Project.ConfigurationName;
                CONFIG.Server = cLS_Project.PasswordServer;
                CONFIG.Username = cLS_Project.PasswordUser;
                CONFIG.LicenseCode = cLS_Project.IdSerial.ToString();
                CONFIG.ProjectCode = cLS_Project.Id.ToString();

                CONFIG.LicenseObjectId = cLS_Project.LicenseObjectId;
                CONFIG.LicenseSerial = cLS_Project.LicenseSerial;

                // A stored user name selects SQL logins; an empty one selects Windows integrated
                // security for all three databases.
                if (!string.IsNullOrEmpty(CONFIG.Username))
                {
                    // Example: server "S1", user "u", password "p" and database "B" give
                    // "server=S1;uid=u;pwd=p;database=B".
                    CONFIG.SystemConnectionString = string.Format("server={0};uid={1};pwd={2};database={3}",
                                                   CONFIG.Server.ToString().Trim(), CONFIG.Username.ToString().Trim(),
                                                       CONFIG.Password.ToString().Trim(), CONFIG.DbSystem.ToString().Trim());
                    CONFIG.PassConnectionString = string.Format("server={0};uid={1};pwd={2};database={3}",
                                                   CONFIG.Server.ToString().Trim(), CONFIG.Username.ToString().Trim(),
                                                       CONFIG.Password.ToString().Trim(), CONFIG.DbPass.ToString().Trim());

                    CONFIG.EstuderConnectionString = string.Format("server={0};uid={1};pwd={2};database={3}",
                                                       CONFIG.Server.ToString().Trim(), CONFIG.Username.ToString().Trim(),
                                                           CONFIG.Password.ToString().Trim(), CONFIG.DbEstuder.ToString().Trim());
                }
                else
                {
                    CONFIG.SystemConnectionString = string.Format("Persist Security Info=False; Integrated Security=True; Initial Catalog={0}; Server={1}",
                                                    CONFIG.DbSystem.ToString().Trim(), CONFIG.Server.ToString().Trim());
                    CONFIG.PassConnectionString = string.Format("Persist Security Info=False; Integrated Security=True; Initial Catalog={0}; Server={1}",
                                                    CONFIG.DbPass.ToString().Trim(), CONFIG.Server.ToString().Trim());
                    CONFIG.EstuderConnectionString = string.Format("Persist Security Info=False; Integrated Security=True; Initial Catalog={0}; Server={1}",
                                                    CONFIG.DbEstuder.ToString().Trim(), CONFIG.Server.ToString().Trim());
                }

                // The legacy CONN_STRING names are aliases: SIST holds the Estuder string, PASS
                // the password string and BOOK the system string.
                CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString;
                CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString;
                CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString;

                CONFIG.CLAVE_SISTEMA = Resources.ProgramName;

                // Only the system database is tested, because it is the one every query in this
                // form uses.
                if (!SqlHelper.VerifyDatabaseConnection(CONFIG.SystemConnectionString))
                {
                    throw new Exception(string.Format("No fue posible contectarse al proyecto especificado: {0}", ProjectId));
                }
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("VerifySelectProject: {0}", ex.Message));
            }
        }
        #endregion
        /**************************************************************************/

        #region Función para Vericar y obtener Copias
        public void DeleteeSupplier()
        {
            // Collects the source project's suppliers whose RFC the destination lacks and saves
            // them into the destination; it depends on dteSupplirConcentrado having been loaded
            // for the destination first.
            try
            {

                // The source must be selected here because GeteSupplier and
                // GetStructTableeSupplier read whichever project CONFIG points at.
                VerifySelectProject(idProyect);
                saveLog("Proveedores de Clientes Concentrador " + CONFIG.ProjectName, "info");
                //Obtener Supplier
                MessageToSplash("Por favor espere...", "Obteniendo Proveedores de Proyecto");
                DataTable dteSupplier = GeteSupplier();

                // An empty table with the source schema, so ImportRow keeps every column that
                // AddNeweSupplier reads.
                NeweSupplier = GetStructTableeSupplier();
                MessageToSplash("Comparando Proveedores", " Proyecto Concentrador vs Proyecto ");
                // When the destination has no suppliers at all, the comparison is skipped and
                // every source supplier is copied.
                if (dteSupplirConcentrado.Rows.Count > 0)
                {
                    //AGREGAR NUEVO SUPLIER
                    int count = 0;
                    if (dteSupplier.Rows.Count > 0)
                    {
                        //Comparacion de Supplier
                        foreach (DataRow dr in dteSupplier.Rows)
                        {
                            // A source supplier counts as new only when no destination row has the
                            // same RFC text.
                            DataRow[] drs = dteSupplirConcentrado.Select(string.Format("RFC ='{0}'", dr["RFC"]));
                            if (drs.Count() == 0)
                            {
                                count++;
                                DataRow dr2 = NeweSupplier.NewRow();
                                dr2 = dr;
                                NeweSupplier.ImportRow(dr);

                                // Flushes in batches of 1000, for example 2500 new suppliers are
                                // saved as 1000, 1000 and then 500 by the final call.
                                if (NeweSupplier.Rows.Count == 1000)
                                {
                                    AddNeweSupplier();
                                    count = 0;
                                    MessageToSplash("Comparando Proveedores", " Proyecto Concentrador vs Proyecto ");
                                }
                            }
                        }
                    }
                }
                else
                {
                    // With an empty source, NeweSupplier stays the empty schema table and the
                    // final save adds nothing.
                    if (dteSupplier.Rows.Count > 0)
                    {
                        NeweSupplier = dteSupplier.Copy();
                    }
                }
                // Saves the remainder; it also leaves the destination project selected when the
                // method returns.
                AddNeweSupplier();
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("DeleteeSupplier(): {0}", ex.Message));
            }
        }
        public void DeleteeClient()
        {
            try
            {
                // Mirrors DeleteeSupplier for clients, with the same 1000-row batches and the same
                // copy-all case when the destination has no clients.
                VerifySelectProject(idProyect);
                saveLog("Proveedores de Clientes Concentrador " + CONFIG.ProjectName, "info");
                //Obtener Clientes
                MessageToSplash("Por favor espere...", "Obteniendo Cliente de Proyecto");
                DataTable dteClient = GeteClient();

                NeweClient = GetStructTableeClient();
                MessageToSplash("Comparando Clientes", " Proyecto Concentrador vs Proyecto ");
                if (dteClientConcentrado.Rows.Count > 0)
                {
                    //AGREGAR NUEVO Cliete

                    int count = 0;
                    if (dteClient.Rows.Count > 0)
                    {

                        //Comparacion de Cliete
                        foreach (DataRow dr in dteClient.Rows)
                        {
                            try
                            {
                                // Matching is by RFC text only, as for suppliers; other client
                                // fields are not compared.
                                DataRow[] drs = dteClientConcentrado.Select(string.Format("RFC ='{0}'", dr["RFC"]));
                                if (drs.Count() == 0)
                                {
                                    count++;
                                    DataRow dr2 = NeweClient.NewRow();
                                    dr2 = dr;
                                    NeweClient.ImportRow(dr);
                                    if (NeweClient.Rows.Count == 1000)
                                    {
                                        AddNeweClient();
                                        count = 0;
                                        MessageToSplash("Comparando Clientes", " Proyecto Concentrador vs Proyecto ");
                                    }
                                }
                            }
                            catch (Exception)
                            {

                                throw;
                            }
                        }
                    }

                }
                else
                {
                    if (dteClient.Rows.Count > 0)
                    {
                        NeweClient = dteClient.Copy();
                    }
                }
                AddNeweClient();
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("DeleteeClient(): {0}", ex.Message));
            }
        }
        /// <summary>
        /// Reads the supplier header table of the project CONFIG currently selects; rows with
        /// Num_doc of zero, below zero or null are left out.
        /// </summary>
        public DataTable GeteSupplier()
        {
            try
            {
                DataTable dt;
                LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA getTableName = new LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA();

                string tableNameSupplier;

                tableNameSupplier = getTableName.GetHeaderTableName("eSupplier");
                // The table name comes from GetHeaderTableName, so the SQL text follows whatever
                // name that lookup returns.
                string query = "select * from " + tableNameSupplier + " where Num_doc > 0";
                dt = SqlHelper.ExecuteDatatable(query, CONFIG.SystemConnectionString);
                return dt;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GeteSupplier(): {0}", ex.Message));
            }
        }
        /// <summary>
        /// Same query as GeteSupplier against the client header table.
        /// </summary>
        public DataTable GeteClient()
        {
            try
            {
                DataTable dt;
                LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA getTableName = new LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA();

                string tableNameSupplier;

                tableNameSupplier = getTableName.GetHeaderTableName("eClient");
                string query = "select * from " + tableNameSupplier + " where Num_doc > 0";
                dt = SqlHelper.ExecuteDatatable(query, CONFIG.SystemConnectionString);
                return dt;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GeteClient(): {0}", ex.Message));
            }
        }
        /// <summary>
        /// "top 0" returns no rows but the full column schema, which gives the batch buffers their
        /// structure.
        /// </summary>
        public DataTable GetStructTableeSupplier()
        {
            try
            {
                DataTable dt;
                LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA getTableName = new LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA();

                string tableNameSupplier;

                tableNameSupplier = getTableName.GetHeaderTableName("eSupplier");
                string query = "select top 0 * from " + tableNameSupplier + " where Num_doc > 0";
                dt = SqlHelper.ExecuteDatatable(query, CONFIG.SystemConnectionString);
                return dt;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GeteSupplier(): {0}", ex.Message));
            }
        }
        /// <summary>
        /// Client counterpart of GetStructTableeSupplier, used to shape NeweClient.
        /// </summary>
        public DataTable GetStructTableeClient()
        {
            try
            {
                DataTable dt;
                LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA getTableName = new LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA();

                string tableNameSupplier;

                tableNameSupplier = getTableName.GetHeaderTableName("eClient");
                string query = "select top 0 * from " + tableNameSupplier + " where Num_doc > 0";
                dt = SqlHelper.ExecuteDatatable(query, CONFIG.SystemConnectionString);
                return dt;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GeteSupplier(): {0}", ex.Message));
            }
        }
        #endregion
        /**************************************************************************/
        #region log
        public void saveLog(string Message, string type)
        {
            // Appends one timestamped line to a daily file under a Temp folder relative to the
            // working directory; any failure is ignored, so logging never stops the import.
            try
            {
                // The name uses the project selected at call time, so one run spreads lines over
                // several files; with user "u" and project 12 the file is "Temp/Log-u-12-" plus
                // the yyyyMMdd date.
                string path = $"Temp/Log-{CONFIG.Username}-{CONFIG.ProjectCode}-{DateTime.Now.ToString("yyyyMMdd")}.txt";

                if (!Directory.Exists("Temp"))
                    Directory.CreateDirectory("Temp");


                if (!File.Exists(path))
                    File.Create(path).Dispose();


                // The writer is closed after each line, so every line reaches disk before the next
                // step runs.
                StreamWriter sw = File.AppendText(path);

                sw.Write($"{DateTime.Now} [{type}]:{Message}");
                sw.WriteLine();
                sw.Flush();
                sw.Close();
            }
            catch (Exception)
            {
            }
        }
        #endregion
        /**************************************************************************/
        #region Identificar proyecto concentrador
        public void GetidProjectConcentradora2()
        {
            // Same lookup as GetidProjectConcentradora, but it reads ConcentradoraInfo.xml from
            // the working directory and writes no audit entries.
            string ProjectCodeActual = CONFIG.ProjectCode;

            DataSet ds = new DataSet();
            string Pojc = "";
            //Leer el XML

            string rt = Path.Combine(Environment.CurrentDirectory, "ConcentradoraInfo.xml");

            if (File.Exists(rt))
            {

                ds.ReadXml(rt);
                foreach (DataTable dt in ds.Tables)
                {
                    foreach (DataRow dr in dt.Rows)
                    {
                        Pojc = dr["ProjectId"].ToString();
                    }
                }
                if (!string.IsNullOrEmpty(Pojc))
                {
                    VerifySelectProject(Pojc);
                    CrearTablaBitacoraProcesosBlackLists();
                    DBConcentrador = CONFIG.DbSystem;
                    StringConectionConcentrador = CONFIG.SystemConnectionString;
                    VerifySelectProject(ProjectCodeActual);
                }
            }

            if (string.IsNullOrWhiteSpace(DBConcentrador) || string.IsNullOrWhiteSpace(StringConectionConcentrador))
            {
                VerifySelectProject(idProyectConcentrador);
                CrearTablaBitacoraProcesosBlackLists();
                DBConcentrador = CONFIG.DbSystem;
                StringConectionConcentrador = CONFIG.SystemConnectionString;
                VerifySelectProject(ProjectCodeActual);
            }
        }
        /// <summary>
        /// Sets the log database: the project named in ConcentradoraInfo.xml if present and
        /// reachable, otherwise the project selected at load; either way it ends with the caller's
        /// project selected again.
        /// </summary>
        public void GetidProjectConcentradora()
        {
            CLS_Bitacora bitacora = new CLS_Bitacora();
            string ProjectCodeActual = CONFIG.ProjectCode;

            DataSet ds = new DataSet();
            string Pojc = "";
            // DirectoryInfo is built from the assembly file path, so Parent is the folder that
            // contains the assembly.
            string asemblyPahr = System.Reflection.Assembly.GetExecutingAssembly().Location;

            DirectoryInfo directorio = new DirectoryInfo(asemblyPahr);
            string padreDelPadre = directorio.Parent.FullName;

            //Leer el XML
            string rt = Path.Combine(padreDelPadre, "ConcentradoraInfo.xml");

            if (File.Exists(rt))
            {

                ds.ReadXml(rt);
                // Every row of every table is visited and each overwrites Pojc, so the last
                // ProjectId in the file wins.
                foreach (DataTable dt in ds.Tables)
                {
                    foreach (DataRow dr in dt.Rows)
                    {
                        Pojc = dr["ProjectId"].ToString();
                    }
                }
                if (!string.IsNullOrEmpty(Pojc))
                {
                    // Switching first is required because CrearTablaBitacoraProcesosBlackLists and
                    // the saved connection string both use the currently selected project.
                    VerifySelectProject(Pojc);
                    CrearTablaBitacoraProcesosBlackLists();
                    DBConcentrador = CONFIG.DbSystem;
                    bitacora.PushBitacora(gUsuario.ID,
                        LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_BitacoraInfo.eType.Informacion,
                        DBConcentrador);

                    saveLog($"dbconsentradora :" + DBConcentrador + " : proyecto concentrador" + Pojc, "info");
                    StringConectionConcentrador = CONFIG.SystemConnectionString;
                    // Switches back so the rest of the form starts from the project that was
                    // active before.
                    VerifySelectProject(ProjectCodeActual);
                }
                else
                {
                    bitacora.PushBitacora(gUsuario.ID,
                        LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_BitacoraInfo.eType.Informacion,
                        "no se encontro IdProject: " + Pojc);
                }
            }
            else
            {
                bitacora.PushBitacora(gUsuario.ID,
                    LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_BitacoraInfo.eType.Informacion,
                    "No existe la ruta: " + rt);
            }

            // Runs when the XML gave nothing usable, and also if it somehow left either value
            // empty; the log table is then created in the load-time project.
            if (string.IsNullOrWhiteSpace(DBConcentrador) || string.IsNullOrWhiteSpace(StringConectionConcentrador))
            {
                VerifySelectProject(idProyectConcentrador);
                CrearTablaBitacoraProcesosBlackLists();
                DBConcentrador = CONFIG.DbSystem;
                StringConectionConcentrador = CONFIG.SystemConnectionString;
                VerifySelectProject(ProjectCodeActual);
            }
        }
        /// <summary>
        /// Creates the log table once in the selected project's system database; the IF NOT EXISTS
        /// guard makes repeated calls do nothing.
        /// </summary>
        public void CrearTablaBitacoraProcesosBlackLists()
        {
            try
            {
                string Query = "IF NOT EXISTS(SELECT 1 FROM sys.objects WHERE name = 'BITACORA_PROCESOS_BLACKLISTS')";
                Query += " BEGIN";
                Query += " CREATE TABLE BITACORA_PROCESOS_BLACKLISTS(";
                Query += " CVE_ENC INT IDENTITY(1,1) NOT NULL,";
                Query += " FHA_ALTA DATETIME NOT NULL,";
                Query += " CVE_EMPRESA NVARCHAR(50) NOT NULL,";
                Query += " CVE_ACTIVIDAD NVARCHAR(10) NOT NULL,";
                Query += " DESCRIPCION_ACTIVIDAD NVARCHAR(MAX) NOT NULL,";
                Query += " ESTATUS NVARCHAR(10) NOT NULL,";
                Query += " OBSERVACIONES NVARCHAR(MAX),";
                Query += " CVE_PROCESO NVARCHAR(15) NOT NULL,)";
                Query += " END";
                Query = Query == null ? "" : Query;
                SqlHelper.ExecuteNonQuery(Query, CONFIG.SystemConnectionString);
            }
            catch (Exception ex)
            {
                throw new Exception("CrearTablaBitacoraProcesosBlackLists(): " + ex.Message);
            }
        }
        /// <summary>
        /// Writes one log row into DBConcentrador through StringConectionConcentrador; CVE_EMPRESA
        /// is the RFC of the project selected at call time, not of the log database.
        /// </summary>
        public void insertBitacoraProcesosBlackLists(int Actividad, string DescActividad, string Estatus, string Observaciones)
        {
            try
            {
                // Opened on each call, so the RFC follows project switches made between log rows.
                CLS_CompaniaBAL cLS_CompaniaBAL = new CLS_CompaniaBAL();
                CLS_CompaniaInfo cLS_CompaniaInfo = cLS_CompaniaBAL.GetCompaniaInfo();

                string NameActividad = "";
                // Codes outside 1 to 4 leave the prefix empty, so the description is just
                // DescActividad.
                switch (Actividad)
                {
                    case 1: NameActividad = "VERIFICACION FECHA: "; break;
                    case 2: NameActividad = "UNIFICACION: "; break;
                    case 3: NameActividad = "VERIFICACION: "; break;
                    case 4: NameActividad = "CORREO EXCEPCIÓN: "; break;
                }
                // A fixed Spanish culture keeps day names in Spanish on any machine; "viernes"
                // becomes "VIERNES" and any other day becomes "DIARIA".
                string isDay = DateTime.Now.ToString("dddd", new CultureInfo("es-ES"));
                isDay = isDay.ToUpper() == "VIERNES" ? "VIERNES" : "DIARIA";

                // The three-part name targets the log database by name, and GETDATE() stamps the
                // row with the SQL server's clock.
                string Query = "INSERT INTO " + DBConcentrador + ".[dbo].BITACORA_PROCESOS_BLACKLISTS (FHA_ALTA,CVE_EMPRESA,CVE_ACTIVIDAD,DESCRIPCION_ACTIVIDAD,ESTATUS,OBSERVACIONES,CVE_PROCESO) VALUES (GETDATE(),";
                Query += "'" + EscapeSqlText(cLS_CompaniaInfo.Rfc) + "',";
                Query += "'" + Actividad.ToString() + "',";
                Query += "'" + EscapeSqlText(NameActividad + DescActividad) + "',";
                Query += "'" + EscapeSqlText(Estatus) + "',";
                Query += "'" + EscapeSqlText(Observaciones) + "',";
                Query += "'" + isDay + "')";

                // Uses the saved log connection rather than CONFIG, so log rows are written there
                // while other projects are selected.
                SqlHelper.ExecuteNonQuery(Query, StringConectionConcentrador);
            }
            catch (Exception ex)
            {
                throw new Exception("insertBitacoraProcesosBlackLists: " + ex.Message);
            }
        }

        /// <summary>
        /// Null becomes an empty string and each single quote is doubled, for example "A'B" becomes
        /// "A''B" inside the SQL literal.
        /// </summary>
        private static string EscapeSqlText(string value)
        {
            return value == null ? "" : value.Replace("'", "''");
        }
        #endregion
        /**************************************************************************/
    }

}
