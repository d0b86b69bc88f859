Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
    ''' <summary>Empleados del libro de trabajadores, por número de empleado.</summary>
    Public Class CLS_EmployeeBAL
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>El primer empleado con ese número; Nothing si no hay ninguno o el libro no está en el catálogo.</summary>
        Public Function GetEmployeeByNumEmpleado(ByVal NumEmpleado As String) As CLS_EmployeeInfo
            Dim dt As DataTable = FindRows(Trabajador.BookName, ConnectionString, Nothing, "NOMINATRABAJADORES.NUMEMPLEADO", {NumEmpleado})
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return Nothing
            Return New CLS_EmployeeInfo With {.Id = CInt(dt.Rows(0)("Id"))}
        End Function
    End Class
End Namespace
