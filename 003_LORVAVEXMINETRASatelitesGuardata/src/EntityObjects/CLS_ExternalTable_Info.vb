' Defines an XML-serializable external-table configuration. The root holds a list of server
' connection settings and a list of binding groups, and each binding group maps field names to
' binding field names. The root round-trips through one lazily built XmlSerializer: Serialize
' produces a string, Deserialize parses one, and the file methods wrap both. On the way to disk,
' the Server, UserName, Password, DataBaseName and TableName of every non-null server item pass
' through CLS_Encryption.Encrypt, and LoadFromFile passes the same five through Decrypt. The
' overloads with an exception parameter turn a thrown exception into a False return plus that
' exception.
Namespace EntityObjects

    <Serializable()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
    Public Class CLS_ExternalTable_Info

        ''' <summary>
        ''' Because of the XmlElement attributes below, each entry of these lists becomes a repeated
        ''' ServerConfig or BindingFields element directly under the root, with no wrapping list
        ''' element.
        ''' </summary>
        Private serverConfigField As List(Of CLS_ExternalTable_InfoServerConfig)
        Private bindingFieldsField As List(Of CLS_ExternalTable_InfoBindingFields)

        <System.Xml.Serialization.XmlElementAttribute("ServerConfig")> _
        Public Property ServerConfig() As List(Of CLS_ExternalTable_InfoServerConfig)
            Get
                Return Me.serverConfigField
            End Get
            Set(ByVal value As List(Of CLS_ExternalTable_InfoServerConfig))
                Me.serverConfigField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("BindingFields")> _
        Public Property BindingFields() As List(Of CLS_ExternalTable_InfoBindingFields)
            Get
                Return Me.bindingFieldsField
            End Get
            Set(ByVal value As List(Of CLS_ExternalTable_InfoBindingFields))
                Me.bindingFieldsField = value
            End Set
        End Property

#Region "Descargado desde la página Web"
#Region "         ------------- Serialization Code 2.0 ------- "

        ''' <summary>
        ''' Shared by every instance and call. The getter builds it on first use and reuses it after
        ''' that, because building an XmlSerializer for a type is costly.
        ''' </summary>
        Private Shared sSerializer As System.Xml.Serialization.XmlSerializer
        Private Shared ReadOnly Property Serializer() As System.Xml.Serialization.XmlSerializer
            Get
                If sSerializer Is Nothing Then
                    sSerializer = New System.Xml.Serialization.XmlSerializer(GetType(CLS_ExternalTable_Info))
                End If
                Return sSerializer
            End Get
        End Property

        '''<summary>
        '''Serializes current EntityBase object into an XML document
        '''</summary>
        '''<returns>string XML value</returns>
        Public Overridable Function Serialize(ByVal encoding As System.Text.Encoding) As String
            ' Both are declared outside the Try so that the Finally block can dispose whichever of
            ' them was created before a failure.
            Dim r As System.IO.StreamReader = Nothing
            Dim ms As System.IO.MemoryStream = Nothing

            Try
                ms = New System.IO.MemoryStream
                Dim xs As New System.Xml.XmlWriterSettings()
                xs.Encoding = encoding
                ' The writer sends its bytes into ms using the given encoding, and that encoding
                ' is also named in the XML declaration it writes.
                Dim writer As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(ms, xs)
                Serializer.Serialize(writer, Me)
                ' Serializing leaves the stream position at the end, so without this rewind
                ' ReadToEnd would start at the end and return an empty string.
                ms.Seek(0, System.IO.SeekOrigin.Begin)
                r = New System.IO.StreamReader(ms)
                Return r.ReadToEnd()
            Finally
                If r IsNot Nothing Then
                    ' Disposing the reader also closes ms. The later ms.Dispose is harmless
                    ' because a MemoryStream may be disposed more than once.
                    CType(r, System.IDisposable).Dispose()
                End If
                If ms IsNot Nothing Then
                    ms.Dispose()
                End If
            End Try

        End Function
        '''<summary>
        '''Serializes current EntityBase object into an XML document
        '''</summary>
        '''<returns>string XML value</returns>
        Public Overridable Function Serialize() As String
            ' This overload uses UTF-8 for the bytes and for the XML declaration.
            Return Me.Serialize(System.Text.Encoding.UTF8)
        End Function

        '''<summary>
        '''Deserializes workflow markup into an CLS_ExternalTable_Info object
        '''</summary>
        '''<param name="xml">string workflow markup to deserialize</param>
        '''<param name="obj">Output CLS_ExternalTable_Info object</param>
        '''<param name="exception">output Exception value if deserialize failed</param>
        '''<returns>true if this CLS_ExternalTable_Info is deserialized, false otherwise</returns>
        Public Shared Function Deserialize(ByVal xml As String, ByRef obj As CLS_ExternalTable_Info, ByRef exception As System.Exception) As Boolean
            ' Both outputs are cleared first, so on failure obj is Nothing rather than whatever
            ' the caller passed in.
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
        ''' The exception is dropped here, so callers of this overload learn of a failure only from
        ''' the False return.
        ''' </summary>
        Public Shared Function Deserialize(ByVal xml As String, ByRef obj As CLS_ExternalTable_Info) As Boolean
            Dim exception As System.Exception = Nothing
            Return Deserialize(xml, obj, exception)
        End Function
        ''' <summary>
        ''' This throws on bad input. A Nothing string makes StringReader throw, and malformed XML
        ''' or a root element other than an unqualified CLS_ExternalTable_Info makes XmlSerializer
        ''' throw InvalidOperationException.
        ''' </summary>
        Public Shared Function Deserialize(ByVal xml As String) As CLS_ExternalTable_Info
            Dim stream As System.IO.StringReader = Nothing
            Try
                stream = New System.IO.StringReader(xml)
                ' Nothing is decrypted on this path. The five connection properties hold exactly
                ' the text that appears in the XML.
                Return CType(Serializer.Deserialize(System.Xml.XmlReader.Create(stream)), CLS_ExternalTable_Info)
            Finally
                If stream IsNot Nothing Then
                    stream.Dispose()
                End If
            End Try
        End Function

        '''<summary>
        '''Serializes current CLS_ExternalTable_Info object into file
        '''</summary>
        '''<param name="fileName">full path of outupt xml file</param>
        '''<param name="exception">output Exception value if failed</param>
        '''<returns>true if can serialize and save into file; otherwise, false</returns>
        Public Overridable Function SaveToFile(ByVal fileName As String, ByVal encoding As System.Text.Encoding, ByRef exception As System.Exception) As Boolean
            ' This wraps the throwing overload, so any failure from encryption, serialization or
            ' the file write comes back as False plus the exception.
            exception = Nothing
            Try
                SaveToFile(fileName, encoding)
                Return True
            Catch ex As System.Exception
                exception = ex
                Return False
            End Try
        End Function
        Public Overridable Function SaveToFile(ByVal fileName As String, ByRef exception As System.Exception) As Boolean
            Return SaveToFile(fileName, System.Text.Encoding.UTF8, exception)
        End Function
        ''' <summary>
        ''' This overload uses UTF-8, and a failure here is thrown to the caller.
        ''' </summary>
        Public Overridable Sub SaveToFile(ByVal fileName As String)
            SaveToFile(fileName, System.Text.Encoding.UTF8)
        End Sub
        ''' <summary>
        ''' Order matters: encrypt this object's own items in place, serialize, write the file, then
        ''' decrypt them again. Between those steps the instance holds ciphertext, so nothing else
        ''' should read it while a save runs. The decryption runs whether or not the write
        ''' succeeded.
        ''' </summary>
        Public Overridable Sub SaveToFile(ByVal fileName As String, ByVal encoding As System.Text.Encoding)
            '26/02/2014 : Encripta datos sensibles
            If Me.ServerConfig IsNot Nothing Then
                ' Only the five connection properties are replaced. Id, Key and CustomField1 to
                ' CustomField3 are written as they are, and null list entries are skipped.
                For Each item As CLS_ExternalTable_InfoServerConfig In Me.ServerConfig
                    If item IsNot Nothing Then
                        item.Server = LORVAVEX.PROCNASA.BusinessLayer.CLS_Encryption.Encrypt(item.Server)
                        item.UserName = LORVAVEX.PROCNASA.BusinessLayer.CLS_Encryption.Encrypt(item.UserName)
                        item.Password = LORVAVEX.PROCNASA.BusinessLayer.CLS_Encryption.Encrypt(item.Password)
                        item.DataBaseName = LORVAVEX.PROCNASA.BusinessLayer.CLS_Encryption.Encrypt(item.DataBaseName)
                        item.TableName = LORVAVEX.PROCNASA.BusinessLayer.CLS_Encryption.Encrypt(item.TableName)
                    End If

                Next
            End If
            ' This call serializes the instance while it holds the Encrypt results, so those
            ' results are what reach the file.
            Dim xmlString As String = Serialize(encoding)
            Dim sw As System.IO.StreamWriter = Nothing
            Try
                ' The file is truncated and replaced, because append is False, and it is always
                ' written as UTF-8. The encoding argument only shapes the XML string and its
                ' declaration.
                sw = New System.IO.StreamWriter(fileName, False, System.Text.Encoding.UTF8)
                sw.WriteLine(xmlString)
                ' The explicit Close flushes the text. The Dispose in the Finally block then does
                ' nothing more on the success path.
                sw.Close()
            Finally
                If sw IsNot Nothing Then
                    CType(sw, System.IDisposable).Dispose()
                End If
                ' This runs even when the write throws, so the caller's instance gets Decrypt
                ' applied to the same five properties that were encrypted above.
                If Me.ServerConfig IsNot Nothing Then
                    For Each item As CLS_ExternalTable_InfoServerConfig In Me.ServerConfig
                        If item IsNot Nothing Then
                            item.Server = LORVAVEX.PROCNASA.BusinessLayer.CLS_Encryption.Decrypt(item.Server)
                            item.UserName = LORVAVEX.PROCNASA.BusinessLayer.CLS_Encryption.Decrypt(item.UserName)
                            item.Password = LORVAVEX.PROCNASA.BusinessLayer.CLS_Encryption.Decrypt(item.Password)
                            item.DataBaseName = LORVAVEX.PROCNASA.BusinessLayer.CLS_Encryption.Decrypt(item.DataBaseName)
                            item.TableName = LORVAVEX.PROCNASA.BusinessLayer.CLS_Encryption.Decrypt(item.TableName)
                        End If

                    Next
                End If
            End Try
        End Sub

        '''<summary>
        '''Load|Deserialize CLS_ExternalTable_Info object from file
        '''</summary>
        '''<param name="fileName">[in] full path of outupt xml file</param>
        '''<param name="obj">[out] CLS_ExternalTable_Info object</param>
        '''<param name="exception">output Exception value if failed</param>
        '''<returns>true if can read file and deserialize object; otherwise, false</returns>
        Public Shared Function LoadFromFile(ByVal fileName As String, ByVal encoding As System.Text.Encoding, ByRef obj As CLS_ExternalTable_Info, ByRef exception As System.Exception) As Boolean
            ' Both outputs are reset first, so a caller that ignores the return value sees Nothing
            ' after a failed load.
            exception = Nothing
            obj = Nothing
            Try
                obj = LoadFromFile(fileName, encoding)
                Return True
            Catch ex As System.Exception
                exception = ex
                Return False
            End Try
        End Function
        ''' <summary>
        ''' This overload uses UTF-8 to read the file.
        ''' </summary>
        Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As CLS_ExternalTable_Info, ByRef exception As System.Exception) As Boolean
            Return LoadFromFile(fileName, System.Text.Encoding.UTF8, obj, exception)
        End Function
        ''' <summary>
        ''' The exception is discarded, so only the Boolean result reports failure.
        ''' </summary>
        Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As CLS_ExternalTable_Info) As Boolean
            Dim exception As System.Exception = Nothing
            Return LoadFromFile(fileName, obj, exception)
        End Function
        ''' <summary>
        ''' This overload throws on failure instead of returning False.
        ''' </summary>
        Public Shared Function LoadFromFile(ByVal fileName As String) As CLS_ExternalTable_Info
            Return LoadFromFile(fileName, System.Text.Encoding.UTF8)
        End Function

        ''' <summary>
        ''' When the file is missing, this instance is written out first and then read back. Either
        ''' way the result is a new object built from the file, not Me. For example, on the first
        ''' run the file is created from Me's values, and on later runs Me's values are ignored and
        ''' the file wins.
        ''' </summary>
        Public Function LoadOrSaveFromFile(ByVal fileName As String) As CLS_ExternalTable_Info
            If Not System.IO.File.Exists(fileName) Then
                Me.SaveToFile(fileName)
            End If
            Return LoadFromFile(fileName, System.Text.Encoding.UTF8)
        End Function

        ''' <summary>
        ''' This reads the whole file as text, deserializes it, and then decrypts the connection
        ''' properties, so the returned object is ready to use directly.
        ''' </summary>
        Public Shared Function LoadFromFile(ByVal fileName As String, ByVal encoding As System.Text.Encoding) As CLS_ExternalTable_Info
            Dim fileStream As System.IO.FileStream = Nothing
            Dim textReader As System.IO.StreamReader = Nothing
            Try
                ' FileMode.Open throws FileNotFoundException when the file does not exist, and no
                ' file is ever created here.
                fileStream = New System.IO.FileStream(fileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                ' This StreamReader constructor also detects byte order marks, so a file with a
                ' UTF-8 mark is decoded as UTF-8 even when another encoding is passed.
                textReader = New System.IO.StreamReader(fileStream, encoding)
                Dim xml As String = textReader.ReadToEnd()
                textReader.Close()
                fileStream.Close()
                Dim obj As CLS_ExternalTable_Info = Deserialize(xml)

                ' The loop walks the private list behind the ServerConfig property and applies
                ' Decrypt to the same five properties that SaveToFile encrypts. Null entries are
                ' skipped, and the other properties are left alone.
                If obj IsNot Nothing AndAlso obj.ServerConfig IsNot Nothing Then
                    For Each item As CLS_ExternalTable_InfoServerConfig In obj.serverConfigField
                        If item IsNot Nothing Then
                            item.Server = LORVAVEX.PROCNASA.BusinessLayer.CLS_Encryption.Decrypt(item.Server)
                            item.UserName = LORVAVEX.PROCNASA.BusinessLayer.CLS_Encryption.Decrypt(item.UserName)
                            item.Password = LORVAVEX.PROCNASA.BusinessLayer.CLS_Encryption.Decrypt(item.Password)
                            item.DataBaseName = LORVAVEX.PROCNASA.BusinessLayer.CLS_Encryption.Decrypt(item.DataBaseName)
                            item.TableName = LORVAVEX.PROCNASA.BusinessLayer.CLS_Encryption.Decrypt(item.TableName)
                        End If
                    Next
                End If

                Return obj
            Finally
                ' The streams were already closed on success, so these calls only matter when
                ' reading or deserializing throws partway through.
                If fileStream IsNot Nothing Then
                    fileStream.Dispose()
                End If
                If textReader IsNot Nothing Then
                    textReader.Dispose()
                End If
            End Try
        End Function

#End Region
#End Region

    End Class

    ''' <summary>
    ''' This class is a group of field mappings labelled by an integer id and a string key, and it
    ''' serializes as one BindingFields element.
    ''' </summary>
    <Serializable()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class CLS_ExternalTable_InfoBindingFields

        ''' <summary>
        ''' This value is serialized as an xs:int element, as set by the DataType attribute on
        ''' ConfigId.
        ''' </summary>
        Private configIdField As Integer

        Private configKeyField As String

        ''' <summary>
        ''' Each mapping becomes a repeated Field element inside its BindingFields element, with no
        ''' wrapping list element.
        ''' </summary>
        Private fieldField As List(Of CLS_ExternalTable_InfoBindingFieldsField)

        <System.Xml.Serialization.XmlElementAttribute(DataType:="int")> _
        Public Property ConfigId() As Integer
            Get
                Return Me.configIdField
            End Get
            Set(ByVal value As Integer)
                Me.configIdField = value
            End Set
        End Property

        Public Property ConfigKey() As String
            Get
                Return Me.configKeyField
            End Get
            Set(ByVal value As String)
                Me.configKeyField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("Field")> _
        Public Property Field() As List(Of CLS_ExternalTable_InfoBindingFieldsField)
            Get
                Return Me.fieldField
            End Get
            Set(ByVal value As List(Of CLS_ExternalTable_InfoBindingFieldsField))
                Me.fieldField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A single mapping that pairs a FieldName with a BindingFieldName. Both are plain strings and
    ''' are serialized as child elements.
    ''' </summary>
    <Serializable()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class CLS_ExternalTable_InfoBindingFieldsField

        ''' <summary>
        ''' Unlike the server settings, neither name in a mapping passes through encryption.
        ''' </summary>
        Private fieldNameField As String

        Private bindingFieldNameField As String

        Public Property FieldName() As String
            Get
                Return Me.fieldNameField
            End Get
            Set(ByVal value As String)
                Me.fieldNameField = value
            End Set
        End Property

        Public Property BindingFieldName() As String
            Get
                Return Me.bindingFieldNameField
            End Get
            Set(ByVal value As String)
                Me.bindingFieldNameField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One set of connection settings. In the file, Server, UserName, Password, DataBaseName and
    ''' TableName hold output of CLS_Encryption.Encrypt, while Id, Key and the custom fields are
    ''' stored as plain text.
    ''' </summary>
    <Serializable()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class CLS_ExternalTable_InfoServerConfig

        ''' <summary>
        ''' This value is serialized as an xs:int element, as set by the DataType attribute on Id.
        ''' </summary>
        Private idField As Integer

        Private keyField As String

        ''' <summary>
        ''' This is one of the five properties that the root's SaveToFile replaces with encrypted
        ''' text for the length of a save.
        ''' </summary>
        Private serverField As String

        Private userNameField As String

        ''' <summary>
        ''' This is encrypted on save like Server. While a save is running, reading it returns the
        ''' encrypted text, not the plain value.
        ''' </summary>
        Private passwordField As String

        Private dataBaseNameField As String

        ''' <summary>
        ''' The XML element is named after the public TableName property, not this field, because
        ''' XmlSerializer uses the names of public members.
        ''' </summary>
        Private TableNameField As String

        ''' <summary>
        ''' The three custom fields are not touched by the encryption steps, so their values appear
        ''' in the file as they are.
        ''' </summary>
        Private customField1Field As String

        Private customField2Field As String

        Private customField3Field As String

        <System.Xml.Serialization.XmlElementAttribute(DataType:="int")> _
        Public Property Id() As Integer
            Get
                Return Me.idField
            End Get
            Set(ByVal value As Integer)
                Me.idField = value
            End Set
        End Property

        Public Property Key() As String
            Get
                Return Me.keyField
            End Get
            Set(ByVal value As String)
                Me.keyField = value
            End Set
        End Property

        Public Property Server() As String
            Get
                Return Me.serverField
            End Get
            Set(ByVal value As String)
                Me.serverField = value
            End Set
        End Property

        Public Property UserName() As String
            Get
                Return Me.userNameField
            End Get
            Set(ByVal value As String)
                Me.userNameField = value
            End Set
        End Property

        Public Property Password() As String
            Get
                Return Me.passwordField
            End Get
            Set(ByVal value As String)
                Me.passwordField = value
            End Set
        End Property

        Public Property DataBaseName() As String
            Get
                Return Me.dataBaseNameField
            End Get
            Set(ByVal value As String)
                Me.dataBaseNameField = value
            End Set
        End Property

        Public Property TableName() As String
            Get
                Return Me.TableNameField
            End Get
            Set(ByVal value As String)
                Me.TableNameField = value
            End Set
        End Property

        Public Property CustomField1() As String
            Get
                Return Me.customField1Field
            End Get
            Set(ByVal value As String)
                Me.customField1Field = value
            End Set
        End Property

        Public Property CustomField2() As String
            Get
                Return Me.customField2Field
            End Get
            Set(ByVal value As String)
                Me.customField2Field = value
            End Set
        End Property

        Public Property CustomField3() As String
            Get
                Return Me.customField3Field
            End Get
            Set(ByVal value As String)
                Me.customField3Field = value
            End Set
        End Property

    End Class
End Namespace
