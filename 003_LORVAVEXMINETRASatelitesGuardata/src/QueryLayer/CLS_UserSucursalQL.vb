Namespace QueryLayer
    ''' <summary>SQL del libro de sucursales por usuario: {0} es su tabla, {1} el usuario.</summary>
    Public Class CLS_UserSucursalQL
        Public Const SQL_Select As String = "SELECT * FROM [{0}] WHERE [" & EntityObjects.CatUserSucursal.Usuario & "] = '{1}'"
        Public Const SQL_Delete As String = "DELETE FROM [{0}] WHERE [" & EntityObjects.CatUserSucursal.Usuario & "] = '{1}'"
    End Class
End Namespace
