Namespace CFDLib.Entities
    ''' <summary>Nodo Percepciones del complemento de nómina.</summary>
    Public Class PercepcionesEntity
        Public Property PersepcionEntity As New List(Of PercepcionEntity)
    End Class
End Namespace
