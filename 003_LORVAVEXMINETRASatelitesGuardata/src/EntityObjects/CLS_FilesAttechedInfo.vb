Namespace EntityObjects
    ''' <summary>
    ''' Clase que contiene la información de la tabla maestra 
    ''' </summary>
    ''' <remarks>2015/01/22</remarks>
    Public Class CLS_FilesAttechedInfo

        Public Property Id As Integer
        Public Property gMaestraId As Integer
        Public Property FileUploadedId As Integer
        Public Property Nombre As String
        Public Property Descripcion As String
        Public Property Ruta_Archivo As String

        ''' <summary>
        ''' Clase que contiene el nombre de los campos de la tabla
        ''' </summary>
        ''' <remarks>2013/09/17</remarks>
        Public Class DataBaseFieldName
            ''' <summary>
            ''' Id is read from the column "Num_Doc", not "Id". It is the only constant whose value
            ''' differs from its member name.
            ''' </summary>
            Public Const Id As String = "Num_Doc"
            Public Const Nombre As String = "Nombre"
            Public Const Descripcion As String = "Descripcion"
            Public Const Ruta_Archivo As String = "Ruta_Archivo"
            Public Const gMaestraId As String = "gMaestraId"
            Public Const FileUploadedId As String = "FileUploadedId"
        End Class
    End Class

End Namespace
