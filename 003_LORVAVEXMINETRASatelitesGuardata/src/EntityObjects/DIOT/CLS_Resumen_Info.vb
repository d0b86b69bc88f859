' Holds one Resumen record as eight read-write properties over private fields, each returned
' exactly as stored with no checks. FechaInicial and FechaFinal are kept separately, and nothing
' enforces that the first is not later than the second, nor that the totals match any other data.
' The nested FieldNames class gives each property a text name for code that maps fields by name.
Namespace EntityObjects.DIOT
Public Class CLS_Resumen_Info

#Region "Variables miembro"


    Private _Id As Integer
    Private _NumFolio As String
    Private _RFCoPatenteAduanal As String
    ''' <summary>
    ''' Unset Date fields read Date.MinValue rather than Nothing, because Date is a value type.
    ''' </summary>
    Private _FechaInicial As Date
    Private _FechaFinal As Date
    Private _FechaEjecucion As Date
    ''' <summary>
    ''' The totals are Double, so sums of decimal amounts carry binary rounding; for example 0.1 +
    ''' 0.2 gives 0.30000000000000004 rather than 0.3.
    ''' </summary>
    Private _TotalFracciones As Double
    Private _TotalContribuciones As Double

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

    Public Property NumFolio As String
        Get
            Return _NumFolio
        End Get
        Set(ByVal value As String)
            _NumFolio = value
        End Set
    End Property

    Public Property RFCoPatenteAduanal As String
        Get
            Return _RFCoPatenteAduanal
        End Get
        Set(ByVal value As String)
            _RFCoPatenteAduanal = value
        End Set
    End Property

    Public Property FechaInicial As Date
        Get
            Return _FechaInicial
        End Get
        Set(ByVal value As Date)
            _FechaInicial = value
        End Set
    End Property

    Public Property FechaFinal As Date
        Get
            Return _FechaFinal
        End Get
        Set(ByVal value As Date)
            _FechaFinal = value
        End Set
    End Property

    Public Property FechaEjecucion As Date
        Get
            Return _FechaEjecucion
        End Get
        Set(ByVal value As Date)
            _FechaEjecucion = value
        End Set
    End Property

    Public Property TotalFracciones As Double
        Get
            Return _TotalFracciones
        End Get
        Set(ByVal value As Double)
            _TotalFracciones = value
        End Set
    End Property

    Public Property TotalContribuciones As Double
        Get
            Return _TotalContribuciones
        End Get
        Set(ByVal value As Double)
            _TotalContribuciones = value
        End Set
    End Property

#End Region

    Public Class FieldNames
        ''' <summary>
        ''' As in the other DIOT classes, Id maps to "Num_Doc", while every other constant repeats
        ''' its property name.
        ''' </summary>
        Public Const Id As String = "Num_Doc"
        Public Const NumFolio As String = "NumFolio"
        Public Const RFCoPatenteAduanal As String = "RFCoPatenteAduanal"
        Public Const FechaInicial As String = "FechaInicial"
        Public Const FechaFinal As String = "FechaFinal"
        Public Const FechaEjecucion As String = "FechaEjecucion"
        Public Const TotalFracciones As String = "TotalFracciones"
        Public Const TotalContribuciones As String = "TotalContribuciones"
    End Class

End Class

End Namespace
