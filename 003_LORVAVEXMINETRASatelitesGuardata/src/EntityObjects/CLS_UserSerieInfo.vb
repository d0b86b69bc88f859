' Pairs a user with a series as plain data. FieldName records the columns, with the user stored
' under "AsignadoAUsuario" and the id under "num_doc".
Namespace EntityObjects
    Public Class CLS_UserSerieInfo
#Region " Campos "

        ''' <summary>
        ''' Has no initializer, so Id starts at Integer's default of 0.
        ''' </summary>
        Private m_Id As Integer
        Private m_Usuario As String = String.Empty
        Private m_Serie As String = String.Empty

#End Region 'Campos 

#Region " Propiedades "

        Public Property Id() As Integer
            Get
                Return m_Id
            End Get
            Set(ByVal Value As Integer)
                m_Id = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el Usuario 
        ''' </summary>
        Public Property Usuario() As String
            Get
                Return m_Usuario
            End Get
            Set(ByVal Value As String)
                m_Usuario = Value
            End Set
        End Property

        Public Property Serie() As String
            Get
                Return m_Serie
            End Get
            Set(ByVal Value As String)
                m_Serie = Value
            End Set
        End Property
#End Region 'Prpiedades

#Region " Definiciones "

        Public Class FieldName
            ''' <summary>
            ''' Lower-case "num_doc" here, while several other entities use "NUM_DOC". Whether the
            ''' case matters depends on how the data layer matches column names.
            ''' </summary>
            Public Const Id As String = "num_doc"
            Public Const Usuario As String = "AsignadoAUsuario"
            Public Const Serie As String = "Serie"
        End Class

#End Region ' Definiciones

    End Class
End Namespace
