Namespace EntityObjects
    ' The foreign trade complement names the street numbers NumeroExterior and NumeroInterior.
    Partial Public Class CLS_DomicilioInfo

        ''' <summary>
        ''' Reads and writes noExterior, declared in another part of this class, so NumeroExterior
        ''' and noExterior are one stored value and a change through either shows in both.
        ''' </summary>
        Public Property NumeroExterior As String
            Get
                Return noExterior
            End Get
            Set(ByVal value As String)
                noExterior = value
            End Set
        End Property

        ''' <summary>
        ''' Same aliasing for noInterior.
        ''' </summary>
        Public Property NumeroInterior As String
            Get
                Return noInterior
            End Get
            Set(ByVal value As String)
                noInterior = value
            End Set
        End Property

    End Class
End Namespace
