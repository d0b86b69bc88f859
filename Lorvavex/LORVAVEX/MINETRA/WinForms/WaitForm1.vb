Imports System.Windows.Forms

Namespace LORVAVEX.MINETRA.WinForms
    ''' <summary>Ventana de espera que muestran los procesos largos (SplashScreenManager); su título dice qué se hace.</summary>
    Public Class WaitForm1
        Inherits Form

        Public Sub New()
            FormBorderStyle = FormBorderStyle.FixedToolWindow
            StartPosition = FormStartPosition.CenterScreen
            Size = New Drawing.Size(360, 80)
            ShowInTaskbar = False
        End Sub
    End Class
End Namespace
