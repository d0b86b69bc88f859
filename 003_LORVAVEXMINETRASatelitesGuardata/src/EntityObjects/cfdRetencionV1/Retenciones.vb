' Models a withholding document in the SAT retencionpago XML namespace for XmlSerializer. Emisor,
' Receptor, Periodo, Totales, Complemento and Addenda are child elements; the other properties are
' attributes. The constructor creates every child object and sets Version to "1.0", so a new
' instance serializes with all child elements present. Serialize and SaveToFile produce XML text,
' and Deserialize and LoadFromFile read it back. Each has overloads that catch exceptions and
' report success as a Boolean, and all of them share one lazily built serializer.
Option Strict Off
Imports System.Xml.Serialization

Namespace EntityObjects.cfdRetencionV1
<Serializable(),
    System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34230"),
    XmlType(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/esquemas/retencionpago/1"),
    XmlRoot(Namespace:="http://www.sat.gob.mx/esquemas/retencionpago/1", IsNullable:=False)>
Public Class Retenciones
    Private emisorField As RetencionesEmisor

    Private receptorField As RetencionesReceptor

    Private periodoField As RetencionesPeriodo

    Private totalesField As RetencionesTotales

    Private complementoField As RetencionesComplemento

    Private addendaField As RetencionesAddenda

    Private versionField As String

    Private folioIntField As String

    Private selloField As String

    Private numCertField As String

    Private certField As String

    Private fechaExpField As Date

    Private cveRetencField As c_Retenciones

    Private descRetencField As String

    ''' <summary>
    ''' Properties without XmlAttribute, like this one, serialize as child elements named after the
    ''' property.
    ''' </summary>
    Public Property Emisor() As RetencionesEmisor
        Get
            Return Me.emisorField
        End Get
        Set
            Me.emisorField = value
        End Set
    End Property

    Public Property Receptor() As RetencionesReceptor
        Get
            Return Me.receptorField
        End Get
        Set
            Me.receptorField = value
        End Set
    End Property

    Public Property Periodo() As RetencionesPeriodo
        Get
            Return Me.periodoField
        End Get
        Set
            Me.periodoField = value
        End Set
    End Property

    Public Property Totales() As RetencionesTotales
        Get
            Return Me.totalesField
        End Get
        Set
            Me.totalesField = value
        End Set
    End Property

    Public Property Complemento() As RetencionesComplemento
        Get
            Return Me.complementoField
        End Get
        Set
            Me.complementoField = value
        End Set
    End Property

    Public Property Addenda() As RetencionesAddenda
        Get
            Return Me.addendaField
        End Get
        Set
            Me.addendaField = value
        End Set
    End Property

    ''' <summary>
    ''' An XmlAttribute with no name uses the property name, so this and the following marked
    ''' properties become attributes of the root element.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property Version() As String
        Get
            Return Me.versionField
        End Get
        Set
            Me.versionField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property FolioInt() As String
        Get
            Return Me.folioIntField
        End Get
        Set
            Me.folioIntField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property Sello() As String
        Get
            Return Me.selloField
        End Get
        Set
            Me.selloField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property NumCert() As String
        Get
            Return Me.numCertField
        End Get
        Set
            Me.numCertField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property Cert() As String
        Get
            Return Me.certField
        End Get
        Set
            Me.certField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlSerializer writes this Date as an xs:dateTime attribute. If it is never set, it holds
    ''' Date.MinValue.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property FechaExp() As Date
        Get
            Return Me.fechaExpField
        End Get
        Set
            Me.fechaExpField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property CveRetenc() As c_Retenciones
        Get
            Return Me.cveRetencField
        End Get
        Set
            Me.cveRetencField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property DescRetenc() As String
        Get
            Return Me.descRetencField
        End Get
        Set
            Me.descRetencField = value
        End Set
    End Property

    ''' <summary>
    ''' Building an XmlSerializer for a type is costly, so one instance is cached and reused by
    ''' every Serialize and Deserialize call.
    ''' </summary>
    Private Shared sSerializer As System.Xml.Serialization.XmlSerializer

    ''' <summary>
    ''' Initializes a new instance of the <see cref="Retenciones"/> class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' Creating the children here lets callers set nested values without null checks. When XML
        ' is read, XmlSerializer runs this constructor first, so an element missing from the input
        ' keeps this empty object instead of Nothing.
        Me.addendaField = New RetencionesAddenda()
        Me.complementoField = New RetencionesComplemento()
        Me.totalesField = New RetencionesTotales()
        Me.periodoField = New RetencionesPeriodo()
        Me.receptorField = New RetencionesReceptor()
        Me.emisorField = New RetencionesEmisor()
        ' A Version attribute in parsed XML overwrites this default.
        Me.versionField = "1.0"
    End Sub

    Private Shared ReadOnly Property Serializer() As System.Xml.Serialization.XmlSerializer
        Get
            ' The serializer is built on first use. Concurrent first calls may each build one; the
            ' last assignment is kept and either instance works.
            If sSerializer Is Nothing Then sSerializer = New System.Xml.Serialization.XmlSerializer(GetType(Retenciones))
            Return sSerializer
        End Get
    End Property

    ''' <summary>
    ''' Serializes current <see cref="Retenciones"/> object into an XML string
    ''' </summary>
    ''' <returns> string XML value </returns>
    Public Overridable Function Serialize() As String
        Dim streamReader As System.IO.StreamReader = Nothing
        Dim memoryStream As System.IO.MemoryStream = Nothing
        Try
            memoryStream = New System.IO.MemoryStream()
            Serializer.Serialize(memoryStream, Me)
            ' Writing left the position at the end, so without this rewind ReadToEnd would return
            ' an empty string.
            memoryStream.Seek(0, System.IO.SeekOrigin.Begin)
            streamReader = New System.IO.StreamReader(memoryStream)
            Return streamReader.ReadToEnd()
        Finally
            ' Disposing the reader also closes the memory stream, so the second Dispose is a
            ' harmless repeat.
            If (streamReader IsNot Nothing) Then streamReader.Dispose()
            If (memoryStream IsNot Nothing) Then memoryStream.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deserializes workflow markup into an <see cref="Retenciones"/> object
    ''' </summary>
    ''' <returns> Retenciones object </returns>
    ''' <param name="xml"> string workflow markup to deserialize </param>
    ''' <param name="obj"> Output <see cref="Retenciones"/> object </param>
    ''' <param name="exception"> output Exception value if deserialize failed </param>
    Public Shared Function Deserialize(xml As String, ByRef obj As Retenciones, ByRef exception As System.Exception) As Boolean
        ' Both outputs are cleared first, so a failure leaves obj as Nothing and a success leaves
        ' exception as Nothing.
        exception = Nothing
        obj = Nothing
        Try
            obj = Deserialize(xml)
            Return True
        Catch ex As System.Exception
            exception = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Discards the exception and returns only whether parsing worked.
    ''' </summary>
    Public Shared Function Deserialize(xml As String, ByRef obj As Retenciones) As Boolean
        Dim exception As Exception = Nothing
        Return Deserialize(xml, obj, exception)
    End Function

    Public Shared Function Deserialize(xml As String) As Retenciones
        Dim stringReader As System.IO.StringReader = Nothing
        Try
            stringReader = New System.IO.StringReader(xml)
            ' Input whose root is not Retenciones in the retencionpago namespace, or that is not
            ' well-formed XML, makes this throw. The Boolean overloads turn that into False.
            Return CType(Serializer.Deserialize(System.Xml.XmlReader.Create(stringReader)), Retenciones)
        Finally
            If (stringReader IsNot Nothing) Then stringReader.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Any failure while serializing or writing is caught and handed back through exception instead
    ''' of being thrown.
    ''' </summary>
    Public Overridable Function SaveToFile(fileName As String, ByRef exception As System.Exception) As Boolean
        exception = Nothing
        Try
            SaveToFile(fileName)
            Return True
        Catch ex As System.Exception
            exception = ex
            Return False
        End Try
    End Function
    Public Overridable Sub SaveToFile(fileName As String)
        Dim streamWriter As System.IO.StreamWriter = Nothing
        Try
            Dim xmlString As String = Serialize()
            ' CreateText creates the file or overwrites an existing one. WriteLine adds a line
            ' break after the XML.
            Dim xmlfile As New System.IO.FileInfo(fileName)
            Dim fileStream = xmlfile.CreateText()
            streamWriter = fileStream
            streamWriter.WriteLine(xmlString)
            ' Closing here flushes the text to disk. The Dispose in Finally adds nothing after
            ' success, but still releases the file if WriteLine threw.
            fileStream.Close()
        Finally
            If (streamWriter IsNot Nothing) Then streamWriter.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same pattern as the Boolean Deserialize overload, with file errors also reported
    ''' as False.
    ''' </summary>
    Public Shared Function LoadFromFile(fileName As String, ByRef obj As Retenciones, ByRef exception As System.Exception) As Boolean
        exception = Nothing
        obj = Nothing
        Try
            obj = LoadFromFile(fileName)
            Return True
        Catch ex As System.Exception
            exception = ex
            Return False
        End Try
    End Function

    Public Shared Function LoadFromFile(fileName As String, ByRef obj As Retenciones) As Boolean
        Dim exception As Exception = Nothing
        Return LoadFromFile(fileName, obj, exception)
    End Function

    Public Shared Function LoadFromFile(fileName As String) As Retenciones
        Dim file As System.IO.FileStream = Nothing
        Dim sr As System.IO.StreamReader = Nothing
        Try
            ' FileMode.Open throws if the file does not exist; it never creates one.
            file = New System.IO.FileStream(fileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            sr = New System.IO.StreamReader(file)
            Dim xmlString As String = sr.ReadToEnd()
            ' Both streams are closed before parsing, so the file is released while
            ' deserialization runs. The Finally disposals only matter when reading fails.
            sr.Close()
            file.Close()

            ' Parsing goes through Deserialize(String), so files and strings accept exactly the
            ' same XML.
            Return Deserialize(xmlString)
        Finally
            If (file IsNot Nothing) Then file.Dispose()
            If (sr IsNot Nothing) Then sr.Dispose()
        End Try
    End Function

End Class
End Namespace
