Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.PROCNASA.Classes
    ''' <summary>
    ''' Permisos de un usuario sobre un sistema, por número (ABCP_Permisos). La asignación propia
    ''' (ABCP_PermisosOtorgados) del usuario, si no de su puesto, si no de su grupo, decide; sin ella, el Defecto del permiso.
    ''' </summary>
    Public Class CLS_PERMISOS
        ''' <summary>
        ''' Maps a permission number to whether it is allowed; numbers that ABCP_Permisos does not
        ''' list for the system are absent.
        ''' </summary>
        Private ReadOnly _permisos As New Dictionary(Of Integer, Boolean)

        Default Public ReadOnly Property Item(ByVal Numero As Integer) As Boolean
            Get
                ' A number that is not in the dictionary reads as False instead of throwing, so a
                ' permission not defined for the system counts as denied.
                Return _permisos.ContainsKey(Numero) AndAlso _permisos(Numero)
            End Get
        End Property

        ''' <summary>
        ''' One query returns every permission of the system with three correlated subqueries, for
        ''' the user, position and group grants; each subquery must match at most one row or SQL
        ''' Server rejects the query. A Nothing Puesto is sent as empty text.
        ''' </summary>
        Public Shared Function GetAllPerms_(ByVal SystemId As Integer, ByVal UserId As Integer, ByVal Puesto As String, ByVal GroupId As Integer) As CLS_PERMISOS
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(
                "SELECT p.Numero, p.Defecto, " &
                "(SELECT o.Permitido FROM ABCP_PermisosOtorgados o WHERE o.SystemId = p.SystemId AND o.Numero = p.Numero AND o.UserId = @UserId) AS PorUsuario, " &
                "(SELECT o.Permitido FROM ABCP_PermisosOtorgados o WHERE o.SystemId = p.SystemId AND o.Numero = p.Numero AND o.Puesto = @Puesto) AS PorPuesto, " &
                "(SELECT o.Permitido FROM ABCP_PermisosOtorgados o WHERE o.SystemId = p.SystemId AND o.Numero = p.Numero AND o.GroupId = @GroupId) AS PorGrupo " &
                "FROM ABCP_Permisos p WHERE p.SystemId = @SystemId", [GLOBAL].CONFIG.SystemConnectionString,
                New SqlParameter("@SystemId", SystemId), New SqlParameter("@UserId", UserId), New SqlParameter("@Puesto", If(Puesto, "")), New SqlParameter("@GroupId", GroupId))
            Dim oPermisos As New CLS_PERMISOS
            For Each dr As DataRow In dt.Rows
                ' Starts from Defecto and then takes each non-null grant from lowest to highest
                ' priority, so the last one found wins. Example: Defecto 1, PorGrupo 0, PorPuesto
                ' null, PorUsuario 1 gives True; with PorUsuario null it gives False, from the
                ' group.
                Dim oValor As Object = dr("Defecto")
                For Each sColumna As String In {"PorGrupo", "PorPuesto", "PorUsuario"}
                    If Not IsDBNull(dr(sColumna)) Then oValor = dr(sColumna)
                Next
                ' The assignment overwrites, so if a number came back twice its last row would
                ' decide.
                oPermisos._permisos(CInt(dr("Numero"))) = CBool(oValor)
            Next
            Return oPermisos
        End Function
    End Class
End Namespace
