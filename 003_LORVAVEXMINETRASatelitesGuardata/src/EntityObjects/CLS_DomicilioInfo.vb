Namespace EntityObjects
''' <summary>
''' Fiscal address made of ten text parts. Unlike CLS_DeliveryInfo, it has no list of column names
''' and no Id, so it carries no key of its own.
''' </summary>
Public Class CLS_DomicilioInfo

    ''' <summary>
    ''' Each field starts as String.Empty, so a property that was never set reads as an empty string
    ''' rather than Nothing.
    ''' </summary>
    Private _calle As String = String.Empty
    Private _noExterior As String = String.Empty
    Private _noInterior As String = String.Empty
    Private _colonia As String = String.Empty
    Private _localidad As String = String.Empty
    Private _referencia As String = String.Empty
    Private _municipio As String = String.Empty
    Private _estado As String = String.Empty
    Private _pais As String = String.Empty
    Private _codigoPostal As String = String.Empty
    ''' <summary>
    ''' The setter never stores an empty value, so the getter returns String.Empty only while Calle
    ''' has never been assigned; assigning "" makes it read back as "&lt;&lt;NO INDICADO&gt;&gt;".
    ''' </summary>
    Public Property Calle As String
        Get
            Return _calle
        End Get
        Set(ByVal value As String)
            ' VB's = treats Nothing as equal to String.Empty, so assigning Nothing also stores the
            ' marker, while whitespace such as " " is kept as given; CStr is needed because IIf
            ' returns Object.
            _calle = CStr(IIf(value = String.Empty, "<<NO INDICADO>>", value))
        End Set
    End Property
    Public Property noExterior As String
        Get
            Return _noExterior
        End Get
        Set(ByVal value As String)
            ' Unlike the text fields, an empty number becomes "''", two single-quote characters,
            ' so reading it back gives a string of length 2, not an empty one.
            _noExterior = CStr(IIf(value = String.Empty, "''", value))
        End Set
    End Property
    Public Property noInterior As String
        Get
            Return _noInterior
        End Get
        Set(ByVal value As String)
            ' Uses the same "''" rule as noExterior.
            _noInterior = CStr(IIf(value = String.Empty, "''", value))
        End Set
    End Property
    Public Property Colonia As String
        Get
            Return _colonia
        End Get
        Set(ByVal value As String)
            ' Colonia, Localidad, Referencia, Municipio, Estado and Pais all follow Calle's rule:
            ' an empty or Nothing value becomes "<<NO INDICADO>>".
            _colonia = CStr(IIf(value = String.Empty, "<<NO INDICADO>>", value))
        End Set
    End Property
    Public Property Localidad As String
        Get
            Return _localidad
        End Get
        Set(ByVal value As String)
            _localidad = CStr(IIf(value = String.Empty, "<<NO INDICADO>>", value))
        End Set
    End Property
    Public Property Referencia As String
        Get
            Return _referencia
        End Get
        Set(ByVal value As String)
            _referencia = CStr(IIf(value = String.Empty, "<<NO INDICADO>>", value))
        End Set
    End Property
    Public Property Municipio As String
        Get
            Return _municipio
        End Get
        Set(ByVal value As String)
            _municipio = CStr(IIf(value = String.Empty, "<<NO INDICADO>>", value))
        End Set
    End Property
    Public Property Estado As String
        Get
            Return _estado
        End Get
        Set(ByVal value As String)
            _estado = CStr(IIf(value = String.Empty, "<<NO INDICADO>>", value))
        End Set
    End Property
    Public Property Pais As String
        Get
            Return _pais
        End Get
        Set(ByVal value As String)
            _pais = CStr(IIf(value = String.Empty, "<<NO INDICADO>>", value))
        End Set
    End Property
    ''' <summary>
    ''' Callers that check for a missing postal code after it has been set must test for "''",
    ''' because String.Empty only appears while the property has never been assigned.
    ''' </summary>
    Public Property CodigoPostal As String
        Get
            Return _codigoPostal
        End Get
        Set(ByVal value As String)
            ' Uses the same "''" rule as the exterior and interior numbers, not the "<<NO
            ' INDICADO>>" marker of the text fields.
            _codigoPostal = CStr(IIf(value = String.Empty, "''", value))
        End Set
    End Property
End Class
End Namespace
