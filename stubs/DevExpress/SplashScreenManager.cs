// Stands in for DevExpress.XtraSplashScreen.SplashScreenManager (DevExpress WinForms): only the members the Guardata Core
// calls. The wait form is a plain Windows Forms form of the type the caller names, shown without blocking; its
// description is the form's caption.
using System;
using System.Windows.Forms;

namespace DevExpress.XtraSplashScreen
{
    public class SplashScreenManager
    {
        private readonly Type formType;
        private Form form;

        private SplashScreenManager(Type formType) { this.formType = formType; }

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

        public void SetWaitFormDescription(string description)
        {
            if (IsSplashFormVisible) form.Text = description;
        }

        public void CloseWaitForm()
        {
            if (form != null && !form.IsDisposed) form.Close();
            form = null;
        }
    }
}
