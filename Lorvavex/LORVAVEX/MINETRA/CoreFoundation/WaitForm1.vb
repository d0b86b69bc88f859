Namespace LORVAVEX.MINETRA.CoreFoundation
    ''' <summary>La forma de espera del programa anfitrión que SplashScreenManager muestra mientras se instala la estructura; su texto es la descripción del paso.</summary>
    Public Class WaitForm1
        Inherits Windows.Forms.Form
    End Class
End Namespace
