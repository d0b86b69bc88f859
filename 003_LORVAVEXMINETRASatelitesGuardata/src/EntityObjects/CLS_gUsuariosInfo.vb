Namespace EntityObjects
    ''' <summary>Usuarios de Guardata: la tabla Usuarios de la base del sistema (Login, Nombre, Iniciales).</summary>
    Public Class CLS_gUsuariosInfo
        Public Const TableName As String = "Usuarios"

        Public Class tName
            Public Const TableName As String = CLS_gUsuariosInfo.TableName
        End Class
    End Class
End Namespace
