' Stores one record of eleven text values and an integer Id as a plain data object, with a nested
' class of string constants that name its members. The constructor sets every string member to
' String.Empty and leaves Id at 0. Each property below just reads or writes its backing field with
' no checks, so callers can assign values in any order.
Namespace EntityObjects
Public Class CLS_DeliveryInfo
    ''' <summary>
    ''' These are the key strings for the record's members. Every value equals its constant's name
    ''' except Id, whose key is "num_doc", so code that looks up the Id entry by name must use this
    ''' constant rather than "Id".
    ''' </summary>
    Public Class FieldName
        Public Const Id As String = "num_doc"
        Public Const RFC As String = "RFC"
        Public Const Clave As String = "Clave"
        Public Const NombreSucursal As String = "NombreSucursal"
        Public Const Calle As String = "Calle"
        Public Const NumeroExterior As String = "NumeroExterior"
        Public Const NumeroInterior As String = "NumeroInterior"

        Public Const Colonia As String = "Colonia"
        Public Const CodigoPostal As String = "CodigoPostal"
        Public Const Ciudad As String = "Ciudad"
        Public Const Estado As String = "Estado"
        Public Const Pais As String = "Pais"
    End Class

    ''' <summary>
    ''' The constructor does not set this, so a new instance reports Id = 0 until a caller assigns
    ''' one.
    ''' </summary>
    Private _id As Integer
    Private _RFC As String
    Private _clave As String
    Private _nombreSucursal As String
    Private _calle As String
    Private _numeroExterior As String
    Private _numeroInterior As String
    Private _colonia As String
    Private _codigoPostal As String
    Private _ciudad As String
    Private _estado As String
    Private _pais As String
    ''' <summary>
    ''' Because every string starts at String.Empty, no string getter on a freshly built instance
    ''' returns Nothing; only an explicit assignment of Nothing can bring one back.
    ''' </summary>
    Public Sub New()
        _calle = String.Empty
        _ciudad = String.Empty
        _clave = String.Empty
        _codigoPostal = String.Empty
        _colonia = String.Empty
        _estado = String.Empty
        _nombreSucursal = String.Empty
        _numeroExterior = String.Empty
        _numeroInterior = String.Empty
        _pais = String.Empty
        _RFC = String.Empty
    End Sub

    Public Property Id As Integer
        Get
            Return _id
        End Get
        Set(value As Integer)
            _id = value
        End Set
    End Property
    Public Property RFC As String
        Get
            Return _RFC
        End Get
        Set(value As String)
            _RFC = value
        End Set
    End Property
    Public Property Clave As String
        Get
            Return _clave
        End Get
        Set(value As String)
            _clave = value
        End Set
    End Property
    Public Property NombreSucursal As String
        Get
            Return _nombreSucursal
        End Get
        Set(value As String)
            _nombreSucursal = value
        End Set
    End Property
    Public Property Calle As String
        Get
            Return _calle
        End Get
        Set(value As String)
            _calle = value
        End Set
    End Property
    ''' <summary>
    ''' Street numbers are text, so values such as "12-B" fit without conversion.
    ''' </summary>
    Public Property NumeroExterior As String
        Get
            Return _numeroExterior
        End Get
        Set(value As String)
            _numeroExterior = value
        End Set
    End Property
    Public Property NumeroInterior As String
        Get
            Return _numeroInterior
        End Get
        Set(value As String)
            _numeroInterior = value
        End Set
    End Property
    Public Property Colonia As String
        Get
            Return _colonia
        End Get
        Set(value As String)
            _colonia = value
        End Set
    End Property
    ''' <summary>
    ''' This is kept as text so a leading zero survives: "01000" is stored and returned as "01000",
    ''' where an Integer would give 1000.
    ''' </summary>
    Public Property CodigoPostal As String
        Get
            Return _codigoPostal
        End Get
        Set(value As String)
            _codigoPostal = value
        End Set
    End Property
    Public Property Ciudad As String
        Get
            Return _ciudad
        End Get
        Set(value As String)
            _ciudad = value
        End Set
    End Property
    Public Property Estado As String
        Get
            Return _estado
        End Get
        Set(value As String)
            _estado = value
        End Set
    End Property
    Public Property Pais As String
        Get
            Return _pais
        End Get
        Set(value As String)
            _pais = value
        End Set
    End Property
End Class
End Namespace
