' Holds the header of a voucher record: version, operation type, employer registration, account
' number, total and UUID. Its Detalle list carries the CLS_ValesDeDespensaDET_Info rows. The
' header and the rows are linked only through that list. Nothing here checks that total equals the
' sum of the rows' importe values. FieldNames names only the scalar properties.
Namespace EntityObjects.Complementos
    Public Class CLS_ValesDeDespensa_Info
#Region "PROPIEDADES"
        Private _id As Integer
        Public Property Id() As Integer
            Get
                Return _id
            End Get
            Set(value As Integer)
                _id = value
            End Set
        End Property
        ''' <summary>
        ''' version is a Double, so a value written as the text 1.0 is stored as the number 1 and
        ''' loses its trailing zero when converted back to a string.
        ''' </summary>
        Private _version As Double
        Public Property version() As Double
            Get
                Return _version
            End Get
            Set(value As Double)
                _version = value
            End Set
        End Property
        Private _tipoOperacion As String
        Public Property tipoOperacion() As String
            Get
                Return _tipoOperacion
            End Get
            Set(value As String)
                _tipoOperacion = value
            End Set
        End Property
        Private _registroPatronal As String
        Public Property registroPatronal() As String
            Get
                Return _registroPatronal
            End Get
            Set(value As String)
                _registroPatronal = value
            End Set
        End Property
        Private _numeroDeCuenta As String
        Public Property numeroDeCuenta() As String
            Get
                Return _numeroDeCuenta
            End Get
            Set(value As String)
                _numeroDeCuenta = value
            End Set
        End Property
        Private _total As Double
        Public Property total() As Double
            Get
                Return _total
            End Get
            Set(value As Double)
                _total = value
            End Set
        End Property
        Private _UUID As String
        Public Property UUID() As String
            Get
                Return _UUID
            End Get
            Set(value As String)
                _UUID = value
            End Set
        End Property
        ''' <summary>
        ''' The list is never created in this class, so Detalle is Nothing until a caller assigns
        ''' one; calling Add on it before that throws NullReferenceException.
        ''' </summary>
        Private _detalle As List(Of CLS_ValesDeDespensaDET_Info)
        Public Property Detalle() As List(Of CLS_ValesDeDespensaDET_Info)
            Get
                Return _detalle
            End Get
            Set(value As List(Of CLS_ValesDeDespensaDET_Info))
                _detalle = value
            End Set
        End Property
#End Region
        ''' <summary>
        ''' No constant covers Detalle; only the single-value properties have names here.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const version As String = "version"
            Public Const tipoOperacion As String = "tipoOperacion"
            Public Const registroPatronal As String = "registroPatronal"
            Public Const numeroDeCuenta As String = "numeroDeCuenta"
            Public Const total As String = "total"
            Public Const UUID As String = "UUID"
        End Class
    End Class
End Namespace
