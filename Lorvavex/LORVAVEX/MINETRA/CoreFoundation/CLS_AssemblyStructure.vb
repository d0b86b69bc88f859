Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Namespace LORVAVEX.MINETRA.CoreFoundation
    ''' <summary>Base de los ensamblados satélite que el programa anfitrión carga: su nombre, descripción, ícono, url y los libros que instala.</summary>
    Public MustInherit Class CLS_AssemblyStructure
        Public MustOverride Function GetDefaultBookStruct() As List(Of CLS_BookStructure)
        Public MustOverride Function GetAssemblyName() As String
        Public MustOverride Function GetAssemblyDescription() As String
        Public MustOverride Function GetAssemblyIcon() As Drawing.Image
        Public MustOverride Function GetAssemblyUrl() As String

        ''' <summary>Registra y crea los libros de GetDefaultBookStruct que el catálogo aún no tiene, cada uno con su plantilla y sus campos; devuelve cuántos creó.</summary>
        Public Overridable Function ExecuteAssemblyBookStructure() As Integer
            Dim oBook As New CLS_Book
            Dim nBooks As Integer
            For Each oStruct As CLS_BookStructure In GetDefaultBookStruct()
                If oBook.GetId(oStruct.Book.Name) > 0 Then Continue For
                oStruct.Book.TemplateId = oStruct.Template.Save()
                For Each oField As CLS_Template_Fields In oStruct.Template.Fields
                    oField.TemplateId = oStruct.Book.TemplateId
                    oField.Save()
                Next
                oBook.Save(oStruct.Book)
                oBook.CreateNormalBookTables(oStruct.Book)
                nBooks += 1
            Next
            Return nBooks
        End Function
    End Class
End Namespace
