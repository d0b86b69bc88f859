' Represents one row that assigns a comprobante, identified by its UUID, to a named group
' (GruposNombreId), together with its Mes, Año, RFC and Monto. Column names come in two forms that
' return the same strings. FieldNames exposes them through overridable instance properties that
' need an object, and DataBaseFieldName exposes them as constants. The Id property maps to the
' "NUM_DOC" column in both.
Imports LORVAVEX.MINETRA.EntityObjects.General
Imports System.Web.UI
Imports System.Windows.Forms
Imports CFDLib.Documento
Imports ThoughtWorks.QRCode.Codec
Imports ThoughtWorks.QRCode.Codec.Data
Imports System.Drawing.Imaging
Imports LORVAVEX.MINETRA.Client.DataAccess

Namespace EntityObjects
Public Class CLS_GruposComprobantesInfo


#Region " Propiedades "

    Public Property Id As Integer
    Public Property GruposNombreId As Integer
    Public Property UUID As String
    Public Property gMaestraId As Integer
    ''' <summary>
    ''' Mes is a String while Año is an Integer, so month values are compared as text and year
    ''' values as numbers.
    ''' </summary>
    Public Property Mes As String
    Public Property Año As Integer
    Public Property RFC As String
    ''' <summary>
    ''' Monto is a Double, so sums over many rows can carry binary rounding error.
    ''' </summary>
    Public Property Monto As Double



#End Region

    ''' <summary>
    ''' Each property must be read through an instance, and a subclass can override it to return a
    ''' different column name; as written, each returns the same text as the matching
    ''' DataBaseFieldName constant.
    ''' </summary>
    Public Class FieldNames
        Public Overridable ReadOnly Property Id() As String
            Get
                Return "NUM_DOC"
            End Get
        End Property
        Public Overridable ReadOnly Property GruposNombreId() As String
            Get
                Return "GruposNombreId"
            End Get
        End Property
        Public Overridable ReadOnly Property UUID() As String
            Get
                Return "UUID"
            End Get
        End Property
        Public Overridable ReadOnly Property gMaestraId() As String
            Get
                Return "gMaestraId"
            End Get
        End Property
        Public Overridable ReadOnly Property Mes() As String
            Get
                Return "Mes"
            End Get
        End Property
        Public Overridable ReadOnly Property Año() As String
            Get
                Return "Año"
            End Get
        End Property

        Public Overridable ReadOnly Property RFC() As String
            Get
                Return "RFC"
            End Get
        End Property

        Public Overridable ReadOnly Property Monto() As String
            Get
                Return "Monto"
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Constant counterparts of FieldNames, usable without an instance or in constant expressions.
    ''' </summary>
    Public Class DataBaseFieldName

        Public Const Id As String = "NUM_DOC"
        Public Const UUID As String = "UUID"
        Public Const gMaestraId As String = "gMaestraId"
        Public Const GruposNombreId As String = "GruposNombreId"
        Public Const Año As String = "Año"
        Public Const Mes As String = "Mes"
        Public Const RFC As String = "RFC"
        Public Const Monto As String = "Monto"

    End Class

End Class
End Namespace
