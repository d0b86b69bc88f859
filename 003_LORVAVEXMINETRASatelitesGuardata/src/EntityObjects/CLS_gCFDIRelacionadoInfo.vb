' Records one related CFDI of an operation as plain data: its own id, the parent operation id, and
' the related document's UUID kept as a string. FieldNames and Fields map the properties to column
' names.
Namespace EntityObjects
    Public Class CLS_gCFDIRelacionadoInfo

#Region " Campos "

        Private m_Id As Integer = 0
        Private m_OperacionId As Integer = 0
        ''' <summary>
        ''' Stored as a raw string, empty by default. No format check happens in this class.
        ''' </summary>
        Private m_UUID As String = String.Empty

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

        Public Property OperacionId() As Integer
            Get
                Return m_OperacionId
            End Get
            Set(ByVal Value As Integer)
                m_OperacionId = Value
            End Set
        End Property

        Public Property UUID() As String
            Get
                Return m_UUID
            End Get
            Set(ByVal Value As String)
                m_UUID = Value
            End Set
        End Property

#End Region 'Prpiedades

#Region " Definiciones "

        ''' <summary>
        ''' FieldNames.Id returns "num_doc", while Fields.ID is "NUM_DOC". The two differ only in
        ''' letter case.
        ''' </summary>
        Public Class FieldNames
            Public Overridable ReadOnly Property [Id]() As String
                Get
                    Return "num_doc"
                End Get
            End Property
            Public Overridable ReadOnly Property [OperacionId]() As String
                Get
                    Return "OperacionId"
                End Get
            End Property
            Public Overridable ReadOnly Property [UUID]() As String
                Get
                    Return "UUID"
                End Get
            End Property
        End Class

        Public Class [Fields]
            Public Const [ID] As String = "NUM_DOC"
            Public Const [OperacionId] As String = "OperacionId"
            Public Const [UUID] As String = "UUID"
        End Class

#End Region ' Definiciones

    End Class
End Namespace
