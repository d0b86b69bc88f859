/*
 * Exports payment records for one year and month to an Excel file the user names, then opens that
 * file. The date's year and month go as strings to the business-layer query, together with the
 * other filters, which are passed through unchanged. An empty or null result shows an information
 * message instead, and any exception is caught and shown in an error dialog.
 */
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.DataLayer;
using LORVAVEX.PROCNASA;
using System;
using System.Data;
using System.Windows.Forms;

namespace AuditaNET.Classes
{
   internal class CLS_InvoicesPagos
   {
        public void ExportToExcelLineal(DateTime FechaAlta, string rfcemisor, string Porfechapago, string VerCancelados)
        {
            try
            {
                CLS_ComplementosPagosSATBAL bmbPagos = new CLS_ComplementosPagosSATBAL();
                string año;
                string mes;
                año = FechaAlta.Year.ToString();
                // Month is not zero-padded, so a date in March gives "3", not "03".
                mes = FechaAlta.Month.ToString();
                DataTable dtcpagos = bmbPagos.GetRepSubPagosAnt(año, mes, rfcemisor, Porfechapago, VerCancelados);
                if (dtcpagos != null && dtcpagos.Rows.Count > 0)
                {
                    string archivo = "";
                    // The row count picks which save prompt is shown: 70000 rows uses
                    // AskForExcelFileNameToSave2, while 65000 rows or fewer use
                    // AskForExcelFileNameToSave.
                    if (dtcpagos.Rows.Count > 65000)
                    {
                        archivo = LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_Excel.AskForExcelFileNameToSave2();
                    }
                    else
                    {
                        archivo = LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_Excel.AskForExcelFileNameToSave();
                    }
                    // A null or empty file name skips both saving and opening.
                    if (!String.IsNullOrEmpty(archivo))
                    {
                        LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel.Save2ExcelFile(dtcpagos, archivo);
                        LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel.OpenExcelFile(archivo);
                    }
                }
                else
                {
                    MessageBox.Show(String.Format("No se pudo obtener información", MessageBoxButtons.OK, MessageBoxIcon.Information));
                }
            }
            catch (Exception Ex)
            {
                MessageBox.Show(Ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
    }


}
