Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer

Namespace EntityObjects
    ''' <summary>
    ''' An invoice series for one RFC: its folio range, next folio, approval data and active flag.
    ''' There are no column-name constants in this class.
    ''' </summary>
    Public Class CLS_SerieInfo
#Region " Campos "

        ''' <summary>
        ''' Id
        ''' </summary>
        Private m_Id As Integer = 0

        ''' <summary>
        ''' Rfc
        ''' </summary>
        Private m_Rfc As String = String.Empty

        ''' <summary>
        ''' OperationType
        ''' </summary>
        Private m_OperationType As Integer = 0

        ''' <summary>
        ''' Serie
        ''' </summary>
        Private m_Serie As String = String.Empty

        ''' <summary>
        ''' ApprovalNumber
        ''' </summary>
        Private m_ApprovalNumber As Integer = 0

        ''' <summary>
        ''' ApprovalYear
        ''' </summary>
        Private m_ApprovalYear As Integer = 0

        ''' <summary>
        ''' FirstFolio
        ''' </summary>
        Private m_FirstFolio As Long = 0


        ''' <summary>
        ''' LastFolio
        ''' </summary>
        Private m_LastFolio As Long = 0

        ''' <summary>
        ''' NextFolio
        ''' </summary>
        Private m_NextFolio As Long = 0

        ''' <summary>
        ''' A new series starts active.
        ''' </summary>
        Private m_Active As Boolean = True

        Private m_SerieKey As String = String.Empty

        ''' <summary>
        ''' Created in the constructor, so a new instance has an empty list rather than Nothing.
        ''' </summary>
        Private m_Folios As List(Of CLS_FoliosInfo)

        ''' <summary>
        ''' There is no initializer, so unlike the other strings this stays Nothing until set. It is
        ''' kept apart from Folios, and setting one does not update the other.
        ''' </summary>
        Private m_XmlFolios As String

        Private m_BookId As Integer = 0

        Private m_TimbraFactura As String = String.Empty
        Public Sub New()

            m_Folios = New List(Of CLS_FoliosInfo)

        End Sub

#End Region 'Campos

#Region " Propiedades "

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
        ''' Obtiene o establece el Rfc 
        ''' </summary>
        ''' <value>Propiedad de tipo String</value>
        Public Property Rfc() As String
            Get
                ' Reads go through ParseRfcString, so the value returned can differ from the one
                ' assigned. Only m_Rfc holds the text as it was set.
                Return ParseRfcString(m_Rfc)
            End Get
            Set(ByVal Value As String)
                m_Rfc = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el OperationType 
        ''' </summary>
        ''' <value>Propiedad de tipo TypeCFD</value>
        Public Property OperationType() As TypeCFD
            Get
                ' The stored Integer is cast without any check, so a value that no TypeCFD member
                ' names is returned unchanged. The default of 0 gives whichever member has value
                ' 0, if any.
                Return CType(m_OperationType, TypeCFD)
            End Get
            Set(ByVal Value As TypeCFD)
                m_OperationType = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el Serie 
        ''' </summary>
        ''' <value>Propiedad de tipo String</value>
        Public Property Serie() As String
            Get
                Return m_Serie
            End Get
            Set(ByVal Value As String)
                m_Serie = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el ApprovalNumber 
        ''' </summary>
        ''' <value>Propiedad de tipo Integer</value>
        Public Property ApprovalNumber() As Integer
            Get
                Return m_ApprovalNumber
            End Get
            Set(ByVal Value As Integer)
                m_ApprovalNumber = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el ApprovalYear 
        ''' </summary>
        ''' <value>Propiedad de tipo Integer</value>
        Public Property ApprovalYear() As Integer
            Get
                Return m_ApprovalYear
            End Get
            Set(ByVal Value As Integer)
                m_ApprovalYear = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el FirstFolio 
        ''' </summary>
        ''' <value>Propiedad de tipo Long</value>
        Public Property FirstFolio() As Long
            Get
                Return m_FirstFolio
            End Get
            Set(ByVal Value As Long)
                m_FirstFolio = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el LastFolio 
        ''' </summary>
        ''' <value>Propiedad de tipo Long</value>
        Public Property LastFolio() As Long
            Get
                Return m_LastFolio
            End Get
            Set(ByVal Value As Long)
                m_LastFolio = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el NextFolio 
        ''' </summary>
        ''' <value>Propiedad de tipo Long</value>
        Public Property NextFolio() As Long
            Get
                ' FirstFolio, LastFolio and NextFolio all start at 0 and are set independently.
                ' Nothing in this class keeps NextFolio between FirstFolio and LastFolio.
                Return m_NextFolio
            End Get
            Set(ByVal Value As Long)
                m_NextFolio = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece si la serie está activa
        ''' </summary>
        ''' <value>Propiedad de tipo Boolean</value>

        Public Property Active() As Boolean
            Get
                Return m_Active
            End Get
            Set(ByVal Value As Boolean)
                m_Active = Value
            End Set
        End Property

        Public Property Folios() As List(Of CLS_FoliosInfo)
            Get
                Return m_Folios
            End Get
            Set(ByVal Value As List(Of CLS_FoliosInfo))
                m_Folios = Value
            End Set
        End Property

        ''' <summary>
        ''' The property is named SerialKey, but its field is m_SerieKey.
        ''' </summary>
        Public Property SerialKey() As String
            Get
                Return m_SerieKey
            End Get
            Set(ByVal Value As String)
                m_SerieKey = Value
            End Set
        End Property

        Public Property XmlFolios() As String
            Get
                Return m_XmlFolios
            End Get
            Set(ByVal Value As String)
                m_XmlFolios = Value
            End Set
        End Property

        Public Property BookId() As Integer
            Get
                Return m_BookId
            End Get
            Set(ByVal Value As Integer)
                m_BookId = Value
            End Set
        End Property

        ''' <summary>
        ''' TimbraFactura is text, not a Boolean like OmitirFactura.
        ''' </summary>
        Public Property TimbraFactura() As String
            Get
                Return m_TimbraFactura
            End Get
            Set(ByVal Value As String)
                m_TimbraFactura = Value
            End Set
        End Property

        ''' <summary>
        ''' OmitirFactura and IsRetencion are auto-properties, and both default to False.
        ''' </summary>
        Public Property OmitirFactura As Boolean = False

        Public Property IsRetencion As Boolean
#End Region 'Prpiedades

    End Class
End Namespace
