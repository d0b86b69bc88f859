' Holds one withheld-tax entry, a tax and an amount, linked to an operation by OperacionId. The
' nested Fields class gives the string name each property maps to. No property validates its
' value; strings start empty and integers start at zero.
Imports System.Xml.Serialization

Namespace EntityObjects.Complementos
    Public Class CLS_Retencion

#Region "PROPIEDADES"

        Private _id As Integer = 0
        Public Property Id() As Integer
            Get
                Return _id
            End Get
            Set(ByVal value As Integer)
                _id = value
            End Set
        End Property
        Private _impuesto As String = String.Empty
        Public Property Impuesto() As String
            Get
                Return _impuesto
            End Get
            Set(ByVal value As String)
                _impuesto = value
            End Set
        End Property
        ''' <summary>
        ''' Importe is kept as text, not as a number, so no parsing or rounding happens here, and
        ''' whatever format the caller writes is what comes back.
        ''' </summary>
        Private _importe As String = String.Empty
        Public Property Importe() As String
            Get
                Return _importe
            End Get
            Set(ByVal value As String)
                _importe = value
            End Set
        End Property
        Private _operacion_id As Integer = 0
        Public Property OperacionId() As Integer
            Get
                Return _operacion_id
            End Get
            Set(ByVal value As Integer)
                _operacion_id = value
            End Set
        End Property
#End Region
        Public Class Fields
            ''' <summary>
            ''' ID maps to NUM_DOC rather than to the property's own name, so code that matches by
            ''' these constants has to use NUM_DOC for the key.
            ''' </summary>
            Public Const ID As String = "NUM_DOC"
            Public Const Impuesto As String = "Impuesto"
            Public Const Importe As String = "Importe"
            Public Const OperacionId As String = "OperacionId"
        End Class
    End Class
End Namespace
