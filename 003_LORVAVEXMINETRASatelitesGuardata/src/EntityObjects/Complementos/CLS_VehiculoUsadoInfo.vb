' Holds the data for a used-vehicle transaction: acquisition and sale amounts, vehicle
' identifiers, a value, and customs entry details. It also carries three operation ids that point
' to other records. Every property is a plain stored field with a default, so a new instance has a
' value everywhere: Version is 1.0, amounts are zero, text is empty and AduanaFecha is the time
' the instance was created. The nested Fields class gives the name each property maps to. Several
' of those names differ from the property names in case or wording.
Imports System.Xml.Serialization

Namespace EntityObjects.Complementos
    Public Class CLS_VehiculoUsadoInfo

#Region "PROPIEDADES"

        Private _id As Integer = 0
        Public Property Id() As Integer
            Get
                Return _id
            End Get
            Set(ByVal value As Integer)
                _id = value
            End Set
        End Property
        ''' <summary>
        ''' Version starts as the text 1.0 and stays a string, so it keeps that exact form when
        ''' written out. Nothing in this class checks or changes it.
        ''' </summary>
        Private _version As String = "1.0"
        Public Property Version() As String
            Get
                Return _version
            End Get
            Set(ByVal value As String)
                _version = value
            End Set
        End Property
        ''' <summary>
        ''' The acquisition and sale amounts use Decimal, so base-ten values such as 150000.50 are
        ''' held exactly, unlike the Double amounts in the voucher classes.
        ''' </summary>
        Private _montoAdquisicion As Decimal = 0
        Public Property MontoAdquisicion() As Decimal
            Get
                Return _montoAdquisicion
            End Get
            Set(ByVal value As Decimal)
                _montoAdquisicion = value
            End Set
        End Property
        Private _montoEnajenacion As Decimal = 0
        Public Property MontoEnajenacion() As Decimal
            Get
                Return _montoEnajenacion
            End Get
            Set(ByVal value As Decimal)
                _montoEnajenacion = value
            End Set
        End Property
        Private _claveVehicular As String = String.Empty
        Public Property ClaveVehicular() As String
            Get
                Return _claveVehicular
            End Get
            Set(ByVal value As String)
                _claveVehicular = value
            End Set
        End Property

        Private _marca As String = String.Empty
        Public Property Marca() As String
            Get
                Return _marca
            End Get
            Set(ByVal value As String)
                _marca = value
            End Set
        End Property

        Private _tipo As String = String.Empty
        Public Property Tipo() As String
            Get
                Return _tipo
            End Get
            Set(ByVal value As String)
                _tipo = value
            End Set
        End Property

        Private _modelo As String = String.Empty
        Public Property Modelo() As String
            Get
                Return _modelo
            End Get
            Set(ByVal value As String)
                _modelo = value
            End Set
        End Property

        Private _numeroMotor As String = String.Empty
        Public Property NumeroMotor() As String
            Get
                Return _numeroMotor
            End Get
            Set(ByVal value As String)
                _numeroMotor = value
            End Set
        End Property

        Private _numeroSerie As String = String.Empty
        Public Property NumeroSerie() As String
            Get
                Return _numeroSerie
            End Get
            Set(ByVal value As String)
                _numeroSerie = value
            End Set
        End Property

        ''' <summary>
        ''' NIV is stored exactly as given; nothing here checks its length or characters.
        ''' </summary>
        Private _niv As String = String.Empty
        Public Property NIV() As String
            Get
                Return _niv
            End Get
            Set(ByVal value As String)
                _niv = value
            End Set
        End Property

        ''' <summary>
        ''' Valor is a third Decimal amount, separate from the two Monto properties; nothing here
        ''' derives it from them or compares them.
        ''' </summary>
        Private _valor As Decimal = 0
        Public Property Valor() As Decimal
            Get
                Return _valor
            End Get
            Set(ByVal value As Decimal)
                _valor = value
            End Set
        End Property

        Private _aduanaNumero As String = String.Empty
        Public Property AduanaNumero() As String
            Get
                Return _aduanaNumero
            End Get
            Set(ByVal value As String)
                _aduanaNumero = value
            End Set
        End Property

        ''' <summary>
        ''' The Now default is evaluated for each instance when it is constructed, so an object
        ''' whose customs date is never set holds its creation time rather than an empty date. For
        ''' example, two objects built a minute apart hold dates a minute apart.
        ''' </summary>
        Private _aduanaFecha As Date = Now
        Public Property AduanaFecha() As Date
            Get
                Return _aduanaFecha
            End Get
            Set(ByVal value As Date)
                _aduanaFecha = value
            End Set
        End Property

        Private _aduana As String = String.Empty
        Public Property Aduana() As String
            Get
                Return _aduana
            End Get
            Set(ByVal value As String)
                _aduana = value
            End Set
        End Property

        ''' <summary>
        ''' Three separate operation ids are kept and each is set on its own; each stays at zero
        ''' until a caller assigns it.
        ''' </summary>
        Private _operacion_id As Integer = 0
        Public Property OperacionId() As Integer
            Get
                Return _operacion_id
            End Get
            Set(ByVal value As Integer)
                _operacion_id = value
            End Set
        End Property

        Private _operacion_book_id As Integer = 0
        Public Property OperacionBookId() As Integer
            Get
                Return _operacion_book_id
            End Get
            Set(ByVal value As Integer)
                _operacion_book_id = value
            End Set
        End Property

        Private _operacion_generic_id As Integer = 0
        Public Property OperacionGenericId() As Integer
            Get
                Return _operacion_generic_id
            End Get
            Set(ByVal value As Integer)
                _operacion_generic_id = value
            End Set
        End Property
#End Region
        Public Class Fields
            ''' <summary>
            ''' ID maps to NUM_DOC, the same key name used by CLS_Retencion and CLS_Traslado.
            ''' </summary>
            Public Const ID As String = "NUM_DOC"
            Public Const Version As String = "Version"
            ''' <summary>
            ''' Most names here start in lower case, such as montoAdquisicion and marca, while the
            ''' properties are Pascal case. A case-sensitive match by these names depends on that
            ''' exact spelling.
            ''' </summary>
            Public Const MontoAdquisicion As String = "montoAdquisicion"
            Public Const MontoEnajenacion As String = "montoEnajenacion"
            Public Const ClaveVehicular As String = "claveVehicular"
            Public Const Marca As String = "marca"
            Public Const Tipo As String = "tipo"
            Public Const Modelo As String = "modelo"
            ''' <summary>
            ''' The constants NoMotor and NoSerie stand for NumeroMotor and NumeroSerie, but their
            ''' values use the full wording numeroMotor and numeroSerie.
            ''' </summary>
            Public Const NoMotor As String = "numeroMotor"
            Public Const NoSerie As String = "numeroSerie"
            Public Const NIV As String = "NIV"
            Public Const Valor As String = "valor"
            Public Const OperacionId As String = "OperacionId"
            Public Const OperacionBookId As String = "OperacionBookId"
            Public Const OperacionGenericId As String = "OperacionGenericId"
            Public Const AduanaNumero As String = "aduanaNumero"
            Public Const AduanaFecha As String = "aduanaFecha"
            Public Const Aduana As String = "aduana"
        End Class
    End Class
End Namespace
