' Company record holding an integer Id, an RFC, trade and legal names, a phone number and a nested
' CLS_DomicilioInfo address. Every value is stored exactly as assigned. Only Rfc is transformed,
' and only on read: its getter passes the stored text through MOD_Funciones.ParseRfcString, so the
' value read back can differ from the value set.
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer

Namespace EntityObjects
Public Class CLS_CompaniaInfo

#Region "Fields"

    Private m_ID As Integer = 0
    Private m_Rfc As String = String.Empty
    Private m_NombreComercial As String = String.Empty
    Private m_RazonSocial As String = String.Empty
    ''' <summary>
    ''' The address is created with the instance, so DomicilioFical is not Nothing on a new object,
    ''' though its setter accepts any value, including Nothing.
    ''' </summary>
    Private m_DomicilioFical As CLS_DomicilioInfo = New CLS_DomicilioInfo
    Private m_Telefono As String = String.Empty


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

    Public Property Rfc() As String
        Get
            ' Parsing runs on each read rather than on assignment, so m_Rfc keeps the raw input
            ' and every access calls ParseRfcString again.
            Return MOD_Funciones.ParseRfcString(m_Rfc)
        End Get
        Set(value As String)
            m_Rfc = value
        End Set
    End Property

    Public Property NombreComercial() As String
        Get
            Return m_NombreComercial
        End Get
        Set(value As String)
            m_NombreComercial = value
        End Set
    End Property

    Public Property RazonSocial() As String
        Get
            Return m_RazonSocial
        End Get
        Set(value As String)
            m_RazonSocial = value
        End Set
    End Property

    Public Property DomicilioFical() As CLS_DomicilioInfo
        Get
            Return m_DomicilioFical
        End Get
        Set(value As CLS_DomicilioInfo)
            m_DomicilioFical = value
        End Set
    End Property

    Public Property Telefono() As String
        Get
            Return m_Telefono
        End Get
        Set(value As String)
            m_Telefono = value
        End Set
    End Property

#End Region

End Class
End Namespace
