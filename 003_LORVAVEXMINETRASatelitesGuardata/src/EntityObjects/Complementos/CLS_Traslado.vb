' Holds one transferred-tax line: the tax, TipoFactor, TasaOCuota and the amount, tied to an
' operation by OperacionId. It has the same shape as CLS_Retencion with two extra properties. Its
' nested Fields class supplies the name each property maps to. No property validates or converts
' its value; strings default to empty and integers to zero.
Imports System.Xml.Serialization

Namespace EntityObjects.Complementos
    Public Class CLS_Traslado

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
        Private _tipo_factor As String = String.Empty
        Public Property TipoFactor() As String
            Get
                Return _tipo_factor
            End Get
            Set(ByVal value As String)
                _tipo_factor = value
            End Set
        End Property
        ''' <summary>
        ''' TasaOCuota is stored as a string, like Importe, so its decimal places and format are
        ''' exactly what the caller sets, and nothing here checks that it is numeric.
        ''' </summary>
        Private _tasa_o_cuota As String = String.Empty
        Public Property TasaOCuota() As String
            Get
                Return _tasa_o_cuota
            End Get
            Set(ByVal value As String)
                _tasa_o_cuota = value
            End Set
        End Property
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
            ''' ID is named NUM_DOC rather than Id, the same key name that CLS_Retencion uses.
            ''' </summary>
            Public Const ID As String = "NUM_DOC"
            Public Const Impuesto As String = "Impuesto"
            Public Const TipoFactor As String = "TipoFactor"
            Public Const TasaOCuota As String = "TasaOCuota"
            Public Const Importe As String = "Importe"
            Public Const OperacionId As String = "OperacionId"
        End Class
    End Class
End Namespace
