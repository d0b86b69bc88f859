Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

''' <summary>Attached files of the gFilesAttached book through CLS_FilesAttechedDAL.</summary>
Public Class CLS_FilesAttechedDALTests
    Implements IClassFixture(Of SqlServerFixture)

    Public Sub New(ByVal Db As SqlServerFixture)
    End Sub

    <Fact>
    Public Sub Insert_ReadsBackByIdAndMaestra_UpdateChangesIt_DeleteRemovesIt()
        Dim oDal As New CLS_FilesAttechedDAL
        Dim oArchivo As New CLS_FilesAttechedInfo With {.Descripcion = "Contrato", .Nombre = "c.pdf", .Ruta_Archivo = "C:\d\c.pdf", .FileUploadedId = 9, .gMaestraId = 41}
        ' Insert returns the new Id, which is stored back so the later update and delete target
        ' this file.
        oArchivo.Id = oDal.Insert(oArchivo)
        Dim iOtro As Integer = oDal.Insert(New CLS_FilesAttechedInfo With {.Nombre = "o.pdf", .gMaestraId = 42})

        Dim oRead As CLS_FilesAttechedInfo = oDal.GetEntityObjects(oArchivo.Id)
        Assert.Equal({"Contrato", "c.pdf", "C:\d\c.pdf"}, {oRead.Descripcion, oRead.Nombre, oRead.Ruta_Archivo})
        Assert.Equal({oArchivo.Id, 9, 41}, {oRead.Id, oRead.FileUploadedId, oRead.gMaestraId})
        ' Only the first file has gMaestraId 41; the second was given 42.
        Assert.Equal({oArchivo.Id}, oDal.GetEntityObjectsBygMaestraId(41).Select(Function(f) f.Id))
        ' A gMaestraId with no files gives Nothing rather than an empty list.
        Assert.Null(oDal.GetEntityObjectsBygMaestraId(43))

        oArchivo.Descripcion = "Contrato firmado"
        ' Update and Delete both report one affected row.
        Assert.Equal(1, oDal.Update(oArchivo))
        Assert.Equal("Contrato firmado", oDal.GetEntityObjects(oArchivo.Id).Descripcion)

        Assert.Equal(1, oDal.Delete(oArchivo.Id))
        Assert.Null(oDal.GetEntityObjects(oArchivo.Id))
        ' The list read without an Id holds only the second file, so the test expects the book to
        ' start empty.
        Assert.Equal({iOtro}, oDal.GetEntityObjects().Select(Function(f) f.Id))
    End Sub
End Class
