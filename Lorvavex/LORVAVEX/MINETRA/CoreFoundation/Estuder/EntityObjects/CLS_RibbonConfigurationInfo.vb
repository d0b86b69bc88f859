Namespace LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
    ''' <summary>Elemento de la cinta del programa anfitrión (tabla tRibbonConfiguration): ItemType 0 raíz, 1 página, 2 opción del menú.</summary>
    Public Class CLS_RibbonConfigurationInfo
        Public Property Id As Integer
        Public Property ParentId As Integer
        Public Property Descripcion As String = ""
        Public Property ItemType As Integer
        Public Property Order As Integer
        Public Property ProgramCode As String = ""
        Public Property MenuOptionId As Integer
    End Class
End Namespace
