/*
 * Declares a partial menu-options class that passes its option key straight to BaseMenuOptions and
 * carries a background callback, a loading splash, a named-pipe client stream and a parameter
 * flag.
 */
using DevExpress.XtraEditors;
using LORVAVEX.MINETRA.WinForms.Common;
using LORVAVEX.PROCNASA.Controls;
using LORVAVEX.MINETRA.WinForms.Forms;
using LORVAVEX.MINETRA.WinForms.FwResources.Db.EntityClasses;
using LORVAVEX.MINETRA.WinForms.FwResources.Db.HelperClasses;
using System.Windows.Forms;
using LORVAVEX.MINETRA.WinForms.Common.Documentation;
using Ionic.Zip;
using LORVAVEX.MINETRA.WinForms.Controls;
using LORVAVEX.MINETRA.WinForms.Common;
using DevExpress.XtraBars;
using LORVAVEX.PROCNASA.BackgroundTask;
using DevExpress.XtraBars.Docking;
using DevExpress.XtraGrid;
using LORVAVEX.PROCNASA.Classes.Procnasa;
using AuditaNETCore.Classes;
using AuditaNET.Interface;
using System.IO.Pipes;
using AuditaNET.Subordinados;
using AuditaNET.SharePoint;

namespace AuditaNET.Classes
{
    public partial class CLS_MenuOptions : BaseMenuOptions
    {
        /// <summary>
        /// Instance field that starts as null, so any code using it must assign it first.
        /// </summary>
        private CLS_BackgroundCallBack CallBack;
        private CTRL_LoadingSplash LoadingSplash;
        /// <summary>
        /// Static, so one pipe client is shared by every CLS_MenuOptions instance and starts as
        /// null.
        /// </summary>
        private static NamedPipeClientStream ClientStream;

        /// <summary>
        /// Constante utilizada para el nombre del servidor Background
        /// </summary>
        public const string Server = "ConnectionServer";
        /// <summary>
        /// Starts false for each new instance.
        /// </summary>
        public bool ExistParam = false;

        /// <summary>
        /// Opciones de trabajo del sistema
        /// </summary>
        /// <param name="OptionKey">Codigo de opción</param>
        public CLS_MenuOptions(string OptionKey) : base(OptionKey)
        {

        }
        
    }
   
}
