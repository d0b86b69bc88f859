Namespace EntityObjects
    ''' <summary>Libro de las series asignadas a cada usuario y sus columnas.</summary>
    Public Class CatUserSerie
        Public Const m_BookName As String = "Aud_UserSerie"
        Public Const Id As String = "Id"
        Public Const Usuario As String = "AsignadoAUsuario"
        Public Const Serie As String = "Serie"
    End Class

    ''' <summary>Libro de las sucursales asignadas a cada usuario y sus columnas.</summary>
    Public Class CatUserSucursal
        Public Const m_BookName As String = "Aud_UserSucursal"
        Public Const Id As String = "Id"
        Public Const Usuario As String = "AsignadoAUsuario"
        Public Const Sucursal As String = "Sucursal"
    End Class
End Namespace
