/*
 * Part of the menu-option dispatcher that turns a selected option and its positional string
 * parameters into an action, mostly by building an AuditaNET form, configuring it from the list
 * and showing it. Forms are shown in one of three ways: through performForm, modally with
 * ShowDialog, or with Application.Run for the SAT request monitors. Parameters are read by
 * position and by comparing text to "0", "1" or "2", so the order of values in the list is part of
 * the contract with whoever supplies them. Some handlers test the m_ParameterList member rather
 * than their own argument before reading the argument, and the metadata analysis handlers write
 * the static CLS_SATProcess settings that the opened form runs with. Other members run external
 * work directly: launching Guardata.exe and waiting for it, correcting related documents for a
 * month, and splitting pending UUIDs into text files.
 */
using System;
using System.IO;
using System.Linq;
using System.Web;
using System.Data;
using System.Diagnostics;
using System.Dynamic;
using System.Threading;
using System.Windows.Forms;
using System.Collections.Generic;
using LORVAVEX.PROCNASA;
using LORVAVEX.PROCNASA.Helper;
using LORVAVEX.PROCNASA.UIHelper;
using LORVAVEX.PROCNASA.Classes;
using LORVAVEX.PROCNASA.Types;
using LORVAVEX.PROCNASA.DataAccess;
using REGEFEWEB;
using LORVAVEX.MINETRA.Satelites;
using LORVAVEX.MINETRA.WinForms.Common;
using AuditaNET.Forms.Employee;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.SATWSProcess;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.Paper;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.SATWSProcess;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.SATProcess;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.DataLayer.Paper;
using GestionDocumental.RDBMS.Classes;
using DevExpress.XtraEditors;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects;
using AuditaNET.Forms.ClassManager;
using AuditaNET.Forms.Articulo69;
using AuditaNET.Forms.Clasificaciones;
using AuditaNET.Forms.SATProcess;
namespace AuditaNET.Classes
{
    public partial class CLS_MenuOptions : BaseMenuOptions
    {
        /// <summary>
        /// Rewrites ParametrosAuditaNET.xml in the current directory from the embedded resource and
        /// loads its first table. Exist comes back true only when some row's trimmed Parameter
        /// equals Param exactly (case-sensitive) and that row's Description is not blank. Every
        /// exception is swallowed: a file with no tables returns an empty table, while a failure
        /// after the table was assigned (for example a missing column) returns that table as it
        /// stood.
        /// </summary>
        private DataTable GetParametrosAuditaNET(string Param, ref bool Exist)
        {
            DataSet Ds;
            DataTable dt = new DataTable();
            Exist = false;
            string ruta = string.Empty;
            try
            {
                ruta = string.Format("{0}\\ParametrosAuditaNET.xml", System.Environment.CurrentDirectory);

                // Both branches end the same way, so the file on disk is always replaced by the
                // resource text and local edits to it never survive a call.
                if (!System.IO.File.Exists(ruta))
                {
                     System.IO.StreamWriter sw = new System.IO.StreamWriter(ruta);
                     sw.Write(AuditaNET.Properties.Resources.ParametrosAuditaNET);
                     sw.Close();
                }
                else
                {
                    System.IO.File.Delete(ruta);
                    System.IO.StreamWriter sw = new System.IO.StreamWriter(ruta);
                    sw.Write(AuditaNET.Properties.Resources.ParametrosAuditaNET);
                    sw.Close();
                }

                Ds = new DataSet();
                Ds.ReadXml(ruta);

                if (Ds != null && Ds.Tables.Count > 0)
                {
                    dt = Ds.Tables[0];
                    foreach (DataRow Row in dt.Rows)
                    {
                        if (Param.Equals(Row["Parameter"].ToString().Trim()) && !string.IsNullOrEmpty(Row["Description"].ToString().Trim()))
                        {
                            Exist = true;
                            break;
                        }
                    }
                    // An empty table falls through to the final return, which also hands back dt,
                    // so callers get the table either way.
                    if (dt.Rows.Count > 0)
                    {
                        return dt;
                    }
                }
                else
                {
                    throw new Exception("El archivo ParametrosAuditaNET.xml no tiene registros.");
                }
            }
            catch (Exception)
            {

            }
            return dt;
        }

