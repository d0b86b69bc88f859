' Holds the fields of one Rectificaciones record as sixteen independent read-write properties,
' each backed by a private field and returned exactly as stored, with no validation, conversion or
' change notification. A nested FieldNames class gives each property a text name, so code that
' fills or reads these objects by field name can use the constants instead of string literals.
' Nothing links the values to one another: setting one property never updates another, and no
' member checks that the current, earlier and original document values agree.
Namespace EntityObjects.DIOT
Public Class CLS_Rectificaciones_Info

#Region "Variables miembro"

    ''' <summary>
    ''' Until set, Integer and Double fields read 0, Date fields read Date.MinValue and String
    ''' fields read Nothing, so a caller cannot tell an unset value from a real zero or minimum
    ''' date.
    ''' </summary>
    Private _Id As Integer
    Private _Clave As String
    Private _Patente As String
    Private _Pedimento As String
    Private _SeccionAduanera As String
    Private _ClaveDocumento As String
    Private _FechaPago As Date
    ''' <summary>
    ''' PedimentoAnterior and PatenteAnterior are Double while Pedimento and Patente are String, so
    ''' an earlier value such as 0012 is held as 12 and loses its leading zeros; comparing a current
    ''' value with an earlier one needs a conversion first.
    ''' </summary>
    Private _PedimentoAnterior As Double
    Private _PatenteAnterior As Double
    Private _SeccionAduaneraAnterior As String
    Private _DocumentoAnterior As String
    Private _FechaOperacionAnterior As Date
    ''' <summary>
    ''' PedimentoOriginal is Double while PatenteAduanalOrig and SeccionAduaneraDespOrig beside it
    ''' are String, so the same leading-zero loss applies to this value only.
    ''' </summary>
    Private _PedimentoOriginal As Double
    Private _PatenteAduanalOrig As String
    Private _SeccionAduaneraDespOrig As String
    Private _FechaPagoReal As Date

#End Region

#Region "Propiedades"

    ''' <summary>
    ''' This property is named by FieldNames.Id as "Num_Doc", not "Id", so any lookup by the
    ''' property's own name will not find its field.
    ''' </summary>
    Public Property Id As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property

    Public Property Clave As String
        Get
            Return _Clave
        End Get
        Set(ByVal value As String)
            _Clave = value
        End Set
    End Property

    Public Property Patente As String
        Get
            Return _Patente
        End Get
        Set(ByVal value As String)
            _Patente = value
        End Set
    End Property

    Public Property Pedimento As String
        Get
            Return _Pedimento
        End Get
        Set(ByVal value As String)
            _Pedimento = value
        End Set
    End Property

    Public Property SeccionAduanera As String
        Get
            Return _SeccionAduanera
        End Get
        Set(ByVal value As String)
            _SeccionAduanera = value
        End Set
    End Property

    Public Property ClaveDocumento As String
        Get
            Return _ClaveDocumento
        End Get
        Set(ByVal value As String)
            _ClaveDocumento = value
        End Set
    End Property

    Public Property FechaPago As Date
        Get
            Return _FechaPago
        End Get
        Set(ByVal value As Date)
            _FechaPago = value
        End Set
    End Property

    Public Property PedimentoAnterior As Double
        Get
            Return _PedimentoAnterior
        End Get
        Set(ByVal value As Double)
            _PedimentoAnterior = value
        End Set
    End Property

    Public Property PatenteAnterior As Double
        Get
            Return _PatenteAnterior
        End Get
        Set(ByVal value As Double)
            _PatenteAnterior = value
        End Set
    End Property

    ''' <summary>
    ''' SeccionAduaneraAnterior and DocumentoAnterior stay String, unlike the two Double values
    ''' above, so their text, including leading zeros and empty strings, is kept exactly as given.
    ''' </summary>
    Public Property SeccionAduaneraAnterior As String
        Get
            Return _SeccionAduaneraAnterior
        End Get
        Set(ByVal value As String)
            _SeccionAduaneraAnterior = value
        End Set
    End Property

    Public Property DocumentoAnterior As String
        Get
            Return _DocumentoAnterior
        End Get
        Set(ByVal value As String)
            _DocumentoAnterior = value
        End Set
    End Property

    Public Property FechaOperacionAnterior As Date
        Get
            Return _FechaOperacionAnterior
        End Get
        Set(ByVal value As Date)
            _FechaOperacionAnterior = value
        End Set
    End Property
 
    Public Property PedimentoOriginal As Double
        Get
            Return _PedimentoOriginal
        End Get
        Set(ByVal value As Double)
            _PedimentoOriginal = value
        End Set
    End Property

    Public Property PatenteAduanalOrig As String
        Get
            Return _PatenteAduanalOrig
        End Get
        Set(ByVal value As String)
            _PatenteAduanalOrig = value
        End Set
    End Property


    Public Property SeccionAduaneraDespOrig As String
        Get
            Return _SeccionAduaneraDespOrig
        End Get
        Set(ByVal value As String)
            _SeccionAduaneraDespOrig = value
        End Set
    End Property


    Public Property FechaPagoReal As Date
        Get
            Return _FechaPagoReal
        End Get
        Set(ByVal value As Date)
            _FechaPagoReal = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' The constants are compile-time strings copied into each caller when it is compiled, so a
    ''' changed value only reaches callers that are rebuilt.
    ''' </summary>
    Public Class FieldNames
        ''' <summary>
        ''' Id is the only entry whose text differs from its property name; code that matches
        ''' properties to fields by name alone would miss it.
        ''' </summary>
        Public Const Id As String = "Num_Doc"
        Public Const Clave As String = "Clave"
        Public Const Patente As String = "Patente"
        Public Const Pedimento As String = "Pedimento"
        Public Const SeccionAduanera As String = "SeccionAduanera"
        Public Const ClaveDocumento As String = "ClaveDocumento"
        Public Const FechaPago As String = "FechaPago"
        Public Const PedimentoAnterior As String = "PedimentoAnterior"
        Public Const PatenteAnterior As String = "PatenteAnterior"
        Public Const SeccionAduaneraAnterior As String = "SeccionAduaneraAnterior"
        Public Const DocumentoAnterior As String = "DocumentoAnterior"
        Public Const FechaOperacionAnterior As String = "FechaOperacionAnterior"
        Public Const PedimentoOriginal As String = "PedimentoOriginal"
        Public Const PatenteAduanalOrig As String = "PatenteAduanalOrig"
        Public Const SeccionAduaneraDespOrig As String = "SeccionAduaneraDespOrig"
        Public Const FechaPagoReal As String = "FechaPagoReal"
    End Class

End Class

End Namespace
