' Holds one TasasNivelPartida record as eleven read-write properties over private fields, each
' returned unchanged, with no validation or derived values. A record pairs the identifying text
' fields Clave, Patente, Pedimento, SeccionAduanera and Fraccion with the numeric fields
' SecuenciaFraccion, ClaveContribucion, TasaContribucion and TipoTasa, plus FechaPagoReal. The
' nested FieldNames class names each property as text for code that fills these objects field by
' field.
Namespace EntityObjects.DIOT
Public Class CLS_TasasNivelPartida_Info

#Region "Variables miembro"


    Private _Id As Integer
    Private _Clave As String
    Private _Patente As String
    Private _Pedimento As String
    Private _SeccionAduanera As String
    ''' <summary>
    ''' Fraccion is a String, so leading zeros and separators are kept exactly as given, whereas the
    ''' SecuenciaFraccion next to it is numeric.
    ''' </summary>
    Private _Fraccion As String
    Private _SecuenciaFraccion As Double
    Private _ClaveContribucion As Double
    ''' <summary>
    ''' The rate is stored exactly as given, and nothing here reads TipoTasa to interpret it or
    ''' checks it against a range, so a value of 16 and a value of 0.16 are both accepted unchanged.
    ''' </summary>
    Private _TasaContribucion As Double
    Private _TipoTasa As Double
    ''' <summary>
    ''' Left unset, FechaPagoReal reads Date.MinValue rather than Nothing, because Date is a value
    ''' type.
    ''' </summary>
    Private _FechaPagoReal As Date

#End Region

#Region "Propiedades"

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

    Public Property Fraccion As String
        Get
            Return _Fraccion
        End Get
        Set(ByVal value As String)
            _Fraccion = value
        End Set
    End Property

    Public Property SecuenciaFraccion As Double
        Get
            Return _SecuenciaFraccion
        End Get
        Set(ByVal value As Double)
            _SecuenciaFraccion = value
        End Set
    End Property

    Public Property ClaveContribucion As Double
        Get
            Return _ClaveContribucion
        End Get
        Set(ByVal value As Double)
            _ClaveContribucion = value
        End Set
    End Property

    Public Property TasaContribucion As Double
        Get
            Return _TasaContribucion
        End Get
        Set(ByVal value As Double)
            _TasaContribucion = value
        End Set
    End Property

    Public Property TipoTasa As Double
        Get
            Return _TipoTasa
        End Get
        Set(ByVal value As Double)
            _TipoTasa = value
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

    Public Class FieldNames
        ''' <summary>
        ''' Id maps to "Num_Doc"; every other constant repeats its property name, so Fraccion and
        ''' SecuenciaFraccion have entries of their own.
        ''' </summary>
        Public Const Id As String = "Num_Doc"
        Public Const Clave As String = "Clave"
        Public Const Patente As String = "Patente"
        Public Const Pedimento As String = "Pedimento"
        Public Const SeccionAduanera As String = "SeccionAduanera"
        Public Const Fraccion As String = "Fraccion"
        Public Const SecuenciaFraccion As String = "SecuenciaFraccion"
        Public Const ClaveContribucion As String = "ClaveContribucion"
        Public Const TasaContribucion As String = "TasaContribucion"
        Public Const TipoTasa As String = "TipoTasa"
        Public Const FechaPagoReal As String = "FechaPagoReal"
    End Class

End Class
End Namespace
