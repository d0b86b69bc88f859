Namespace LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
    ''' <summary>Lo que abre una opción del menú: su tipo, el ensamblado o panel y sus parámetros, ícono y documentación.</summary>
    Public Class CLS_MenuOptionInfo
        Public Property OptionType As String = ""
        Public Property OptionId As Integer
        Public Property AssemblyPath As String = ""
        Public Property Parameters As String = ""
        Public Property Icon As Byte()
        Public Property UrlDocumentation As String = ""
    End Class
End Namespace
