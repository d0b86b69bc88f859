Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports System.Data.SqlClient

''' <summary>The systems' permissions: declared once with their defaults, then read for the user in session.</summary>
Public Class CLS_PermissionBALTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' Fixture whose database holds the ABCP permission tables.
    ''' </summary>
    Private ReadOnly oDb As SqlServerFixture

    Public Sub New(ByVal Db As SqlServerFixture)
        oDb = Db
    End Sub

    <Fact>
    Public Sub VerifyAndGetAuditaNet_DefaultsThenGrantsOfGroupPuestoAndUser()
        Dim oBAL As New CLS_PermissionBAL
        ' Called twice so the next count can show the second call adds no duplicates of the 7 AUDN
        ' permissions.
        oBAL.VerifyAuditaNetPermissions()
        oBAL.VerifyAuditaNetPermissions()
        Assert.Equal(7, CInt(oDb.Execute("SELECT COUNT(*) FROM ABCP_Permisos p JOIN ABCP_Sistemas s ON s.Id = p.SystemId WHERE s.Code = 'AUDN'")))

        ' The permission read below uses this global session user: Id 41, Puesto "Auditor", group
        ' 7.
        LORVAVEX.PROCNASA.GLOBAL.gUsuario = New CLS_USUARIO With {.ID = 41, .Puesto = "Auditor", .GroupId = 7}
        ' p is indexed by permission number. With no grant rows, 0 reads True and 4 reads False.
        Dim p = oBAL.GetUserPermissionsOverAuditaNet()
        Assert.True(p(0))
        Assert.False(p(4))

        ' The system Id is looked up by code 'AUDN'. Each grant fills one of UserId, Puesto or
        ' GroupId and leaves the others NULL.
        Dim sGrant As String = "INSERT INTO ABCP_PermisosOtorgados (SystemId, Numero, UserId, Puesto, GroupId, Permitido) SELECT Id, @Numero, @UserId, @Puesto, @GroupId, @Permitido FROM ABCP_Sistemas WHERE Code = 'AUDN'"
        oDb.Execute(sGrant, New SqlParameter("@Numero", 4), New SqlParameter("@UserId", DBNull.Value), New SqlParameter("@Puesto", DBNull.Value), New SqlParameter("@GroupId", 7), New SqlParameter("@Permitido", True))
        oDb.Execute(sGrant, New SqlParameter("@Numero", 0), New SqlParameter("@UserId", DBNull.Value), New SqlParameter("@Puesto", "Auditor"), New SqlParameter("@GroupId", DBNull.Value), New SqlParameter("@Permitido", False))
        oDb.Execute(sGrant, New SqlParameter("@Numero", 0), New SqlParameter("@UserId", 41), New SqlParameter("@Puesto", DBNull.Value), New SqlParameter("@GroupId", DBNull.Value), New SqlParameter("@Permitido", True))
        oDb.Execute(sGrant, New SqlParameter("@Numero", 1), New SqlParameter("@UserId", DBNull.Value), New SqlParameter("@Puesto", "Auditor"), New SqlParameter("@GroupId", DBNull.Value), New SqlParameter("@Permitido", False))
        p = oBAL.GetUserPermissionsOverAuditaNet()
        ' The grant to group 7 turns on permission 4.
        Assert.True(p(4))
        ' For permission 0 the puesto denies and the user grants, and it reads True.
        Assert.True(p(0))
        ' The puesto denial with no other grant turns off permission 1.
        Assert.False(p(1))
        ' Permission 2 has no grant rows and keeps True.
        Assert.True(p(2))
    End Sub
End Class
