' Stores one record of ten text values and two integers, with two nested classes that spell out
' the same twelve key strings in two forms. Fields offers them as constants, usable wherever a
' compile-time value is needed. FieldNames offers them as overridable instance properties, so a
' derived class can replace individual keys. Every backing field is initialized at its
' declaration, and each property only passes its value through.
Namespace EntityObjects
Public Class CLS_DoctoRelacionado

    ''' <summary>
    ''' An instance is needed to read a key here. These strings must match those in Fields below,
    ''' because nothing ties the two lists together, and editing one alone leaves them disagreeing.
    ''' </summary>
    Public Class FieldNames

        ''' <summary>
        ''' This returns "NUM_DOC" in upper case, unlike the "num_doc" key used by CLS_DeliveryInfo,
        ''' so a case-sensitive comparison treats the two as different names.
        ''' </summary>
        Public Overridable ReadOnly Property ID() As String
            Get
                Return "NUM_DOC"
            End Get
        End Property
        Public Overridable ReadOnly Property IdDocumento() As String
            Get
                Return "IdDocumento"
            End Get
        End Property
        Public Overridable ReadOnly Property Serie() As String
            Get
                Return "Serie"
            End Get
        End Property

        Public Overridable ReadOnly Property Folio() As String
            Get
                Return "Folio"
            End Get
        End Property

        Public Overridable ReadOnly Property MonedaDR() As String
            Get
                Return "MonedaDR"
            End Get
        End Property

        Public Overridable ReadOnly Property TipoCambioDR() As String
            Get
                Return "TipoCambioDR"
            End Get
        End Property

        Public Overridable ReadOnly Property MetodoDePagoDR() As String
            Get
                Return "MetodoDePagoDR"
            End Get
        End Property

        Public Overridable ReadOnly Property NumParcialidad() As String
            Get
                Return "NumParcialidad"
            End Get
        End Property

        Public Overridable ReadOnly Property ImpSaldoAnt() As String
            Get
                Return "ImpSaldoAnt"
            End Get
        End Property

        Public Overridable ReadOnly Property ImpPagado() As String
            Get
                Return "ImpPagado"
            End Get
        End Property

        Public Overridable ReadOnly Property ImpSaldoInsoluto() As String
            Get
                Return "ImpSaldoInsoluto"
            End Get
        End Property

        Public Overridable ReadOnly Property OperacionId() As String
            Get
                Return "OperacionId"
            End Get
        End Property


    End Class

    ''' <summary>
    ''' Const members are copied into calling code at compile time, so assemblies built against an
    ''' older value keep that value until rebuilt; they can also serve as Select Case labels.
    ''' </summary>
    Public Class Fields
        Public Const ID As String = "NUM_DOC"
        Public Const IdDocumento As String = "IdDocumento"
        Public Const Serie As String = "Serie"
        Public Const Folio As String = "Folio"
        Public Const MonedaDR As String = "MonedaDR"
        Public Const TipoCambioDR As String = "TipoCambioDR"
        Public Const MetodoDePagoDR As String = "MetodoDePagoDR"
        Public Const NumParcialidad As String = "NumParcialidad"
        Public Const ImpSaldoAnt As String = "ImpSaldoAnt"
        Public Const ImpPagado As String = "ImpPagado"
        Public Const ImpSaldoInsoluto As String = "ImpSaldoInsoluto"
        Public Const OperacionId As String = "OperacionId"
    End Class

    ''' <summary>
    ''' Declaration defaults stand in for a constructor: a new instance has both integers at 0 and
    ''' every string at String.Empty.
    ''' </summary>
    Private _id As Integer = 0
    Private _IdDocumento As String = String.Empty
    Private _serie As String = String.Empty
    Private _folio As String = String.Empty
    Private _monedaDR As String = String.Empty
    ''' <summary>
    ''' The exchange rate and the amounts below are held as text, so this class does no parsing or
    ''' rounding; "1500.50" is returned exactly as assigned, trailing zero included.
    ''' </summary>
    Private _tipocambioDR As String = String.Empty
    Private _metodoDePagoDR As String = String.Empty
    ''' <summary>
    ''' This is also text, so a value like "1" is never checked to be numeric or positive.
    ''' </summary>
    Private _numParcialidad As String = String.Empty
    Private _impsaldoant As String = String.Empty
    Private _imppagado As String = String.Empty
    Private _imp_saldo_insoluto As String = String.Empty
    Private _operacion_id As Integer = 0

    Public Property Id As Integer
        Get
            Return _id
        End Get
        Set(ByVal value As Integer)
            _id = value
        End Set
    End Property
    Public Property IdDocumento As String
        Get
            Return _IdDocumento
        End Get
        Set(ByVal value As String)
            _IdDocumento = value
        End Set
    End Property
    Public Property Serie As String
        Get
            Return _serie
        End Get
        Set(ByVal value As String)
            _serie = value
        End Set
    End Property
    Public Property Folio As String
        Get
            Return _folio
        End Get
        Set(ByVal value As String)
            _folio = value
        End Set
    End Property
    Public Property MonedaDR() As String
        Get
            Return _monedaDR
        End Get
        Set(ByVal value As String)
            _monedaDR = value
        End Set
    End Property
    Public Property TipoCambioDR() As String
        Get
            Return _tipocambioDR
        End Get
        Set(ByVal value As String)
            _tipocambioDR = value
        End Set
    End Property
    Public Property MetodoDePagoDR() As String
        Get
            Return _metodoDePagoDR
        End Get
        Set(ByVal value As String)
            _metodoDePagoDR = value
        End Set
    End Property
    Public Property NumParcialidad() As String
        Get
            Return _numParcialidad
        End Get
        Set(ByVal value As String)
            _numParcialidad = value
        End Set
    End Property
    Public Property ImpSaldoAnt() As String
        Get
            Return _impsaldoant
        End Get
        Set(ByVal value As String)
            _impsaldoant = value
        End Set
    End Property
    Public Property ImpPagado() As String
        Get
            Return _imppagado
        End Get
        Set(ByVal value As String)
            _imppagado = value
        End Set
    End Property
    Public Property ImpSaldoInsoluto() As String
        Get
            Return _imp_saldo_insoluto
        End Get
        Set(ByVal value As String)
            _imp_saldo_insoluto = value
        End Set
    End Property
    ''' <summary>
    ''' This is typed Integer while most members are String. Assigning it from text relies on
    ''' implicit conversion, which throws on non-numeric text under Option Strict Off and does not
    ''' compile under Option Strict On.
    ''' </summary>
    Public Property OperacionId As Integer
        Get
            Return _operacion_id
        End Get
        Set(ByVal value As Integer)
            _operacion_id = value
        End Set
    End Property
End Class
End Namespace
