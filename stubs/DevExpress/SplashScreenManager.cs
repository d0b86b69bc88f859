// Stands in for DevExpress.XtraSplashScreen.SplashScreenManager (DevExpress WinForms): only the members the Guardata Core
// and AuditaNET call. The wait form is a plain Windows Forms form of the type the caller names, shown without blocking;
// its caption and description make the form's title.
using System;
using System.Windows.Forms;

namespace DevExpress.XtraSplashScreen
{
    public class SplashScreenManager : IDisposable
    {
        private readonly Type formType;
        private Form form;
        private string caption = "";

        private SplashScreenManager(Type formType) { this.formType = formType; }

        public SplashScreenManager(Form parentForm, Type splashFormType, bool useFadeIn, bool useFadeOut) : this(splashFormType) { }

        /// <summary>The manager of the last ShowForm call; null before it.</summary>
        public static SplashScreenManager Default { get; private set; }

        public static void ShowForm(Form parentForm, Type splashFormType, bool useFadeIn, bool useFadeOut, bool throwExceptionIfAlreadyOpened)
        {
            if (throwExceptionIfAlreadyOpened && Default != null && Default.IsSplashFormVisible)
                throw new InvalidOperationException("Splash form has already been opened.");
            Default = new SplashScreenManager(splashFormType);
            Default.ShowWaitForm();
        }

        public bool IsSplashFormVisible => form != null && !form.IsDisposed && form.Visible;

        public void ShowWaitForm()
        {
            if (IsSplashFormVisible) return;
            form = (Form)Activator.CreateInstance(formType);
            form.Show();
        }

        public void SetWaitFormCaption(string caption)
        {
            this.caption = caption ?? "";
            if (IsSplashFormVisible) form.Text = this.caption;
        }

        public void SetWaitFormDescription(string description)
        {
            if (IsSplashFormVisible) form.Text = caption == "" ? description : caption + " " + description;
        }

        public void Dispose() { CloseWaitForm(); }

        public void CloseWaitForm()
        {
            if (form != null && !form.IsDisposed) form.Close();
            form = null;
        }
    }
}
