Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
    ''' <summary>Variable de un programa guardada en la base (tabla eBook_ProjectVariables): programa, sección, nombre, tipo y valor de fecha.</summary>
    Public Class CLS_ProjectVariableInfo
        Public Property Id As Integer
        Public Property ProgramName As String = ""
        Public Property SectionName As String = ""
        Public Property VariableName As String = ""
        Public Property ValueType As String = ""
        Public Property FechaValue As Date
    End Class
End Namespace
