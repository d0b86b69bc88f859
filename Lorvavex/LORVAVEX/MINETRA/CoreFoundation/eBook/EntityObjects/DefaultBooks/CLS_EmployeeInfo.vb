Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
    ''' <summary>Empleado del libro de trabajadores; Id 0 si no está.</summary>
    Public Class CLS_EmployeeInfo
        Public Property Id As Integer
    End Class
End Namespace
