Namespace EntityObjects
    Public Class CLS_ReciboInfo

        ''' <summary>
        ''' Declares no constants, unlike the FieldNames classes of the other entities.
        ''' </summary>
        Public Class FieldNames
        End Class

    End Class
End Namespace
