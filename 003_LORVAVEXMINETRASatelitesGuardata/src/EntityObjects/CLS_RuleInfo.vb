Namespace EntityObjects
    ''' <summary>
    ''' A print rule holds a printer, a template, a copy count, an order and a priority, plus the
    ''' field/value pairs kept in Rules.
    ''' </summary>
    Public Class CLS_RuleInfo
        ''' <summary>
        ''' Id
        ''' </summary>
        Private m_Id As Integer = 0

        ''' <summary>
        ''' RuleName
        ''' </summary>
        Private m_RuleName As String = String.Empty

        ''' <summary>
        ''' PrinterName
        ''' </summary>
        Private m_PrinterName As String = String.Empty

        ''' <summary>
        ''' TemplateName
        ''' </summary>
        Private m_TemplateName As String = String.Empty

        ''' <summary>
        ''' TemplateId
        ''' </summary>
        Private m_TemplateId As Integer = 0

        ''' <summary>
        ''' Copies
        ''' </summary>
        Private m_Copies As Integer = 1

        ''' <summary>
        ''' Orden
        ''' </summary>
        Private m_Orden As Integer = 1

        ''' <summary>
        ''' Prioridad
        ''' </summary>
        Private m_Prioridad As Integer = 0

        ''' <summary>
        ''' PrintTemplate
        ''' </summary>
        Private m_PrintTemplate As CLS_PrintTemplateInfo = Nothing

        ''' <summary>
        ''' Rules
        ''' </summary>
        Private m_Rules As New List(Of CLS_RuleFieldsInfo)

        ''' <summary>
        ''' One field name and value pair of a rule, both held as text. No matching logic lives in
        ''' this class.
        ''' </summary>
        Public Class CLS_RuleFieldsInfo

            ''' <summary>
            ''' Id
            ''' </summary>
            Private m_Id As Integer = 0

            ''' <summary>
            ''' FieldName
            ''' </summary>
            Private m_FieldName As String = String.Empty

            ''' <summary>
            ''' FieldValue
            ''' </summary>
            Private m_FieldValue As String = String.Empty

            ''' <summary>
            ''' RuleFieldName is stored in column "FieldName" through the constant Name. There is no
            ''' constant for Id.
            ''' </summary>
            Public Class FieldName
                Public Const Name As String = "FieldName"
                Public Const FieldValue As String = "FieldValue"
            End Class
            ''' <summary>
            ''' Obtiene o establece el Id
            ''' </summary>
            ''' <value>Propiedad de tipo Integer</value>
            Public Property Id() As Integer
                Get
                    Return m_Id
                End Get
                Set(ByVal Value As Integer)
                    m_Id = Value
                End Set
            End Property

            ''' <summary>
            ''' Obtiene o establece el RuleFieldName 
            ''' </summary>
            ''' <value>Propiedad de tipo String</value>
            Public Property RuleFieldName() As String
                Get
                    Return m_FieldName
                End Get
                Set(ByVal Value As String)
                    m_FieldName = Value
                End Set
            End Property

            ''' <summary>
            ''' Obtiene o establece el RuleFieldValue
            ''' </summary>
            ''' <value>Propiedad de tipo String</value>
            Public Property RuleFieldValue() As String
                Get
                    Return m_FieldValue
                End Get
                Set(ByVal Value As String)
                    m_FieldValue = Value
                End Set
            End Property

        End Class
        ''' <summary>
        ''' Nombre maps to column RuleName, Copias to Copies and Orden to OrderRule. TemplateName
        ''' and PrintTemplate have no column constant here.
        ''' </summary>
        Public Class FieldName
            Public Const Id As String = "num_doc"
            Public Const RuleName As String = "RuleName"
            Public Const PrinterName As String = "PrinterName"
            Public Const TemplateId As String = "TemplateId"
            Public Const Copies As String = "Copies"
            Public Const Orden As String = "OrderRule"
            Public Const Prioridad As String = "Prioridad"
        End Class
        ''' <summary>
        ''' Obtiene o establece el Id
        ''' </summary>
        ''' <value>Propiedad de tipo Integer</value>
        Public Property Id() As Integer
            Get
                Return m_Id
            End Get
            Set(ByVal Value As Integer)
                m_Id = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el Nombre 
        ''' </summary>
        ''' <value>Propiedad de tipo String</value>
        Public Property Nombre() As String
            Get
                Return m_RuleName
            End Get
            Set(ByVal Value As String)
                m_RuleName = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el PrinterName
        ''' </summary>
        ''' <value>Propiedad de tipo String</value>
        Public Property PrinterName() As String
            Get
                Return m_PrinterName
            End Get
            Set(ByVal Value As String)
                m_PrinterName = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el TemplateName
        ''' </summary>
        ''' <value>Propiedad de tipo String</value>
        Public Property TemplateName() As String
            Get
                Return m_TemplateName
            End Get
            Set(ByVal Value As String)
                m_TemplateName = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el TemplateId 
        ''' </summary>
        ''' <value>Propiedad de tipo Integer</value>
        Public Property TemplateId() As Integer
            Get
                ' Starts at 0 and is never checked against PrintTemplate or TemplateName.
                Return m_TemplateId
            End Get
            Set(ByVal Value As Integer)
                m_TemplateId = Value
            End Set
        End Property
        ''' <summary>
        ''' Obtiene o establece el Copies
        ''' </summary>
        ''' <value>Propiedad de tipo Integer</value>
        Public Property Copias() As Integer
            Get
                ' Starts at 1 rather than 0. Nothing here rejects 0 or a negative count.
                Return m_Copies
            End Get
            Set(ByVal Value As Integer)
                m_Copies = Value
            End Set
        End Property
        ''' <summary>
        ''' Obtiene o establece el Orden
        ''' </summary>
        ''' <value>Propiedad de tipo Integer</value>
        Public Property Orden() As Integer
            Get
                ' Orden also starts at 1, while Prioridad starts at 0.
                Return m_Orden
            End Get
            Set(ByVal Value As Integer)
                m_Orden = Value
            End Set
        End Property
        ''' <summary>
        ''' Obtiene o establece el Prioridad 
        ''' </summary>
        ''' <value>Propiedad de tipo Integer</value>
        Public Property Prioridad() As Integer
            Get
                Return m_Prioridad
            End Get
            Set(ByVal Value As Integer)
                m_Prioridad = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece las Rules 
        ''' </summary>
        Public Property Rules() As List(Of CLS_RuleFieldsInfo)
            Get
                ' Returns the live list, not a copy, so adding or removing items changes this
                ' rule. The list starts empty and is never Nothing unless the setter is given
                ' Nothing.
                Return m_Rules
            End Get
            Set(ByVal Value As List(Of CLS_RuleFieldsInfo))
                ' Replaces the reference. Code still holding the old list no longer affects this
                ' rule.
                m_Rules = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el PrintTemplate 
        ''' </summary>
        ''' <value>Propiedad de tipo CLS_PrintTemplateInfo</value>
        Public Property PrintTemplate() As CLS_PrintTemplateInfo
            Get
                ' Nothing until assigned. TemplateId and TemplateName are kept separately and are
                ' not updated from it.
                Return m_PrintTemplate
            End Get
            Set(ByVal Value As CLS_PrintTemplateInfo)
                m_PrintTemplate = Value
            End Set
        End Property
    End Class
End Namespace
