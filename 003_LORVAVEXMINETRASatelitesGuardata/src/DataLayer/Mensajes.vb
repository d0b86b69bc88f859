Namespace DataLayer
    ''' <summary>Mensajes de error de los objetos de datos.</summary>
    Friend Module Mensajes
        Public Const BaseEntityIdMissing As String = "Falta el identificador del registro"
        Public Const UserSerieInfoMissing As String = "Falta la serie del usuario"
        Public Const UserSucursalInfoMissing As String = "Falta la sucursal del usuario"
    End Module
End Namespace
