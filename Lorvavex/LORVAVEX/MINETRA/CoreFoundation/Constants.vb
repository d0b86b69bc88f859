Namespace LORVAVEX.MINETRA.CoreFoundation
    ''' <summary>Constantes del marco.</summary>
    Public Class Constants
        ''' <summary>Mensajes de error; DeleteErrorMsg es la clave de su texto en LORVAVEX.MINETRA.Resources.Messages (ver GetResourceValue).</summary>
        Public Class Messages
            Public Const MissingBookID As String = "No se indicó el Id del libro."
            Public Const StructureErrorMsg As String = "Error al obtener la estructura del libro: {0}"
            Public Const DeleteErrorMsg As String = "DeleteErrorMsg"
        End Class
    End Class
End Namespace
