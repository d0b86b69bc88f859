Namespace CFDLib.Entities
    ''' <summary>Nodo Deducciones del complemento de nómina.</summary>
    Public Class DeduccionesEntity
        Public Property DeduccionEntity As New List(Of DeduccionEntity)
    End Class
End Namespace
