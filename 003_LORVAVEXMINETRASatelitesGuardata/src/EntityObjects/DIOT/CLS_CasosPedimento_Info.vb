' Holds one case record for a Pedimento: Clave, Patente, SeccionAduanera, ClaveCaso,
' IdentificadorCaso, ComplementoCaso, TipoPedimento and FechaValidacionPagoR. The properties are
' plain stored fields with no initializers or checks. FieldNames lists the name each one maps to,
' with Id mapped to Num_Doc.
Namespace EntityObjects.DIOT
    Public Class CLS_CasosPedimento_Info
#Region "PROPIEDADES"
        Private _id As Integer
        Public Property Id() As Integer
            Get
                Return _id
            End Get
            Set(value As Integer)
                _id = value
            End Set
        End Property
        ''' <summary>
        ''' Because there are no initializers, every string property here returns Nothing, not an
        ''' empty string, until it is set. Calling an instance method such as Trim on an unset
        ''' property throws NullReferenceException.
        ''' </summary>
        Private _clave As String
        Public Property Clave() As String
            Get
                Return _clave
            End Get
            Set(value As String)
                _clave = value
            End Set
        End Property
        Private _patente As String
        Public Property Patente() As String
            Get
                Return _patente
            End Get
            Set(value As String)
                _patente = value
            End Set
        End Property
        Private _pedimento As String
        Public Property Pedimento() As String
            Get
                Return _pedimento
            End Get
            Set(value As String)
                _pedimento = value
            End Set
        End Property
        Private _seccionAduanera As String
        Public Property SeccionAduanera() As String
            Get
                Return _seccionAduanera
            End Get
            Set(value As String)
                _seccionAduanera = value
            End Set
        End Property
        Private _claveCaso As String
        Public Property ClaveCaso() As String
            Get
                Return _claveCaso
            End Get
            Set(value As String)
                _claveCaso = value
            End Set
        End Property
        Private _identificadorCaso As String
        Public Property IdentificadorCaso() As String
            Get
                Return _identificadorCaso
            End Get
            Set(value As String)
                _identificadorCaso = value
            End Set
        End Property
        ''' <summary>
        ''' TipoPedimento is the only numeric field besides Id, and it is a Double. Text such as 01
        ''' that is converted into it becomes 1, so a leading zero is not kept here.
        ''' </summary>
        Private _tipoPedimento As Double
        Public Property TipoPedimento() As Double
            Get
                Return _tipoPedimento
            End Get
            Set(value As Double)
                _tipoPedimento = value
            End Set
        End Property
        Private _complementoCaso As String
        Public Property ComplementoCaso() As String
            Get
                Return _complementoCaso
            End Get
            Set(value As String)
                _complementoCaso = value
            End Set
        End Property
        ''' <summary>
        ''' An unset FechaValidacionPagoR holds Date.MinValue, the Date default, because a Date
        ''' cannot be Nothing. Checking for a missing date therefore means comparing against that
        ''' value.
        ''' </summary>
        Private _fechaValidacionPagoR As Date
        Public Property FechaValidacionPagoR() As Date
            Get
                Return _fechaValidacionPagoR
            End Get
            Set(value As Date)
                _fechaValidacionPagoR = value
            End Set
        End Property
#End Region
        Public Class FieldNames
            ''' <summary>
            ''' Id maps to Num_Doc, with the same mixed case used by the voucher classes.
            ''' </summary>
            Public Const Id As String = "Num_Doc"
            Public Const Clave As String = "Clave"
            Public Const Patente As String = "Patente"
            Public Const Pedimento As String = "Pedimento"
            Public Const SeccionAduanera As String = "SeccionAduanera"
            Public Const ClaveCaso As String = "ClaveCaso"
            Public Const IdentificadorCaso As String = "IdentificadorCaso"
            Public Const TipoPedimento As String = "TipoPedimento"
            Public Const ComplementoCaso As String = "ComplementoCaso"
            Public Const FechaValidacionPagoR As String = "FechaValidacionPagoR"
        End Class
    End Class
End Namespace
