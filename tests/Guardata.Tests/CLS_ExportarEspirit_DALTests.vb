Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer

''' <summary>The check of the connection to the Espirit database through CLS_ExportarEspirit_DAL.</summary>
Public Class CLS_ExportarEspirit_DALTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' The fixture is requested but not kept; xUnit still builds it for the class before the test
    ''' runs.
    ''' </summary>
    Public Sub New(ByVal Db As SqlServerFixture)
    End Sub

    <Fact>
    Public Sub VerificaConexionEspirit_TrueWhenTheServerAnswers_FalseWhenItCannotBeReached()
        Dim oDal As New CLS_ExportarEspirit_DAL
        Assert.True(oDal.VerificaConexionEspirit(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString))
        ' Nothing listens on port 1. The 2-second connect timeout makes the failure quick, and it
        ' is expected as False rather than an exception.
        Assert.False(oDal.VerificaConexionEspirit("Server=127.0.0.1,1;Database=Espirit;User ID=sa;Password=x;Connect Timeout=2"))
    End Sub
End Class
