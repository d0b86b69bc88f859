Namespace CFDLib.Entities
    ''' <summary>Emisor del complemento de nómina.</summary>
    Public Class EmisorNominaEntity
        Public Property RegistroPatronal As String = ""
    End Class
End Namespace
