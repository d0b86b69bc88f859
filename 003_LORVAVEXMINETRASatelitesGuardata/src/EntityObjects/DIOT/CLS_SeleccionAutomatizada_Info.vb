' Holds one SeleccionAutomatizada record as twelve read-write properties over private fields, each
' returned exactly as stored with no parsing or validation. The identifying values Clave, Patente,
' Pedimento, SeccionAduanera and ClaveDocumento are text. ConsecutivoRemesa, NumeroSeleccion,
' SemaforoFiscal and TipoOperacion are Double. The selection moment is split between a Date and a
' String. The nested FieldNames class gives each property a text name for code that reads or
' writes these objects by field name.
Namespace EntityObjects.DIOT
Public Class CLS_SeleccionAutomatizada_Info

#Region "Variables miembro"


    Private _Id As Integer
    Private _Clave As String
    Private _Patente As String
    Private _Pedimento As String
    Private _SeccionAduanera As String
    ''' <summary>
    ''' Because this is held as Double, a whole number such as 3 equals 3.0 and prints as "3" with
    ''' default formatting, but any fractional part assigned is kept as is, since no rounding or
    ''' range check is applied.
    ''' </summary>
    Private _ConsecutivoRemesa As Double
    Private _NumeroSeleccion As Double
    ''' <summary>
    ''' FechaSeleccion and HoraSeleccion are separate fields; nothing combines them or checks that
    ''' they agree, so code reading the Date alone sees only whatever time component the caller put
    ''' into it.
    ''' </summary>
    Private _FechaSeleccion As Date
    Private _HoraSeleccion As String
    ''' <summary>
    ''' SemaforoFiscal is numeric, so code testing it against particular values must compare
    ''' numbers, not text; the class sets no allowed range.
    ''' </summary>
    Private _SemaforoFiscal As Double
    Private _ClaveDocumento As String
    Private _TipoOperacion As Double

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

    Public Property ConsecutivoRemesa As Double
        Get
            Return _ConsecutivoRemesa
        End Get
        Set(ByVal value As Double)
            _ConsecutivoRemesa = value
        End Set
    End Property

    Public Property NumeroSeleccion As Double
        Get
            Return _NumeroSeleccion
        End Get
        Set(ByVal value As Double)
            _NumeroSeleccion = value
        End Set
    End Property

    Public Property FechaSeleccion As Date
        Get
            Return _FechaSeleccion
        End Get
        Set(ByVal value As Date)
            _FechaSeleccion = value
        End Set
    End Property

    ''' <summary>
    ''' Accepts any text, including Nothing or an empty string; no time format is enforced.
    ''' </summary>
    Public Property HoraSeleccion As String
        Get
            Return _HoraSeleccion
        End Get
        Set(ByVal value As String)
            _HoraSeleccion = value
        End Set
    End Property

    Public Property SemaforoFiscal As Double
        Get
            Return _SemaforoFiscal
        End Get
        Set(ByVal value As Double)
            _SemaforoFiscal = value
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

    Public Property TipoOperacion As Double
        Get
            Return _TipoOperacion
        End Get
        Set(ByVal value As Double)
            _TipoOperacion = value
        End Set
    End Property

#End Region

    Public Class FieldNames
        ''' <summary>
        ''' Id maps to "Num_Doc" rather than "Id", and it is the only constant whose text differs
        ''' from its property name.
        ''' </summary>
        Public Const Id As String = "Num_Doc"
        Public Const Clave As String = "Clave"
        Public Const Patente As String = "Patente"
        Public Const Pedimento As String = "Pedimento"
        Public Const SeccionAduanera As String = "SeccionAduanera"
        Public Const ConsecutivoRemesa As String = "ConsecutivoRemesa"
        Public Const NumeroSeleccion As String = "NumeroSeleccion"
        Public Const FechaSeleccion As String = "FechaSeleccion"
        Public Const HoraSeleccion As String = "HoraSeleccion"
        Public Const SemaforoFiscal As String = "SemaforoFiscal"
        Public Const ClaveDocumento As String = "ClaveDocumento"
        Public Const TipoOperacion As String = "TipoOperacion"
    End Class

End Class
End Namespace
