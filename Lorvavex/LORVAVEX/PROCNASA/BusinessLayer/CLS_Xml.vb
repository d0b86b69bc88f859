Imports System.Xml

Namespace LORVAVEX.PROCNASA.BusinessLayer
    ''' <summary>Utilerías de documentos XML.</summary>
    Public Class CLS_Xml
        ''' <summary>El atributo con ese nombre del elemento raíz; Nothing si no lo lleva.</summary>
        Public Function GetDocumentAttribute(ByVal Document As XmlDocument, ByVal Name As String) As XmlAttribute
            Return Document.DocumentElement.Attributes(Name)
        End Function
    End Class
End Namespace
