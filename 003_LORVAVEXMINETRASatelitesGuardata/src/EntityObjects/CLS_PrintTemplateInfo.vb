' Carries one print template's identity and report data as simple stored values, with FieldName
' constants giving the column each property maps to.
Namespace EntityObjects
    Public Class CLS_PrintTemplateInfo
        ''' <summary>
        ''' Dim at class level makes these fields private. The strings start empty and Id starts at
        ''' 0, so an unfilled template returns empty text rather than Nothing.
        ''' </summary>
        Dim m_Id As Integer = 0
        Dim m_Descripcion As String = String.Empty
        Dim m_ReportName As String = String.Empty
        Dim m_ReportType As String = String.Empty
        Dim m_Report As String = String.Empty

        Public Class FieldName

            Public Const Id As String = "NUM_DOC"
            ''' <summary>
            ''' Descripcion reads the TemplateName column, so the property and column names differ,
            ''' while Id maps to NUM_DOC as CLS_Pago's key does.
            ''' </summary>
            Public Const Descripcion As String = "TemplateName"
            Public Const ReportName As String = "ReportName"
            Public Const ReportType As String = "ReportType"
            Public Const Report As String = "Report"

        End Class


        Public Property Id() As Integer
            Get
                Return m_Id
            End Get
            Set(ByVal Value As Integer)
                m_Id = Value
            End Set
        End Property
        Public Property Descripcion() As String
            Get
                Return m_Descripcion
            End Get
            Set(ByVal Value As String)
                m_Descripcion = Value
            End Set
        End Property
        Public Property ReportName() As String
            Get
                Return m_ReportName
            End Get
            Set(ByVal Value As String)
                m_ReportName = Value
            End Set
        End Property
        Public Property ReportType() As String
            Get
                Return m_ReportType
            End Get
            Set(ByVal Value As String)
                m_ReportType = Value
            End Set
        End Property
        ''' <summary>
        ''' Report is held as a string and returned unchanged; nothing here converts it or checks
        ''' its content.
        ''' </summary>
        Public Property Report() As String
            Get
                Return m_Report
            End Get
            Set(ByVal Value As String)
                m_Report = Value
            End Set
        End Property

    End Class
End Namespace
