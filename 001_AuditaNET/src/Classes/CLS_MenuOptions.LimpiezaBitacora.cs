/*
 * Handlers for menu entries of the AuditaNET client: each private method either runs a process in
 * place or builds a form, sets its inputs and shows it. The SAT log methods work as a pair around
 * an alert record titled "Limpieza de Bitácora". performBitacoraCleaningAlert saves that alert,
 * pointing at a registered cleaning process, when rows older than DiasAntiguedad days exist.
 * performCleanBitacora deletes those rows and sets the alert's Activo to 0. The UUID search
 * launchers read their List<string> entries by position and treat only the text "1" as true, and
 * two of them write static CLS_SATProcess state.
 */
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks;
using LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks;
using LORVAVEX.PROCNASA.Classes;
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks;
using System.Collections.Generic;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer;
using LORVAVEX.MINETRA.WinForms.eBOOK;
using DevExpress.XtraSplashScreen;
using LORVAVEX.MINETRA.WinForms;
using LORVAVEX.MINETRA.WinForms.Common;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.SATProcess;
using System;
using System.Data;
using System.Text.RegularExpressions;
using System.Threading;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.SATWSProcess;
using System.Collections;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.Paper;
using LORVAVEX.PROCNASA.GLOBAL;
using System.Linq;
using System.Text;
using System.IO;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.mx.com.dalvatix.www;
using System.Windows.Forms.VisualStyles;
using Microsoft.Win32.TaskScheduler;

namespace AuditaNET.Classes
{
    /// <summary>
    /// Representa una clase que implementa la función de los menuoptions.
    /// </summary>
    public partial class CLS_MenuOptions : BaseMenuOptions
	{
        #region Métodos Privados
        /// <summary>
        /// Permite ejecutar el procedimiento para visualizar el dashboard de la empresa vs sat anual
        /// </summary>
        private void performDashBoardEmpresaVsSATAnual()
        {
            // Collects a comma-separated list of the voucher types the user may see. Permission
            // indexes 0, 1 and 2 map to Clientes, Proveedores and Recibos de Nómina. The
            // conditional avoids a leading comma: with only 0 and 2 granted, the result is
            // "Clientes,Recibos de Nómina".
            string tipos = string.Empty;
            CLS_PermissionBAL lobjPermissionBAL = new CLS_PermissionBAL();
            CLS_PERMISOS lobjPermission = lobjPermissionBAL.GetUserPermissionsOverAuditaNet();
            if(lobjPermission != null)
            {
                if (lobjPermission[0])
                    tipos += (!string.IsNullOrEmpty(tipos)?",Clientes":"Clientes");
                if (lobjPermission[1])
                    tipos += (!string.IsNullOrEmpty(tipos) ? ",Proveedores" : "Proveedores");
                if (lobjPermission[2])
                    tipos += (!string.IsNullOrEmpty(tipos) ? ",Recibos de Nómina" : "Recibos de Nómina");
            }

            // The list is empty when the permissions object is null or none of the three flags is
            // set, and then the dashboard is not offered at all.
            if (string.IsNullOrEmpty(tipos))
            {
                MessageBox.Show("No tiene permisos para ver algún tipo de comprobante.", "Inforamción", MessageBoxButtons.OK, MessageBoxIcon.Information);
                return;
            }
            
            XtraInputBoxArgs args = new XtraInputBoxArgs();
            args.Caption = "Parámetros";
            args.Prompt = "Seleccione el año a mostrar";

            // The DateEdit is masked to a four-digit year and opens on the years group view, so
            // the user picks a year rather than a day. Only the Year part of the returned date is
            // used below.
            DateEdit editor = new DateEdit();
            editor.Properties.Mask.EditMask = "yyyy";
            editor.Properties.VistaCalendarViewStyle = VistaCalendarViewStyle.YearsGroupView;
            args.Editor = editor;

            object result = XtraInputBox.Show(args);

            // XtraInputBox.Show returns null when the dialog is dismissed without a value, and
            // that ends the method without running the dashboard.
            if (result != null)
            {
                int year = Convert.ToDateTime(result).Year;
                // The parameter list is ordered: the year as text, then the type list built above,
                // then the current user's initials. PerformDashboard receives it in that order.
                ArrayList lstParameters = new ArrayList();
                lstParameters.Add(year.ToString());
                lstParameters.Add(tipos);
                lstParameters.Add(gUsuario.Iniciales);

                CLS_DashboardBAL lobjDashboardBAL = new CLS_DashboardBAL();

                CLS_DashboardReal lobjDashboardReal = new CLS_DashboardReal();
                // The dashboard is resolved from its name "eDash_EmpresaVsSATAnual" to an id on
                // every run, then rendered with the parameter list.
                lobjDashboardReal.PerformDashboard(lobjDashboardBAL.GetId("eDash_EmpresaVsSATAnual"), lstParameters);
            }
        }

