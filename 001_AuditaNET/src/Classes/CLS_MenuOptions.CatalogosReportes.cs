/*
 * Menu handlers for the application's catalogs, reports and utilities, mostly private methods that
 * build a form, subset, report or OLAP cube and start it. Many handlers read a list of string
 * parameters. In that list, entry 0 picks the satellite ("1", or a missing entry, for AuditaNET
 * and "0" for Guardata), and later entries refine the form. Subset handlers share one sequence: a
 * BAL gets or creates a CLS_SubsetInfo, CLS_SubSet may load its Processes, and
 * CLS_Subset.PerformSubSet runs it by Id with an empty Hashtable. Report handlers resolve a report
 * by name through CLS_ReportBAL, and the XML and TXT import handlers start Guardata.exe with
 * arguments built by QuoteArgument.
 */
using System;
using System.Linq;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using DevExpress.XtraLayout;
using DevExpress.XtraGrid;
using LORVAVEX.MINETRA.WinForms;
using LORVAVEX.MINETRA.WinForms.Common;
using LORVAVEX.MINETRA.WinForms.eBook;
using LORVAVEX.MINETRA.WinForms.eBook.Forms;
using LORVAVEX.MINETRA.WinForms.eBOOK;
using LORVAVEX.MINETRA.CoreFoundation.Common.ConfigObjects;
using LORVAVEX.MINETRA.CoreFoundation.eBook;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.Limitaciones;
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.MaestraIndexers;
using LORVAVEX.MINETRA.CoreFoundation.Common.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.Common.EntityObjects;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.AdvancedGraphics;
using LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks;
using LORVAVEX.MINETRA.Satelites.AuditaNET.GlobalTemplate;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects;
using LORVAVEX.MINETRA.Satelites.AuditaNET.WinForms.InternalBooks;
using LORVAVEX.PROCNASA.Logic;
using LORVAVEX.PROCNASA.Classes;
using LORVAVEX.PROCNASA.Forms;
using LORVAVEX.PROCNASA.Forms.Administration.Permissions;
using LORVAVEX.PROCNASA.GLOBAL;
using LORVAVEX.PROCNASA.Forms.Administration.Customs;
using LORVAVEX.PROCNASA.Forms.Administration;
using LORVAVEX.PROCNASA.Forms.Administration.FormFilters;
using System.ServiceModel;
using System.IO;
using DevExpress.XtraBars;
using PROCNASA.OFFICE.GLOBAL;
using DevExpress.XtraGrid.Columns;
using System.Diagnostics;
using DevExpress.XtraEditors;
using System.Web;
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Limitaciones;
using LORVAVEX.MINETRA.Satelites.AuditaNET.WinForms.Heredados.Herramientas;
using LORVAVEX.MINETRA.Satelites.Guardata.WinForms.GlobalTemplate;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects;
using System.Diagnostics;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.RespositorioSATBAL;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.Models.NominaRepositorioSAT;
using LORVAVEX.MINETRA.Satelites.AuditaNET.WinForms.Heredados.Forms.Utilerias;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.RespositorioSATBAL;

namespace AuditaNET.Classes
{
    public partial class CLS_MenuOptions : BaseMenuOptions
    {
        /// <summary>
        /// Opens the mass export form preset to a fixed year and month, with empty origin and
        /// voucher-type strings. Any exception while building or showing the form appears in a
        /// message box instead of reaching the menu caller.
        /// </summary>
        private void performMasiveExportation_XML_PDF(List<String> m_ParameterList)
            {
                try
                {
                    AuditaNET.Forms.Utilerias.xANU100010EMv2 frm = new AuditaNET.Forms.Utilerias.xANU100010EMv2();
                    frm.anio = 2021;
                    frm.mes = "Enero";
                    frm.frmOrigen = string.Empty;
                    frm.frmTipoComprobante = string.Empty;

                    performForm(frm);
                }
                catch (Exception ex)
                {
                    MessageBox.Show($"performMasiveExportation_XML_PDF:{ex.Message}");
                }
                
            }

        /// <summary>
        /// Chooses which satellite the imported-voucher header form works against. A null list, an
        /// empty list or "1" at index 0 selects AuditaNET, and "0" selects Guardata. Any other
        /// value leaves CurrentSatellite at the form's own default. The null and Count tests come
        /// first so that index 0 is read only when it exists. Example: ["0"] opens the form for
        /// Guardata.
        /// </summary>
        private void performEncabezadoComprobantesImportados(List<String> m_ParameterList)
        {
            try
            {
                AuditaNET.Forms.xANC710010 frm = new AuditaNET.Forms.xANC710010();
                if (m_ParameterList == null)
                    frm.CurrentSatellite = AuditaNET.Forms.xANC710010.SatelliteType.AuditaNET;
                    else if (m_ParameterList.Count == 0)
                    frm.CurrentSatellite = AuditaNET.Forms.xANC710010.SatelliteType.AuditaNET;
                    else if (m_ParameterList[0] == "1")
                    frm.CurrentSatellite = AuditaNET.Forms.xANC710010.SatelliteType.AuditaNET;
                    else if (m_ParameterList[0] == "0")
                        frm.CurrentSatellite = AuditaNET.Forms.xANC710010.SatelliteType.Guardata;
                performForm(frm);
            }
            catch (Exception ex)
            {
                MessageBox.Show($"performComprobantesImportados_AltoVolumen:{ex.Message}");
            }
        }

