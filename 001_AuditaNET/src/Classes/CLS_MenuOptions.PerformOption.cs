/*
 * Routes one menu option key to its handler, form or business object, passing along the caller's
 * parameter list. The list is first handed whole to ChangeConfig99Connection. After that, the
 * first entry containing "[ProjectId=" is removed, so each case reads its own arguments by
 * position from index 0. Most cases turn string entries into typed values: "1" usually switches a
 * flag on, Convert.ToInt32 or Convert.ToInt16 parse numbers, and an entry containing "AUTOSTART"
 * anywhere marks an automatic run. Many cases call VerifySelectProject before acting, and a key
 * that no case matches does nothing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using LORVAVEX.MINETRA.WinForms.DataLayer;
using LORVAVEX.MINETRA.WinForms.DataLayer.Classes;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Columns;
using DevExpress.Utils;
using AuditaNET.ClassesCore;
using AuditaNET.Forms;
using Microsoft.Win32.TaskScheduler;
using AuditaNET.ClassesWinForms;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.SATWSProcess;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.DataLayer.Winforms;
using System.Threading;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.ERP;
using System.Xml.Linq;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.Dalnolio;
using AuditaNET.Forms.ERP;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.SATProcess;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.EvveTraDAL;
using System.Reflection.Emit;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects;
using SpreadsheetGear;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.DataLayer.Paper;
using PROCNASA;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.DataLayer.EvveTra;
using System.CodeDom;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.Dalnolio.FenreVik;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.Dalnolio.FenreVikEntities;
using AuditaNET.Forms.FenreVik;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.Sistema;
using DevExpress.XtraPivotGrid;



namespace AuditaNET.Classes
{
    public partial class CLS_MenuOptions : LORVAVEX.MINETRA.WinForms.Common.BaseMenuOptions
    {
        #region Publics Methods

      


        /*
         Metodo para ejecutar las opciones del menu
         */
        public override void PerformOption()
        {
            
            // Runs before the project entry is stripped, so this call still sees any "[ProjectId="
            // entry that the cases below will not.
            ChangeConfig99Connection(m_ParameterList);

            // Guards the search below: a null or empty list skips the removal and reaches the
            // switch unchanged.
            if (m_ParameterList != null && m_ParameterList.Count > 0)
            {
                // Find returns the first entry containing the marker anywhere in its text, or null
                // when none matches. For example, "x[ProjectId=3]" would also match.
                string projectParam = m_ParameterList.Find(x => x.Contains("[ProjectId="));
                // Only that first match is removed. With the list "[ProjectId=5]", "1", "30", the
                // cases then see "1" at index 0 and "30" at index 1. A second marker entry would
                // stay in the list and shift those positions.
                if (!string.IsNullOrEmpty(projectParam))
                    m_ParameterList.Remove(projectParam);
            }

            // A C# string switch compares keys exactly and case-sensitively, so "anaa" matches no
            // case. With no default branch, an unmatched key leaves PerformOption without doing
            // anything.
            switch (base.OptionKeys)
            {
                
                // Takes no parameters and ignores the list completely.
                case "AAAA": CrearTXT();
                    break;
                case "ANAA":
                    performBrwoser();
                    break;
                case "ANAB":
                    // Like most list-taking handlers here, this one gets the list with the project
                    // marker already removed, so its own entries start at index 0.
                    performComprobantesImportados_AltoVolumen(m_ParameterList);
                    break;

                case "ANMEXP": //ExportacionMasiva
                    performMasiveExportation_XML_PDF(m_ParameterList);
                    break;
                    
                case "ANENCC":
                    performEncabezadoComprobantesImportados(m_ParameterList);
                    break;

                case "ANDETC":
                    performDetalleComprobantesImportados(m_ParameterList);
                    break;

                case "ANSUBPAG":
                    performSubsetPagos(m_ParameterList);
                    break;
                    
                case "ANAB2":
                    performComprobantesImportados2();
                    break;
                case "ANAB3":
                    performComprobantesImportados_Impuestos(m_ParameterList);
                    break;
                case "ANAC":
                    PerformCompanyConfig();
                    break;
                case "ANAD":
                    performGeneralConfig();
                    break;
                case "ANAE":
                    PerformBookVerification(m_ParameterList);
                    break;
                case "ANAF":
                    performBitacora();
                    break;
                case "ANAG":
                    performChartForm();
                    break;
                // A null list passes null through to performImportXML. Otherwise the first entry
                // is read without a count check, so a non-null list is expected to hold at least
                // one entry.
                case "ANAH":
                    if (m_ParameterList != null)
                        performImportXML(m_ParameterList[0]);
                    else
                        performImportXML(null);
                    break;
                // Form-only options build a fresh form instance on every call and hand it to
                // performForm without setting any property.
                case "ANAI":
                    performForm(new xANR110014());
                    break;
                case "ANAI2":
                    {
                        // The project check runs before the form is built, and the form takes the
                        // system connection string before it is shown.
                        VerifySelectProject(m_ParameterList);
                        xANR110015 form = new xANR110015();
                        form.StringConnection = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString;
                        // Only an exact "1" at index 0 turns sendMailAuto on. A non-empty index 1
                        // is parsed as the day count, so "1", "30" gives sendMailAuto true and
                        // NumeroDias 30. Once any entry is present, a second one is read, so
                        // callers send both.
                        if (m_ParameterList != null && m_ParameterList.Count>0) {
                            if (m_ParameterList[0] == "1")
                                form.sendMailAuto = true;

                            if (m_ParameterList[1] != "")
                                form.NumeroDias = Convert.ToInt32(m_ParameterList[1]);
                        }
                        performForm(form);
                    }
                    break;
                case "ANAI3":
                    performForm(new xANR110314());
                    break;
                case "ANAJ":
                    performBitacoraCompany();
                    break;
                case "ANAK":
                    performSuppliers();
                    break;

                #region Clientes

                case "ANAM":
                    performClients();
                    break;
                #endregion
                case "ANAN":
                    performProducts();
                    break;
                case "ANAÑ":
                    performSupplierProducts();
                    break;
                case "ANAO":
                    performTrabajadorProducts();
                    break;
                case "ANAP":
                    performTrabajador();
                    break;
                case "ANAQ":
                    perform500Plus();
                    break;
                case "ANAQ2":
                    // Passes seven entries in order as positional arguments, so a non-null list
                    // needs at least seven entries. A null list sends seven nulls instead.
                    if (m_ParameterList != null)
                        perform500PlusFechas(m_ParameterList[0], m_ParameterList[1], m_ParameterList[2], m_ParameterList[3], m_ParameterList[4], m_ParameterList[5], m_ParameterList[6]);
                    else
                        perform500PlusFechas(null, null, null, null, null, null, null);
                    break;
                case "ANAR":
                    performCube();
                    break;
                case "ANAS":
                    performClientes8020();
                    break;
                case "ANAT":
                    performProveedores8020();
                    break;
                case "ANAU":
                    performVentas();
                    break;
                case "ANAV":
                    performCompras();
                    break;
                case "ANAW":
                    performIngresoVsEgreso();
                    break;
                case "ANAX":
                    performVentasProductos();
                    break;
                case "ANAY":
                    performComprasProductos();
                    break;
                case "ANAZ":
                    // Reads base.ParameterList rather than m_ParameterList and takes its first
                    // entry with no null or count guard.
                    performComprobante(base.ParameterList[0]);
                    break;
                case "ANBA":
                    break;
                case "ANBB":
                    performProductosAnual();
                    break;

                case "ANBC":
                    performClientProductSubset();
                    break;
                case "ANBD":
                    performSupplierProductSubset();
                    break;

                case "ANBE":
                    performImportarPolizas();
                    break;

                case "ANBF":
                    PerformConfigFIEL();
                    break;

                case "xANC220010":
                    PerformMenuRestricciones();
                    break;
                case "SavePDF":
                    // Passes the first four entries of base.ParameterList, in order, as the four
                    // arguments of PerformSavePDF.
                    PerformSavePDF(base.ParameterList[0], base.ParameterList[1], base.ParameterList[2], base.ParameterList[3]);
                    break;
                case "CANBG":
                    PerformMenuConfPaper();
                    break;

                case "CANBH":
                    PerformMenuReportesPaper();
                    break;

                case "CANBI":
                    PerformMenuFiltrosPaper();
                    break;

                case "CANBJ":
                    // With a null list this case does nothing at all; otherwise only the first
                    // entry is forwarded.
                    if (m_ParameterList != null)
                    {
                        PerformMenuImportacionB2BPaper(m_ParameterList[0]);
                    }

                    break;

                case "CANBK":
                    // Same pattern as the previous case: a null list is ignored and the first
                    // entry is forwarded.
                    if (m_ParameterList != null)
                    {
                        PerformMenuImportacionPaper(m_ParameterList[0]);
                    }
                    break;

                case "CANBL":
                    PerformBookVerificationPaper();

                    break;

                case "CANBM":
                    PerformConfAutomatica();
                    break;

                case "ANBH":
                    PerformAsignarClavesProductosSinClasificar();


                    break;
                case "CANBN":
                    PerformFitrosNuevos();
                    break;
                case "CANBO":
                    PerformMenuImportarExcelPaper();
                    break;

                case "ANBG":
                    // Runs only when a list is present, and forwards its first entry.
                    if (m_ParameterList != null)
                    {
                        PerformNominaXTrabajador(m_ParameterList[0]);
                    }
                    break;
                case "ANBI":
                    // Mirrors the XML import case: the first entry when the list exists, or null
                    // when it does not.
                    if (m_ParameterList != null)
                        performImportTXT(m_ParameterList[0]);
                    else
                        performImportTXT(null);
                    break;

                case "CANBP":
                    ExecuteProjectSwitchForm();
                    break;

                case "CANBQ":
                    PerformPlantillasPaper();
                    break;
                case "ANBJ":
                    PerformUpdatePaymentId();
                    break;
                case "ANBK":

                    PerformReporteResultados();
                    break;
                case "ANBL":

                    // The project is checked before the SAT process starts, and the same list is
                    // handed on unchanged.
                    VerifySelectProject(m_ParameterList);
                    PerformSATProcess(m_ParameterList);

                        break;
                case "ANBM":
                    VerifySelectProject(m_ParameterList);
                    // The constructor gets the first entry as an integer. The instance is neither
                    // stored nor used afterwards, so any effect comes from constructing it.
                    if (m_ParameterList != null)
                    {
                        if (m_ParameterList.Count > 0)
                        {
                            CLS_DownloadCFDIs downloadCFDIs = new CLS_DownloadCFDIs(Convert.ToInt32(m_ParameterList[0]));
                        }
                    }
                    break;

                case "ANBN": //ImportWeb

                    VerifySelectProject(m_ParameterList);

                    // Builds the importer on the system connection string and passes the first two
                    // entries as integers. For example, "4", "2" becomes ImportWeb(4, 2). The
                    // guard checks only that the list is non-empty, yet index 1 is read, so both
                    // entries are expected.
                    if (m_ParameterList != null)
                    {
                        if (m_ParameterList.Count > 0)
                        {
                            LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.SATProcess.CLS_ImportarCFDISATv2 myImport = new LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.SATProcess.CLS_ImportarCFDISATv2(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString);
                            myImport.ImportWeb(Convert.ToInt32(m_ParameterList[0]), Convert.ToInt32(m_ParameterList[1]));
                        }
                    }
                    break;
                case "ANBO": //PerformShowImportResults
                    VerifySelectProject(m_ParameterList);

                    // Same two-integer convention as the previous case, used for the
                    // import-results view.
                    if (m_ParameterList != null)
                    {
                        if (m_ParameterList.Count > 0)
                            PerformShowImportResults(Convert.ToInt32(m_ParameterList[0]), Convert.ToInt32(m_ParameterList[1]));
                    }
                    break;
                case "ANBP": //PerformShowCancelledResults
                    VerifySelectProject(m_ParameterList);

                    // Forwards the first entry as text, with no numeric parsing.
                    if (m_ParameterList != null)
                    {
                        if (m_ParameterList.Count > 0)
                            PerformShowCancelledResults(m_ParameterList[0].ToString());
                    }
                    break;
                case "CANBR":
                    PerformBandejaCorreosPaper();
                    break;
                case "ANBQ":

                    VerifySelectProject(m_ParameterList);
                    PerformSATProcessCancelled(m_ParameterList, false, false);
                    break;

                case "ANBQ_TEST":

                    VerifySelectProject(m_ParameterList);
                    PerformSATProcessCancelled(m_ParameterList, true, false);
                    break;

                case "ANBQ2":

                    VerifySelectProject(m_ParameterList);
                    PerformSATProcessCancelledByDownload(m_ParameterList);
                    break;

                case "ANBQI":

                    VerifySelectProject(m_ParameterList);
                    PerformSATProcessCancelled(m_ParameterList, false, true);
                    break;

                case "ANVS":
                    // The entry count picks the second argument. One entry gives 0, so "8" becomes
                    // (8, 0). Two or more entries parse index 1, so "8", "3" becomes (8, 3). An
                    // empty list matches neither branch and does nothing. The list's Count is read
                    // without a null check.
                    VerifySelectProject(m_ParameterList);

                    if (m_ParameterList.Count == 1)
                        PerformSATProcessValidarSAT(Convert.ToInt32(m_ParameterList[0]), 0);

                    if (m_ParameterList.Count > 1)
                        PerformSATProcessValidarSAT(Convert.ToInt32(m_ParameterList[0]), Convert.ToInt32(m_ParameterList[1]));
                    break;



                case "CANBS":
                    PerformBitacoraPaper();
                    break;




                case "CDRSAT"://Corrige el Doc Rel de SAT  >> paper
                    // Creates the data-access object with its parameterless constructor and runs
                    // one correction call; no parameters are used.
                    LORVAVEX.MINETRA.Satelites.AuditaNET.Core.DataLayer.Paper.CLS_Paper_DAL myPaper = new LORVAVEX.MINETRA.Satelites.AuditaNET.Core.DataLayer.Paper.CLS_Paper_DAL();
                    myPaper.FnCorregirDuplicidadDocRel();
                    break;


                case "ANBR": //Consulta de comprobantes Importados Alto Volumen
                    // Forwards the list unchanged.
                    performComprobantesImportadosConEstatus_AltoVolumen(m_ParameterList);
                    break;

                case "CANBT":
                    PerformEliminarRegSAP();
                    break;

                case "ANBS":  //Resumen Anual de Pagos y Percepciones
                    performResumenAnualPagos(m_ParameterList);
                    break;

                case "ANBS2":  //Resumen Anual de Pagos y Percepciones2 (SAT_PARA_RETENCIONES)
                    performResumenAnualPagos2(m_ParameterList);
                    break;

                case "ANBV"://Reporte de recibos duplicados
                    performReporteRecibosDuplicados();
                    break;

                case "ANBW"://ReportRecibosNomina
                    performReporteNomiExcel2(m_ParameterList);
                    break;

                case "ANBX":
                    performPagosProveedoresSubset();
                    break;

                case "ANBY":
                    performPagosClientesSubset();
                    break;

                case "ANBZ"://PerformShowImportResultsFromBook
                    // Parses the first entry as an integer with no null or count guard; a
                    // non-numeric entry makes Convert.ToInt32 throw FormatException.
                    PerformShowImportResultsFromBook(Convert.ToInt32(m_ParameterList[0]));
                    break;

                case "ANCA":
                    PerformBitacoraDescargas();
                    break;
                case "VERPAGO":
                    // Both guards must pass before the first entry's text is forwarded; otherwise
                    // the case does nothing.
                    if (m_ParameterList != null)
                    {
                        if (m_ParameterList.Count > 0)
                        {
                            PerformVerPDFPago(m_ParameterList[0].ToString());
                        }
                    }
                    break;
                case "VERFACTURA":

                    // Passes the first entry as text and the second parsed as an integer, so
                    // "ABC", "2" becomes VerFacturas("ABC", 2). The guard checks only for one
                    // entry while two are read.
                    if (m_ParameterList != null)
                    {
                        if (m_ParameterList.Count > 0)
                        {
                            
                            VerFacturas(m_ParameterList[0].ToString(), Convert.ToInt32(m_ParameterList[1].ToString()));
                        }
                    }
                    break;
                case "VERFACTURA2":

                    // The "2" variant spends index 0 on the string overload of VerifySelectProject
                    // and shifts the rest by one. For example, "7", "ABC", "2" calls
                    // VerifySelectProject("7") and then VerFacturas("ABC", 2).
                    if (m_ParameterList != null)
                    {
                        VerifySelectProject(m_ParameterList[0].ToString());
                        if (m_ParameterList.Count > 1)
                        {

                            VerFacturas(m_ParameterList[1].ToString(), Convert.ToInt32(m_ParameterList[2].ToString()));
                        }
                    }
                    break;
                case "VERXML":
                    if (m_ParameterList != null)
                    {
                        // Single-entry form of the XML viewer: only the first entry is forwarded.
                        if (m_ParameterList.Count > 0)
                        {
                            PerformViewXMLByUuid(m_ParameterList[0].ToString());
                        }
                    }
                    break;
                case "VERXML2":
                    // Like the other "2" variants, index 0 selects the project and index 1 carries
                    // the value. With only one entry, the project is still checked but nothing is
                    // shown.
                    if (m_ParameterList != null)
                    {
                        VerifySelectProject(m_ParameterList[0].ToString());

                        if (m_ParameterList.Count > 1)
                        {
                            PerformViewXMLByUuid(m_ParameterList[1].ToString());
                        }
                    }
                    break;
                case "VERXMLPAGOS":
                    if (m_ParameterList != null)
                    {
                        if (m_ParameterList.Count > 0)
                        {
                            PerformVerXMLPago(m_ParameterList[0].ToString());
                        }
                    }
                    break;
                case "EXPORTARXMLPAGOS":
                    // PeformDescargarXML takes two string slots. This key fills the first slot and
                    // leaves "" in the second, while the _SID and "2" keys fill only the second
                    // slot.
                    if (m_ParameterList != null)
                    {
                        if (m_ParameterList.Count > 0)
                        {
                            PeformDescargarXML(m_ParameterList[0].ToString(), "");
                        }
                    }
                    break;
                case "EXPORTARXMLPAGOS_SID":
                    if (m_ParameterList != null)
                    {
                        if (m_ParameterList.Count > 0)
                        {
                            PeformDescargarXML("", m_ParameterList[0].ToString());
                        }
                    }
                    break;
                case "EXPORTARXMLPAGOS2":
                    // Index 0 goes to the project check, so the value comes from index 1 and fills
                    // the second slot, as the _SID key does.
                    if (m_ParameterList != null)
                    {
                        VerifySelectProject(m_ParameterList[0].ToString());
                        if (m_ParameterList.Count > 1)
                        {
                            PeformDescargarXML("", m_ParameterList[1].ToString());
                        }
                    }
                    break;
                case "EXPORTARPDFPAGOS":
                    // The PDF download keys follow the same two-slot convention as the XML ones:
                    // the plain key fills slot one and the _SID key fills slot two.
                    if (m_ParameterList != null)
                    {
                        if (m_ParameterList.Count > 0)
                        {
                            PeformDescargarPDF(m_ParameterList[0].ToString(), "");
                        }
                    }
                    break;
                case "EXPORTARPDFPAGOS_SID":
                    if (m_ParameterList != null)
                    {
                        if (m_ParameterList.Count > 0)
                        {
                            PeformDescargarPDF("", m_ParameterList[0].ToString());
                        }
                    }
                    break;
                case "ANCB":
                    PerformSATProcessWithRFC(m_ParameterList);

                    break;
                case "ANCC":
                    // Passes the option key itself rather than any list entry.
                    PerformParamAuditaNet(base.OptionKeys);
                    break;

                case "ANCF"://PerformRetryImport
                    PerformRetryImport(m_ParameterList);
                    break;
                
                case "ANCD":
                    performPagosEmitidosGuardata();
                    break;
                                                                 
                case "ANCE":
                    performPagosrecibidosGuardata();
                    break;

                case "ANCG":
                    performComprobantesCancelados(m_ParameterList);
                    break;

                case "RPAPER":
                    // Parses the first two entries as integers, so "3", "9" becomes
                    // CorregirPaper(3, 9); both entries are expected once the list is non-empty.
                    if (m_ParameterList != null)
                    {

                        if (m_ParameterList.Count > 0)
                            CorregirPaper(Convert.ToInt32(m_ParameterList[0]), Convert.ToInt32(m_ParameterList[1]));

                    }
                    break;

                case "ANCH":
                    performgAgrupacionesSAT();
                    break;
                case "ANCI":
                    performForm(new xANR110114 ());
                    break;
                case "ANCJ":
                    // Unlike most cases, the project check runs only once the list is known to be
                    // non-empty. A null or empty list throws a plain Exception carrying a usage
                    // message, and that exception leaves PerformOption to its caller.
                    if(m_ParameterList != null && m_ParameterList.Count > 0)
                    {
                        VerifySelectProject(m_ParameterList);
                        performArticulo69Persolizado(m_ParameterList);
                    }
                    else
                        throw new Exception("Se espera el parametro para saber si ejecutar articulo 69 o 69B. Ejemplo: USR PASS ANCJ 0");

                    break;
                case "ANCJ2":
                    // Same contract as the previous case: a required first parameter, with an
                    // Exception thrown when it is missing.
                    if (m_ParameterList != null && m_ParameterList.Count > 0)
                    {
                        VerifySelectProject(m_ParameterList);
                        performArticulo69Persolizado2(m_ParameterList);
                    }
                    else
                        throw new Exception("Se espera el parametro para saber si ejecutar articulo 69 o 69B. Ejemplo: USR PASS ANCJ2 0");

                    break;
                case "ANCK":
                    // Runs only with a non-empty list; otherwise nothing happens.
                    if (m_ParameterList != null)
                    {
                        if (m_ParameterList.Count > 0)
                          
                            performArticulo69And69BConcentrado(m_ParameterList);
                    }
                    break;
                case "ANCL":

                    string code = LORVAVEX.PROCNASA.GLOBAL.CONFIG.LicenseCode;
                        performConfigurarXMLConcentrado();
                    break;
                // Se realiza una solicitud a los facturadores
                case "ANCM":

                    // The project check precedes sending the request, and the same list is passed
                    // on.
                    VerifySelectProject(m_ParameterList);
                    performEnvioSolicitud(m_ParameterList);

                    break;
                case "ANCN":                    
                    performMonitorSAT(m_ParameterList);

                    break;
                case "ANCO"://Se verifica si hay paquetes o solicitudes disponibles para descarga en sat
                    // The same check-then-run order is used by the download, summary,
                    // individual-download and individual-import cases that follow.
                    VerifySelectProject(m_ParameterList);
                    performDecargaSATWS(m_ParameterList);

                    break;
                case "ANCP"://Se verifica el resumen de los procesos realizados y programados en sat
                    VerifySelectProject(m_ParameterList);
                    performResumenSATWS(m_ParameterList);
                    break;
                case "ANCQ":
                    performForm(new AuditaNET.Forms.SATWSProcess.xANC380010());
                    break;
                case "ANCR":
                    if (m_ParameterList != null)
                    {
                        if (m_ParameterList.Count > 0)
                          
                            performArticulo69And69BHistorial(m_ParameterList);
                    }
                    break;

                case  "ANCS" :
                    performImportaMetadata();
                    break;
                case "ANCT":
                    VerifySelectProject(m_ParameterList);
                    performAnalysisMetadata(m_ParameterList);
                    break;
                case "ANCU": //Analizar la descarga global
                    performForm(new AuditaNET.Forms.SATWSProcess.xANC420010());
                    break;
                case "ANCV": //Cofiguración de reportes automaticos WS
                    performForm(new AuditaNET.Forms.SATWSProcess.xANC410010());
                    break;

                case "ANCX":
                    performDashBoardEmpresaVsSATAnual();
                    break;
                case "ANCY":
                    performForm(new AuditaNET.Forms.Graficas.xANR150010());
                    break;

                case "ANCZ":
                    performMonitorSATMultiempresa(m_ParameterList);
                    break;
                case "ANDA"://Se procede a relizar la consulta de la solicitud
                    VerifySelectProject(m_ParameterList);
                    performDecargaIndividualSATWS(m_ParameterList);
                    break;
                case "ANDB"://Se procede a importar la información descargada por la consulta de la solicitud
                    VerifySelectProject(m_ParameterList);
                    performImportacionIndividualSATWS(m_ParameterList);
                    break;

                //Conciliación de pagos
                case "ANDC":
                    //m_ParameterList[0] == MULTIEMPRESA = 0 / 1
                    //m_ParameterList[1] == LOG = 0 / 1
                    //m_ParameterList[2] == SavePaymentsNotIssued = 0 / 1
                    VerifySelectProject(m_ParameterList);

                    // Each flag is tested separately with its own count check, so a short list
                    // leaves the later properties at the form's defaults. For example, "1" alone
                    // sets only Multiempresa.
                    xERP120010 frm120010 = new xERP120010();
                    
                    //MULTIEMPRESA
                    if (m_ParameterList != null && m_ParameterList.Count > 0)
                    {
                        if (m_ParameterList[0] == "1")
                            frm120010.Multiempresa = true;
                    }

                    //SAVE LOG
                    if (m_ParameterList != null && m_ParameterList.Count > 1)
                    {
                        if (m_ParameterList[1] == "1")
                        {
                            frm120010.SaveLog = true;
                        }
                    }

                    //GuardaPagosNoEmitidos
                    if (m_ParameterList != null && m_ParameterList.Count > 2)
                    {
                        if (m_ParameterList[2] == "1")
                        {
                            frm120010.SavePaymentsNotIssued = true;
                        }
                    }

                    //Automatico
                    if (m_ParameterList != null && m_ParameterList.Count > 0)
                    {
                        // The marker is found by substring at any position. Because the flags
                        // compare with "1" exactly, a list of just "AUTOSTART" sets IsAutomatic
                        // and no other flag.
                        if (m_ParameterList.FindAll(x => x.Contains("AUTOSTART")).Count>0)
                        {
                            frm120010.IsAutomatic = true;
                        }
                    }

                    // The form is shown only after every property has been set from the
                    // parameters.
                    performForm(frm120010);
                    break;
                case "ANDD"://COMPLEMENTOS DE PAGOS
                    VerifySelectProject(m_ParameterList);

                    PerformComplementosPagos(m_ParameterList);

                    break;
              
                case "ANDE":
                    performBitacoraCleaningAlert();
                    break;

              
                case "ANDF":
                    performCleanBitacora();
                    break;
                case "ANDG":
                    TestWSLorvavex();
                    break;
                case "ANDH":
                    TestWSSAT();
                    break;
                case "ANDI":
                    performForm(new AuditaNET.Forms.Utilerias.xANU100011());
                    break;
                case "ANDJ":
                    performForm(new AuditaNET.Forms.SATWSProcess.xANC510010());
                    break;
                case "ANDK":
                    performForm(new AuditaNET.Forms.Paper.xANP100030());
                    break;
                case "ANDL":
                    performForm(new AuditaNET.Forms.Paper.xANP100032());
                    break;
                case "ANDM":
                    performSubsetBitacoraExclusiones();
                    break;
                case "ANDN":
                    performSubsetBitacoraModificaciones();
                    break;
                case "ANDO":
                    performForm(new AuditaNET.Forms.Paper.xANP100034());
                    break;
                case "ANDP":
                    performForm(new AuditaNET.Forms.Paper.xANP100036());
                    break;
                case "ANDQ":
                    performForm(new AuditaNET.Forms.Paper.xANP100038());
                    break;
                case "ANDR":
                    performUtileriaIndices(m_ParameterList);
                    break;
                case "ANDS":
                    performSubsetProveedores();
                    break;
                case "ANDT":
                    VerifySelectProject(m_ParameterList);
                    // MdiParent is assigned in the object initializer, so the form already has its
                    // parent when performForm receives it.
                    performForm(new AuditaNET.Forms.Utilerias.xANU210010() { MdiParent = base.ParentForm });
                    break;
                case "ANDT2":
                    VerifySelectProject(m_ParameterList);
                    performForm(new AuditaNET.Forms.Utilerias.xANU210011() { MdiParent = base.ParentForm });
                    break;
                case "ANDV":
                    performSubsetContactos();
                    break;
                case "ANDW":
                    performForm(new AuditaNET.Forms.ERP.xERP100010());
                    break;
                case "ANDX":
                    performForm(new AuditaNET.Forms.xANR110214());
                    break;
                case "ANDZ":
                    performForm(new AuditaNET.Forms.SATWSProcess.xANC520010());
                    break;

                case "ANDY":

                    performForm(new xANC530010());
                    break;

                case "ANEA":

                    // Parses the first entry as an integer with no null or count guard.
                    PerforImport_FenreVik(Convert.ToInt32(m_ParameterList[0]));

                    break;

                case "ANEB":

                    PerformSolicitudesAutomaticas();

                    break;

                case "ANEC":
                    performFindUUID(m_ParameterList);
                    break;

                case "ANED":

                    performFindUUIDWSCN(m_ParameterList);
                    break;

                case "ANEE":

                    PerformComprobantesAutoTimbrados();
                    break;

                //TimbreManual
                case "ANEF":
                    performForm(new AuditaNET.Forms.EvveTra.xANC600010());
                    break;

                case "ANEG":
                    performForm(new AuditaNET.Forms.SATWSProcess.xANC620010());
                    break;

                case "ANEH":
                    performFindUUIDWS(m_ParameterList);
                    break;
                case "ANEI":

                    PerformSolicitudesAutomaticasWS();

                    break;

                case "TEST":



                    // Ignores the parameter list and calls test_bulk on a new importer instance.
                    CLS_ImportarCFDISAT xdd = new CLS_ImportarCFDISAT();

                    string RFC = "";
                    xdd.test_bulk(RFC);
                    break;
                case "EXPORTLINEAL":

                    // A null list shows a message box. A non-null but empty list passes neither
                    // check and does nothing. Otherwise the whole list goes to ExportLineal.
                    if (m_ParameterList != null)
                    {
                        if (m_ParameterList.Count > 0)
                        {
                            ExportLineal(m_ParameterList);
                        }
                    }
                    else
                    {
                        MessageBox.Show(String.Format("No ha seleccionado ningún documento", MessageBoxIcon.Information));
                    }

                    break;
                case "LNFULL":
                    PerformLnFull();

                    break;
                case "DownloadLN":
                    perfomDescargarListasNegras();


                    break;
                case "P":
                    // Ignores the list and calls test_overwrite on a new importer instance.
                    CLS_ImportarCFDISAT temp1 = new CLS_ImportarCFDISAT();
                    temp1.test_overwrite("");

                    break;
                case "ANEJ":

                    performForm(new xANR110115());

                    break;
                    
                case "TESTTILE":
                    performForm(new AuditaNET.Forms.SATWSProcess.xANC650010());
                    break;

                //EnvioCorreos
                case "ANEK":

                    performSendEmail(m_ParameterList);
                    break;

                //EnviarListaNegra
                case "ANEL":

                    performListaNegraProveedores(m_ParameterList);
                    break;

                case "ANEM":
                    performForm(new AuditaNET.Forms.ERP.xERP150010());
                    break;
                case "ANEN":
                    PerformLoadSupplierVendorMaster(m_ParameterList);
                    break;

                case "ANEO":
                    performForm(new AuditaNET.Forms.Dalnolio.xCHK100010());
                    break;

                case "ANEP":
                    performForm(new AuditaNET.Forms.EvveTra.xANC670010());
                    break;

                case "ANEZ":
                    performForm(new AuditaNET.Forms.SATWSProcess.xANC990010());
                    break;

                //Recepción electrónica de Gastos
                case "ANIA":
                    // The form is shown modally with ShowDialog instead of through performForm.
                    // Its properties are applied only when more than two entries exist: "1", "a",
                    // "b" sets Tipo 1, and "0", "a", "b", "AUTOSTART" sets Tipo 0 and IsAuto. With
                    // two or fewer entries, nothing is set, not even AUTOSTART.
                    AuditaNET.Forms.SATProcess.xANC610011 xdds = new AuditaNET.Forms.SATProcess.xANC610011();
                    if (m_ParameterList != null && m_ParameterList.Count > 2)
                    {
                        if (m_ParameterList.FindAll(x => x.Contains("AUTOSTART")).Count > 0)
                        {
                            xdds.IsAuto = true;
                        }

                        if (m_ParameterList[0] == "1")
                            xdds.Tipo = 1;
                        else
                            xdds.Tipo = 0;
                    }
                    xdds.ShowDialog();
                    break;
                case "ANIB":
                    performFindUUIDPagos(m_ParameterList);
                    break;


                case "ANEW":
                   
                    performReportRecibosNominasSAT();

                    break;

                //Solicitud de nominas
                case "ANFA":

                    VerifySelectProject(m_ParameterList);
                    performEnvioSolicitudWS(m_ParameterList);

                    break;

                case "ANFA2":

                    VerifySelectProject(m_ParameterList);
                    performEnvioSolicitudWS_2(m_ParameterList);

                    break;
                case "ANFB":
                    performMonitorSATWS(m_ParameterList);

                    break;


                //MENU MULTIPLE COMBUSTIBLE
                case "ANFC":
                    performMonitorSATMultiempresaWS(m_ParameterList);
                    break;

                case "ANFD":
                    // The check reads base.ParameterList but the handler below receives
                    // m_ParameterList. The return leaves PerformOption outright rather than just
                    // ending this case.
                    if ( base.ParameterList == null || base.ParameterList.Count == 0)
                    {
                        MessageBox.Show("No se puede cargar el formulario, parametro requerido.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning  );
                        return;
                    }; 

                    performNominasImportadas_Generico(m_ParameterList);
                    break;



                case "ANFE":

                    VerifySelectProject(m_ParameterList);

                    // Shares the flag layout of the earlier conciliation case and adds indices 3
                    // to 5. Indices 2 to 5 are also set to false explicitly when present and not
                    // "1". For example, "0", "1", "1", "0", "1", "1", "AUTOSTART" leaves
                    // Multiempresa untouched and sets SaveLog, SavePaymentsNotIssued,
                    // ConciliaProveedores, ConciliaClientes and IsAutomatic true, with SaveResult
                    // false.
                    xERP120011 frm120011 = new xERP120011();
                    //MULTIEMPRESA
                    if (m_ParameterList != null && m_ParameterList.Count > 0)
                    {
                        if (m_ParameterList[0] == "1")
                            frm120011.Multiempresa = true;
                    }

                    //SAVE LOG
                    if (m_ParameterList != null && m_ParameterList.Count > 1)
                    {
                        if (m_ParameterList[1] == "1")
                        {
                            frm120011.SaveLog = true;
                        }
                    }

                    //GuardaPagosNoEmitidos
                    if (m_ParameterList != null && m_ParameterList.Count > 2)
                    {
                        if (m_ParameterList[2] == "1")
                        {
                            frm120011.SavePaymentsNotIssued = true;
                        }else
                            frm120011.SavePaymentsNotIssued = false;
                    }
                    //GuardaResultados
                    if (m_ParameterList != null && m_ParameterList.Count > 3)
                    {
                        if (m_ParameterList[3] == "1")
                        {
                            frm120011.SaveResult = true;
                        }else
                            frm120011.SaveResult = false;
                    }

                    //Concilia Proveedores
                    if (m_ParameterList != null && m_ParameterList.Count > 4)
                    {
                        if (m_ParameterList[4] == "1")
                        {
                            frm120011.ConciliaProveedores = true;
                        }
                        else
                            frm120011.ConciliaProveedores = false;
                    }

                    //Concilia Clientes
                    if (m_ParameterList != null && m_ParameterList.Count > 5)
                    {
                        if (m_ParameterList[5] == "1")
                        {
                            frm120011.ConciliaClientes = true;
                        }
                        else
                            frm120011.ConciliaClientes = false;
                    }

                    //Automatico
                    if (m_ParameterList != null && m_ParameterList.Count > 0)
                    {
                        if (m_ParameterList.FindAll(x => x.Contains("AUTOSTART")).Count > 0)
                        {
                            frm120011.IsAutomatic = true;
                        }
                    }

                    performForm(frm120011);
                    break;
                //TABLERO EVIDENCIAS
                case "ANFF":
                    VerifySelectProject(m_ParameterList);
                    PerformReporteComplementosPagos(m_ParameterList);
                    break;
                    
                //CORREO SELLOS FIEL
                case "ANFS":
                   
                    PerformCorreoSellosFiel(m_ParameterList);
                    break;

                //Monitor Costo Proveedores
                case "CNML":
                    performForm(new xERP180010());
                    break;
                    
                    //manejo de periodos de descarga WS
                    case "ANFG":
                        VerifySelectProject(m_ParameterList);

                        // NumMesAtras becomes 1 for "1" and 0 for anything else. An empty list
                        // leaves it at the form's default.
                        AuditaNET.Forms.SATProcess.xANC700010 xANC700010Frm = new AuditaNET.Forms.SATProcess.xANC700010();

                        if (m_ParameterList != null && m_ParameterList.Count > 0)
                            xANC700010Frm.NumMesAtras =
                                (m_ParameterList[0] == "1" ? 1 : 0);

                        performForm(xANC700010Frm);
                        break;

                    case "ANFH":
                        VerifySelectProject(m_ParameterList);

                        // "F" selects Facturas and "C" selects ComplementosDePago; any other first
                        // entry leaves TypeData as it was. A second entry of exactly "M" also sets
                        // Multiempresa, so "C", "M" sets both.
                        xANR190010 xANR190010Frm = new xANR190010();


                        if (m_ParameterList != null && m_ParameterList.Count > 0)
                        {
                            if (m_ParameterList[0].ToString() == "F")
                                xANR190010Frm.TypeData = xANR190010.TypeCFDI.Facturas;
                            else if (m_ParameterList[0].ToString() == "C")
                                xANR190010Frm.TypeData = xANR190010.TypeCFDI.ComplementosDePago;

                            if (m_ParameterList.Count > 1)
                                if (m_ParameterList[1].ToString() == "M")
                                    xANR190010Frm.Multiempresa = true;
                        }

                        performForm(xANR190010Frm);
                        break;

                //EXPORTADOR ERP (PAPER)
                case "ANFI":
                    VerifySelectProject(m_ParameterList);
                    performForm(new xERP170010());
                    break;

                    case "ANFJ":
                        VerifySelectProject(m_ParameterList);
                        performForm(new AuditaNET.Forms.Utilerias.xANU230010());
                        break;

                //Exportador ERP 2022
                case "ANFK":
                    
                    VerifySelectProject(m_ParameterList);
                    performForm(new AuditaNET.Forms.ERP.xERP220010());
                    break;

                //Reporte estilo ERP
                case "EXPORTPAGOSERP":
                  
                    VerifySelectProject(m_ParameterList);

                    ReporteGlobalERP(m_ParameterList);

                    break;

                //Reporte estilo Procesos monitor
                case "ANRE":

                    // OrigenSAT is set only when the list holds exactly one entry: "P" gives
                    // "PROVEEDORES" and "C" gives "CLIENTES". Two or more entries, or any other
                    // letter, leave it unset.
                    AuditaNET.Forms.Dalnolio.xANC730010 xANC730010Frm = new AuditaNET.Forms.Dalnolio.xANC730010();

                    if (m_ParameterList != null && m_ParameterList.Count == 1)
                    {
                        if (m_ParameterList[0] == "P")
                            xANC730010Frm.OrigenSAT = "PROVEEDORES";
                        else if (m_ParameterList[0] == "C")
                            xANC730010Frm.OrigenSAT = "CLIENTES";
                    }

                    performForm(xANC730010Frm);
                    break;

                case "EXCLUSIONPAGOS":
                    // This case and the next one take no parameters and ignore the list.
                    ExclusionPagosREP();
                break;

                case "CHKAUTO":
                    ChkAuto();
                break;

                //Template XML EstadoDeCuenta
                case "ANFW":
                    AuditaNET.Forms.Utilerias.xANU350010 xANU350010Frm = new AuditaNET.Forms.Utilerias.xANU350010();
                    performForm(xANU350010Frm);
                    break;

                // Test Importar
                case "IMPORT_TEST":
                    // The first entry picks the test: 0 runs test_bulk and 1 runs test_overwrite.
                    // Any other number runs neither, and a non-numeric entry throws
                    // FormatException from Convert.ToInt32.
                    CLS_ImportarCFDISAT test = new CLS_ImportarCFDISAT();
                    string rfcTest = "";
                    if (m_ParameterList != null)
                    {
                        if (m_ParameterList.Count > 0)
                        {
                            if (Convert.ToInt32(m_ParameterList[0]) == 0)
                                test.test_bulk(rfcTest);
                            if (Convert.ToInt32(m_ParameterList[0]) == 1)
                                test.test_overwrite(rfcTest);
                        }
                    }



                    break;
                case "COMP_IMP_MISATIX":
                    performComprobantesImportados_misatix(m_ParameterList);
                    break;

                //metadatos vs descargados
                case "ANE99":
                    VerifySelectProject(m_ParameterList);
                    performMetadatosvsDescargadosMultiempresa(m_ParameterList);
                    break;

                //Reporte de confrontación SAT
                case "ANRF":

                    performForm(new AuditaNET.Forms.SATWSProcess.xANC460010());
                    break;
                case "ANRE1":

                    performForm(new xANC690010());
                    break;

                    case "ANRE2":

                        VerifySelectProject(m_ParameterList);

                        // Index 0 set to "1" enables Multiempresa and index 1 set to "1" enables
                        // IsAutomatic. Here the automatic flag comes from position, not from the
                        // AUTOSTART marker, so "0", "1" sets only IsAutomatic.
                        xANC700010 xANC700010FrmF = new xANC700010();

                        if (m_ParameterList != null && m_ParameterList.Count > 0)
                        {
                            if (m_ParameterList[0] == "1")
                                xANC700010FrmF.Multiempresa = true;
                        }

                        //Automatico
                        if (m_ParameterList != null && m_ParameterList.Count > 1)
                        {
                            if (m_ParameterList[1] == "1")
                                xANC700010FrmF.IsAutomatic = true;
                        }

                        performForm(xANC700010FrmF);
                        break;

                case "ANRD":
                    // After setting the flag, the form's loadimport is called directly; the form
                    // is not passed to performForm.
                    AuditaNET.Forms.ERP.xERP210010 xERP210010 = new xERP210010();
                    if (m_ParameterList != null && m_ParameterList.Count > 0)
                    {
                        if (m_ParameterList[0] == "1")
                            xERP210010.Multiempresa = true;
                        
                    }

                    xERP210010.loadimport();
                break;

                case "ANRG":
                    VerifySelectProject(m_ParameterList);
                    performAnalysisMetadataWS(m_ParameterList);
                    break;

                //Importar carpetas

                case "IMPORT_FOLDER":

                    // This and the next several cases are form-only: each builds a new form and
                    // hands it to performForm with no parameters applied.
                    AuditaNET.Forms.Utilerias.xANU310010 folderForm = new AuditaNET.Forms.Utilerias.xANU310010();
                    performForm(folderForm);
                break;

                // Importar XML Individual con rfc
                case "ANIFXML":

                    AuditaNET.Forms.Utilerias.xANU330010 frm = new AuditaNET.Forms.Utilerias.xANU330010();
                    performForm(frm);
                break;

                //Reporte de confrontación SAT- Manual
                case "ANRIM":

                    performForm(new AuditaNET.Forms.SATProcess.xANC610012());
                break;

                //Reporte de confrontación SAT - Automático (WS)
                case "ANRIWS":

                    performForm(new AuditaNET.Forms.SATProcess.xANC610013());
                break;

                //Historico de confronrtación SAT - Manual
                case "ANRHF":

                    performForm(new AuditaNET.Forms.Utilerias.xANU260010());
                break;

                //Historico de confronrtación SAT - Automático (WS)
                case "ANRJF":
                    performForm(new AuditaNET.Forms.Utilerias.xANU360010());
                break;

                //Validar excel 
                case "VALIDAREXCEL":

                    performForm(new AuditaNET.Forms.Utilerias.xANU320011());
                break;

                case "ANRJC":
                    // Count is read without a null check. A non-empty list sends its first entry
                    // to the string project check, and HubSupplierAndClient still receives the
                    // whole list, including that entry.
                    if(m_ParameterList.Count > 0)
                        VerifySelectProject(m_ParameterList[0].ToString());

                    HubSupplierAndClient(m_ParameterList);
                    break;
                     //EstadoDeCuentaWS
                    case "CEEP":
                            performForm(new AuditaNET.Forms.Dalnolio.xANC740010());
                    break;

                    // Forwards the list unchanged, with no project check.
                    case "REEP":
                            performEstatusProyectos(m_ParameterList);
                        break;
                    
                //Comprobates Blacklist

                case "ANRK":
                    ComprobantesBlacList(m_ParameterList);
                    break;

                //  Verificación de  conexión con el SAT
                case "ANBQWS":

                    // Properties are applied only with more than two entries, and index 3 is also
                    // read, so four entries are expected. For example, "1", "0", "3", "2" sets
                    // Emitidos 1, leaves Recibidos unset, and sets MesesAtras 3 and DivisionMes 2
                    // (Convert.ToInt16). The form is then shown modally.
                    AuditaNET.Forms.SATProcess.xANC770010 xANC770010connection = new AuditaNET.Forms.SATProcess.xANC770010();

                    if (m_ParameterList != null && m_ParameterList.Count > 2)
                    {
                        if (m_ParameterList.FindAll(x => x.Contains("AUTOSTART")).Count > 0)
                        {
                            xANC770010connection.IsAuto = true;
                        }

                        if (m_ParameterList[0] == "1")
                            xANC770010connection.Emitidos = 1;

                        if (m_ParameterList[1] == "1")
                            xANC770010connection.Recibidos = 1;

                        xANC770010connection.MesesAtras = Convert.ToInt16( m_ParameterList[2].ToString());
                        xANC770010connection.DivisionMes = Convert.ToInt16(m_ParameterList[3].ToString());
                    }

                    xANC770010connection.ShowDialog();
                    break;

                //Descarga manual
                case "ANBQM":
                    // Same parameter layout and modal display as the connection-check case above,
                    // applied to the manual-download form.
                    AuditaNET.Forms.SATProcess.xANC770011 xANC770011WSManual = new AuditaNET.Forms.SATProcess.xANC770011();

                    if (m_ParameterList != null && m_ParameterList.Count > 2)
                    {
                        if (m_ParameterList.FindAll(x => x.Contains("AUTOSTART")).Count > 0)
                        {
                            xANC770011WSManual.IsAuto = true;
                        }

                        if (m_ParameterList[0] == "1")
                            xANC770011WSManual.Emitidos = 1;

                        if (m_ParameterList[1] == "1")
                            xANC770011WSManual.Recibidos = 1;

                        xANC770011WSManual.MesesAtras = Convert.ToInt16(m_ParameterList[2].ToString());
                        xANC770011WSManual.DivisionMes = Convert.ToInt16(m_ParameterList[3].ToString());
                    }

                    xANC770011WSManual.ShowDialog();
                    break;

                //Reporteador Excel
                case "CXLS":
                    performForm(new AuditaNET.Forms.Utilerias.xANP100010());
                    break;

                //MULTIPLE GUARDATA
                case "ANRL":
                    AuditaNET.Forms.Utilerias.xANU340010 xANU340010Frm = new AuditaNET.Forms.Utilerias.xANU340010();
                    xANU340010Frm.isAuto = false;
                    // Only "1" sets isAuto.
                    if (m_ParameterList != null && m_ParameterList.Count > 0)
                        xANU340010Frm.isAuto = m_ParameterList[0].ToString() == "1";

                    // Index 1 is read from base.ParameterList and parsed with int.Parse. Only a
                    // value greater than zero triggers the string project check, so "1", "12"
                    // checks project "12" while "1", "0" skips the check.
                    if (m_ParameterList != null && m_ParameterList.Count > 1)
                        if (int.Parse(base.ParameterList[1].ToString()) > 0)
                            VerifySelectProject(base.ParameterList[1].ToString());

                    performForm(xANU340010Frm);
                    break;
                case "TEST2":

                    LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.SATProcess.CLS_ImportarCFDISATv2 myImport2 = new LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.SATProcess.CLS_ImportarCFDISATv2("");


                    // The import runs with Overwrite false and KeepFiles true for the first list
                    // entry. The completion message appears only after StartImport returns.
                    CLS_SolicitudInfo info = new CLS_SolicitudInfo();
                    info.Overwrite = false;
                    info.KeepFiles = true;

                    myImport2.StartImport(info, m_ParameterList[0].ToString() ?? "");

                    MessageBox.Show("Importación Completa");
                    break;

                //Importacion de carpetas con archivos CSV
                case "ANRH":
                    // Takes no parameters.
                    ImportarArchivosCSV();
                    break;

                case "ANRI":
                    // Check-then-run again: the project is verified and the same list goes to the
                    // manual XML import.
                    VerifySelectProject(m_ParameterList);
                    PerformImportXMLManual(m_ParameterList);
                    break;

                case "ANRJ":
                    VerifySelectProject(m_ParameterList);
                    // Same order for the current-day SAT process.
                    PerformSATProcessCurrentDay(m_ParameterList);
                    break;

                case "DESUUID":

                    // Recibido starts true and an exact "1" at index 0 turns it false before
                    // proceso runs. The first entry is read without a null or count guard.
                    CLS_DescargaUUID myDescarga = new CLS_DescargaUUID();
                    myDescarga.Recibido = true;
                    if (m_ParameterList[0].ToString() == "1")
                    {
                        myDescarga.Recibido = false;
                    }

                    myDescarga.proceso();

                    break;
                case "TESTUUID":

                    // Form-only: the form is built and passed to performForm without any
                    // parameters.
                    AuditaNET.Forms.SATWSProcess.xANC800010 frmTest = new AuditaNET.Forms.SATWSProcess.xANC800010();
                    performForm(frmTest);

                    break;
            }
        }

        


        #endregion
    }
}