        #region M01_Procesos

        #region Pagos
        /// <summary>
        /// Wraps a value in double quotes for a process command line, escaping it so it comes back
        /// as a single argument. Backslashes just before a quote are doubled and the quote is
        /// escaped, so a\"b becomes a\\\"b; trailing backslashes are doubled so they do not escape
        /// the closing quote, so ab\ becomes "ab\\". A null value becomes "".
        /// </summary>
        private static string QuoteArgument(string value)
        {
            string escaped = System.Text.RegularExpressions.Regex.Replace(value ?? string.Empty, @"(\\*)""", @"$1$1\""");
            escaped = System.Text.RegularExpressions.Regex.Replace(escaped, @"(\\+)$", @"$1$1");
            return "\"" + escaped + "\"";
        }

        /// <summary>
        /// Runs Guardata.exe from the application folder with the current user's login and password
        /// as the first two arguments and the GBB code as the third, blocking until that process
        /// exits. Quoting keeps a login or password with spaces or quotes from splitting into extra
        /// arguments.
        /// </summary>
        private void performPagosEmitidosGuardata()
        {
            Process Exec = new Process();
            Exec.StartInfo.FileName = Path.Combine(Application.StartupPath, "Guardata.exe");
            Exec.StartInfo.Arguments = QuoteArgument(GLOBAL.gUsuario.Login) + " " + QuoteArgument(GLOBAL.gUsuario.Password) + " GBB";
            Exec.StartInfo.WorkingDirectory = System.Environment.CurrentDirectory;
            Exec.Start();
            Exec.WaitForExit();
        }
        /// <summary>
        /// Same launch as the emitted-payments handler but with the GBA code as the third argument;
        /// it also waits for the process to end.
        /// </summary>
        private void performPagosrecibidosGuardata()
        {
            Process Exec = new Process();
            Exec.StartInfo.FileName = Path.Combine(Application.StartupPath, "Guardata.exe");
            Exec.StartInfo.Arguments = QuoteArgument(GLOBAL.gUsuario.Login) + " " + QuoteArgument(GLOBAL.gUsuario.Password) + " GBA";
            Exec.StartInfo.WorkingDirectory = System.Environment.CurrentDirectory;
            Exec.Start();
            Exec.WaitForExit();
        }
        #endregion

        #region MetadataCorrection

        /// <summary>
        /// Hands the year and month straight to the data layer, which corrects related documents
        /// for that period; no validation of yyyy or mm happens here.
        /// </summary>
        private void CorregirPaper(int yyyy, int mm)
        {
            CLS_Paper_DAL db = new CLS_Paper_DAL();
            db.CorregirDocumentosRelacionados(yyyy, mm);
        }
        #endregion

        private void performgAgrupacionesSAT()
        {
            performForm(new xANC290010());
        }

        #region Articulo 69

        #region Normal

        /// <summary>
        /// Positional parameters: 0 picks the article ("0" or "1", anything else keeps the form's
        /// default and title), 1 "START" turns on auto verify, 2 sets the origin, 3 "0" hides the
        /// relation, 4 sets mail sending and 5 the mail filter. Index 0 is read without a count
        /// check, so an empty list throws.
        /// </summary>
        private void performArticulo69Persolizado(List<string> m_ParameterList)
        {
            if (m_ParameterList != null)
            {
                xANP200111 frm = new xANP200111();
                frm.VerRelacion = xANP200111.VerRelacionType.Yes;
                frm.SendMail = true;

                if (m_ParameterList[0].ToString() == "0")
                {
                    frm.CurrentArticle = xANP200111.ArticleType.Articulo69;
                    frm.Text = "Articulo 69";
                }
                if (m_ParameterList[0].ToString() == "1")
                {
                    frm.CurrentArticle = xANP200111.ArticleType.Articulo69B;
                    frm.Text = "Articulo 69-B";
                }

                if (m_ParameterList.Count > 1)
                    if (m_ParameterList[1] != null && m_ParameterList[1].ToString() == "START")
                        frm.AutoVerify = xANP200111.AutoStart.Yes;

                // With three or more entries a value other than "0", "1" or "2" leaves Origin at
                // the form's own default; only lists shorter than three force All.
                if (m_ParameterList.Count > 2)
                {
                    if (m_ParameterList[2] != null)
                    {
                        if (m_ParameterList[2].ToString() == "0")
                            frm.Origin = xANP200111.OriginType.All;
                        else if (m_ParameterList[2].ToString() == "1")
                            frm.Origin = xANP200111.OriginType.Suppliers;
                        else if (m_ParameterList[2].ToString() == "2")
                            frm.Origin = xANP200111.OriginType.Clients;
                    }
                }
                else
                {
                    frm.Origin = xANP200111.OriginType.All;
                }

                if (m_ParameterList.Count > 3)
                {
                    if (m_ParameterList[3].ToString() == "0")
                        frm.VerRelacion = xANP200111.VerRelacionType.No;
                }

                // Any non-null value other than "1" turns mail off, overriding the true set above;
                // for example "0" or "yes" both give false.
                if (m_ParameterList.Count > 4)
                {
                    if (m_ParameterList[4] != null)
                        frm.SendMail = m_ParameterList[4].ToString() == "1" ? true : false;
                }
                if (m_ParameterList.Count > 5)
                {
                    if (m_ParameterList[5] != null)
                    {
                        // "1" keeps only new items, "2" keeps new items without incidents, and any
                        // other non-null value falls back to All.
                        if (m_ParameterList[5].ToString() == "1")
                            frm.JustNew = xANP200111.TypeMail.JustNew;
                        else if (m_ParameterList[5].ToString() == "2")
                            frm.JustNew = xANP200111.TypeMail.OnlyNewAndWithoutIncident;
                        else
                            frm.JustNew = xANP200111.TypeMail.All;
                    }
                }
                performForm(frm);
            }
            else
            {
                MessageBox.Show("No se recibieron todos los parámetros necesarios", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }


        #endregion

        #region Periodico

        /// <summary>
        /// Same reading of indexes 0 to 2 as the customised handler, for the periodic form;
        /// relation and mail options are not read here.
        /// </summary>
        private void performArticulo69Persolizado2(List<string> m_ParameterList)
        {
            if (m_ParameterList != null)
            {
                xANP200211 frm = new xANP200211();

                if (m_ParameterList[0].ToString() == "0")
                {
                    frm.CurrentArticle = xANP200211.ArticleType.Articulo69;
                    frm.Text = "Articulo 69";
                }
                if (m_ParameterList[0].ToString() == "1")
                {
                    frm.CurrentArticle = xANP200211.ArticleType.Articulo69B;
                    frm.Text = "Articulo 69-B";
                }

                if (m_ParameterList.Count > 1)
                    if (m_ParameterList[1] != null && m_ParameterList[1].ToString() == "START")
                        frm.AutoVerify = xANP200211.AutoStart.Yes;

                if (m_ParameterList.Count > 2)
                {
                    if (m_ParameterList[2] != null)
                    {
                        if (m_ParameterList[2].ToString() == "0")
                            frm.Origin = xANP200211.OriginType.All;
                        else if (m_ParameterList[2].ToString() == "1")
                            frm.Origin = xANP200211.OriginType.Suppliers;
                        else if (m_ParameterList[2].ToString() == "2")
                            frm.Origin = xANP200211.OriginType.Clients;
                    }
                }
                else
                {
                    frm.Origin = xANP200211.OriginType.All;
                }
                performForm(frm);
            }
            else
            {
                MessageBox.Show("No se recibieron todos los parámetros necesarios", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        #endregion

        #region Concentrado

        /// <summary>
        /// Index 0 selects the article and title; index 1 sets detailed billing only when the list
        /// has exactly two entries.
        /// </summary>
        private void performArticulo69And69BConcentrado(List<string> m_ParameterList)
        {
            if (m_ParameterList != null)
            {
                xANP200112 frm = new xANP200112();

                if (m_ParameterList[0].ToString() == "0")
                {
                    frm.CurrentArticle = xANP200112.ArticleType.Articulo69;
                    frm.Text = "Articulo 69 Concentrado";
                }
                if (m_ParameterList[0].ToString() == "1")
                {
                    frm.CurrentArticle = xANP200112.ArticleType.Articulo69B;
                    frm.Text = "Articulo 69-B Concentrado";
                }

                // The test is equality, so a list of three or more entries leaves
                // DetalladoFacturacion at the form's default; with two entries only "0" turns it
                // off and any other value turns it on.
                if(m_ParameterList.Count == 2)
                {
                    if (m_ParameterList[1].ToString() == "0")
                    {
                        frm.DetalladoFacturacion = false;
                    }
                    else
                    {
                        frm.DetalladoFacturacion = true;
                    }
                }

                performForm(frm);
            }
            else
            {
                MessageBox.Show("No se recibieron todos los parámetros necesarios", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }
      
        #endregion
        private void performConfigurarXMLConcentrado()
        {
            xANP200113 frm = new xANP200113();
            performForm(frm);
        }
        #endregion

        #region SAT Descargas

        /// <summary>
        /// Whether the form runs automatically depends on the m_ParameterList member being
        /// non-empty, not on the ParameterList argument; when automatic, the argument is what the
        /// form receives.
        /// </summary>
        private void performEnvioSolicitud(List<string> ParameterList)
        {
            var frm = new AuditaNET.Forms.SATWSProcess.xANC340010();

            if(m_ParameterList != null && m_ParameterList.Count > 0)
            {
                frm.IsAuto = true;
                frm.ParameterList = ParameterList;
                performForm(frm);
            }
            else
            {
                frm.IsAuto = false;
                frm.ParameterList = null;
                performForm(frm);
            }
        }

        /// <summary>
        /// Same choice between automatic and manual mode as the request handler, applied to the web
        /// service request form.
        /// </summary>
        private void performEnvioSolicitudWS(List<string> ParameterList)
        {
            var frm = new AuditaNET.Forms.SATWSProcess.xANC340011();

            if (m_ParameterList != null && m_ParameterList.Count > 0)
            {
                frm.IsAuto = true;
                frm.ParameterList = ParameterList;
                performForm(frm);
            }
            else
            {
                frm.IsAuto = false;
                frm.ParameterList = null;
                performForm(frm);
            }
        }

        /// <summary>
        /// Same automatic/manual choice as the other request handlers, for the second web service
        /// request form.
        /// </summary>
        private void performEnvioSolicitudWS_2(List<string> ParameterList)
        {
            var frm = new AuditaNET.Forms.SATWSProcess.xANC340012();

            if (m_ParameterList != null && m_ParameterList.Count > 0)
            {
                frm.IsAuto = true;
                frm.ParameterList = ParameterList;
                performForm(frm);
            }
            else
            {
                frm.IsAuto = false;
                frm.ParameterList = null;
                performForm(frm);
            }
        }

        /// <summary>
        /// Opens the SAT request monitor only when the permission set exists and its entry 6 is
        /// true; a null permission set returns with no message. Index 0 "1" loads by user, index 1
        /// "1" starts automatically, index 2 is a request number and index 3 a cancelled-search
        /// value that defaults to 1. Indexes 0 and 1 are read without a count check, and
        /// non-numeric text at 2 or 3 makes Convert.ToInt32 throw.
        /// </summary>
        private void performMonitorSAT(List<string> ParameterList)
        {
            CLS_PermissionBAL BalOb = new CLS_PermissionBAL();
            CLS_PERMISOS p = BalOb.GetUserPermissionsOverAuditaNet();

            if (p == null)
                return;
            if (p[6])
            {
                if (m_ParameterList != null)
                {
                    var frm = new AuditaNET.Forms.SATWSProcess.xANC350010();
                    frm.LoadByUser = ParameterList[0].ToString() == "1" ? true : false;
                    frm.AutoStart = ParameterList[1].ToString() == "1" ? true : false;
                    if (ParameterList.Count > 2) frm.NumDoc_Solicitud = Convert.ToInt32(ParameterList[2].ToString());
                    if (ParameterList.Count > 3) frm.BusquedaCancelado = Convert.ToInt32(ParameterList[3].ToString()); else frm.BusquedaCancelado = 1;

                    CLS_SATWSProcess Class = new CLS_SATWSProcess();

                    // The tag becomes both title and Tag; when it comes back null or empty the
                    // monitor is simply not shown.
                    string Tag = Class.CreateTagForm("Monitor Solicitudes SAT (WS)", GLOBAL.CONFIG.ProjectCode);

                    if (!string.IsNullOrEmpty(Tag))
                    {
                        frm.Text = Tag;
                        frm.Tag = Tag;

                        // Application.Run makes the monitor the thread's message-loop form, so
                        // this call returns only after the form closes.
                        Application.Run(frm);
                    }
                }
                else
                {
                    MessageBox.Show("No se recibieron todos los parámetros necesarios", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            else
            {
                MessageBox.Show("Este usuario no tiene permisos para ejecutar el Monitor de Solicitudes SAT", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Same flow as the SAT monitor handler, permission check and parameter order included, but
        /// opens the web service monitor form.
        /// </summary>
        private void performMonitorSATWS(List<string> ParameterList)
        {
            CLS_PermissionBAL BalOb = new CLS_PermissionBAL();
            CLS_PERMISOS p = BalOb.GetUserPermissionsOverAuditaNet();

            if (p == null)
                return;
            if (p[6])
            {
                if (m_ParameterList != null)
                {
                    var frm = new AuditaNET.Forms.SATWSProcess.xANC350011();
                    frm.LoadByUser = ParameterList[0].ToString() == "1" ? true : false;
                    frm.AutoStart = ParameterList[1].ToString() == "1" ? true : false;
                    if (ParameterList.Count > 2) frm.NumDoc_Solicitud = Convert.ToInt32(ParameterList[2].ToString());
                    if (ParameterList.Count > 3) frm.BusquedaCancelado = Convert.ToInt32(ParameterList[3].ToString()); else frm.BusquedaCancelado = 1;

                    CLS_SATWSProcess Class = new CLS_SATWSProcess();

                    string Tag = Class.CreateTagForm("Monitor Solicitudes SAT (WS)", GLOBAL.CONFIG.ProjectCode);

                    if (!string.IsNullOrEmpty(Tag))
                    {
                        frm.Text = Tag;
                        frm.Tag = Tag;

                        Application.Run(frm);
                    }
                }
                else
                {
                    MessageBox.Show("No se recibieron todos los parámetros necesarios", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            else
            {
                MessageBox.Show("Este usuario no tiene permisos para ejecutar el Monitor de Solicitudes SAT", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Writes the UUIDs of MEtadatostemp rows with solicitudws = 0 to numbered text files, 500
        /// per file. Tracing 1,200 rows: rows 0 to 499 fill file 0 and leave j at 500, row 500
        /// resets j, moves to file 1 and sets j to 1, so file 1 takes rows 500 to 999 and file 2
        /// the last 200. Files are appended to, so existing files with the same names keep their
        /// older lines; any exception stops the loop silently.
        /// </summary>
        public void CrearTXT()
        {
            try
            {
                string query = "select  UUID from MEtadatostemp where solicitudws = 0";
                // The last argument is passed to SqlHelper alongside the query and connection
                // string; nothing else here depends on it.
                DataTable dt = SqlHelper.ExecuteDatatable(query, GLOBAL.CONFIG.SystemConnectionString, 999);
                int i = 0;
                int j = 0;
                string path = string.Format(@"C:\Users\operador\Desktop\UUIDS\UUIDS{0}.txt", i);
                foreach (DataRow row in dt.Rows)

                {
                    if (j < 500)
                    {
                        if (!File.Exists(path))
                            File.Create(path).Dispose();
                        using (StreamWriter sw = File.AppendText(path))
                        {
                            sw.Write(string.Format(row["UUID"].ToString()));
                            sw.WriteLine();
                            sw.Flush();
                            sw.Close();
                        }
                        j++;
                    }
                    else
                    {
                        j = 0;
                        i++;
                        path = string.Format(@"C:\Users\operador\Desktop\UUIDS\UUIDS{0}.txt", i);
                        if (!File.Exists(path))
                            File.Create(path).Dispose();
                        using (StreamWriter sw = File.AppendText(path))
                        {
                            sw.Write(string.Format(row["UUID"].ToString()));
                            sw.WriteLine();
                            sw.Flush();
                            sw.Close();
                        }
                        j++;
                    }
                }

            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Multi-company monitor: same permission gate and flags as the single-company monitor, but
        /// index 2 is the cancelled-search value (default 1) and there is no request number. The
        /// tag is built with "Multiempresa" in place of the project code.
        /// </summary>
        private void performMonitorSATMultiempresa(List<string> ParameterList)
        {
            CLS_PermissionBAL BalOb = new CLS_PermissionBAL();
            CLS_PERMISOS p = BalOb.GetUserPermissionsOverAuditaNet();

            if (p == null)
                return;
            if (p[6])
            {
                if (m_ParameterList != null)
                {
                    var frm = new AuditaNET.Forms.SATWSProcess.xANC450010();
                    frm.LoadByUser = ParameterList[0].ToString() == "1" ? true : false;
                    frm.AutoStart = ParameterList[1].ToString() == "1" ? true : false;
                    if (ParameterList.Count > 2) frm.BusquedaCancelado = Convert.ToInt32(ParameterList[2].ToString()); else frm.BusquedaCancelado = 1;

                    CLS_SATWSProcess Class = new CLS_SATWSProcess();

                    string Tag = Class.CreateTagForm("Monitor Solicitudes SAT (WS)", "Multiempresa");

                    if (!string.IsNullOrEmpty(Tag))
                    {
                        frm.Text = Tag;
                        frm.Tag = Tag;

                        Application.Run(frm);
                    }
                }
                else
                {
                    MessageBox.Show("No se recibieron todos los parámetros necesarios", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            else
            {
                MessageBox.Show("Este usuario no tiene permisos para ejecutar el Monitor de Solicitudes SAT", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Same as the multi-company monitor handler but opens the web service variant of the form.
        /// </summary>
        private void performMonitorSATMultiempresaWS(List<string> ParameterList)
        {
            CLS_PermissionBAL BalOb = new CLS_PermissionBAL();
            CLS_PERMISOS p = BalOb.GetUserPermissionsOverAuditaNet();

            if (p == null)
                return;
            if (p[6])
            {
                if (m_ParameterList != null)
                {
                    var frm = new AuditaNET.Forms.SATWSProcess.xANC450011();
                    frm.LoadByUser = ParameterList[0].ToString() == "1" ? true : false;
                    frm.AutoStart = ParameterList[1].ToString() == "1" ? true : false;
                    if (ParameterList.Count > 2) frm.BusquedaCancelado = Convert.ToInt32(ParameterList[2].ToString()); else frm.BusquedaCancelado = 1;

                    CLS_SATWSProcess Class = new CLS_SATWSProcess();

                    string Tag = Class.CreateTagForm("Monitor Solicitudes SAT (WS)", "Multiempresa");

                    if (!string.IsNullOrEmpty(Tag))
                    {
                        frm.Text = Tag;
                        frm.Tag = Tag;

                        Application.Run(frm);
                    }
                }
                else
                {
                    MessageBox.Show("No se recibieron todos los parámetros necesarios", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            else
            {
                MessageBox.Show("Este usuario no tiene permisos para ejecutar el Monitor de Solicitudes SAT", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }
        #endregion

        #region SAT Descargas WS
        /// <summary>
        /// Index 0 "1" loads by user and index 1 "1" starts automatically, both read without a
        /// count check; index 2 is a request number and index 3 "1" turns on cancelled search.
        /// There is no m_ParameterList check, so a null argument throws here.
        /// </summary>
        private void performDecargaSATWS(List<string> ParameterList)
        {
            var frm = new AuditaNET.Forms.SATWSProcess.xANC360010();
            frm.LoadByUser = ParameterList[0].ToString() == "1" ? true : false;
            frm.AutoStart = ParameterList[1].ToString() == "1" ? true : false;
            if (ParameterList.Count > 2)
            {
                frm.NumDoc_Solicitud = Convert.ToInt32(ParameterList[2].ToString());
            }
            if (ParameterList.Count > 3)
            {
                if (ParameterList[3].ToString() == "1")
                    frm.BusquedaCancelado = true;
                else
                    frm.BusquedaCancelado = false;
            }

            CLS_SATWSProcess Class = new CLS_SATWSProcess();

            string Tag = Class.CreateTagForm("Descargas SAT (WS)", GLOBAL.CONFIG.ProjectCode);

            // An empty tag skips the dialog entirely; otherwise the form is shown modally and this
            // call blocks until it closes.
            if (!string.IsNullOrEmpty(Tag))
            {
                frm.Text = Tag;
                frm.Tag = Tag;

                frm.ShowDialog();

            }
        }

        /// <summary>
        /// Needs at least four entries: load by user, auto start, download everything and the
        /// request number, all read by position with no count or null checks; shown modally.
        /// </summary>
        private void performDecargaIndividualSATWS(List<string> ParameterList)
        {
            var frm = new AuditaNET.Forms.SATWSProcess.xANC470010();
            frm.LoadByUser = ParameterList[0].ToString() == "1" ? true : false;
            frm.AutoStart = ParameterList[1].ToString() == "1" ? true : false;
            frm.DownloadAll = ParameterList[2].ToString() == "1" ? true : false;
            frm.NumDoc_Solicitud = Convert.ToInt32(ParameterList[3].ToString());
            frm.ShowDialog();
        }

        /// <summary>
        /// Reads the same first four entries as the individual download handler, with ImportAll in
        /// place of DownloadAll, plus an optional index 4 where "1" turns on cancelled search.
        /// </summary>
        private void performImportacionIndividualSATWS(List<string> ParameterList)
        {
            var frm = new AuditaNET.Forms.SATWSProcess.xANC480010();
            frm.LoadByUser = ParameterList[0].ToString() == "1" ? true : false;
            frm.AutoStart = ParameterList[1].ToString() == "1" ? true : false;
            frm.ImportAll = ParameterList[2].ToString() == "1" ? true : false;
            frm.NumDoc_Solicitud = Convert.ToInt32(ParameterList[3].ToString());
            if (ParameterList.Count > 4)
            {
                if (ParameterList[4].ToString() == "1")
                    frm.BusquedaCancelado = true;
                else
                    frm.BusquedaCancelado = false;
            }
            frm.ShowDialog();
        }

        /// <summary>
        /// Index 0 is the request id; the result table is fetched before the dialog opens, so the
        /// form receives its data already loaded. The guard tests the m_ParameterList member, not
        /// the argument it then reads.
        /// </summary>
        private void performResumenSATWS(List<string> ParameterList)
        {
            if (m_ParameterList != null)
            {
                var frm = new AuditaNET.Forms.SATWSProcess.xANC370010();
                frm.IdSolicitud = Convert.ToInt32(ParameterList[0].ToString());

                CLS_Solicitud_BAL balOb = new CLS_Solicitud_BAL();

                frm.dtResult = balOb.GetResultBySolicitud(new CLS_SolicitudInfo { Id = frm.IdSolicitud});

                frm.ShowDialog();
            }
            else
            {
                MessageBox.Show("No se recibieron todos los parámetros necesarios", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }
        #endregion


        #region Articulo69 Psersonalizado

        #region Concentrado

        /// <summary>
        /// Opens the log view for the article chosen by index 0; values other than "0" and "1"
        /// leave the form's default article and title.
        /// </summary>
        private void performArticulo69And69BHistorial(List<string> m_ParameterList)
        {
            if (m_ParameterList != null)
            {
                xANP200116 frm = new xANP200116();

                if (m_ParameterList[0].ToString() == "0")
                {
                    frm.CurrentArticle = xANP200116.ArticleType.Articulo69;
                    frm.Text = "Bitacora Articulo 69 Concentrado";
                }
                if (m_ParameterList[0].ToString() == "1")
                {
                    frm.CurrentArticle = xANP200116.ArticleType.Articulo69B;
                    frm.Text = "Bitacora Articulo 69-B Concentrado";
                }
                performForm(frm);
            }
            else
            {
                MessageBox.Show("No se recibieron todos los parámetros necesarios", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        #endregion


        #region Analisis Metadata

        private void performImportaMetadata()
        {
            var pfrmR401002 = new xANC390010();
            performForm(pfrmR401002);
        }

        /// <summary>
        /// With no parameters the form opens in manual mode and the static CLS_SATProcess settings
        /// are left as they were. With parameters, at least five are required: start date, end
        /// date, save invoices, save received, and a day count. Settings are written to the static
        /// CLS_SATProcess members, which the form reads as shared state, so they must be set before
        /// performForm is called.
        /// </summary>
        private void performAnalysisMetadata(List<string> m_ParameterList)
        {
            var ofrm = new AuditaNET.Forms.SATWSProcess.xANC400010();

            if (m_ParameterList != null  && m_ParameterList.Count > 0)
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

                // A positive day count replaces the given dates with a window ending yesterday;
                // for "7" the end is today minus 1 and the start today minus 7, giving seven days.
                // A zero or negative count keeps the dates from indexes 0 and 1.
                if (Convert.ToInt32(m_ParameterList[4]) > 0)
                {
                    CLS_SATProcess.CurrentSettings.FinalDate = DateTime.Today.AddDays(-1);
                    CLS_SATProcess.CurrentSettings.InitialDate = DateTime.Today.AddDays(Convert.ToInt32(m_ParameterList[4]) * -1);
                }

                // Index 5 "1" collapses the range to its first day; after a count of 7 that leaves
                // only the day seven days back.
                if (m_ParameterList.Count >= 6)
                {
                    if (m_ParameterList[5] == "1")
                        CLS_SATProcess.CurrentSettings.FinalDate = CLS_SATProcess.CurrentSettings.InitialDate;
                }

                ofrm.IsAuto = true;
                CLS_SATProcess.IsAutoImport = true;
            }

            performForm(ofrm);
        }

        /// <summary>
        /// Same parameter handling and static settings as the metadata analysis handler, but opens
        /// the alternate analysis form; the two must be kept in step if the parameter order
        /// changes.
        /// </summary>
        private void performAnalysisMetadataTEST(List<string> m_ParameterList)
        {
            var ofrm = new AuditaNET.Forms.SATWSProcess.xANC400011();

            if (m_ParameterList != null && m_ParameterList.Count > 0)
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

                // With "3" at index 4 the range runs from today minus 3 to yesterday, replacing
                // the dates given at indexes 0 and 1.
                if (Convert.ToInt32(m_ParameterList[4]) > 0)
                {
                    CLS_SATProcess.CurrentSettings.FinalDate = DateTime.Today.AddDays(-1);
                    CLS_SATProcess.CurrentSettings.InitialDate = DateTime.Today.AddDays(Convert.ToInt32(m_ParameterList[4]) * -1);
                }

                if (m_ParameterList.Count >= 6)
                {
                    if (m_ParameterList[5] == "1")
                        CLS_SATProcess.CurrentSettings.FinalDate = CLS_SATProcess.CurrentSettings.InitialDate;
                }

                ofrm.IsAuto = true;
                CLS_SATProcess.IsAutoImport = true;
            }

            performForm(ofrm);
        }

        #endregion

        #endregion
        #endregion
    }
}