        /// <summary>
        /// Applies the same satellite rule to the detail form xANC720010: null, empty or "1" gives
        /// AuditaNET, "0" gives Guardata, and other values keep the form's default.
        /// </summary>
        private void performDetalleComprobantesImportados(List<String> m_ParameterList)
        {
            try
            {
                AuditaNET.Forms.xANC720010 frm = new AuditaNET.Forms.xANC720010();
                if (m_ParameterList == null)
                    frm.CurrentSatellite = AuditaNET.Forms.xANC720010.SatelliteType.AuditaNET;
                else if (m_ParameterList.Count == 0)
                    frm.CurrentSatellite = AuditaNET.Forms.xANC720010.SatelliteType.AuditaNET;
                else if (m_ParameterList[0] == "1")
                    frm.CurrentSatellite = AuditaNET.Forms.xANC720010.SatelliteType.AuditaNET;
                else if (m_ParameterList[0] == "0")
                    frm.CurrentSatellite = AuditaNET.Forms.xANC720010.SatelliteType.Guardata;
                performForm(frm);
            }
            catch (Exception ex)
            {
                MessageBox.Show($"performComprobantesImportados_AltoVolumen:{ex.Message}");
            }


        }

        /// <summary>
        /// Reads two positional flags. Index 0 picks the satellite as in the voucher forms. Index 1
        /// picks issued (Emitidos, "1") or received (Recibidos, "0") payment documents, and
        /// defaults to Emitidos when the list is null or holds fewer than two entries. Example:
        /// ["0","0"] opens the payments subset for Guardata with received documents, while ["0"]
        /// gives Guardata with issued ones.
        /// </summary>
        private void performSubsetPagos(List<String> m_ParameterList)
        {
            try
            {
                AuditaNET.Forms.Utilerias.xANU400010 frm = new AuditaNET.Forms.Utilerias.xANU400010();
                if (m_ParameterList == null)
                    frm.CurrentSatellite = AuditaNET.Forms.Utilerias.xANU400010.SatelliteType.AuditaNET;
                else if (m_ParameterList.Count == 0)
                    frm.CurrentSatellite = AuditaNET.Forms.Utilerias.xANU400010.SatelliteType.AuditaNET;
                else if (m_ParameterList[0] == "1")
                    frm.CurrentSatellite = AuditaNET.Forms.Utilerias.xANU400010.SatelliteType.AuditaNET;
                else if (m_ParameterList[0] == "0")
                    frm.CurrentSatellite = AuditaNET.Forms.Utilerias.xANU400010.SatelliteType.Guardata;

                // The Count <= 1 guard stops index 1 from being read on a one-entry list. An
                // index-1 value other than "0" or "1" leaves tipodocumentopago as the form sets
                // it.
                if (m_ParameterList == null)
                    frm.tipodocumentopago = AuditaNET.Forms.Utilerias.xANU400010.invoiceType.Emitidos;
                else if (m_ParameterList.Count <= 1)
                    frm.tipodocumentopago = AuditaNET.Forms.Utilerias.xANU400010.invoiceType.Emitidos;
                else if (m_ParameterList[1] == "1")
                    frm.tipodocumentopago = AuditaNET.Forms.Utilerias.xANU400010.invoiceType.Emitidos;
                else if (m_ParameterList[1] == "0")
                    frm.tipodocumentopago = AuditaNET.Forms.Utilerias.xANU400010.invoiceType.Recibidos;

                performForm(frm);
            }
            catch (Exception ex)
            {
                MessageBox.Show($"performComprobantesImportados_AltoVolumen:{ex.Message}");
            }


        }

        /// <summary>
        /// The payroll import form uses the Satellite property and the SatelliteId enum instead of
        /// CurrentSatellite, with the same mapping: null, empty or "1" gives AuditaNet, and "0"
        /// gives Guardata.
        /// </summary>
        private void performNominasImportadas_Generico(List<String> m_ParameterList)
        {
            try
            {
                AuditaNET.Forms.xANC680010 frm = new AuditaNET.Forms.xANC680010();
                if (m_ParameterList == null)
                    frm.Satellite = AuditaNET.Forms.xANC680010.SatelliteId.AuditaNet;
                else if (m_ParameterList.Count == 0)
                    frm.Satellite = AuditaNET.Forms.xANC680010.SatelliteId.AuditaNet;
                else if (m_ParameterList[0] == "1")
                    frm.Satellite = AuditaNET.Forms.xANC680010.SatelliteId.AuditaNet;
                else if (m_ParameterList[0] == "0")
                    frm.Satellite = AuditaNET.Forms.xANC680010.SatelliteId.Guardata;
                performForm(frm);
            }
            catch (Exception ex)
            {
                MessageBox.Show($"performComprobantesImportados_Generico:{ex.Message}");
            }
        }

