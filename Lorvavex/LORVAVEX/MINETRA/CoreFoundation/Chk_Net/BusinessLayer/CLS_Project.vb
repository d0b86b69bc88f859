Imports System.Xml.Serialization
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.EntityObjects
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
    ''' <summary>Proyectos guardados en esta máquina (Projects.sys junto al programa: la lista de CLS_ProjectInfo en XML) y sus cadenas de conexión.</summary>
    Public Class CLS_Project
        Public Const FileName As String = "Projects.sys"

        ''' <summary>Los proyectos guardados, o Nothing si no hay archivo.</summary>
        Public Function DeserializeProjects() As List(Of CLS_ProjectInfo)
            Dim sPath As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, FileName)
            If Not IO.File.Exists(sPath) Then Return Nothing
            Using oReader As IO.Stream = IO.File.OpenRead(sPath)
                Return CType(New XmlSerializer(GetType(List(Of CLS_ProjectInfo))).Deserialize(oReader), List(Of CLS_ProjectInfo))
            End Using
        End Function

        ''' <summary>Configuración cuya CONN_STRING_BOOK apunta a la base de libros del proyecto.</summary>
        Public Function GetConnectionStringsObject(ByVal Project As CLS_ProjectInfo) As CLS_Config99
            Return New CLS_Config99(LORVAVEX.PROCNASA.GLOBAL.gPs) With {
                .CONN_STRING_BOOK = SqlHelper.BuildSQLConnectionString(Project.EbookServer, Project.EbookUser, Project.EbookPassword, Project.EbookDatabase)}
        End Function

        ''' <summary>El proyecto de ese Id en el archivo de proyectos del sistema, o Nothing.</summary>
        Public Function GetProjectFromSys(ByVal ProjectId As Integer) As CLS_ProjectInfo
            Dim lProjects As List(Of CLS_ProjectInfo) = DeserializeProjects()
            Return If(lProjects Is Nothing, Nothing, lProjects.FirstOrDefault(Function(p) p.Id = ProjectId))
        End Function
    End Class
End Namespace
