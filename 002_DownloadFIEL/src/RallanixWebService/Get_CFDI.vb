Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Xml.Serialization


Namespace RallanixWebService
    
    ''' <summary>
    ''' This is an XML-serializable message with three unqualified string elements, Fecha_I, Fecha_F
    ''' and RFC, written in that fixed order under the given namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:com:lh:selling:mx:facturas:send_cfdi")>  _
    Public Class Get_CFDI
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' The dates are kept as plain strings, and no format is enforced here.
        ''' </summary>
        Private fecha_IField As String
        
        Private fecha_FField As String
        
        Private rFCField As String
        
        '''<comentarios/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property Fecha_I() As String
            Get
                Return Me.fecha_IField
            End Get
            Set
                Me.fecha_IField = value
                ' The notification is raised on every set, even when the new value equals the old
                ' one.
                Me.RaisePropertyChanged("Fecha_I")
            End Set
        End Property
        
        '''<comentarios/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property Fecha_F() As String
            Get
                Return Me.fecha_FField
            End Get
            Set
                Me.fecha_FField = value
                Me.RaisePropertyChanged("Fecha_F")
            End Set
        End Property
        
        '''<comentarios/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=2)>  _
        Public Property RFC() As String
            Get
                Return Me.rFCField
            End Get
            Set
                Me.rFCField = value
                Me.RaisePropertyChanged("RFC")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' RaiseEvent does nothing when there are no subscribers, so setters work without any
        ''' listener attached.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
End Namespace
