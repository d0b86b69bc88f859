Namespace LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
    ''' <summary>Entrada del menú del programa anfitrión (tabla tMenu de Estuder): grupo u opción bajo ParentId.</summary>
    Public Class CLS_MenuInfo
        Public Property Id As Integer
        Public Property ParentId As Integer
        Public Property OptionName As String = ""
        Public Property Description As String = ""
        Public Property ProgramCode As String = ""
    End Class
End Namespace
