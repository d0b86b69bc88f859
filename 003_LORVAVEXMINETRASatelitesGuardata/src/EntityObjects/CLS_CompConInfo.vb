' Holds two string values, RFC and Conn, each starting as an empty string, and exposes their
' field-name strings twice: as overridable read-only properties on FieldNames, which a subclass
' can change, and as constants on Fields, usable where a compile-time value is required.
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer

Namespace EntityObjects
Public Class CLS_CompConInfo

#Region "Fields"

    Private m_RFC As String = String.Empty
    Private m_Conn As String = String.Empty


#End Region

#Region "Properties"


    Public Property RFC() As String
        Get
            Return m_RFC
        End Get
        Set(value As String)
            m_RFC = value
        End Set
    End Property

    Public Property Conn() As String
        Get
            Return m_Conn
        End Get
        Set(value As String)
            m_Conn = value
        End Set
    End Property

#End Region
#Region "FieldNames"
    Public Class FieldNames

        Public Overridable ReadOnly Property RFC() As String
            Get
                Return "RFC"
            End Get
        End Property

        Public Overridable ReadOnly Property Conn() As String
            Get
                Return "Conn"
            End Get
        End Property


    End Class
#End Region

#Region "Fields NEW"
    ''' <summary>
    ''' Fields repeats the strings returned by FieldNames, so a renamed field must be changed in
    ''' both places or the two will disagree.
    ''' </summary>
    Public Class Fields
        Public Const RFC As String = "RFC"
        Public Const Conn As String = "Conn"
    End Class
#End Region
End Class
End Namespace