        private void performComprobantesImportados2()
            {
                performForm(new AuditaNET.Forms.xANC110011());
            }

        /// <summary>
        /// Opens the company information book as a modal dialog in single-document mode. The book
        /// is looked up by name, and DocumentNumber is ActualFolio minus one, so a book whose
        /// ActualFolio is 8 opens document 7. The using block disposes the dialog once it closes.
        /// </summary>
        private void PerformCompanyConfig()
            {
                CLS_BookInfo eBook = new CLS_BookInfo();
                CLS_Book clsBook = new CLS_Book();
                eBook = clsBook.GetBook("eFact_CompanyInfo");
                using (xEBC110014 f = new xEBC110014())
                {
                    f.OnlyOneDocument = true;
                    f.BookId = eBook.Id;
                    f.DocumentNumber = eBook.ActualFolio - 1;
                    f.ShowDialog();
                }
            }

        private void PerformConfigFIEL()
            {
                AuditaNET.Forms.Certificados.xANCE100010 frm = new AuditaNET.Forms.Certificados.xANCE100010();
                frm.ShowDialog();
            }

        /// <summary>
        /// Builds a certificate-expiry mail request from up to three parameters. Each parameter is
        /// parsed as a 16-bit integer and then converted to a bool or a day count, so "0" is false,
        /// any other integer is true, and non-numeric text throws FormatException. A null list
        /// checks both FIEL and CSD, one entry sets FIEL only and turns CSD off, and two or more
        /// entries set both. Example: ["1","0","15"] gives IsFiel true, IsCSD false and DiasAvisos
        /// 15.
        /// </summary>
        private void PerformCorreoSellosFiel(List<String> m_ParameterList)
            {
                CLS_FielTemporal_BAL oRequest = new CLS_FielTemporal_BAL();
                // An empty, non-null list matches none of these branches, so IsFiel and IsCSD keep
                // whatever values CLS_FielTemporal_BAL starts with.
                if (m_ParameterList == null)
                {
                    oRequest.IsFiel = true;
                    oRequest.IsCSD = true;
                }
                else if (m_ParameterList.Count == 1)
                {
                    oRequest.IsFiel = Convert.ToBoolean(Convert.ToInt16(m_ParameterList[0].ToString()));
                    oRequest.IsCSD = false;
                }
                else if (m_ParameterList.Count > 1)
                {
                    oRequest.IsFiel = Convert.ToBoolean(Convert.ToInt16(m_ParameterList[0].ToString()));
                    oRequest.IsCSD = Convert.ToBoolean(Convert.ToInt16(m_ParameterList[1].ToString()));
                }

                // The null test must come first because Count is read only on a non-null list.
                // Without a third entry, the warning window defaults to 30 days.
                if (m_ParameterList != null && m_ParameterList.Count > 2)
                {
                    oRequest.DiasAvisos = Convert.ToInt16(m_ParameterList[2].ToString());
                }
                else
                {
                    oRequest.DiasAvisos = 30;
                }

                // CheckAndSendMail runs on the calling thread, and its exceptions are not caught
                // in this method.
                oRequest.CheckAndSendMail();
            }

