' Holds one TasasPedimento record as ten read-write properties over private fields, each returned
' as stored with no checks. It carries the same identifying text fields and rate fields as
' CLS_TasasNivelPartida_Info, but it has no Fraccion or SecuenciaFraccion and adds a numeric
' TipoPedimento. FieldNames gives each property a text name for code that maps fields by name.
Namespace EntityObjects.DIOT
Public Class CLS_TasasPedimento_Info

#Region "Variables miembro"


    Private _Id As Integer
    Private _Clave As String
    Private _Patente As String
    Private _Pedimento As String
    Private _SeccionAduanera As String
    ''' <summary>
    ''' This is held as Double, so a code read from text as "03" is stored as 3; matching it against
    ''' text values needs a conversion.
    ''' </summary>
    Private _ClaveContribucion As Double
    Private _TasaContribucion As Double
    Private _TipoTasa As Double
    Private _TipoPedimento As Double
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

    ''' <summary>
    ''' Left unset, this reads 0, which cannot be told apart from a stored 0.
    ''' </summary>
    Public Property TipoPedimento As Double
        Get
            Return _TipoPedimento
        End Get
        Set(ByVal value As Double)
            _TipoPedimento = value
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
        ''' Id maps to "Num_Doc". TipoPedimento has no entry in
        ''' CLS_TasasNivelPartida_Info.FieldNames, so code that shares one field mapping across both
        ''' classes must handle it separately.
        ''' </summary>
        Public Const Id As String = "Num_Doc"
        Public Const Clave As String = "Clave"
        Public Const Patente As String = "Patente"
        Public Const Pedimento As String = "Pedimento"
        Public Const SeccionAduanera As String = "SeccionAduanera"
        Public Const ClaveContribucion As String = "ClaveContribucion"
        Public Const TasaContribucion As String = "TasaContribucion"
        Public Const TipoTasa As String = "TipoTasa"
        Public Const TipoPedimento As String = "TipoPedimento"
        Public Const FechaPagoReal As String = "FechaPagoReal"
    End Class

End Class
End Namespace
