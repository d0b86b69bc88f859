Namespace LORVAVEX.MINETRA.Resources
    ''' <summary>Textos de los mensajes del marco ({0}: el detalle del error).</summary>
    Public Class Messages
        Public Const GenericErrorMsg As String = "Ocurrió un error: {0}"
        Public Const DeleteErrorMsg As String = "Error al borrar el documento: {0}"
    End Class
End Namespace
