/*
 * Handles a group of menu actions. Some open the payroll Excel report or the supplier and client
 * payment subsets, each only when the user has the right permission. VerifySelectProject selects a
 * project and fills the global CONFIG settings and connection strings. The rest view, print or
 * bulk-export SAT comprobantes as XML or PDF. The actions keep no instance state between calls;
 * they share only the static CONFIG values, which VerifySelectProject writes and the XML and PDF
 * actions read for their database connection. Selected comprobantes arrive as one comma-separated
 * UUID string, or from the session variable EXE.&UUID when a session id is given, and are split
 * into an array before each record is looked up through CLS_gMaestraSAT_BAL. The download and PDF
 * actions catch their errors and show them in a message box, while the XML viewers and
 * VerifySelectProject throw to their callers.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using System.Xml;
using AuditaNET.Contracts;
using AuditaNET.Forms;
using AuditaNET.Properties;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraRichEdit;
using LORVAVEX.MINETRA.Core.Encrypt;
using LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.CHK_NET.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects;
using LORVAVEX.MINETRA.CoreFoundation.CHK_NET.WinForms;
using LORVAVEX.MINETRA.CoreFoundation.CHK_NET.WinForms.Forms;
using LORVAVEX.MINETRA.CoreFoundation.MinetraLicenseService;
using LORVAVEX.MINETRA.CoreFoundation.eBook;
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.AdminSatellites;
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks;
using LORVAVEX.MINETRA.eBook.WinForms.Classes;
using LORVAVEX.MINETRA.Satelites.Guardata.ChkNet.WinForms.Forms;
using LORVAVEX.MINETRA.Satelites.Guardata.Core;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.Cfdi;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.Complementos;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.ControlPolicy;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.ControlPolicy.ImportAccounting;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.FixedAssets;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.Invoices;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.OtrosSistemas;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.Payments;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.PettyCash;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.PorPagar_PorCobrar;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.RecibosHonorarios;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.RecibosNomina;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.Sat;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.FixedAssets;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.InternalBooks;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects;
using LORVAVEX.MINETRA.WinForms.Common;
using LORVAVEX.MINETRA.WinForms.eBook;
using LORVAVEX.MINETRA.WinForms.eBook.Forms;
using LORVAVEX.MINETRA.WinForms.eBOOK.DTO;
using LORVAVEX.PROCNASA.Classes;
using LORVAVEX.PROCNASA.DataAccess;
using LORVAVEX.PROCNASA.GLOBAL;
using LORVAVEX.MINETRA.WinForms.Security.Classes;
using LORVAVEX.MINETRA.WinForms.Security.Forms;
using LORVAVEX.PROCNASA.BusinessLayer;
using AuditaNET.Voucher;
using AuditaNET.Voucher.Model;
using DevExpress.XtraSplashScreen;
using LORVAVEX.PROCNASA.WinForms.Forms.Filters;
using System.IO.Compression;
using Ionic.Zip;
using Documento = AuditaNET.Voucher.Model.Documento;
using FileMode = System.IO.FileMode;
using System.Net.Http;
using DevExpress.XtraEditors;
using LORVAVEX.MINETRA.Core.Services.SatHelper.Cfdi;
using SemaphoreSlim = System.Threading.SemaphoreSlim;
using Task = System.Threading.Tasks.Task;
using System.Threading;
using System.Linq;
using LORVAVEX.PROCNASA.Classes.Licensing;
using AuditaNET.BusinessLayer;
using DevExpress.Utils.Extensions;
using DevExpress.XtraVerticalGrid.Rows;
using GuardataCore.v4._0._0._15.LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.ImportadorDin;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.Poliza;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.Invoices.DetalleCfdi;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.Cfdi;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.RecibosHonorarios;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.Satelites.BusinessLayer;
using LORVAVEX.MINETRA.WindowsServices.PrestadorAppServicios.Entities.DAO;
using LORVAVEX.MINETRA.WindowsServices.PrestadorAppServicios.Entities.DTO;
using static AuditaNET.Voucher.BusinessLayer.CLS_PolizaCfdiHelper;

namespace AuditaNET.Classes
{
    public partial class CLS_MenuOptions : BaseMenuOptions
    {
        public const string Server = "ConnectionServer";

        /// <summary>
        /// Opens the payroll receipts Excel filter form only when the user holds the payroll
        /// permission; when the permission object is null the method does nothing and shows no
        /// message. The first list entry picks the satellite: a null or empty list or "1" selects
        /// AuditaNET, "0" selects Guardata, and any other value leaves CurrentSatellite as the form
        /// was created with it.
        /// </summary>
        private void performReporteNomiExcel2(List<string> m_ParameterList)
        {
            CLS_PermissionBAL PermissionsBal = new CLS_PermissionBAL();
            CLS_PERMISOS OPCIONES = PermissionsBal.GetUserPermissionsOverAuditaNet();

            if (OPCIONES != null)
            {
                // Permission 2 is the payroll receipts one, which performReportRecibosNominasSAT
                // checks with the same denial message.
                bool canShowReport = OPCIONES[2];

                if (canShowReport)
                {
                    RecibosNominaExcelSAT2 Filtro = new RecibosNominaExcelSAT2();

                    // Example: a list holding "0" passes the first three tests and sets Guardata;
                    // a list holding "2" matches no branch, yet the form still opens through
                    // performForm below.
                    if (m_ParameterList == null)
                        Filtro.CurrentSatellite = RecibosNominaExcelSAT2.SatelliteType.AuditaNET;
                    else if (m_ParameterList.Count == 0)
                        Filtro.CurrentSatellite = RecibosNominaExcelSAT2.SatelliteType.AuditaNET;
                    else if (m_ParameterList[0] == "1")
                        Filtro.CurrentSatellite = RecibosNominaExcelSAT2.SatelliteType.AuditaNET;
                    else if (m_ParameterList[0] == "0")
                        Filtro.CurrentSatellite = RecibosNominaExcelSAT2.SatelliteType.Guardata;

                    performForm(Filtro);
                }
                else
                    MessageBox.Show(@"No tiene los permisos para visualizar los recibos de nómina.",
                         "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Opens the generic payments subset for suppliers, gated by the audita_subset_proveedores
        /// permission. The subset is obtained for the payment complement table type under the label
        /// "Proveedores" and then opened by its Id through CLS_Subset.PerformSubSet, with an empty
        /// parameter table.
        /// </summary>
        private void performPagosProveedoresSubset()
        {
            CLS_PermissionBAL PermissionsBal = new CLS_PermissionBAL();
            CLS_PERMISOS Permisos = PermissionsBal.GetUserPermissionsOverAuditaNet();

            if (Permisos != null)
            {
                bool canShowProvedorSubset = Permisos[(int)CLS_PERMISOS_Sistema.audita_subset_proveedores];

                if (canShowProvedorSubset)
                {
                    CLS_RecepcionPagosBAL Bal = new CLS_RecepcionPagosBAL();

                    CLS_SubsetInfo Info = Bal
                                          .GetOrCreateSubsetGenericPagosProveedoresClientes(
                                                (int)CLS_RelatedTypeTableSAT.ComplementoPagos,
                                                "Proveedores");


                    CLS_SubSet SubsetBal = new CLS_SubSet();
                    // Obtiene los procesos del subconjunto
                    // de lo contrario, no se mostraran en la interfaz de
                    // del CLS_I_Subset.
                    if (Info.Processes != null)
                        Info.Processes = SubsetBal.GetSubsetProcessList(Info.Id);
                    LORVAVEX.MINETRA.WinForms.eBOOK.CLS_Subset Subset = new LORVAVEX.MINETRA.WinForms.eBOOK.CLS_Subset();
                    Subset.PerformSubSet(Info.Id, new Hashtable(), true);
                }
                else
                {
                    MessageBox.Show("No posee permisos para Proveedores", "Sub-conjunto",
                        MessageBoxButtons.OK);
                }
            }
        }

        /// <summary>
        /// Client counterpart of the supplier subset action, gated by audita_subset_clientes and
        /// using the label "Clientes". Instead of passing only an Id, it hands the whole
        /// CLS_SubsetInfo to the xEBC560013 form and shows that form modally. Before that, it fills
        /// in the process list when Processes came back null.
        /// </summary>
        private void performPagosClientesSubset()
        {
            CLS_PermissionBAL PermissionsBal = new CLS_PermissionBAL();
            CLS_PERMISOS Permisos = PermissionsBal.GetUserPermissionsOverAuditaNet();

            if (Permisos != null)
            {
                bool showClientSubset = Permisos[(int)CLS_PERMISOS_Sistema.audita_subset_clientes];

                if (showClientSubset)
                {
                    CLS_RecepcionPagosBAL Bal = new CLS_RecepcionPagosBAL();

                    CLS_SubsetInfo Info = Bal
                                         .GetOrCreateSubsetGenericPagosProveedoresClientes(
                                                (int)CLS_RelatedTypeTableSAT.ComplementoPagos,
                                                 "Clientes");

                    CLS_SubSet SubsetBal = new CLS_SubSet();
                    // Obtiene los procesos del subconjunto
                    // de lo contrario, no se mostraran en la interfaz de
                    // del CLS_I_Subset.
                    if (Info.Processes == null)
                        Info.Processes = SubsetBal.GetSubsetProcessList(Info.Id);

                    LORVAVEX.MINETRA.WinForms.eBOOK.Forms.xEBC560013 subsetForm = new LORVAVEX.MINETRA.WinForms.eBOOK.Forms.xEBC560013(Info);
                    subsetForm.ShowDialog();
                }
                else
                {
                    MessageBox.Show("No posee permisos para Clientes", "Sub-conjunto",
                        MessageBoxButtons.OK);
                }
            }
        }

        /// <summary>
        /// Loads project ProjectId and points the application at it by writing the static CONFIG
        /// fields and the three connection strings. The XML and PDF actions in this class read
        /// CONFIG.SystemConnectionString, which is set here. Any failure is rethrown as a new
        /// Exception whose message starts with "VerifySelectProject: ". This includes a non-numeric
        /// id rejected by Convert.ToInt32.
        /// </summary>
        public void VerifySelectProject(string ProjectId)
        {
            try
            {
                // Se obtiene el proyecto desde el archivo Projects.sys
                CLS_Project ProjectBal = new CLS_Project();
                LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo info = ProjectBal.GetProjectFromSys(Convert.ToInt32(ProjectId));

                // Fallback when Projects.sys has no entry for the id: the project is requested
                // from the license web service instead, and a null reply ends the method with an
                // exception.
                if (info == null)
                {
                    using (var licenseService = new Service())
                    {
                        // The SOAP authentication header carries credentials that are decrypted
                        // from stored AES-256 values and then re-encrypted with
                        // CLS_Encryption.Encrypt before being sent.
                        licenseService.AuthSoapHdValue = new AuthSoapHd
                        {
                            UserName = CLS_Encryption.Encrypt(CLS_Encryption.AES256_Decrypt("<encrypted-service-user>")),
                            Password = CLS_Encryption.Encrypt(CLS_Encryption.AES256_Decrypt("<encrypted-service-password>"))
                        };

                        // Obtiene la información del proyecto de parte del servicio de licencias.
                        LORVAVEX.MINETRA.CoreFoundation.MinetraLicenseService.CLS_ProjectInfo projectInfo = licenseService.GetProject(Convert.ToInt32(ProjectId));

                        if (projectInfo == null)
                        {
                            throw new Exception(string.Format("No fue posible encontrar al proyecto [{0}] especificado en el Projects.sys", ProjectId));
                        }

                        // Maps the service record onto the local project type. Projects found this
                        // way have no local serial, so IdSerial is 0 and LicenseSerial is empty;
                        // CONFIG.LicenseCode then becomes "0".
                        info = new LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo
                        {
                            EstuderDatabase = projectInfo.EstuderDatabsase,
                            PasswordDatabase = projectInfo.PasswordDatabase,
                            EbookDatabase = projectInfo.EbookDatabase,
                            PasswordPassword = projectInfo.PasswordPassword,
                            ConfigurationName = projectInfo.ConfigurationName,
                            PasswordServer = projectInfo.PasswordServer,
                            PasswordUser = projectInfo.PasswordUser,
                            IdSerial = 0,
                            Id = projectInfo.Id,
                            LicenseObjectId = projectInfo.LicenseObjectId,
                            LicenseSerial = string.Empty
                        };
                    }
                }

                // From here on both sources are handled alike; the CONFIG fields are written first
                // because the connection strings below are assembled from them.
                CONFIG.DbEstuder = info.EstuderDatabase;
                CONFIG.DbPass = info.PasswordDatabase;
                CONFIG.DbSystem = info.EbookDatabase;
                CONFIG.Password = info.PasswordPassword;
                CONFIG.ProjectName = info.ConfigurationName;
                CONFIG.Server = info.PasswordServer;
                CONFIG.Username = info.PasswordUser;
                CONFIG.LicenseCode = info.IdSerial.ToString();
                CONFIG.ProjectCode = info.Id.ToString();
                CONFIG.LicenseObjectId = info.LicenseObjectId;
                CONFIG.LicenseSerial = info.LicenseSerial;


                //configurchacion de credenciales
                if (!string.IsNullOrEmpty(CONFIG.Username))
                {
                    // With a SQL user name, all three strings use SQL authentication with the same
                    // server and credentials and differ only in database: DbSystem, DbPass and
                    // DbEstuder. Example: server SRV, user u, password p and DbSystem BOOK give
                    // "server=SRV;uid=u;pwd=p;database=BOOK".
                    CONFIG.SystemConnectionString = string.Format("server={0};uid={1};pwd={2};database={3}",
                       CONFIG.Server.ToString().Trim(), CONFIG.Username.ToString().Trim(), CONFIG.Password.ToString().Trim(), CONFIG.DbSystem.ToString().Trim());

                    CONFIG.PassConnectionString = string.Format("server={0};uid={1};pwd={2};database={3}",
                       CONFIG.Server.ToString().Trim(), CONFIG.Username.ToString().Trim(), CONFIG.Password.ToString().Trim(), CONFIG.DbPass.ToString().Trim());

                    CONFIG.EstuderConnectionString = string.Format("server={0};uid={1};pwd={2};database={3}",
                       CONFIG.Server.ToString().Trim(), CONFIG.Username.ToString().Trim(), CONFIG.Password.ToString().Trim(), CONFIG.DbEstuder.ToString().Trim());

                }
                else
                {
                    //Integrated Security
                    CONFIG.SystemConnectionString = string.Format("Persist Security Info=False; Integrated Security=True; Initial Catalog={0}; Server={1}",
                       CONFIG.DbSystem.ToString().Trim(), CONFIG.Server.ToString().Trim());

                    // An empty user name switches all three strings to Windows integrated
                    // security, so the stored user and password play no part; only catalog and
                    // server differ between them.
                    CONFIG.PassConnectionString = string.Format("Persist Security Info=False; Integrated Security=True; Initial Catalog={0}; Server={1}",
                       CONFIG.DbPass.ToString().Trim(), CONFIG.Server.ToString().Trim());

                    CONFIG.EstuderConnectionString = string.Format("Persist Security Info=False; Integrated Security=True; Initial Catalog={0}; Server={1}",
                      CONFIG.DbEstuder.ToString().Trim(), CONFIG.Server.ToString().Trim());
                }



                // The CONN_STRING_* names map crosswise: SIST receives the Estuder string and BOOK
                // receives the system string.
                CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString;
                CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString;
                CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString;
                CONFIG.CLAVE_SISTEMA = Resources.ProgramName;

                // Only the system connection is tested. A failure throws into the catch below, and
                // CONFIG keeps the values already written above.
                if (!SqlHelper.VerifyDatabaseConnection(CONFIG.SystemConnectionString))
                {
                    throw new Exception(string.Format("No fue posible contectarse al proyecto especificado: {0}",
                        ProjectId));
                }
            }
            catch (Exception Exp)
            {
                // Wrapping keeps only Exp.Message, so the original exception type and stack trace
                // do not reach the caller.
                throw new Exception(string.Format("VerifySelectProject: {0}", Exp.Message));
            }

        }

        /// <summary>
        /// Shows the XML of one comprobante, found by UUID, in the xANV100010 viewer. A comma in
        /// Uuid means several rows were selected, which only produces an information message. A
        /// missing record, or an XML that is empty or whitespace-only, throws an Exception that
        /// this method does not catch, so the caller must handle it.
        /// </summary>
        private void PerformViewXMLByUuid(string Uuid)
        {
            CLS_gMaestraSAT_BAL Bal = new CLS_gMaestraSAT_BAL();

            if (!Uuid.Contains(","))
            {
                using (xANV100010 Form = new xANV100010())
                {
                    CLS_gMaestraInfo Info = new CLS_gMaestraInfo();
                    // The record is looked up with CONFIG.SystemConnectionString, so that value
                    // must already be set when this runs.
                    Info = Bal.GetEntityObjectByUUID(Uuid, CONFIG.SystemConnectionString);

                    if (Info == null)
                        throw new Exception("XML no encontrado. Favor de intentar la descarga de comprobantes");

                    // The XML text is loaded separately by the record's uuid and attached to Info
                    // before the viewer receives it.
                    Info.XML = Bal.GetGenericXML(Info.uuid);

                    if (string.IsNullOrEmpty(Info.XML) || string.Compare(Info.XML.Trim(), String.Empty, true) == 0)
                        throw new Exception("El registro seleccionado no contiene el XML. Algunas ocaciones el SAT no regresa el XML verique el UUID seleccionado en el portal de contribuyente del SAT.");

                    Form.gMaestraInfo = Info;
                    Form.ShowDialog();
                }
            }
            else
            {
                MessageBox.Show("Solo debe seleccionar un xml para poder visualizarlo.",
                   "PerformViewXMLByUuid", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }

        }


        /// <summary>
        /// Same viewer flow as PerformViewXMLByUuid, but ID is a numeric record id converted with
        /// Convert.ToInt32, so a non-numeric value throws FormatException. The XML is then fetched
        /// by the uuid of the record found.
        /// </summary>
        private void PerformVerXMLPago(string ID)
        {
            CLS_gMaestraSAT_BAL Bal = new CLS_gMaestraSAT_BAL();

            if (!ID.Contains(","))
            {
                using (xANV100010 Form = new xANV100010())
                {
                    CLS_gMaestraInfo Info = new CLS_gMaestraInfo();
                    Info = Bal.GetEntityObjects(Convert.ToInt32(ID));

                    Info.XML = Bal.GetGenericXML(Info.uuid);

                    if (string.IsNullOrEmpty(Info.XML) || string.Compare(Info.XML.Trim(), String.Empty, true) == 0)
                        throw new Exception("El registro seleccionado no contiene el XML. Algunas ocaciones el SAT no regresa el XML verique el UUID seleccionado en el portal de contribuyente del SAT.");

                    Form.gMaestraInfo = Info;
                    Form.ShowDialog();
                }
            }
            else
            {
                MessageBox.Show("Solo debe seleccionar un xml para poder visualizarlo.",
                   "VerXML", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }

        }

        /// <summary>
        /// Prints one Crystal report covering all selected comprobantes. The first UUID decides the
        /// report: an Origen equal to "Recibos de Nómina" selects GetRecibosSAT, and any other
        /// origin selects GetComprobantesSAT. Every UUID is then resolved to its record ID, and the
        /// IDs are joined into a single comma-separated parameter. Any exception is shown with its
        /// message and stack trace instead of propagating.
        /// </summary>
        private void PerformVerPDFPago(string UUID)
        {
            try
            {
                string[] VectorUUID = null;

                // The copy loop yields the same entries as Split; a string without commas becomes
                // a one-element array.
                if (UUID.Contains(","))
                {
                    char SplitChar = Convert.ToChar(",");

                    string[] temp = UUID.Split(SplitChar);

                    VectorUUID = new string[temp.Length];

                    for (int X = 0; X < temp.Length; X++)
                    {
                        VectorUUID[X] = temp[X];
                    }
                }
                else
                {
                    VectorUUID = new string[1];
                    VectorUUID[0] = UUID;
                }

                CLS_gMaestraSAT_BAL Bal = new CLS_gMaestraSAT_BAL();

                //Se obtiene el nombre del archivo
                CLS_gMaestraSATFieldNames FieldNames = new CLS_gMaestraSATFieldNames();
                CLS_gMaestraInfo Info = Bal.GetEntityObjectsByUUID(VectorUUID[0].ToString(), FieldNames);

                if (Info == null)
                    throw new Exception("El comprobante relacionado no está importado");

                //Se obtiene el reporte
                LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL Report = new LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL();
                CLS_ReportInfo ReportInfo = null;

                // The match is exact and case-sensitive; trimming the literal changes nothing, so
                // only padding around Info.Origen is ignored.
                if (string.Equals(Info.Origen.Trim(), "Recibos de Nómina".Trim()))
                {
                    ReportInfo = Report.GetReport("GetRecibosSAT");
                }
                else
                {
                    ReportInfo = Report.GetReport("GetComprobantesSAT");
                }

                if (ReportInfo == null)
                {
                    throw new Exception("No se ha encontrado el reporte.");
                }

                ArrayList ParamList = new ArrayList();

                string uuidFilter = string.Empty;

                // Builds the filter by appending IDs: UUIDs resolving to IDs 15 and 42 give
                // "15,42"; a single UUID gives just "15".
                for (int i = 0; i < VectorUUID.Length; i++)
                {
                    Info = Bal.GetEntityObjectsByUUID(VectorUUID[i], FieldNames);

                    if (string.IsNullOrEmpty(uuidFilter))
                    {
                        uuidFilter = Info.ID.ToString();
                    }
                    else
                    {
                        uuidFilter = $"{uuidFilter},{Info.ID}";
                    }
                }

                ParamList.Add(uuidFilter);

                //Se carga el reporte
                if (string.IsNullOrWhiteSpace(CONFIG.UsernameEstuder))
                {
#pragma warning disable 618
                    // With no Estuder user name the report runs on CLS_Report's own connection;
                    // otherwise it is pointed at CONFIG.SystemConnectionString. Warning 618 is
                    // suppressed because CLS_Report is marked obsolete.
                    CLS_Report Reporte = new CLS_Report();
#pragma warning restore 618
                    Reporte.PerformReport(ReportInfo.Id, ParamList, 0);
                }
                else
                {
#pragma warning disable 618
                    CLS_Report Reporte = new CLS_Report()
#pragma warning restore 618
                    {
                        connectionString = CONFIG.SystemConnectionString
                    };
                    Reporte.PerformReport(ReportInfo.Id, ParamList, 0);
                }
            }
            catch (Exception Exp)
            {
                MessageBox.Show(Exp.Message + Environment.NewLine + Exp.StackTrace, "Información",
                    MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Writes the XML of each selected comprobante into a folder the user picks, after a Yes/No
        /// confirmation. When SessionID is not empty, the UUID argument is replaced by the session
        /// variable EXE.&amp;UUID. File names come from GetMaestraOutputFileName, using the
        /// FormatOutputName pattern from the general configuration.
        /// </summary>
        private void PeformDescargarXML(string UUID, string SessionID)
        {
            try
            {
                CLS_gMaestraSAT_BAL Bal = new CLS_gMaestraSAT_BAL();

                if (MessageBox.Show("¿Desea exportar los XMLs seleccionados?.", "",
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    string ErrorPersonalizado = "";
                    string formatOutputName = string.Empty;
                    // Read once before the loop, so every file in the batch uses the same naming
                    // pattern.
                    CLS_GeneralConfig_Info generalConfig = new CLS_GeneralConfig_BAL().GetGeneralConfigInfo();
                    formatOutputName = generalConfig.FormatOutputName;

                    if (SessionID != "")
                    {
                        bool result = true;
                        CLS_SESS_VARS vars = new CLS_SESS_VARS(SessionID);


                        UUID = vars.getVar("EXE.&UUID", ref result);
                    }

                    string[] VectorUUID = null;

                    if (UUID.Contains(","))
                    {
                        char SplitChar = Convert.ToChar(",");

                        string[] temp = UUID.Split(SplitChar);

                        VectorUUID = new string[temp.Length];

                        for (int X = 0; X < temp.Length; X++)
                        {
                            VectorUUID[X] = temp[X];
                        }
                    }
                    else
                    {
                        VectorUUID = new string[1];
                        VectorUUID[0] = UUID;
                    }

                    CLS_gMaestraSATFieldNames FieldNames = new CLS_gMaestraSATFieldNames();
                    CLS_gMaestraSAT_BAL Info_Bll = new CLS_gMaestraSAT_BAL();

                    string Directory = "";

                    SaveFileDialog SFD = new SaveFileDialog();
                    // The save dialog only serves to choose a folder: the proposed name is a
                    // placeholder and only the directory part of the chosen path is used.
                    SFD.FileName = "Save Here";

                    if (SFD.ShowDialog() == DialogResult.OK)
                    {
                        Directory = Path.GetDirectoryName(SFD.FileName);
                        if (!string.IsNullOrEmpty(Directory))
                        {
                            for (int i = 0; i < VectorUUID.Length; i++)
                            {
                                // Values longer than the 36 characters of a standard UUID lose a
                                // trailing hyphen followed by one to five digits; for example, a
                                // 36-character UUID followed by "-12" becomes the bare
                                // 36-character UUID again.
                                if (VectorUUID[i].Length > 36) VectorUUID[i] = Regex.Replace(VectorUUID[i], "-[0-9]{1,5}$", "");
                                CLS_gMaestraInfo Info = Bal.GetEntityObjectsByUUID(VectorUUID[i], FieldNames);
                                // UUIDs with no matching record are skipped without any message.
                                if (Info != null)
                                {
                                    // Each file is written in its own try block, so one failing
                                    // record does not stop the rest; the message kept is that of
                                    // the last failure.
                                    try
                                    {
                                        Info.XML = Bal.GetXML(Info.ID);

                                        XmlDocument xmlDocument = new XmlDocument();
                                        string XMLn = Info.XML.Trim();
                                        // Whitespace-only runs between a closing > and the next <
                                        // are removed, so ">\n  <" becomes "><"; other text is
                                        // left as it was.
                                        XMLn = Regex.Replace(XMLn, @">\s+<", "><");
                                        // The StreamWriter creates the file, or overwrites one of
                                        // the same name in the chosen folder.
                                        StreamWriter outputStream = new StreamWriter(Path.Combine(Directory, $"{Bal.GetMaestraOutputFileName(Info, formatOutputName)}.xml"));
                                        outputStream.Write(XMLn);
                                        outputStream.Close();
                                    }
                                    catch (Exception ex)
                                    {
                                        ErrorPersonalizado = string.Format("La factura con UUID [{0}] no contiene XML. Algunas veces el SAT no devuelve el XML de las facturas. Favor de revisar en el portal de contribuyente del SAT. {1}", Info.uuid, ex.Message);
                                    }
                                }
                            }
                            // A recorded failure is thrown after the loop and shown by the outer
                            // catch instead of the success message; files already written stay on
                            // disk.
                            if (!string.IsNullOrEmpty(ErrorPersonalizado))
                                throw new Exception(ErrorPersonalizado);


                            MessageBox.Show("Archivos descargados correctamente.", "Información",
                            MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2,
                            MessageBoxOptions.DefaultDesktopOnly);
                        }
                    }
                    else
                    {
                        MessageBox.Show("Descargar XML Cancelado", "Información",
                            MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2,
                            MessageBoxOptions.DefaultDesktopOnly);
                    }
                }
            }
            catch (Exception exp)
            {
                MessageBox.Show(exp.Message);
            }
        }

        /// <summary>
        /// PDF counterpart of the XML download, with the same confirmation, session-variable
        /// override, folder choice and naming scheme. Each comprobante is rendered through a
        /// Crystal report and exported to disk as PDF. There is no per-file try block, so the first
        /// failure ends the loop; files already exported stay in place, and the outer catch shows
        /// the error.
        /// </summary>
        private void PeformDescargarPDF(string UUID, string SessionID)
        {
            try
            {
                if (MessageBox.Show("¿Desea exportar los PDFs seleccionados?.", "",
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    CLS_gMaestraSAT_BAL Bal = new CLS_gMaestraSAT_BAL();


                    string[] VectorUUID = null;
                    string formatOutputName = string.Empty;

                    CLS_GeneralConfig_Info generalConfig = new CLS_GeneralConfig_BAL().GetGeneralConfigInfo();
                    formatOutputName = generalConfig.FormatOutputName;

                    if (SessionID != "")
                    {
                        bool result = true;
                        CLS_SESS_VARS vars = new CLS_SESS_VARS(SessionID);

                        UUID = vars.getVar("EXE.&UUID", ref result);
                    }

                    if (UUID.Contains(","))
                    {
                        char SplitChar = Convert.ToChar(",");

                        string[] temp = UUID.Split(SplitChar);

                        VectorUUID = new string[temp.Length];

                        for (int X = 0; X < temp.Length; X++)
                        {
                            VectorUUID[X] = temp[X];
                        }
                    }
                    else
                    {
                        VectorUUID = new string[1];
                        VectorUUID[0] = UUID;
                    }




                    string Directory = "";

                    SaveFileDialog SFD = new SaveFileDialog();
                    SFD.FileName = "Save Here";

                    if (SFD.ShowDialog() == DialogResult.OK)
                    {
                        Directory = Path.GetDirectoryName(SFD.FileName);
                        if (!string.IsNullOrEmpty(Directory))
                        {
                            for (int i = 0; i < VectorUUID.Length; i++)
                            {
                                //Se obtiene el nombre del archivo
                                CLS_gMaestraSATFieldNames FieldNames = new CLS_gMaestraSATFieldNames();
                                CLS_gMaestraInfo Info = Bal.GetEntityObjectsByUUID(VectorUUID[0].ToString(), FieldNames);

                                //Se obtiene el reporte
                                LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL Report = new LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL();
                                CLS_ReportInfo ReportInfo = null;

                                if (string.Equals(Info.Origen.Trim(), "Recibos de Nómina".Trim()))
                                {
                                    ReportInfo = Report.GetReport("GetRecibosSAT");
                                }
                                else
                                {
                                    ReportInfo = Report.GetReport("GetComprobantesSAT");
                                }

                                if (ReportInfo == null)
                                {
                                    throw new Exception("No se ha encontrado el reporte.");
                                }

                                // The record for the current UUID supplies both the file name and
                                // the ID passed to the report.
                                Info = Bal.GetEntityObjectsByUUID(VectorUUID[i], FieldNames); //Se obtiene el archivo

                                // Example: a name of ABC from GetMaestraOutputFileName produces
                                // ABC.PDF in the chosen folder.
                                string OutputFileName = String.Format("{0}.PDF", Bal.GetMaestraOutputFileName(Info, formatOutputName));

                                string sFileOutput = Path.Combine(Directory, OutputFileName);
                                // The .rpt file is resolved from the RPT folder under the
                                // process's current directory, so the result depends on the
                                // working directory at run time.
                                string ReportPath = Report.GetRPTFilePath(Path.Combine(Environment.CurrentDirectory, "RPT"), ReportInfo.Id);

                                Hashtable ParamList = new Hashtable();
                                // Each PDF covers exactly one comprobante: @gMaestraIds receives a
                                // single ID, unlike the comma-separated list in PerformVerPDFPago.
                                ParamList.Add("@gMaestraIds", Info.ID.ToString());

                                // As in PerformVerPDFPago, an empty Estuder user name loads the
                                // report without an explicit connection string; otherwise it loads
                                // against CONFIG.SystemConnectionString. The using block disposes
                                // the ReportDocument after each export.
                                if (string.IsNullOrWhiteSpace(CONFIG.UsernameEstuder))
                                {
                                    using (CrystalDecisions.CrystalReports.Engine.ReportDocument Doc = LORVAVEX.MINETRA.WinForms.eBook.CLS_Report.LoadRPT(ReportPath, ParamList))
                                    {
                                        Doc.ExportToDisk(

                                            CrystalDecisions.Shared.ExportFormatType.PortableDocFormat,

                                            sFileOutput);
                                    }
                                }
                                else
                                {
                                    using (CrystalDecisions.CrystalReports.Engine.ReportDocument Doc = LORVAVEX.MINETRA.WinForms.eBook.CLS_Report.LoadRPT(ReportPath, ParamList, CONFIG.SystemConnectionString))
                                    {
                                        Doc.ExportToDisk(

                                            CrystalDecisions.Shared.ExportFormatType.PortableDocFormat,

                                            sFileOutput);
                                    }
                                }
                            }


                            MessageBox.Show("Archivos descargados correctamente.", "Información",
                            MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2,
                            MessageBoxOptions.DefaultDesktopOnly);
                        }
                    }
                    else
                    {
                        MessageBox.Show("Descargar PDF Cancelado", "Información",
                            MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2,
                            MessageBoxOptions.DefaultDesktopOnly);
                    }
                }
            }


            catch (Exception exp)
            {
                MessageBox.Show(exp.Message);
            }
        }

        /// <summary>
        /// Binds the DataTable that GetParametrosAuditaNET returns for Param to the xANC270010 form
        /// and shows it modally. The using block disposes the form when the dialog closes.
        /// </summary>
        private void PerformParamAuditaNet(string Param)
        {
            bool isGuardata = false;

            try
            {
                using (xANC270010 Form = new xANC270010())
                {
                    DataTable DT = GetParametrosAuditaNET(Param, ref isGuardata);
                    Form.setDataSource(DT);
                    Form.ShowDialog();
                }
            }
            catch (Exception)
            {
            }
        }
    }
}
