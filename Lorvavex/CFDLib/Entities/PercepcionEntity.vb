Namespace CFDLib.Entities
    ''' <summary>Una percepción del complemento de nómina.</summary>
    Public Class PercepcionEntity
        Public Property Clave As String = ""
        Public Property Concepto As String = ""
    End Class
End Namespace
