' Holds one detail row for CLS_ValesDeDespensa_Info: identifiers, name, social security number,
' date and amount. Rows are collected in that class's Detalle list, and FieldNames gives the name
' each property maps to. No field has an initializer. A new row therefore starts with Nothing
' strings, a zero Id and importe, and fecha at Date.MinValue.
Namespace EntityObjects.Complementos
    Public Class CLS_ValesDeDespensaDET_Info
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

        Private _identificador As String
        Public Property identificador() As String
            Get
                Return _identificador
            End Get
            Set(value As String)
                _identificador = value
            End Set
        End Property
        ''' <summary>
        ''' fecha has no default value, so a row whose date is never set reports Date.MinValue; any
        ''' code that writes it out sees that value rather than an empty date.
        ''' </summary>
        Private _fecha As Date
        Public Property fecha() As Date
            Get
                Return _fecha
            End Get
            Set(value As Date)
                _fecha = value
            End Set
        End Property
        Private _rfc As String
        Public Property rfc() As String
            Get
                Return _rfc
            End Get
            Set(value As String)
                _rfc = value
            End Set
        End Property
        Private _curp As String
        Public Property curp() As String
            Get
                Return _curp
            End Get
            Set(value As String)
                _curp = value
            End Set
        End Property
        Private _nombre As String
        Public Property nombre() As String
            Get
                Return _nombre
            End Get
            Set(value As String)
                _nombre = value
            End Set
        End Property
        Private _numSeguridadSocial As String
        Public Property numSeguridadSocial() As String
            Get
                Return _numSeguridadSocial
            End Get
            Set(value As String)
                _numSeguridadSocial = value
            End Set
        End Property
        ''' <summary>
        ''' importe is a Double, so amounts are binary floating point. A decimal value such as 0.10
        ''' is held only approximately, and adding many rows can leave small rounding differences.
        ''' </summary>
        Private _importe As Double
        Public Property importe() As Double
            Get
                Return _importe
            End Get
            Set(value As Double)
                _importe = value
            End Set
        End Property
#End Region
        Public Class FieldNames
            ''' <summary>
            ''' Id maps to Num_Doc, not to the property's own name, and its casing differs from the
            ''' NUM_DOC used by CLS_Retencion.
            ''' </summary>
            Public Const Id As String = "Num_Doc"
            Public Const identificador As String = "identificador"
            Public Const fecha As String = "fecha"
            Public Const rfc As String = "rfc"
            Public Const curp As String = "curp"
            Public Const nombre As String = "nombre"
            Public Const numSeguridadSocial As String = "numSeguridadSocial"
            Public Const importe As String = "importe"
        End Class
    End Class
End Namespace
