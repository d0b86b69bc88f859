' Holds the stored QR code bytes for one comprobante, identified by comprobante id, book id and
' direction, with FieldName constants naming the matching columns.
Namespace EntityObjects
    Public Class CLS_QRCodeInfo
        ''' <summary>
        ''' These fields have no initializers. The integers start at 0, Direction at its type's
        ''' default value, and QRCode at Nothing until a caller assigns bytes.
        ''' </summary>
        Private m_id As Integer
        Private m_ComprobanteId As Integer
        Private m_ComprobanteBookId As Integer
        Private m_Direction As CLS_ComprobanteInfo.eCFDDirection
        Private m_QRCode As Byte()

        Public Class FieldName
            ''' <summary>
            ''' This key column name is written as lowercase num_doc, while the other entities here
            ''' use NUM_DOC, so any lookup that compares names case-sensitively must use this exact
            ''' text.
            ''' </summary>
            Public Const ID As String = "num_doc"
            Public Const ComprobanteId As String = "ComprobanteId"
            Public Const ComprobanteBookId As String = "ComprobanteBookId"
            Public Const Direction As String = "Direction"
            Public Const QRCode As String = "QRCode"
        End Class

        Public Property Id() As Integer
            Get
                Return m_id
            End Get
            Set(ByVal Value As Integer)
                m_id = Value
            End Set
        End Property
        Public Property ComprobanteId() As Integer
            Get
                Return m_ComprobanteId
            End Get
            Set(ByVal Value As Integer)
                m_ComprobanteId = Value
            End Set
        End Property
        Public Property ComprobanteBookId() As Integer
            Get
                Return m_ComprobanteBookId
            End Get
            Set(ByVal Value As Integer)
                m_ComprobanteBookId = Value
            End Set
        End Property
        Public Property Direction() As CLS_ComprobanteInfo.eCFDDirection
            Get
                Return m_Direction
            End Get
            Set(ByVal value As CLS_ComprobanteInfo.eCFDDirection)
                m_Direction = value
            End Set
        End Property
        ''' <summary>
        ''' Getter and setter pass the array reference through without copying, so changing the
        ''' bytes of the returned array changes this object's QR code. An unset value returns
        ''' Nothing.
        ''' </summary>
        Public Property QRCode() As Byte()
            Get
                Return m_QRCode
            End Get
            Set(value As Byte())
                m_QRCode = value
            End Set
        End Property


    End Class
End Namespace
