Namespace LORVAVEX.MINETRA.WinForms.Common
    ''' <summary>Opción de menú recibida por línea de comandos: clave de la opción y sus parámetros.</summary>
    Public MustInherit Class BaseMenuOptions
        Protected m_OptionKeys As String
        Protected m_ParameterList As New List(Of String)

        Public Sub New(ByVal OptionKeys As String)
            m_OptionKeys = OptionKeys
        End Sub

        Public ReadOnly Property OptionKeys As String
            Get
                Return m_OptionKeys
            End Get
        End Property

        Public ReadOnly Property ParameterList As List(Of String)
            Get
                Return m_ParameterList
            End Get
        End Property

        Public MustOverride Sub PerformOption()
    End Class
End Namespace
