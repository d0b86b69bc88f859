' Holds one withholding-tax line as plain data: an id, the tax code and amount as strings, and the
' id of the operation it belongs to. The nested FieldNames and Fields classes map each property to
' a column name. FieldNames does it through overridable instance properties that a subclass can
' replace, and Fields through constants that need no instance.
Namespace EntityObjects
    Public Class CLS_Retencion
#Region " Campos "

        Private m_Id As Integer = 0
        Private m_Impuesto As String = String.Empty
        ''' <summary>
        ''' Importe is a String, so any numeric parsing or formatting is left to whoever reads or
        ''' writes it. It starts empty, not "0".
        ''' </summary>
        Private m_Importe As String = String.Empty
        Private m_OperacionId As Integer = 0

#End Region 'Campos

#Region " Properites "

        Public Property Id() As Integer
            Get
                Return m_Id
            End Get
            Set(ByVal Value As Integer)
                m_Id = Value
            End Set
        End Property

        Public Property Impuesto() As String
            Get
                Return m_Impuesto
            End Get
            Set(ByVal Value As String)
                m_Impuesto = Value
            End Set
        End Property

        Public Property Importe() As String
            Get
                Return m_Importe
            End Get
            Set(ByVal Value As String)
                m_Importe = Value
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

#End Region

#Region " Definiciones "

        ''' <summary>
        ''' Gives the same names as Fields, but through instance properties, so a derived class can
        ''' override one column name without touching the rest.
        ''' </summary>
        Public Class FieldNames
            Public Overridable ReadOnly Property [ID]() As String
                Get
                    Return "NUM_DOC"
                End Get
            End Property
            Public Overridable ReadOnly Property [Impuesto]() As String
                Get
                    Return "Impuesto"
                End Get
            End Property
            Public Overridable ReadOnly Property [Importe]() As String
                Get
                    Return "Importe"
                End Get
            End Property
            Public Overridable ReadOnly Property [OperacionId]() As String
                Get
                    Return "OperacionId"
                End Get
            End Property
        End Class

        Public Class [Fields]
            ''' <summary>
            ''' The Id property maps to the "NUM_DOC" column. The other three constants match their
            ''' property names exactly.
            ''' </summary>
            Public Const [ID] As String = "NUM_DOC"
            Public Const [Impuesto] As String = "Impuesto"
            Public Const [Importe] As String = "Importe"
            Public Const [OperacionId] As String = "OperacionId"
        End Class
#End Region ' Definiciones

    End Class
End Namespace
