Namespace CFDLib.Entities
    ''' <summary>Una deducción del complemento de nómina.</summary>
    Public Class DeduccionEntity
        Public Property Clave As String = ""
        Public Property Concepto As String = ""
    End Class
End Namespace
