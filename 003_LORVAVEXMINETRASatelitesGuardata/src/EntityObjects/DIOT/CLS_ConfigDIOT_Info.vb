' Reads and writes the DIOT configuration as XML. Deserialize rebuilds a CLS_ConfigDIOT_Info from
' a file path, and Serialize writes an instance to a path; both use XmlSerializer. Both methods
' turn any failure into a new Exception that keeps only the original message.
Imports System.IO
Imports System.Xml.Serialization

Namespace EntityObjects.DIOT
    <XmlRootAttribute("CLS_ConfigDIOT_Info")>
    Public Class CLS_ConfigDIOT_Info
        ''' <summary>
        ''' Nothing in this class replaces the &lt;0&gt; token or uses this name; both methods take
        ''' a full path from the caller.
        ''' </summary>
        Public Const FIleName As String = "ConfigurationDIOT<0>.xml"
        Private _configGeneral As General

        ''' <summary>
        ''' XmlSerializer also calls this constructor, so a file without a configGeneral element
        ''' still produces a non-null General.
        ''' </summary>
        Public Sub New()
            configGeneral = New General()
        End Sub

        <XmlElement("configGeneral")>
        Public Property configGeneral() As General
            Get
                Return _configGeneral
            End Get
            Set(ByVal value As General)
                _configGeneral = value
            End Set
        End Property
        Public Shared Function Deserialize(ByVal path As String) As CLS_ConfigDIOT_Info
            Try
                Dim DeserialFile As New XmlSerializer(GetType(CLS_ConfigDIOT_Info))
                Using configFileInfo As TextReader = New StringReader(File.ReadAllText(path))
                    Dim parModulo = CType(DeserialFile.Deserialize(configFileInfo), CLS_ConfigDIOT_Info)
                    Return parModulo
                End Using
            Catch ex As Exception
                Throw New Exception(String.Format("Error al recuperar los datos de la configuracion DIOT: {0}", ex.Message))
            End Try
        End Function

        Public Shared Function Serialize(ByVal path As String, configInfo As Object) As Boolean
            Try
                ' The serializer is built for CLS_ConfigDIOT_Info even though configInfo is typed
                ' Object, so passing any other type fails and is reported as a save error.
                Dim SerialFile As XmlSerializer = New XmlSerializer(GetType(CLS_ConfigDIOT_Info))
                ' File.Create overwrites any existing file at the path, and the method never
                ' returns False because every failure throws.
                Using fileInfo As Stream = File.Create(path)
                    SerialFile.Serialize(fileInfo, configInfo)
                    fileInfo.Close()
                End Using
                Return True
            Catch ex As Exception
                Throw New Exception(String.Format("Error al guardar los datos de la configuracion DIOT: {0}", ex.Message))
            End Try
        End Function
    End Class
End Namespace
