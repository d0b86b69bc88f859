Namespace CFDLib.Entities
    ''' <summary>Un nodo HorasExtra del complemento de nómina.</summary>
    Public Class HoraExtraEntity
        Public Property TipoHoras As String = ""
    End Class
End Namespace
