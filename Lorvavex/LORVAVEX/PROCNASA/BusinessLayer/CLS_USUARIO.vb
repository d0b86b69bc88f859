Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.PROCNASA.BusinessLayer
    ''' <summary>Usuario del sistema (tabla Usuarios de la base del sistema).</summary>
    Public Class CLS_USUARIO
        ''' <summary>
        ''' GetUsuaurioByLogin_ fills these from the Usuarios table.
        ''' </summary>
        Public Property ID As Integer
        Public Property Login As String = ""
        Public Property Nombre As String = ""
        Public Property Iniciales As String = ""
        Public Property Puesto As String = ""
        Public Property GroupId As Integer

        ''' <summary>
        ''' Counts rows where both values match, passing them as parameters; it returns True for one
        ''' or more matches, so Password must be in the same form as the value the table stores.
        ''' </summary>
        Public Shared Function ExistUsuario_(ByVal Login As String, ByVal Password As String) As Boolean
            Return CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM Usuarios WHERE Login = @Login AND Password = @Password", [GLOBAL].CONFIG.SystemConnectionString,
                                                New SqlParameter("@Login", Login), New SqlParameter("@Password", Password))) > 0
        End Function

        Public Shared Function GetUsuaurioByLogin_(ByVal Login As String) As CLS_USUARIO
            ' Looks up by Login alone; when several rows share a Login, only the first row
            ' returned is used.
            Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT ID, Login, Nombre, Iniciales, Puesto, GroupId FROM Usuarios WHERE Login = @Login", [GLOBAL].CONFIG.SystemConnectionString, New SqlParameter("@Login", Login))
            ' An unknown login gives Nothing, so callers must check before reading properties.
            If dt.Rows.Count = 0 Then Return Nothing
            Dim dr As DataRow = dt.Rows(0)
            ' A null GroupId becomes 0, and null text columns become empty text through ToString.
            Return New CLS_USUARIO With {.ID = CInt(dr("ID")), .Login = dr("Login").ToString, .Nombre = dr("Nombre").ToString, .Iniciales = dr("Iniciales").ToString, .Puesto = dr("Puesto").ToString, .GroupId = If(IsDBNull(dr("GroupId")), 0, CInt(dr("GroupId")))}
        End Function
    End Class
End Namespace