        /// <summary>
        /// Permite ejecutar el procedimiento que muestra el aviso de limpiado de bitácora
        /// </summary>
        private void performBitacoraCleaningAlert()
        {
            // The wait form is created up front but shown only when cleaning is enabled. The
            // finally block closes it if it is visible and disposes the manager on every exit
            // path.
            SplashScreenManager splashScreenManager = new SplashScreenManager(ParentForm, typeof(WaitForm1), false, false);
            
            #region clean SAT bitacora
            try
            {
                CLS_GeneralConfig_Info lobjGeneral = null;

                //Obtenemos las configuraciones generales para validar.
                try
                {
                    // A failure while reading the general configuration is swallowed and leaves
                    // lobjGeneral null. The alert step is then skipped silently instead of
                    // reaching the outer handler's message box.
                    CLS_GeneralConfig_BAL lobjGeneralConfig_BAL = new CLS_GeneralConfig_BAL();
                    lobjGeneral = lobjGeneralConfig_BAL.GetGeneralConfigInfo();
                }
                catch
                {
                }

                if (lobjGeneral != null)
                {
                    if (lobjGeneral.LimpiarBitacora)
                    {
                        //mostramos cuadro transparente
                        splashScreenManager.ShowWaitForm();
                        splashScreenManager.SetWaitFormCaption("Espere un momento");
                        splashScreenManager.SetWaitFormDescription("Verificando Bitácora SAT.");

                        DateTime fechaAntiguedad;
                        CLS_Bitacora_BAL lobjCLS_Bitacora_BAL;

                        // The cutoff is today at midnight minus the absolute number of days, so
                        // with 90 or -90 only rows dated before 90 days back are counted.
                        // performCleanBitacora computes the identical cutoff for its delete, so
                        // the alert is raised only when the cleaning would have rows to remove.
                        fechaAntiguedad = DateTime.Now.Date.AddDays(-(Math.Abs(lobjGeneral.DiasAntiguedad)));
                        lobjCLS_Bitacora_BAL = new CLS_Bitacora_BAL();
                        //Obtenemos los registros de la fecha indicada para atrás.
                        if (lobjCLS_Bitacora_BAL.CountOldRegisters(fechaAntiguedad) > 0)
                        {
                            // The button record is looked up by program name, section and prompt,
                            // and a new one is built when none is found. Either way every field is
                            // overwritten with the same values and saved, so later runs find this
                            // record again by those three values.
                            CLS_ButtonInfo.eProgramName lobjProgramName = CLS_ButtonInfo.eProgramName.SATBitacora;
                            string programName = lobjProgramName.ToString();
                            CLS_ButtonInfo.eSectionProgramName lobjProgramSectionName = CLS_ButtonInfo.eSectionProgramName.Cleaning;
                            string programSectionName = lobjProgramSectionName.ToString();
                            string prompt = "Limpiar Bitácora";

                            CLS_Button lobjCLS_Button = new CLS_Button();
                            CLS_ButtonInfo lobjCLS_ButtonInfo = lobjCLS_Button.GetEntityObject(programName, programSectionName, prompt);
                            if (lobjCLS_ButtonInfo == null)
                                lobjCLS_ButtonInfo = new CLS_ButtonInfo();

                            lobjCLS_ButtonInfo.ProgramName = programName;
                            lobjCLS_ButtonInfo.ProgramSectionName = programSectionName;
                            lobjCLS_ButtonInfo.Prompt = prompt;
                            lobjCLS_ButtonInfo.Description = "Proceso para limpiar la Bitácora SAT";
                            lobjCLS_ButtonInfo.ProcessType = CLS_ButtonInfo.eType.OutsideGuardata;
                            lobjCLS_ButtonInfo.ExeFullPath = "AuditaNET.exe";
                            lobjCLS_ButtonInfo.ExeParameters = "&USR &PASS ANDF";
                            // Save returns the id, which is kept on the object and becomes the
                            // alert's IdProceso below. That links the alert's "Limpiar Ahora"
                            // instruction to this process entry.
                            lobjCLS_ButtonInfo.Id = lobjCLS_Button.Save(lobjCLS_ButtonInfo);

                            // Only the "data" column of the first returned row is read.
                            DataTable lobjDtSpace = lobjCLS_Bitacora_BAL.SpaceUsed();

                            string userSpace = lobjDtSpace.Rows[0]["data"].ToString();

                            //Removemos lo que no es numero
                            Regex rgx = new Regex("[^0-9]");
                            // Every non-digit is stripped and the remaining number is labelled as
                            // kilobytes by the branches below. For example, "12,345 KB" becomes
                            // 12345, which exceeds 1024 and is shown as 12345 / 1024 = "12.06 MB"
                            // (n2 format, current culture separators). "800 KB" stays "800 KB".
                            userSpace = rgx.Replace(userSpace, string.Empty);
                            
                            if (Int32.Parse(userSpace) > 1024)
                                userSpace = string.Format("{0} MB", (float.Parse(userSpace) / 1024f).ToString("n2"));
                            else
                                userSpace = string.Format("{0} KB", userSpace);

                            //generar la alerta.
                            CLS_AlertasConfigBAL lobjCLS_AlertasConfigBAL = new CLS_AlertasConfigBAL();
                            // The alert is written as a fresh object on each run; its id comes
                            // from the lookup by title further down, not from reading the stored
                            // record.
                            CLS_AlertasConfigInfo lobjCLS_AlertasConfigInfo = new CLS_AlertasConfigInfo();
                            lobjCLS_AlertasConfigInfo.Titulo = "Limpieza de Bitácora";
                            lobjCLS_AlertasConfigInfo.Valor = string.Format("Bitácora AuditaNET: {0}", userSpace, Environment.NewLine);
                            lobjCLS_AlertasConfigInfo.Instrucciones = "Limpiar Ahora";
                            lobjCLS_AlertasConfigInfo.IdProceso = lobjCLS_ButtonInfo.Id;
                            // Activo starts at 0 and can only be changed by the first entry of the
                            // class's ParameterList member.
                            lobjCLS_AlertasConfigInfo.Activo = 0; //Valor por defecto

                            //Leemos los parámetros
                            if (ParameterList != null && ParameterList.Count > 0)
                            {
                                try
                                {
                                    // Any integer above zero becomes 1, and zero or a negative
                                    // number becomes 0: "5" gives 1 and "-3" gives 0. A
                                    // non-numeric entry throws, is caught, and leaves the default
                                    // 0.
                                    lobjCLS_AlertasConfigInfo.Activo = Convert.ToInt32(ParameterList[0]);
                                    if (lobjCLS_AlertasConfigInfo.Activo > 0)
                                        lobjCLS_AlertasConfigInfo.Activo = 1;
                                    else
                                        lobjCLS_AlertasConfigInfo.Activo = 0;
                                }
                                catch
                                {
                                }
                            }

                            // The title "Limpieza de Bitácora" is the key shared with
                            // performCleanBitacora, which fetches the alert by that same string to
                            // deactivate it. Changing the text in only one of the two methods
                            // breaks that link.
                            lobjCLS_AlertasConfigInfo.Id = lobjCLS_AlertasConfigBAL.GetId(lobjCLS_AlertasConfigInfo.Titulo);
                            lobjCLS_AlertasConfigBAL.Save(lobjCLS_AlertasConfigInfo);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // The wait form is closed before the message box so it does not stay on screen
                // while the modal message waits. The finally block checks visibility again and
                // disposes the manager.
                if (splashScreenManager.IsSplashFormVisible)
                    splashScreenManager.CloseWaitForm();
                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            finally
            {
                if (splashScreenManager != null)
                {
                    if (splashScreenManager.IsSplashFormVisible)
                        splashScreenManager.CloseWaitForm();
                    splashScreenManager.Dispose();
                }
            }
            #endregion
        }

        /// <summary>
        /// Permite ejecutar el procedimiento que realiza la limpieza de la bitacora
        /// </summary>
        private void performCleanBitacora()
        {
            // This follows the same wait-form lifecycle as performBitacoraCleaningAlert. The
            // notify icon is declared outside the try so the finally block can remove it.
            SplashScreenManager splashScreenManager = new SplashScreenManager(ParentForm, typeof(WaitForm1), false, false);

            #region clean bitacora
            System.Windows.Forms.NotifyIcon lobjNotifyIcon = null;
            try
            {
                //Validamos que tenga permisos para borrar.
                CLS_PermissionBAL lobjCLS_PermissionBAL = new CLS_PermissionBAL();
                CLS_PERMISOS lobjPermisos = lobjCLS_PermissionBAL.GetUserPermissionsOverAuditaNet();

                // Deleting requires permission index 4, and a null permission object counts as no
                // permission. The early return still passes through finally, which disposes the
                // wait form even though it was never shown.
                if ((lobjPermisos == null) || (lobjPermisos[4] == false))
                {
                    MessageBox.Show("No tiene los permisos necesarios para realizar esta acción. Favor de notificar al administrador.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return;
                }
                
                //Obtenemos las configuraciones generales para validar.
                CLS_GeneralConfig_BAL lobjGeneralConfig_BAL = new CLS_GeneralConfig_BAL();
                // Unlike in the alert method, a failure here is not swallowed. It reaches the
                // outer catch and is shown as a warning.
                CLS_GeneralConfig_Info lobjGeneral = lobjGeneralConfig_BAL.GetGeneralConfigInfo();

                //Validamos si permitimos realizar la limpieza de la bitácora.
                if (lobjGeneral.LimpiarBitacora)
                {
                    //mostramos cuadro transparente
                    splashScreenManager.ShowWaitForm();
                    splashScreenManager.SetWaitFormCaption("Espere un momento");
                    splashScreenManager.SetWaitFormDescription("Limpiando Bitácora SAT...");
                                        
                    //Limpiamos la bitácora de comprobantes antiguos.
                    CLS_Bitacora_BAL lobjCLS_Bitacora_BAL = new CLS_Bitacora_BAL();
                    // The cutoff is today at midnight minus DiasAntiguedad days, so 30 cleans from
                    // 30 days back. As in performBitacoraCleaningAlert, the absolute value is
                    // taken, so -30 gives the same cutoff.
                    lobjCLS_Bitacora_BAL.CleanOldFromDate(DateTime.Now.Date.AddDays(-(Math.Abs(lobjGeneral.DiasAntiguedad))));
                    
                    // After deleting, the alert saved by performBitacoraCleaningAlert under the
                    // same title is switched to Activo 0. If no such alert exists, nothing is
                    // saved.
                    CLS_AlertasConfigBAL lobjCLS_AlertasConfigBAL = new CLS_AlertasConfigBAL();
                    CLS_AlertasConfigInfo lobjCLS_AlertasConfigInfo = lobjCLS_AlertasConfigBAL.GetEntityObject("Limpieza de Bitácora");
                    if (lobjCLS_AlertasConfigInfo != null)
                    {
                        lobjCLS_AlertasConfigInfo.Activo = 0;
                        lobjCLS_AlertasConfigBAL.Save(lobjCLS_AlertasConfigInfo);
                    }

                    // A tray balloon reports completion. ShowBalloonTip asks for 1000 ms, then the
                    // thread sleeps 1500 ms and blocks the UI thread, so the balloon has time to
                    // appear before finally hides and disposes the icon.
                    lobjNotifyIcon = new System.Windows.Forms.NotifyIcon();
                    lobjNotifyIcon.Icon = System.Drawing.SystemIcons.Information;
                    lobjNotifyIcon.Visible = true;
                    lobjNotifyIcon.BalloonTipTitle = "AuditaNET";
                    lobjNotifyIcon.BalloonTipText = "Limpieza de Bitácora SAT completa.";
                    lobjNotifyIcon.ShowBalloonTip(1000);
                    Thread.Sleep(1500);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            finally
            {
                if (splashScreenManager != null)
                {
                    if (splashScreenManager.IsSplashFormVisible)
                        splashScreenManager.CloseWaitForm();
                    splashScreenManager.Dispose();
                }

                //Quitamos el ícono de la barra de herramientas
                if (lobjNotifyIcon != null)
                {
                    lobjNotifyIcon.Visible = false;
                    lobjNotifyIcon.Dispose();
                }
            }
            #endregion
        }

        /// <summary>
        /// Permite ejecutar una prueba de conexión al webservice de SAT
        /// </summary>
        private void TestWSSAT()
        {
            try
            {
                // Order matters here: the static FileNamePfX is assigned from GetOrCreatePFX
                // before GetToken reads it together with the static PasswordPfx. Success is judged
                // only by no exception being thrown.
                CLS_SATWSProcess.FileNamePfX = CLS_SATWSProcess.GetOrCreatePFX();
                CLS_SATWSProcess.GetToken(CLS_SATWSProcess.FileNamePfX, CLS_SATWSProcess.PasswordPfx);
                MessageBox.Show("Prueba finalizada correctamente [TestWSLorvavex]");

            }
            catch(Exception ex)
            {
                MessageBox.Show("Error en la prueba TestWSSAT:" + ex.Message + "\n" + ex.StackTrace);
            }
        }


        /// <summary>
        /// Permite ejecutar prueba de conexión al webservice solicitudes de LORVAVEX
        /// </summary>
        private void TestWSLorvavex()
        {
            try
            {
                // The request uses the current moment as both start and end, with fixed requester
                // and sender values. RFCReceptor is not set, so the dictionary receives whatever
                // the object holds by default.
                CLS_SolicitudInfo solicitud = new CLS_SolicitudInfo()
                {
                    FechaInicial = System.DateTime.Now,
                    FechaFinal = System.DateTime.Now,
                    RFCSolicitante = "XYZ010101AB1",
                    RFCEmisor = "XYZ010101AB1",
                    TipoSolicitud = "CFDI"
                };
                Dictionary<string, string> Dict = new Dictionary<string, string>();
                // Dates are sent as "yyyy-MM-dd H:mm:ss", a 24-hour clock with no leading zero on
                // the hour, so hour 5 and minute 9 render as "5:09:00" after the date part.
                Dict.Add("InitialDate", solicitud.FechaInicial.ToString("yyyy-MM-dd H:mm:ss"));
                Dict.Add("FinalDate", solicitud.FechaFinal.ToString("yyyy-MM-dd H:mm:ss"));
                Dict.Add("RFCRequest", solicitud.RFCSolicitante);
                Dict.Add("RFCSender", solicitud.RFCEmisor);
                Dict.Add("RFCReceiver", solicitud.RFCReceptor);
                Dict.Add("RequestType", solicitud.TipoSolicitud);

                CLS_RequestService requestService = new CLS_RequestService();
                // The dictionary becomes an XML call named "Solicitud" and is sent with
                // GetRequestSAT. The response is then read by element paths under
                // Response/Answer/Result.
                System.Xml.Linq.XDocument XL_Parameters = requestService.CreateXML_Call("Solicitud", Dict);
                System.Xml.Linq.XDocument response = requestService.GetRequestSAT(XL_Parameters);
                string value = requestService.GetValueAttrib(response, new[] { "Response", "Answer", "Result", "Value" });
                string msg = requestService.GetValueAttrib(response, new[] { "Response", "Answer", "Result", "Message" });
                string comments = requestService.GetValueAttrib(response, new[] { "Response", "Answer", "Result", "Comments" });

                // A non-empty Comments value is treated as an error. It is thrown and lands in the
                // catch below, which shows it along with the stack trace.
                if (!string.IsNullOrEmpty(comments))
                    throw new Exception(comments);

                MessageBox.Show("Prueba finalizada correctamente [TestWSLorvavex]" + comments);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Error en la prueba TestWSLorvavex:" + ex.Message + "\n" + ex.StackTrace);
            }
        }

        /// <summary>
        /// Permite ejecutar el procedimiento que muestra los comprobantes del pago que fueron sustituidos por otro
        /// </summary>
        /// <param name="UUID"></param>
        /// <param name="satellite"></param>
        private void VerFacturas(string UUID, int satellite)
        {
            // The UUID argument may hold several ids separated by commas; they are split into an
            // array only so they can be counted.
            string[] seleccionados = null;
            
            if (UUID.Contains(","))
            {
                char delimitador = ',';
                string[] substrings = UUID.Split(delimitador);
                seleccionados = new string[substrings.Length];

                for (int i = 0; i < substrings.Length; i++)
                {
                    seleccionados[i] = substrings[i];
                }
            }
            else
            {
                seleccionados = new string[1];
                seleccionados[0] = UUID;
            }

            // Only a single id opens the form. Any input containing a comma yields at least two
            // entries, so "a,b" and even "a," reach the message, and so does an empty string.
            if (seleccionados.Length == 1 && !string.IsNullOrEmpty(UUID))
            {
                Forms.xANC500010 lForm = new Forms.xANC500010();

                // The satellite code is compared with the numeric value of SatelliteType.Guardata.
                // Every other number opens the form in AuditaNET mode, and the caption suffix
                // names the chosen mode.
                if (satellite == Convert.ToInt32(Forms.xANC500010.SatelliteType.Guardata))
                {
                    lForm.UUID = UUID;
                    lForm.CurrentSatellite = Forms.xANC500010.SatelliteType.Guardata;
                    lForm.Text = lForm.Text + " Guardata";
                    lForm.ShowDialog();
                }
                else
                {
                    lForm.UUID = UUID;
                    lForm.CurrentSatellite = Forms.xANC500010.SatelliteType.AuditaNET;
                    lForm.Text = lForm.Text + " AuditaNET";
                    lForm.ShowDialog();


                }


            }
            else
            {
                MessageBox.Show("solo se puede seleccionar un pago para visualizar sus facturas", "Visualizar", MessageBoxButtons.OK);
            }
        }

        /// <summary>
        /// Permite ejecutar el subset de Datos editados PaperLess
        /// </summary>
        private void performSubsetBitacoraModificaciones()
        {
            //Buscar el subset
            CLS_Bitacora_UpdateAndExclude_PaperBAL lobjCLS_Bitacora_UpdateAndExclude_PaperBAL = new CLS_Bitacora_UpdateAndExclude_PaperBAL();
            
            // The subset definition comes from the PaperLess log BAL. When the returned object
            // already has a process list, that list is reloaded by id. The subset then runs by id
            // with an empty Hashtable and the flag true. CLS_SubSet and CLS_Subset are two
            // distinct types whose names differ only in case.
            CLS_SubsetInfo lobjCLS_SubsetInfo = lobjCLS_Bitacora_UpdateAndExclude_PaperBAL.GetSubsetBitacoraModificaciones();

            CLS_SubSet lobjCLS_SubSet = new CLS_SubSet();

            if (lobjCLS_SubsetInfo.Processes != null)
                lobjCLS_SubsetInfo.Processes = lobjCLS_SubSet.GetSubsetProcessList(lobjCLS_SubsetInfo.Id);

            CLS_Subset lobjCLS_Subset = new CLS_Subset();
            lobjCLS_Subset.PerformSubSet(lobjCLS_SubsetInfo.Id, new Hashtable(), true);
        }

        /// <summary>
        /// Permite ejecutar el subset de Datos excluidos PaperLess
        /// </summary>
        private void performSubsetBitacoraExclusiones()
        {
            //Buscar el subset
            CLS_Bitacora_UpdateAndExclude_PaperBAL lobjCLS_Bitacora_UpdateAndExclude_PaperBAL = new CLS_Bitacora_UpdateAndExclude_PaperBAL();

            // This is the same sequence as performSubsetBitacoraModificaciones, for the exclusions
            // subset returned by GetSubsetBitacoraExclusiones.
            CLS_SubsetInfo lobjCLS_SubsetInfo = lobjCLS_Bitacora_UpdateAndExclude_PaperBAL.GetSubsetBitacoraExclusiones();

            CLS_SubSet lobjCLS_SubSet = new CLS_SubSet();

            if (lobjCLS_SubsetInfo.Processes != null)
                lobjCLS_SubsetInfo.Processes = lobjCLS_SubSet.GetSubsetProcessList(lobjCLS_SubsetInfo.Id);

            CLS_Subset lobjCLS_Subset = new CLS_Subset();
            lobjCLS_Subset.PerformSubSet(lobjCLS_SubsetInfo.Id, new Hashtable(), true);
        }

        /// <summary>
        ///  Permite ejecutar el procedimiento que realiza la utilería de indices
        /// </summary>
        /// <param name="ParameterList"></param>
        private void performUtileriaIndices(List<string> ParameterList)
        {
            // Inside this method the parameter hides the class's ParameterList member. The first
            // entry selects the satellite: "1" for AuditaNET and "0" for Guardata. Any other value
            // leaves the form's own default and still opens the form.
            if (ParameterList.Count > 0)
            {
                AuditaNET.Forms.Utilerias.xANU200010 lform = new AuditaNET.Forms.Utilerias.xANU200010();

                if (ParameterList[0] == "1")
                    lform.CurrentSatellite = AuditaNET.Forms.Utilerias.xANU200010.SatelliteType.AuditaNET;
                else if (ParameterList[0] == "0")
                    lform.CurrentSatellite = AuditaNET.Forms.Utilerias.xANU200010.SatelliteType.Guardata;
                // Abre la ventana de Utilerias
                performForm(lform);
            }
            else
            {
                MessageBox.Show("Faltan parámetros (0=Guardata, 1=AuditaNET)", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Permite ejecutar el subset de proveedores PaperLess
        /// </summary>
        private void performSubsetProveedores()
        {
            CLS_Bitacora_UpdateAndExclude_PaperBAL lobjCLS_Bitacora_UpdateAndExclude_PaperBAL = new CLS_Bitacora_UpdateAndExclude_PaperBAL();

            // This repeats the lookup, reload and run sequence of the log subsets, for the
            // suppliers subset.
            CLS_SubsetInfo lobjCLS_SubsetInfo = lobjCLS_Bitacora_UpdateAndExclude_PaperBAL.GetSubsetProveedoresPaper();

            CLS_SubSet lobjCLS_SubSet = new CLS_SubSet();

            if (lobjCLS_SubsetInfo.Processes != null)
                lobjCLS_SubsetInfo.Processes = lobjCLS_SubSet.GetSubsetProcessList(lobjCLS_SubsetInfo.Id);

            CLS_Subset lobjCLS_Subset = new CLS_Subset();
            lobjCLS_Subset.PerformSubSet(lobjCLS_SubsetInfo.Id, new Hashtable(), true);
        }

        /// <summary>
        /// Permite ejecutar el subset de Contactos PaperLess
        /// </summary>
        private void performSubsetContactos()
        {
            CLS_Bitacora_UpdateAndExclude_PaperBAL lobjCLS_Bitacora_UpdateAndExclude_PaperBAL = new CLS_Bitacora_UpdateAndExclude_PaperBAL();

            // This repeats the same sequence once more, for the contacts subset.
            CLS_SubsetInfo lobjCLS_SubsetInfo = lobjCLS_Bitacora_UpdateAndExclude_PaperBAL.GetSubsetContactosPaper();

            CLS_SubSet lobjCLS_SubSet = new CLS_SubSet();

            if (lobjCLS_SubsetInfo.Processes != null)
                lobjCLS_SubsetInfo.Processes = lobjCLS_SubSet.GetSubsetProcessList(lobjCLS_SubsetInfo.Id);

            CLS_Subset lobjCLS_Subset = new CLS_Subset();
            lobjCLS_Subset.PerformSubSet(lobjCLS_SubsetInfo.Id, new Hashtable(), true);
        }

        /// <summary>
        /// Permite ejecutar el procedimiento que muestra la ventana de importación de archivos
        /// </summary>
        /// <param name="MultiEmpresa"></param>
        private void PerforImport_FenreVik(int MultiEmpresa)
        {
            // MultiEmpresa is copied to the form's m_MultiEmpresa field before the modal dialog
            // opens.
            AuditaNET.Forms.FenreVik.xANC540010 lForm = new AuditaNET.Forms.FenreVik.xANC540010();
            lForm.m_MultiEmpresa = MultiEmpresa;
            lForm.ShowDialog();
        }

        /// <summary>
        /// Permite ejecutar el procedimiento que realiza las solicitudes automaticas sat
        /// </summary>
        private void PerformSolicitudesAutomaticas()
        {
            // The form opens modally, and control returns here only after it closes.
            AuditaNET.Forms.SATWSProcess.xANC570010 lForm = new AuditaNET.Forms.SATWSProcess.xANC570010();
            lForm.ShowDialog();
        }

        /// <summary>
        /// Permite ejecutar el procedimiento que realiza las solicitudes automaticas sat WS
        /// </summary>
        private void PerformSolicitudesAutomaticasWS()
        {
            AuditaNET.Forms.SATWSProcess.xANC640010 lForm = new AuditaNET.Forms.SATWSProcess.xANC640010();
            lForm.ShowDialog();
        }

        /// <summary>
        /// Permite ejecutar el procedimiento que realiza los comprobantes auto timbrados
        /// </summary>
        private void PerformComprobantesAutoTimbrados()
        {
            AuditaNET.Forms.SATProcess.xANC590010 lForm = new AuditaNET.Forms.SATProcess.xANC590010();
            lForm.ShowDialog();
        }

        /// <summary>
        /// Permite ejecutar el procedimiento que realiza la busqueda de UUID en SAT
        /// </summary>
        /// <param name="m_ParameterList"></param>
        private void performFindUUID(List<string> m_ParameterList)
        {
            // With a null or empty list, the form opens in interactive mode, and one to three
            // entries are rejected with a message. With four or more entries, they are read by
            // position as start date, end date, save-invoice flag and save-received flag, and any
            // extra entries are ignored.
            Forms.SATWSProcess.xANC560010 lform = new AuditaNET.Forms.SATWSProcess.xANC560010();

            if (m_ParameterList != null && m_ParameterList.Count > 0)
            {
                if (m_ParameterList.Count < 4)
                {
                    MessageBox.Show("No se recibieron todos los parámetros necesarios", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return;
                }                

                // A new CLS_SATProcess_Info replaces the static CurrentSettings, so values from an
                // earlier run do not carry over. Together with the static IsAutoImport, these
                // values live on CLS_SATProcess rather than on the form.
                CLS_SATProcess.CurrentSettings = new CLS_SATProcess_Info();

                // Dates are parsed with Convert.ToDateTime under the current culture, and
                // unparseable text throws out of this method because there is no catch here. A
                // flag is true only for the exact text "1"; "0", "true" or " 1" all give false.
                CLS_SATProcess.CurrentSettings.InitialDate = Convert.ToDateTime(m_ParameterList[0]);
                CLS_SATProcess.CurrentSettings.FinalDate = Convert.ToDateTime(m_ParameterList[1]);
                CLS_SATProcess.CurrentSettings.SaveInvoice = m_ParameterList[2] == "1" ? true : false;
                CLS_SATProcess.CurrentSettings.SaveReceived = m_ParameterList[3] == "1" ? true : false;
                lform.IsAuto = true;
                CLS_SATProcess.IsAutoImport = true;

            }
            
            performForm(lform);
        }

        /// <summary>
        /// Permite ejecutar el procedimiento que realiza la busqueda de UUID en SAT utilizando webservice
        /// </summary>
        /// <param name="m_ParameterList"></param>
        private void performFindUUIDWS(List<string> m_ParameterList)
        {
            // The parameter shape matches performFindUUID, but the values go onto the form itself
            // and CLS_SATProcess is not touched. A fifth entry sets showMesssages only when the
            // list has exactly five entries; with six or more, it is ignored.
            Forms.SATWSProcess.xANC630010 lform = new AuditaNET.Forms.SATWSProcess.xANC630010();

            if (m_ParameterList != null && m_ParameterList.Count > 0)
            {
                if (m_ParameterList.Count < 4)
                {
                    MessageBox.Show("No se recibieron todos los parámetros necesarios", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return;
                }

                lform.InitialDate = Convert.ToDateTime(m_ParameterList[0]);
                lform.FinalDate = Convert.ToDateTime(m_ParameterList[1]);
                lform.SaveInvoice = m_ParameterList[2] == "1" ? true : false;
                lform.SaveReceived = m_ParameterList[3] == "1" ? true : false;

                if (m_ParameterList.Count == 5)
                {
                    lform.showMesssages = m_ParameterList[4] == "1" ? true : false;
                }
                
                lform.IsAuto = true;                
            }

            performForm(lform);
        }

        /// <summary>
        /// Permite ejecutar el procedimiento que realiza la busqueda de UUID de pagos
        /// </summary>
        /// <param name="m_ParameterList"></param>
        private void performFindUUIDPagos(List<string> m_ParameterList)
        {
            // This matches performFindUUID except for the form type. It also overwrites the static
            // CurrentSettings and sets IsAutoImport, so whichever of the two ran last determines
            // those values.
            Forms.SATWSProcess.xANC560110 lform = new Forms.SATWSProcess.xANC560110();

            if (m_ParameterList != null && m_ParameterList.Count > 0)
            {
                if (m_ParameterList.Count < 4)
                {
                    MessageBox.Show("No se recibieron todos los parámetros necesarios", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return;
                }

                CLS_SATProcess.CurrentSettings = new CLS_SATProcess_Info();

                CLS_SATProcess.CurrentSettings.InitialDate = Convert.ToDateTime(m_ParameterList[0]);
                CLS_SATProcess.CurrentSettings.FinalDate = Convert.ToDateTime(m_ParameterList[1]);
                CLS_SATProcess.CurrentSettings.SaveInvoice = m_ParameterList[2] == "1" ? true : false;
                CLS_SATProcess.CurrentSettings.SaveReceived = m_ParameterList[3] == "1" ? true : false;
                lform.IsAuto = true;
                CLS_SATProcess.IsAutoImport = true;

            }

            performForm(lform);
        }

        /// <summary>
        /// Permite ejecutar el proceso de art 69
        /// </summary>
        private void PerformLnFull()
        {
            try
            {
                //abrimos el cuadro para elegir la ruta
                FolderBrowserDialog carpeta = new FolderBrowserDialog();

                // The dialog result is not read. An empty SelectedPath, as after cancelling with
                // no earlier selection, skips writing both files.
                carpeta.ShowDialog();

                string archivo = carpeta.SelectedPath;

                if (!string.IsNullOrEmpty(archivo))
                {
                    //cambiamos el tipo de cursor a la aplicación, mientras hacemos el proceso que esperamos a que termine; cuando se termina le regresamos las propiedades al cursor
                    Cursor.Current = Cursors.WaitCursor;

                    //obtenemos las propiedades del servicio
                    DalvatixService f = new DalvatixService();

                    //llamamos el servicio para que nos regrese un datatable con toda la información que le indicábamos en el sp
                    DataTable Dt69 = f.GetFull69();
                    // Both tables come from DalvatixService and become Art69.csv and Art69B.csv in
                    // the chosen folder. File.WriteAllText overwrites any existing files with
                    // those names.
                    DataTable Dt69B = f.GetFull69B();

                    //Creamos el objeto para poder colocar la información necesaria en el archivo generado
                    StringBuilder stb = new StringBuilder();
                    // The header line is the column names joined by commas in column order, so
                    // each data line below lines up with it.
                    IEnumerable<string> InfoCabecera = Dt69.Columns.Cast<DataColumn>().Select(column => column.ColumnName);
                    stb.AppendLine(string.Join(",", InfoCabecera));
                    foreach (DataRow row in Dt69.Rows)
                    {
                        // Commas are removed only from the Nombre column, in the DataTable itself,
                        // so "Alfa, Beta" is written as "Alfa Beta" and does not split into an
                        // extra column. A table without a Nombre column throws here.
                        row["Nombre"] = row["Nombre"].ToString().Replace(",", "");
                        IEnumerable<string> fields = row.ItemArray.Select(field => field.ToString());
                        stb.AppendLine(string.Join(",", fields));
                    }

                    //se crea guarda el archivo en la ruta seleccionada
                    File.WriteAllText(archivo + "\\Art69.csv", stb.ToString());



                    //Creamos el objeto para poder colocar la información necesaria en el archivo generado
                    StringBuilder stb2 = new StringBuilder();
                    IEnumerable<string> InfoCabecera2 = Dt69B.Columns.Cast<DataColumn>().Select(column => column.ColumnName);
                    stb2.AppendLine(string.Join(",", InfoCabecera2));
                    foreach (DataRow row in Dt69B.Rows)
                    {
                        // This is the same comma removal as for Art69.csv, applied to the 69B
                        // table.
                        row["Nombre"] = row["Nombre"].ToString().Replace(",", "");
                        IEnumerable<string> fields = row.ItemArray.Select(field => field.ToString());
                        stb2.AppendLine(string.Join(",", fields));
                    }

                    //se crea guarda el archivo en la ruta seleccionada
                    File.WriteAllText(archivo + "\\Art69B.csv", stb2.ToString());
                }


                // se muestra el mensaje de que se ha terminado el proceso.
                MessageBox.Show("Proceso Completado", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information);

            }
            catch (Exception ex)
            {
                // Any failure, including one from the web service or from a file write, is
                // rethrown as a new Exception whose message is prefixed with the method name. The
                // cursor is still restored by finally.
                throw new Exception("PerformLnFull: " + ex.Message);
            }
            finally
            {
                //Restablecemos el cursor del sistema
                Cursor.Current = Cursors.Default;
            }

        }

       
        /// <summary>
        /// Permite ejecutar el procedimiento que muestra los complementos de pagos
        /// </summary>
        /// <param name="m_ParameterList"></param>
        private void PerformComplementosPagos(List<string> m_ParameterList)
        {
            // Validamos solo si tiene al menos un parámetro de tipo de reporte
            if (m_ParameterList != null && m_ParameterList.Count > 0)
            {
                // The first entry becomes the form's Tipo exactly as given. The message below
                // names C for clients and P for suppliers.
                Forms.ERP.xERP130010 lform = new Forms.ERP.xERP130010();
                lform.Tipo = m_ParameterList[0];
                performForm(lform);
            }
            else
            {
                MessageBox.Show("Hace falta un parámetro.\nConsidere agregar: C = Clientes P = Proveedores según el tipo de reporte que desea visualizar.", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information);

            }
        }

        /// <summary>
        /// Permite ejercutar el procedimiento que mustra el reporte de complementos de pagos
        /// </summary>
        /// <param name="m_ParameterList"></param>
        private void PerformReporteComplementosPagos(List<string> m_ParameterList)
        {
            // Se valida que tenga al menos un parámetro
            if (m_ParameterList != null && m_ParameterList.Count > 0)
            {
                // Grupo 130 Reportes -> Reportes de complementos de pagos elemento 0011
                Forms.ERP.xERP130011 lform = new Forms.ERP.xERP130011();

                // AutoConciliacion is set only when there are at least two entries and any entry
                // contains the case-sensitive substring "AUTO". For example, ["C","AUTO"] sets it
                // true and ["C","X"] sets it false. A lone ["AUTO"] leaves it unset and makes Tipo
                // "AUTO".
                lform.Tipo = m_ParameterList[0];

                if (m_ParameterList.Count > 1)
                    lform.AutoConciliacion = m_ParameterList.FindAll(x => x.Contains("AUTO")).Count > 0 ? true : false;

                performForm(lform);
            }
            else
            {
                // Si no se tiene parámetros se avisa al usuario
                MessageBox.Show("Hace falta un parámetro.\nConsidere agregar: C = Clientes P = Proveedores según el tipo de reporte que desea visualizar.", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }
        #endregion

    }
}
