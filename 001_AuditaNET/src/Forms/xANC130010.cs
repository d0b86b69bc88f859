/*
 * Event handlers for one part of the form: a show-taxes checkbox controls the summary and detail
 * tax radio buttons, three different inputs open the same custom output-format form, two path
 * fields are filled by GetPath, and Dispose releases the designer components before the base form
 * cleans up.
 */
using System;
using System.Windows.Forms;
using System.Data.SqlClient;
using LORVAVEX.MINETRA.WinForms;
using LORVAVEX.MINETRA.Returns;
using MinetraCore;
using MinetraDatabase;
using MinetraLogic;
using GuardataCore;
using CFDLib.Engine;
using MinetraCore.ElectronicCoding;
using ExportaFact;
using AuditaNETCore.CommonItemsLogic;
using MinetraCore.Procnasa;
using MinetraCore.EncontraArchivos;
using LORVAVEX.MINETRA.Utils;
using DevExpress.XtraEditors.Controls;

namespace AuditaNET.Forms
{
    public partial class xANC130010 : eBookGeneralRibbonForm
    {
        private void MostrarImpuestoscheckEdit_CheckedChanged_1(object sender, EventArgs e)
        {
            // Both tax-mode buttons are enabled only while the checkbox is checked; unchecking
            // disables them but leaves their checked state unchanged.
            if (MostrarImpuestoscheckEdit.Checked)
            {
                ImpSumRadioButton.Enabled = true;
                impDetRadioButton.Enabled = true;
            }
            else
            {
                ImpSumRadioButton.Enabled = false;
                impDetRadioButton.Enabled = false;
            }

            if (MostrarImpuestoscheckEdit.Checked)
            {
                // When the box is checked with neither mode selected, summary is chosen by
                // default, so an enabled pair always has a selection.
                if (!ImpSumRadioButton.Checked && !impDetRadioButton.Checked)
                {
                    ImpSumRadioButton.Checked = true;
                }
            }
        }

        private void FormatOutputButtonEdit_ButtonClick(object sender, ButtonPressedEventArgs e)
        {
            ShowFormCustom();
        }

        private void FormatOutputButtonEdit_KeyDown(object sender, KeyEventArgs e)
        {
            // Only F4 opens the format form; every other key is ignored.
            if (e.KeyCode == Keys.F4)
                ShowFormCustom();
        }

        private void FormatOutputButtonEdit_DoubleClick(object sender, EventArgs e)
        {
            ShowFormCustom();
        }

        private void DescargaDirectoriobuttonEdit1_ButtonClick(object sender, ButtonPressedEventArgs e)
        {
            DescargaDirectoriobuttonEdit.Text = GetPath();
        }
        private void RespaldocomboBoxEdit_SelectedIndexChanged(object sender, EventArgs e)
        {

        }

        private void PathOutputbuttonEdit_ButtonClick(object sender, ButtonPressedEventArgs e)
        {
            PathOutputbuttonEdit.Text = GetPath();
        }

        protected override void Dispose(bool disposing)
        {
            // Managed components are released only on an explicit Dispose call, and components is
            // null when the designer created none.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
