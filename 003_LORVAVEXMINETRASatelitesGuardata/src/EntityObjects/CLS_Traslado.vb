' Holds one transferred-tax line as plain data: tax code, factor type, rate or fee, and amount,
' all as strings, plus its own id and the id of the parent operation. FieldNames and Fields both
' give the column name for each property. FieldNames uses overridable instance properties, and
' Fields uses constants usable without an instance.
Namespace EntityObjects
    Public Class CLS_Traslado
#Region " Campos "

        Private m_Id As Integer = 0
        Private m_Impuesto As String = String.Empty
        Private m_TipoFactor As String = String.Empty
        ''' <summary>
        ''' TasaOCuota and Importe are stored as strings, so callers must parse them and choose
        ''' their format. Both start empty, not "0".
        ''' </summary>
        Private m_TasaOCuota As String = String.Empty
        Private m_Importe As String = String.Empty
        ''' <summary>
        ''' Links this tax line to its parent operation and stays 0 until assigned.
        ''' </summary>
        Private m_OperacionId As Integer = 0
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

        Public Property Impuesto() As String
            Get
                Return m_Impuesto
            End Get
            Set(ByVal Value As String)
                m_Impuesto = Value
            End Set
        End Property
        Public Property TipoFactor() As String
            Get
                Return m_TipoFactor
            End Get
            Set(ByVal Value As String)
                m_TipoFactor = Value
            End Set
        End Property
        Public Property TasaOCuota() As String
            Get
                Return m_TasaOCuota
            End Get
            Set(ByVal Value As String)
                m_TasaOCuota = Value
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
#End Region 'Prpiedades

#Region " Definiciones "

        ''' <summary>
        ''' In both FieldNames and Fields, Id resolves to "NUM_DOC" while every other entry equals
        ''' its property name. A new column has to be added to both classes, or lookups through one
        ''' of them will miss it.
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
            Public Overridable ReadOnly Property [TipoFactor]() As String
                Get
                    Return "TipoFactor"
                End Get
            End Property
            Public Overridable ReadOnly Property [TasaOCuota]() As String
                Get
                    Return "TasaOCuota"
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

        ''' <summary>
        ''' Constants, unlike the FieldNames properties, can appear in Select Case labels, attribute
        ''' arguments and other constant expressions.
        ''' </summary>
        Public Class [Fields]
            Public Const [ID] As String = "NUM_DOC"
            Public Const [Impuesto] As String = "Impuesto"
            Public Const [TipoFactor] As String = "TipoFactor"
            Public Const [TasaOCuota] As String = "TasaOCuota"
            Public Const [Importe] As String = "Importe"
            Public Const [OperacionId] As String = "OperacionId"
        End Class

#End Region ' Definiciones

    End Class
End Namespace
