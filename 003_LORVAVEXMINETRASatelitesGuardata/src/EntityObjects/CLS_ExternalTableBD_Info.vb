' Stores one record of eleven text values as a plain data object, next to a nested class of string
' constants that name each member. Nothing is initialized, so every property returns Nothing until
' it is assigned. Each property just reads or writes its backing field.
Namespace EntityObjects
Public Class CLS_ExternalTableBD_Info

    ''' <summary>
    ''' Each key equals its member's name, so renaming a property without its constant, or the
    ''' reverse, breaks that one-to-one match.
    ''' </summary>
    Public Class FieldName
        Public Const RFC As String = "RFC"
        Public Const XML As String = "XML"
        Public Const PDF As String = "PDF"
        Public Const Serie As String = "Serie"
        Public Const Folio As String = "Folio"
        Public Const UUID As String = "UUID"
        Public Const PDFName As String = "PDFName"
        Public Const XMLName As String = "XMLName"
        Public Const Fecha As String = "Fecha"
        Public Const Procesado As String = "Procesado"
        Public Const Cancelado As String = "Cancelado"
    End Class

    ''' <summary>
    ''' There are no initializers or constructor, so an unset value reads back as Nothing, not
    ''' String.Empty as in CLS_DeliveryInfo.
    ''' </summary>
    Private _RFC As String
    Private _XML As String
    Private _PDF As String
    Private _serie As String
    Private _folio As String
    Private _UUID As String
    Private _PDFName As String
    Private _XMLName As String
    Private _fecha As String
    Private _procesado As String
    Private _cancelado As String

    Public Property RFC As String
        Get
            Return _RFC
        End Get
        Set(value As String)
            _RFC = value
        End Set
    End Property
    Public Property XML As String
        Get
            Return _XML
        End Get
        Set(value As String)
            _XML = value
        End Set
    End Property
    Public Property PDF As String
        Get
            Return _PDF
        End Get
        Set(value As String)
            _PDF = value
        End Set
    End Property
    Public Property Serie As String
        Get
            Return _serie
        End Get
        Set(value As String)
            _serie = value
        End Set
    End Property
    Public Property Folio As String
        Get
            Return _folio
        End Get
        Set(value As String)
            _folio = value
        End Set
    End Property
    Public Property UUID As String
        Get
            Return _UUID
        End Get
        Set(value As String)
            _UUID = value
        End Set
    End Property

    Public Property PDFName As String
        Get
            Return _PDFName
        End Get
        Set(value As String)
            _PDFName = value
        End Set
    End Property
    Public Property XMLName As String
        Get
            Return _XMLName
        End Get
        Set(value As String)
            _XMLName = value
        End Set
    End Property
    ''' <summary>
    ''' The date is kept as text, so no format is parsed or checked; whatever string is assigned
    ''' comes back unchanged.
    ''' </summary>
    Public Property Fecha As String
        Get
            Return _fecha
        End Get
        Set(value As String)
            _fecha = value
        End Set
    End Property
    ''' <summary>
    ''' Like Cancelado below, this is a text flag rather than a Boolean, so values such as "1", "0"
    ''' or "True" are all stored as given and none is interpreted here.
    ''' </summary>
    Public Property Procesado As String
        Get
            Return _procesado
        End Get
        Set(value As String)
            _procesado = value
        End Set
    End Property
    Public Property Cancelado As String
        Get
            Return _cancelado
        End Get
        Set(value As String)
            _cancelado = value
        End Set
    End Property
End Class
End Namespace
