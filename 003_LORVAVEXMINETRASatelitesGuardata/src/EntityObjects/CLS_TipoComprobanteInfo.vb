' Describes one receipt type: its operation type, description, CFD kind, direction, withholding
' flag, and the report that renders it. FieldName maps these properties to column names, which
' often differ from the property names. FindBy compares two instances by description alone, so two
' types with different ids but the same description count as equal. Defaults are set on the
' fields. TipoCfd starts at Ingreso, ReportType at "RDLC", and the others at zero, False or empty.
Namespace EntityObjects

    Public Class CLS_TipoComprobanteInfo
        ''' <summary>
        ''' Id
        ''' </summary>
        Private m_Id As Integer = 0

        ''' <summary>
        ''' TipoOperacion
        ''' </summary>
        Private m_TipoOperacion As TipoOperacion = 0

        ''' <summary>
        ''' Descripcion
        ''' </summary>
        Private m_Descripcion As String = String.Empty

        ''' <summary>
        ''' TipoCfd
        ''' </summary>
        Private m_TipoCfd As TypeCFD = TypeCFD.Ingreso

        ''' <summary>
        ''' ReportName
        ''' </summary>
        Private m_ReportName As String = String.Empty

        ''' <summary>
        ''' Reporte
        ''' </summary>
        Private m_Reporte As String = String.Empty

        ''' <summary>
        ''' ReportType
        ''' </summary>
        Private m_ReportType As String = "RDLC"

        ''' <summary>
        ''' Defaults to False. FieldName maps it to the "EsRetencion" column, not "IsRetencion".
        ''' </summary>
        Private m_Isretencion As Boolean

        ''' <summary>
        ''' Left at the enum's zero value until set, unlike TipoCfd, which starts at a named member,
        ''' Ingreso.
        ''' </summary>
        Private m_CFDDirection As CLS_ComprobanteInfo.eCFDDirection


        ''' <summary>
        ''' Values start at 1, so a TypeStatus variable left at its default of 0 matches neither
        ''' Pendiente nor Terminado.
        ''' </summary>
        Public Enum TypeStatus
            Pendiente = 1
            Terminado = 2
        End Enum
        ''' <summary>
        ''' Several column names differ from their properties. Id maps to "NUM_DOC", Descripcion to
        ''' "TypeDescription", TipoCfd to "CFDType" and IsRetencion to "EsRetencion". Keep these in
        ''' step with the stored columns when renaming.
        ''' </summary>
        Public Class FieldName
            Public Const Id As String = "NUM_DOC"
            Public Const TypeDescription As String = "TypeDescription"
            Public Const CFDType As String = "CFDType"
            Public Const CFDDirection As String = "CFDDirection"
            Public Const ReportName As String = "ReportName"
            Public Const Report As String = "Report"
            Public Const ReportType As String = "ReportType"
            Public Const Isretencion As String = "EsRetencion"
            Public Const TipoOperacion As String = "TipoOperacion"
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
        ''' Obtiene o establece el TipoOperacion 
        ''' </summary>
        ''' <value>Propiedad de tipo TipoOperacion</value>
        Public Property TipoOperacion() As TipoOperacion
            Get
                Return m_TipoOperacion
            End Get
            Set(ByVal Value As TipoOperacion)
                m_TipoOperacion = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece la Descripcion 
        ''' </summary>
        ''' <value>Propiedad de tipo String</value>
        Public Property Descripcion() As String
            Get
                Return m_Descripcion
            End Get
            Set(ByVal Value As String)
                m_Descripcion = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el TipoCfd 
        ''' </summary>
        ''' <value>Propiedad de tipo TypeCFD</value>
        Public Property TipoCfd() As TypeCFD
            Get
                Return m_TipoCfd
            End Get
            Set(ByVal Value As TypeCFD)
                m_TipoCfd = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el ReportName 
        ''' </summary>
        ''' <value>Propiedad de tipo String</value>
        Public Property ReportName() As String
            Get
                Return m_ReportName
            End Get
            Set(ByVal Value As String)
                m_ReportName = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el Reporte 
        ''' </summary>
        Public Property Report() As String
            Get
                Return m_Reporte
            End Get
            Set(ByVal Value As String)
                m_Reporte = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el ReportType 
        ''' </summary>
        Public Property ReportType() As String
            Get
                ' Returns "RDLC" unless it has been set, because the backing field is initialized
                ' to that value.
                Return m_ReportType
            End Get
            Set(ByVal Value As String)
                m_ReportType = Value
            End Set
        End Property

        Public Property CFDDirection() As CLS_ComprobanteInfo.eCFDDirection
            Get
                Return m_CFDDirection
            End Get
            Set(ByVal Value As CLS_ComprobanteInfo.eCFDDirection)
                m_CFDDirection = Value
            End Set
        End Property

        Public Property IsRetencion() As Boolean
            Get
                Return m_Isretencion
            End Get
            Set(ByVal Value As Boolean)
                m_Isretencion = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns True when the argument's Descripcion equals this instance's Descripcion,
        ''' ignoring Id, TipoCfd and every other field. For example, types with ids 1 and 2 that are
        ''' both described "Factura" match. Under VB string rules, Nothing and "" compare equal.
        ''' Passing Nothing as TipoInfo throws NullReferenceException on the member access.
        ''' </summary>
        Public Function FindBy(ByVal TipoInfo As CLS_TipoComprobanteInfo) As Boolean

            With TipoInfo
                ' Inside the With block, .Descripcion is the argument's value and the bare
                ' Descripcion is this instance's. Assigning to FindBy sets the function's return
                ' value.
                FindBy = (.Descripcion = Descripcion)
            End With

        End Function


    End Class
End Namespace
