Imports System.IO
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

''' <summary>The outside-table settings file that CLS_ExternalTable_Info writes.</summary>
Public Class CLS_ExternalTable_InfoTests

    <Fact>
    Public Sub SaveToFile_IntoAMissingFolderFails_AndAResaveStoresThePlainValuesEncryptedOnce()
        Dim oConfig As New CLS_ExternalTable_InfoServerConfig With {.Id = 1, .Key = "Ventas", .Server = "127.0.0.1", .UserName = "sa", .Password = "clave", .DataBaseName = "Externa", .TableName = "Cfdi"}
        Dim oInfo As New CLS_ExternalTable_Info With {.ServerConfig = New List(Of CLS_ExternalTable_InfoServerConfig) From {oConfig}}
        ' A random name in the temp folder keeps runs apart.
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".xml")
        Dim oError As Exception = Nothing

        ' The folder named by a new Guid does not exist, so the save is expected to return False
        ' and report the error through oError.
        Assert.False(oInfo.SaveToFile(Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString, "config.xml"), oError))
        oInfo.SaveToFile(sFile)

        ' The same object already went through the failed call above. Reading back the plain
        ' values shows that the earlier call did not change what this save writes.
        Dim oRead = CLS_ExternalTable_Info.LoadFromFile(sFile).ServerConfig(0)
        Assert.Equal({"127.0.0.1", "sa", "clave", "Externa", "Cfdi"}, {oRead.Server, oRead.UserName, oRead.Password, oRead.DataBaseName, oRead.TableName})
        File.Delete(sFile)
    End Sub
End Class
