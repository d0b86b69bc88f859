' Payment-complement record holding an Id, a version string, a list of CLS_Pago entries and three
' operation identifiers. Like the other entity classes, it publishes its stored field names twice:
' as overridable properties on FieldNames and as constants on Fields. Id maps to the name
' "NUM_DOC" rather than "Id", so any code that works by field name must use that string.
Namespace EntityObjects
Public Class CLS_ComplementosPagosInfo

#Region "Fields"

    Private m_ID As Integer = 0
    ''' <summary>
    ''' Version reads "1.0" unless a caller assigns another value.
    ''' </summary>
    Private m_Version As String = "1.0"
    ''' <summary>
    ''' The list starts empty rather than Nothing, so a caller can Add payments to a new instance
    ''' right away; the setter replaces the whole list reference and will accept Nothing.
    ''' </summary>
    Private m_Pagos As List(Of CLS_Pago) = New List(Of CLS_Pago)
    Private m_OperacionId As Integer = 0
    Private m_OperacionBookId As Integer = 0
    Private m_OperacionGenericId As Integer = 0

#End Region

#Region "Properties"


    Public Property Id() As Integer
        Get
            Return m_ID
        End Get
        Set(value As Integer)
            m_ID = value
        End Set
    End Property

    Public Property Version() As String
        Get
            Return m_Version
        End Get
        Set(value As String)
            m_Version = value
        End Set
    End Property

    Public Property Pagos() As List(Of CLS_Pago)
        Get
            Return m_Pagos
        End Get
        Set(value As List(Of CLS_Pago))
            m_Pagos = value
        End Set
    End Property

    Public Property OperacionId() As Integer
        Get
            Return m_OperacionId
        End Get
        Set(value As Integer)
            m_OperacionId = value
        End Set
    End Property

    Public Property OperacionBookId() As Integer
        Get
            Return m_OperacionBookId
        End Get
        Set(value As Integer)
            m_OperacionBookId = value
        End Set
    End Property
    Public Property OperacionGenericId() As Integer
        Get
            Return m_OperacionGenericId
        End Get
        Set(value As Integer)
            m_OperacionGenericId = value
        End Set
    End Property
#End Region
#Region "FieldNames"
    ''' <summary>
    ''' Pagos has no entry here or in Fields, so the payment list has no field name of its own.
    ''' </summary>
    Public Class FieldNames

        Public Overridable ReadOnly Property Id() As String
            Get
                ' Must stay equal to Fields.ID, which also maps Id to "NUM_DOC".
                Return "NUM_DOC"
            End Get
        End Property

        Public Overridable ReadOnly Property Version() As String
            Get
                Return "Version"
            End Get
        End Property


        Public Overridable ReadOnly Property OperacionId() As String
            Get
                Return "OperacionId"
            End Get
        End Property

        Public Overridable ReadOnly Property OperacionBookId() As String
            Get
                Return "OperacionBookId"
            End Get
        End Property
        Public Overridable ReadOnly Property OperacionGenericId() As String
            Get
                Return "OperacionGenericId"
            End Get
        End Property

    End Class
#End Region

#Region "Fields NEW"
    Public Class Fields
        ''' <summary>
        ''' The constant is spelled ID while the property is Id; Visual Basic ignores case, so both
        ''' name the same field.
        ''' </summary>
        Public Const ID As String = "NUM_DOC"
        Public Const Version As String = "Version"

        Public Const OperacionId As String = "OperacionId"
        Public Const OperacionBookId As String = "OperacionBookId"
        Public Const OperacionGenericId As String = "OperacionGenericId"
    End Class
#End Region

End Class
End Namespace
