' Represents a named group that comprobante rows point to through GruposNombreId, with a
' description and the month and year the group covers. FieldNames gives column names through
' overridable instance properties, and DataBaseFieldName repeats the same strings as constants; Id
' maps to "NUM_DOC".
Imports LORVAVEX.MINETRA.EntityObjects.General
Imports System.Web.UI
Imports System.Windows.Forms
Imports CFDLib.Documento
Imports ThoughtWorks.QRCode.Codec
Imports ThoughtWorks.QRCode.Codec.Data
Imports System.Drawing.Imaging
Imports LORVAVEX.MINETRA.Client.DataAccess


Namespace EntityObjects
Public Class CLS_GruposNombresInfo


#Region " Propiedades "

    Public Property Id As Integer
    Public Property Nombre As String
    Public Property Descripcion As String
    ''' <summary>
    ''' Unlike Mes in CLS_GruposComprobantesInfo, the month here is an Integer; both MesGrupo and
    ''' AnioGrupo default to 0.
    ''' </summary>
    Public Property MesGrupo As Integer
    Public Property AnioGrupo As Integer

#End Region

    ''' <summary>
    ''' Returns the same strings as DataBaseFieldName, but through overridable properties that a
    ''' subclass may replace.
    ''' </summary>
    Public Class FieldNames
        Public Overridable ReadOnly Property Id() As String
            Get
                Return "NUM_DOC"
            End Get
        End Property
        Public Overridable ReadOnly Property Nombre() As String
            Get
                Return "Nombre"
            End Get
        End Property
        Public Overridable ReadOnly Property Descripcion() As String
            Get
                Return "Descripcion"
            End Get
        End Property
        Public Overridable ReadOnly Property MesGrupo() As String
            Get
                Return "MesGrupo"
            End Get
        End Property
        Public Overridable ReadOnly Property AnioGrupo() As String
            Get
                Return "AnioGrupo"
            End Get
        End Property

    End Class


    Public Class DataBaseFieldName

        Public Const Id As String = "NUM_DOC"
        Public Const Nombre As String = "Nombre"
        Public Const Descripcion As String = "Descripcion"
        Public Const MesGrupo As String = "MesGrupo"
        Public Const AnioGrupo As String = "AnioGrupo"

    End Class

End Class
End Namespace