        /// <summary>
        /// Public entry for the project status form. Index 0 becomes tipoconsulta as given. The
        /// form starts in automatic mode when any entry, including index 0, contains the text
        /// "AUTOSTART", matched ordinally and case-sensitively. A null list shows an information
        /// message. A non-null list must hold at least one entry, because index 0 is read without a
        /// count check.
        /// </summary>
        public void performEstatusProyectos(List<String> m_ParameterList)
            {
                if (m_ParameterList != null)
                {
                AuditaNET.Forms.Dalnolio.xANC750010 frm = new AuditaNET.Forms.Dalnolio.xANC750010();

                frm.tipoconsulta = m_ParameterList[0].ToString();

                if(m_ParameterList.FindAll(x => x.Contains("AUTOSTART")).Count > 0)
                {
                    frm.isAuto = true;
                }

                performForm(frm);
            }
                else
                {
                    MessageBox.Show("No se recibieron todos los parámetros necesarios", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }

        private void performGeneralConfig()
            {
                performForm(new AuditaNET.Forms.xANC130010());
            }

        /// <summary>
        /// Runs the log subset for key 1 through CLS_Bitacora_BAL. The process list is fetched only
        /// while Processes is still null, so a config that already carries processes is not
        /// reloaded. PerformSubSet is then called with the config Id, an empty parameter table and
        /// true.
        /// </summary>
        private void performBitacora()
            {
                CLS_Bitacora_BAL clsgetBitacoraSubset = new CLS_Bitacora_BAL();
                CLS_SubsetInfo oConfig = clsgetBitacoraSubset.GetOrCreateBitacoraSubset(1);
                CLS_SubSet oSubset = new CLS_SubSet();
                if (oConfig.Processes == null)
                {
                    oConfig.Processes = oSubset.GetSubsetProcessList(oConfig.Id);
                }
                CLS_Subset oTempSubSet = new CLS_Subset();
                oTempSubSet.PerformSubSet(oConfig.Id, new Hashtable(), true);
            }
        /// <summary>
        /// Company variant of the log subset. It uses CLS_BitacoraBAL (no underscore) and key 0,
        /// then follows the same load-then-run steps as performBitacora.
        /// </summary>
        private void performBitacoraCompany()
        {
            CLS_BitacoraBAL clsgetBitacoraSubset = new CLS_BitacoraBAL();
            CLS_SubsetInfo oConfig = clsgetBitacoraSubset.GetOrCreateBitacoraSubset(0);
            CLS_SubSet oSubset = new CLS_SubSet();
            if (oConfig.Processes == null)
            {
                oConfig.Processes = oSubset.GetSubsetProcessList(oConfig.Id);
            }
            CLS_Subset oTempSubSet = new CLS_Subset();
            oTempSubSet.PerformSubSet(oConfig.Id, new Hashtable(), true);
        }

        private void performChartForm()
            {
                performForm(new AuditaNET.Forms.xANR100011());
            }

        /// <summary>
        /// Opens the annual payments summary. Two independent comparisons on index 0 set AuditaNET
        /// for "1" and Guardata for "0", and other text leaves the form default. A null list shows
        /// a message instead, and an empty list throws when index 0 is read.
        /// </summary>
        private void performResumenAnualPagos(List<String> m_ParameterList)
        {
            if (m_ParameterList != null)
            {
                AuditaNET.Forms.xANR140010 frm = new AuditaNET.Forms.xANR140010();
                if (m_ParameterList[0].ToString() == "1")
                    frm.CurrentSatellite = AuditaNET.Forms.xANR140010.SatelliteType.AuditaNET;
                if (m_ParameterList[0].ToString() == "0")
                    frm.CurrentSatellite = AuditaNET.Forms.xANR140010.SatelliteType.Guardata;
                performForm(frm);
            }
            else
            {
                MessageBox.Show("No se recibieron todos los parámetros necesarios", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }
        /// <summary>
        /// Same flow as performResumenAnualPagos, for the alternate summary form xANR140011.
        /// </summary>
        private void performResumenAnualPagos2(List<String> m_ParameterList)
        {
            if (m_ParameterList != null)
            {
                AuditaNET.Forms.xANR140011 frm = new AuditaNET.Forms.xANR140011();
                if (m_ParameterList[0].ToString() == "1")
                    frm.CurrentSatellite = AuditaNET.Forms.xANR140011.SatelliteType.AuditaNET;
                if (m_ParameterList[0].ToString() == "0")
                    frm.CurrentSatellite = AuditaNET.Forms.xANR140011.SatelliteType.Guardata;
                performForm(frm);
            }
            else
            {
                MessageBox.Show("No se recibieron todos los parámetros necesarios", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Starts Guardata.exe from the application folder in a hidden window and blocks until it
        /// exits, so the menu does not respond during the import. The arguments are the current
        /// user's login and password, each quoted, then the GAB literal, then the quoted branch
        /// when one is given. Example: login u1, password p"1 and branch 02 give "u1" "p\"1" GAB
        /// "02".
        /// </summary>
        private void performImportXML(string Sucursal = null)
        {
            Process process = new Process();
            process.StartInfo.FileName = System.Windows.Forms.Application.StartupPath + "\\Guardata.exe";
            process.StartInfo.Arguments = QuoteArgument(LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login) + " " + QuoteArgument(LORVAVEX.PROCNASA.GLOBAL.gUsuario.Password) + " GAB ";

            // The literal ends with a space so that the appended branch becomes a separate
            // argument. With no branch, the command line simply ends in that space.
            if (Sucursal != null)
            {
                process.StartInfo.Arguments += QuoteArgument(Sucursal);
            }

            process.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
            // The working directory is the process's current directory, which can differ from
            // StartupPath, where the executable lives.
            process.StartInfo.WorkingDirectory = Environment.CurrentDirectory;
            process.Start();
            process.WaitForExit();
        }

        /// <summary>
        /// Same launch as performImportXML, except that the literal after the credentials is GAV.
        /// Both methods wait for Guardata.exe to exit before returning.
        /// </summary>
        private void performImportTXT(string Sucursal = null)
        {
            Process process = new Process();
            process.StartInfo.FileName = System.Windows.Forms.Application.StartupPath + "\\Guardata.exe";
            process.StartInfo.Arguments = QuoteArgument(LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login) + " " + QuoteArgument(LORVAVEX.PROCNASA.GLOBAL.gUsuario.Password) + " GAV ";

            if (Sucursal != null)
            {
                process.StartInfo.Arguments += QuoteArgument(Sucursal);
            }

            process.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
            process.StartInfo.WorkingDirectory = Environment.CurrentDirectory;
            process.Start();
            process.WaitForExit();
        }

        /// <summary>
        /// Quotes one value so that the Windows command-line parsing used by .NET and the C runtime
        /// reads it back unchanged. Backslashes are counted instead of appended at once, because
        /// their meaning depends on what follows. Before a quote they are doubled and one more is
        /// added to escape the quote. Before any other character they stay as they are. At the end
        /// they are doubled so the closing quote is not escaped. Null becomes "" so the argument
        /// slot still exists.
        /// </summary>
        private static string QuoteArgument(string value)
        {
            if (value == null)
                return "\"\"";

            StringBuilder quoted = new StringBuilder("\"");
            int backslashes = 0;
            foreach (char c in value)
            {
                // Example: for the value a\"b, the loop appends a, counts one backslash, then
                // writes three backslashes and the quote, giving "a\\\"b".
                if (c == '\\')
                {
                    backslashes++;
                    continue;
                }
                if (c == '"')
                    quoted.Append('\\', backslashes * 2 + 1);
                else
                    quoted.Append('\\', backslashes);
                backslashes = 0;
                quoted.Append(c);
            }
            // Example: C:\dir\ ends with one pending backslash, which is written as two, so the
            // result is "C:\dir\\" and the closing quote stays a delimiter.
            quoted.Append('\\', backslashes * 2);
            quoted.Append('"');
            return quoted.ToString();
        }

        /// <summary>
        /// Opens the company tracking form for the supplier integrator config. GetId must return a
        /// positive Id, or an exception is raised. The same handler catches that exception, so
        /// every failure, including errors from GetId, reaches the caller as a new Exception. Its
        /// message carries the prefix "CLS_ MenuOption:" and has no inner exception attached.
        /// </summary>
        private void performSuppliers()
        {
            CLS_IntegradorConfigBAL oConfigIntegrador = new CLS_IntegradorConfigBAL();
            try
            {
                int configId = oConfigIntegrador.GetId("eIntegradorProveedores");
                if (configId > 0)
                {
                    using (xEBC860010 frm = new xEBC860010())
                    {
                        frm.CtrL_SeguimientoEmpresas1.idConfigIntegrador = configId;
                        frm.ShowDialog();
                    }
                }
                else
                {
                    throw new Exception("No se ha encontrado el book.");
                }
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format(@"CLS_ MenuOption: {0}", ex.Message));
            }
        }

        /// <summary>
        /// Same as performSuppliers, except that the integrator key names the client config. Both
        /// methods reuse xEBC860010 and differ only in the Id handed to its tracking control.
        /// </summary>
        private void performClients()
        {
            CLS_IntegradorConfigBAL oConfigIntegrador = new CLS_IntegradorConfigBAL();
            try
            {
                int configId = oConfigIntegrador.GetId("eIntegradorClientes");
                if (configId > 0)
                {
                    using (xEBC860010 frm = new xEBC860010())
                    {
                        frm.CtrL_SeguimientoEmpresas1.idConfigIntegrador = configId;
                        frm.ShowDialog();
                    }
                }
                else
                {
                    throw new Exception("No se ha encontrado el book.");
                }
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format(@"CLS_ MenuOption: {0}", ex.Message));
            }
        }

        /// <summary>
        /// Product catalog subset obtained from the eProduct component. Processes is refreshed from
        /// CLS_SubSet only when it already holds a value. The run itself uses Config.Id, an empty
        /// Hashtable and true.
        /// </summary>
        private void performProducts()
        {
            CLS_AdditionalComponentsBAL.eProduct oConfig = new CLS_AdditionalComponentsBAL.eProduct();
            CLS_SubsetInfo Config = oConfig.GetOrCreateDefaultSubset();
            CLS_SubSet oSubset = new CLS_SubSet();
            if (Config.Processes != null)
                Config.Processes = oSubset.GetSubsetProcessList(Config.Id);
            CLS_Subset oTempSubSet = new CLS_Subset();
            oTempSubSet.PerformSubSet(Config.Id, new Hashtable(), true);
        }

        /// <summary>
        /// Supplier-product subset, using the same get-or-create, optional refresh and run sequence
        /// as performProducts with the eProductSupplier component.
        /// </summary>
        private void performSupplierProducts()
        {
            CLS_AdditionalComponentsBAL.eProductSupplier oConfig = new CLS_AdditionalComponentsBAL.eProductSupplier();
            CLS_SubsetInfo Config = oConfig.GetOrCreateDefaultSubset();
            CLS_SubSet oSubset = new CLS_SubSet();
            if (Config.Processes != null)
                Config.Processes = oSubset.GetSubsetProcessList(Config.Id);
            CLS_Subset oTempSubSet = new CLS_Subset();
            oTempSubSet.PerformSubSet(Config.Id, new Hashtable(), true);
        }

        /// <summary>
        /// Worker-product subset through eProductTrabajador, following the performProducts
        /// sequence.
        /// </summary>
        private void performTrabajadorProducts()
        {
            CLS_AdditionalComponentsBAL.eProductTrabajador oConfig = new CLS_AdditionalComponentsBAL.eProductTrabajador();
            CLS_SubsetInfo Config = oConfig.GetOrCreateDefaultSubset();
            CLS_SubSet oSubset = new CLS_SubSet();
            if (Config.Processes != null)
                Config.Processes = oSubset.GetSubsetProcessList(Config.Id);
            CLS_Subset oTempSubSet = new CLS_Subset();
            oTempSubSet.PerformSubSet(Config.Id, new Hashtable(), true);
        }

        /// <summary>
        /// Worker catalog subset through eTrabajador, following the performProducts sequence.
        /// </summary>
        private void performTrabajador()
        {
            CLS_AdditionalComponentsBAL.eTrabajador oConfig = new CLS_AdditionalComponentsBAL.eTrabajador();
            CLS_SubsetInfo Config = oConfig.GetOrCreateDefaultSubset();
            CLS_SubSet oSubset = new CLS_SubSet();
            if (Config.Processes != null)
                Config.Processes = oSubset.GetSubsetProcessList(Config.Id);
            CLS_Subset oTempSubSet = new CLS_Subset();
            oTempSubSet.PerformSubSet(Config.Id, new Hashtable(), true);
        }

        /// <summary>
        /// Runs the OLAP cube found by name for the annual client and supplier summary. The name
        /// search may return several entries, and the first one with a positive Id is used. If none
        /// has a positive Id, the search object itself stays selected and its Id is passed on. A
        /// null or empty result does nothing and shows no message.
        /// </summary>
        private void performCube()
        {
            LORVAVEX.MINETRA.WinForms.eBook.CLS_OLAPCube oOlapCube = new LORVAVEX.MINETRA.WinForms.eBook.CLS_OLAPCube();
            CLS_OLAPCubeInfo SearchOlapCubeInfo = new CLS_OLAPCubeInfo();
            SearchOlapCubeInfo.Name = "ResumenAnualClientSupplier";

            // Two CLS_OLAPCube classes are involved. This fully qualified business-layer one
            // searches the stored cube definitions, and the WinForms one created above runs the
            // chosen cube.
            LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_OLAPCube clsOlapCube = new LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_OLAPCube();
            List<CLS_OLAPCubeInfo> olapCubeList = clsOlapCube.FindBy(SearchOlapCubeInfo);
            if (olapCubeList != null && olapCubeList.Count > 0)
            {
                foreach (CLS_OLAPCubeInfo newInfo in olapCubeList)
                {
                    if (newInfo.Id > 0)
                    {
                        SearchOlapCubeInfo = newInfo;
                        break;
                    }
                }
                oOlapCube.OlapCubeId = SearchOlapCubeInfo.Id;
                oOlapCube.PerformOlapCube();
            }
        }

        /// <summary>
        /// Same lookup and launch as performCube, for the annual products cube.
        /// </summary>
        private void performProductsCube()
        {
            LORVAVEX.MINETRA.WinForms.eBook.CLS_OLAPCube oOlapCube = new LORVAVEX.MINETRA.WinForms.eBook.CLS_OLAPCube();
            CLS_OLAPCubeInfo SearchOlapCubeInfo = new CLS_OLAPCubeInfo();
            SearchOlapCubeInfo.Name = "ResumenAnualProductos";

            LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_OLAPCube clsOlapCube = new LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_OLAPCube();
            List<CLS_OLAPCubeInfo> olapCubeList = clsOlapCube.FindBy(SearchOlapCubeInfo);
            if (olapCubeList != null && olapCubeList.Count > 0)
            {
                foreach (CLS_OLAPCubeInfo newInfo in olapCubeList)
                {
                    if (newInfo.Id > 0)
                    {
                        SearchOlapCubeInfo = newInfo;
                        break;
                    }
                }
                oOlapCube.OlapCubeId = SearchOlapCubeInfo.Id;
                oOlapCube.PerformOlapCube();
            }
        }

        /// <summary>
        /// Runs the payroll receipts report only when the AuditaNET permission set grants the flag
        /// at index 2, and shows a warning otherwise. If no permission set is returned, nothing
        /// happens and no message appears.
        /// </summary>
        private void performReportRecibosNominasSAT()
        {
            CLS_PermissionBAL oBALPermission = new CLS_PermissionBAL();
            CLS_PERMISOS Permisos = oBALPermission.GetUserPermissionsOverAuditaNet();
            if (Permisos != null)
            {
                if (Permisos[2])
                    performReport("NominasImportadasSAT");
                else
                    MessageBox.Show("No tiene los permisos para visualizar los recibos de nómina.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Like the handlers below it, a one-line wrapper that runs a named report through
        /// performReport with no parameters.
        /// </summary>
        private void performClientes8020()
        {
            performReport("GetVentasCliente80-20");
        }

        private void performProveedores8020()
        {
            performReport("GetComprasProveedor80-20");
        }

        private void performCompras()
        {
            performReport("GetComprasAnual");

        }

        private void performVentas()
        {
            performReport("GetVentasAnual");

        }

        private void performProductosAnual()
        {
            performReport("GetProductosAnual2");

        }



        private void performIngresoVsEgreso()
        {
            performReport("IngresoVsEgresoAnual");

        }


        private void performVentasProductos()
        {
            performReport("GetVentasProducto80-20");

        }

        private void performComprasProductos()
        {
            performReport("GetComprasProducto80-20");
        }

        /// <summary>
        /// Looks up a report definition by name and runs it against the system connection string
        /// with no parameters. Errors from the lookup or the run, including a lookup that finds
        /// nothing, propagate to the menu caller.
        /// </summary>
        private void performReport(string reportName)
        {
            CLS_ReportBAL oReportBAL = new CLS_ReportBAL();
            CLS_ReportInfo oReport;
            oReport = oReportBAL.GetReport(reportName);

            CLS_Report report = new CLS_Report();
            report.connectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString;
            report.PerformReport(oReport.Id, null);
        }

        /// <summary>
        /// Runs the SAT voucher report for one record, with the id as the only entry of the
        /// positional parameter list. Any failure, including a report that is not found, appears as
        /// an information message.
        /// </summary>
        private void performComprobante(string id)
        {
            try
            {
                CLS_ReportBAL oReportBAL = new CLS_ReportBAL();
                CLS_ReportInfo oReport;
                oReport = oReportBAL.GetReport("GetComprobantesSAT");
                ArrayList lstparams = new ArrayList();
                lstparams.Add(id);

                CLS_Report report = new CLS_Report();
                report.connectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString;

                report.PerformReport(oReport.Id, lstparams);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Client subset from createDefaultSubset, run with the same refresh-then-PerformSubSet
        /// steps as performProducts.
        /// </summary>
        private void performClientSubset(string rfc)
        {
            CLS_Clientes_BAL oClientBAL = new CLS_Clientes_BAL();
            CLS_SubsetInfo Config = oClientBAL.createDefaultSubset();
            CLS_SubSet oSubset = new CLS_SubSet();
            if (Config.Processes != null)
                Config.Processes = oSubset.GetSubsetProcessList(Config.Id);
            CLS_Subset oTempSubSet = new CLS_Subset();
            oTempSubSet.PerformSubSet(Config.Id, new Hashtable(), true);
        }

        /// <summary>
        /// Client-product subset from getOrCreateProductClientSubset, following the same steps.
        /// </summary>
        private void performClientProductSubset()
        {
            CLS_Clientes_BAL oClientBAL = new CLS_Clientes_BAL();
            CLS_SubsetInfo Config = oClientBAL.getOrCreateProductClientSubset();
            CLS_SubSet oSubset = new CLS_SubSet();
            if (Config.Processes != null)
                Config.Processes = oSubset.GetSubsetProcessList(Config.Id);
            CLS_Subset oTempSubSet = new CLS_Subset();
            oTempSubSet.PerformSubSet(Config.Id, new Hashtable(), true);
        }

        /// <summary>
        /// Supplier-product subset from CLS_Proveedores_BAL, following the same steps.
        /// </summary>
        private void performSupplierProductSubset()
        {
            CLS_Proveedores_BAL oProductSupplierBAL = new CLS_Proveedores_BAL();
            CLS_SubsetInfo Config = oProductSupplierBAL.getOrCreateProductSupplierSubset();
            CLS_SubSet oSubset = new CLS_SubSet();
            if (Config.Processes != null)
                Config.Processes = oSubset.GetSubsetProcessList(Config.Id);
            CLS_Subset oTempSubSet = new CLS_Subset();
            oTempSubSet.PerformSubSet(Config.Id, new Hashtable(), true);
        }
        private void performImportarPolizas()
        {
            AuditaNET.Forms.xANC210013 frm = new AuditaNET.Forms.xANC210013();
            frm.ShowDialog();
        }
        private void PerformMenuRestricciones()
        {
            AuditaNET.Forms.xANC220010 frm = new AuditaNET.Forms.xANC220010();
            frm.ShowDialog();
        }

        /// <summary>
        /// Public entry that saves a report as PDF, using the process's current directory as the
        /// base for the RPT folder. That directory can differ from the application's startup
        /// folder.
        /// </summary>
        public void PerformSavePDF(string Id, string SelectedPath, String fileName, string Origen)
        {
            SavePDF(System.Environment.CurrentDirectory, SelectedPath, fileName, Id, Origen);
        }

        /// <summary>
        /// Exports one record's receipt or voucher report to a PDF file. Origen picks the report:
        /// text containing "Recibos" (ordinal, case-sensitive) selects the receipts report, and
        /// anything else selects the vouchers report. Both reports take the same parameter name. A
        /// report that is not found throws before the try block and so reaches the caller, while
        /// later failures appear in a message box. Example: Origen "RecibosNomina", SelectedPath
        /// out and fileName r1.pdf write out\r1.pdf.
        /// </summary>
        public void SavePDF(string StartupPath, string SelectedPath, String fileName, string Id, string Origen)
        {
            CLS_gMaestraSAT_BAL oBAL = new CLS_gMaestraSAT_BAL();
            CLS_ReportBAL oReportBAL = new CLS_ReportBAL();
            CLS_ReportInfo oReport;

            string paramIdToSearch = "";

            // Origen must not be null, because Contains is called on it outside the try block.
            if (Origen.Contains("Recibos"))
            {
                oReport = oReportBAL.GetReport("GetRecibosSAT");
                paramIdToSearch = "@gMaestraIds";
            }
            else
            {
                oReport = oReportBAL.GetReport("GetComprobantesSAT");
                paramIdToSearch = "@gMaestraIds";
            }

            if (oReport == null)
            {
                throw new Exception("No se ha encontrado el reporte.");
            }
            try
            {
                // The Id is stored under the report's id-list parameter. A null Id throws here and
                // is caught and shown as a message.
                System.Collections.Hashtable htparams = new System.Collections.Hashtable();
                htparams.Add(paramIdToSearch, Id.ToString());

                // The RPT folder under StartupPath is created on first use so that GetRPTFilePath
                // has a directory in which to resolve the report file.
                if (!System.IO.Directory.Exists($"{StartupPath}\\RPT\\"))
                {
                    System.IO.Directory.CreateDirectory($"{StartupPath}\\RPT\\");
                }

                string TempFilePath = oReportBAL.GetRPTFilePath($"{StartupPath}\\RPT\\", oReport.Id);

                // The using block releases the Crystal report document after export. fileName must
                // carry its own extension, since ExportToDisk writes to exactly
                // SelectedPath\fileName.
                using (CrystalDecisions.CrystalReports.Engine.ReportDocument rpt = CLS_Report.LoadRPT(TempFilePath, htparams))
                {
                    rpt.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.PortableDocFormat, $"{SelectedPath}\\{fileName}");
                }
            }
            catch (Exception Exc)
            {
                MessageBox.Show(Exc.Message);
            }
        }

        /// <summary>
        /// Paper import form. The value "1" shows it modeless with automatic start, so this method
        /// returns at once. Any other value, including null, shows it modally with manual start,
        /// and the method blocks until the form closes.
        /// </summary>
        private void PerformMenuImportacionPaper(string Automatico)
        {
            AuditaNET.Forms.Paper.xANP100010 frm = new AuditaNET.Forms.Paper.xANP100010();
            if (Automatico == "1")
            {
                frm.InicioAutomatico = true;
                frm.Show();
            }
            else
            {
                frm.InicioAutomatico = false;
                frm.ShowDialog();
            }
        }
        private void PerformMenuConfPaper()
        {
            AuditaNET.Forms.Paper.xANP100011 frm = new AuditaNET.Forms.Paper.xANP100011();
            frm.ShowDialog();
        }
        private void PerformMenuReportesPaper()
        {
            AuditaNET.Forms.Paper.xANP100012 frm = new AuditaNET.Forms.Paper.xANP100012();
            frm.ShowDialog();
        }
        private void PerformMenuFiltrosPaper()
        {
            AuditaNET.Forms.Paper.xANP100013 frm = new AuditaNET.Forms.Paper.xANP100013();
            frm.ShowDialog();
        }
        /// <summary>
        /// B2B paper import with the same rule as PerformMenuImportacionPaper: "1" starts it
        /// automatically in a modeless window, and other values open a modal window with manual
        /// start.
        /// </summary>
        private void PerformMenuImportacionB2BPaper(string ImportacionAutomatica)
        {
            AuditaNET.Forms.Paper.xANP100014 frm = new AuditaNET.Forms.Paper.xANP100014();
            if (ImportacionAutomatica == "1")
            {
                frm.InicioAutomatico = true;
                frm.Show();
            }
            else
            {
                frm.InicioAutomatico = false;
                frm.ShowDialog();
            }
        }
    }

}
