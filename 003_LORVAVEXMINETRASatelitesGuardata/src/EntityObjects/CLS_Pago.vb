' Holds one payment record as plain in-memory state, together with column-name lookups that let
' outside code map each property to a data column. The nested Fields class gives those names as
' constants, and FieldNames exposes them through overridable read-only properties, so a derived
' FieldNames can rename a column without changing the callers that go through it. The main
' properties only store and return their backing fields; no parsing, checking or cross-field logic
' runs here. The payment also carries two child lists, related documents and taxes, which start
' empty on each new instance and are handed out by reference.
Namespace EntityObjects
    Public Class CLS_Pago

        ''' <summary>
        ''' Record key; it stays 0 until set and maps to the column named by Fields.ID, which is
        ''' NUM_DOC rather than a column called Id.
        ''' </summary>
        Private m_Id As Integer = 0

        ''' <summary>
        ''' Every text field starts as String.Empty, so a new instance returns empty strings rather
        ''' than Nothing, unless a caller later assigns Nothing.
        ''' </summary>
        Private m_FechaPago As String = String.Empty
        Private m_FormaDePagoP As String = String.Empty
        Private m_MonedaP As String = String.Empty
        ''' <summary>
        ''' The exchange rate here and the amount on the next line are kept as text, so any numeric
        ''' format, rounding or parsing is left to the code that fills or reads them.
        ''' </summary>
        Private m_TipoCambioP As String = String.Empty
        Private m_Monto As String = String.Empty
        Private m_NumOperacion As String = String.Empty
        Private m_RfcEmisorCtaOrd As String = String.Empty
        Private m_NomBancoOrdExt As String = String.Empty
        Private m_CtaOrdenante As String = String.Empty
        Private m_RfcEmisorCtaBen As String = String.Empty
        Private m_CtaBeneficiario As String = String.Empty
        Private m_TipoCadPago As String = String.Empty
        Private m_CertPago As String = String.Empty
        Private m_CadPago As String = String.Empty
        Private m_SelloPago As String = String.Empty
        ''' <summary>
        ''' Each instance gets its own empty list here. Without the New, Documentos and Impuestos
        ''' would return Nothing on a fresh object, and callers that add items through the getter
        ''' would fail.
        ''' </summary>
        Private m_List_DocRel As New List(Of CLS_DoctoRelacionado)
        Private m_List_Imp As New List(Of CLS_Impuestos)
        ''' <summary>
        ''' OperacionId is an Integer that defaults to 0. An unset value is therefore
        ''' indistinguishable from a stored id of 0.
        ''' </summary>
        Private m_OperacionId As Integer = 0
        Private m_RFC As String = String.Empty
        ''' <summary>
        ''' Stored as text rather than Boolean, so whatever marker a caller writes is kept and
        ''' compared as a string.
        ''' </summary>
        Private m_IsGenerated As String = String.Empty
        ''' <summary>
        ''' ComprobanteId and ComprobanteBookId are strings here, while CLS_QRCodeInfo keeps the
        ''' same-named values as Integer, so moving them between the two types needs a conversion.
        ''' </summary>
        Private m_ComprobanteId As String = String.Empty
        Private m_ComprobanteBookId As String = String.Empty

        ''' <summary>
        ''' Instance-level column-name map. Each property is Overridable, so a subclass can return a
        ''' different name for a specific column while callers keep reading the same property.
        ''' </summary>
        Public Class FieldNames
            Public Overridable ReadOnly Property ID As String
                Get
                    Return Fields.ID
                End Get
            End Property
            Public Overridable ReadOnly Property FechaPago As String
                Get
                    Return Fields.FechaPago
                End Get
            End Property
            Public Overridable ReadOnly Property FormaDePagoP As String
                Get
                    Return Fields.FormaDePagoP
                End Get
            End Property
            Public Overridable ReadOnly Property MonedaP As String
                Get
                    Return Fields.MonedaP
                End Get
            End Property
            Public Overridable ReadOnly Property TipoCambioP As String
                Get
                    Return Fields.TipoCambioP
                End Get
            End Property
            Public Overridable ReadOnly Property Monto As String
                Get
                    Return Fields.Monto
                End Get
            End Property
            Public Overridable ReadOnly Property NumOperacion As String
                Get
                    Return Fields.NumOperacion
                End Get
            End Property
            Public Overridable ReadOnly Property RfcEmisorCtaOrd As String
                Get
                    Return Fields.RfcEmisorCtaOrd
                End Get
            End Property
            Public Overridable ReadOnly Property NomBancoOrdExt As String
                Get
                    Return Fields.NomBancoOrdExt
                End Get
            End Property
            Public Overridable ReadOnly Property CtaOrdenante As String
                Get
                    Return Fields.CtaOrdenante
                End Get
            End Property
            Public Overridable ReadOnly Property RfcEmisorCtaBen As String
                Get
                    Return Fields.RfcEmisorCtaBen
                End Get
            End Property
            Public Overridable ReadOnly Property CtaBeneficiario As String
                Get
                    Return Fields.CtaBeneficiario
                End Get
            End Property
            Public Overridable ReadOnly Property TipoCadPago As String
                Get
                    Return Fields.TipoCadPago
                End Get
            End Property
            Public Overridable ReadOnly Property CertPago As String
                Get
                    Return Fields.CertPago
                End Get
            End Property
            Public Overridable ReadOnly Property CadPago As String
                Get
                    Return Fields.CadPago
                End Get
            End Property
            Public Overridable ReadOnly Property SelloPago As String
                Get
                    Return Fields.SelloPago
                End Get
            End Property
            ''' <summary>
            ''' From here on, the names come from EFacturasCatalogsFieldNames and
            ''' ProxyBussinessObjects.FieldNames instead of Fields. They can therefore differ from
            ''' the Fields constants of the same name, such as Fields.OperacionId, and code that
            ''' mixes the two maps must not assume they match.
            ''' </summary>
            Public Overridable ReadOnly Property OperacionId As String
                Get
                    Return LORVAVEX.MINETRA.Satelites.Guardata.Core.EFacturasCatalogsFieldNames.OperacionID
                End Get
            End Property
            ''' <summary>
            ''' In FieldNames, the RFC column name is taken from another library's FieldNames class,
            ''' whereas Fields.RFC is the literal "RFC".
            ''' </summary>
            Public Overridable ReadOnly Property RFC As String
                Get
                    Return LORVAVEX.PROCNASA.ProxyBussinessObjects.FieldNames.RFC
                End Get
            End Property
            Public Overridable ReadOnly Property IsGenerated As String
                Get
                    Return LORVAVEX.MINETRA.Satelites.Guardata.Core.EFacturasCatalogsFieldNames.IsGenerated
                End Get
            End Property
            Public Overridable ReadOnly Property ComprobanteId As String
                Get
                    Return LORVAVEX.MINETRA.Satelites.Guardata.Core.EFacturasCatalogsFieldNames.ComprobanteId
                End Get
            End Property
            Public Overridable ReadOnly Property ComprobanteBookId As String
                Get
                    Return LORVAVEX.MINETRA.Satelites.Guardata.Core.EFacturasCatalogsFieldNames.ComprobanteBookId
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Compile-time constants that can be used without creating an instance. The first sixteen
        ''' FieldNames properties return these, and the remaining five take their names from
        ''' elsewhere.
        ''' </summary>
        Public Class Fields
            ''' <summary>
            ''' The key column is NUM_DOC even though the property is named Id, so lookups by
            ''' property name will not find it.
            ''' </summary>
            Public Const ID As String = "NUM_DOC"
            Public Const FechaPago As String = "FechaPago"
            Public Const FormaDePagoP As String = "FormaDePagoP"
            Public Const MonedaP As String = "MonedaP"
            Public Const TipoCambioP As String = "TipoCambioP"
            Public Const Monto As String = "Monto"
            Public Const NumOperacion As String = "NumOperacion"
            Public Const RfcEmisorCtaOrd As String = "RfcEmisorCtaOrd"
            Public Const NomBancoOrdExt As String = "NomBancoOrdExt"
            Public Const CtaOrdenante As String = "CtaOrdenante"
            Public Const RfcEmisorCtaBen As String = "RfcEmisorCtaBen"
            Public Const CtaBeneficiario As String = "CtaBeneficiario"
            Public Const TipoCadPago As String = "TipoCadPago"
            Public Const CertPago As String = "CertPago"
            Public Const CadPago As String = "CadPago"
            Public Const SelloPago As String = "SelloPago"
            Public Const OperacionId As String = "OperacionId"
            Public Const RFC As String = "RFC"
            Public Const IsGenerated As String = "IsGenerated"
            Public Const ComprobanteId As String = "ComprobanteId"
            Public Const ComprobanteBookId As String = "ComprobanteBookId"
        End Class

        ''' <summary>
        ''' Plain get/set pairs follow. None of them validates, trims or converts its value, so
        ''' whatever is assigned is returned unchanged.
        ''' </summary>
        Public Property Id() As Integer
            Get
                Return m_Id
            End Get
            Set(ByVal Value As Integer)
                m_Id = Value
            End Set
        End Property
        Public Property FechaPago() As String
            Get
                Return m_FechaPago
            End Get
            Set(ByVal Value As String)
                m_FechaPago = Value
            End Set
        End Property
        Public Property FormaDePagoP() As String
            Get
                Return m_FormaDePagoP
            End Get
            Set(ByVal Value As String)
                m_FormaDePagoP = Value
            End Set
        End Property
        Public Property MonedaP() As String
            Get
                Return m_MonedaP
            End Get
            Set(ByVal Value As String)
                m_MonedaP = Value
            End Set
        End Property
        Public Property TipoCambioP() As String
            Get
                Return m_TipoCambioP
            End Get
            Set(ByVal Value As String)
                m_TipoCambioP = Value
            End Set
        End Property
        Public Property Monto() As String
            Get
                Return m_Monto
            End Get
            Set(ByVal Value As String)
                m_Monto = Value
            End Set
        End Property
        Public Property NumOperacion() As String
            Get
                Return m_NumOperacion
            End Get
            Set(ByVal Value As String)
                m_NumOperacion = Value
            End Set
        End Property
        Public Property RfcEmisorCtaOrd() As String
            Get
                Return m_RfcEmisorCtaOrd
            End Get
            Set(ByVal Value As String)
                m_RfcEmisorCtaOrd = Value
            End Set
        End Property
        Public Property NomBancoOrdExt() As String
            Get
                Return m_NomBancoOrdExt
            End Get
            Set(ByVal Value As String)
                m_NomBancoOrdExt = Value
            End Set
        End Property
        Public Property CtaOrdenante() As String
            Get
                Return m_CtaOrdenante
            End Get
            Set(ByVal Value As String)
                m_CtaOrdenante = Value
            End Set
        End Property
        Public Property RfcEmisorCtaBen() As String
            Get
                Return m_RfcEmisorCtaBen
            End Get
            Set(ByVal Value As String)
                m_RfcEmisorCtaBen = Value
            End Set
        End Property
        Public Property CtaBeneficiario() As String
            Get
                Return m_CtaBeneficiario
            End Get
            Set(ByVal Value As String)
                m_CtaBeneficiario = Value
            End Set
        End Property
        Public Property TipoCadPago() As String
            Get
                Return m_TipoCadPago
            End Get
            Set(ByVal Value As String)
                m_TipoCadPago = Value
            End Set
        End Property
        Public Property CertPago() As String
            Get
                Return m_CertPago
            End Get
            Set(ByVal Value As String)
                m_CertPago = Value
            End Set
        End Property
        Public Property CadPago() As String
            Get
                Return m_CadPago
            End Get
            Set(ByVal Value As String)
                m_CadPago = Value
            End Set
        End Property
        Public Property SelloPago() As String
            Get
                Return m_SelloPago
            End Get
            Set(ByVal Value As String)
                m_SelloPago = Value
            End Set
        End Property
        ''' <summary>
        ''' Returns the live list, not a copy, so items added through the getter change this
        ''' payment. The setter replaces the whole list and accepts Nothing, after which the getter
        ''' returns Nothing.
        ''' </summary>
        Public Property Documentos() As List(Of CLS_DoctoRelacionado)
            Get
                Return m_List_DocRel
            End Get
            Set(ByVal value As List(Of CLS_DoctoRelacionado))
                m_List_DocRel = value
            End Set
        End Property
        ''' <summary>
        ''' Same sharing rule as Documentos: the getter exposes the backing list itself, and the
        ''' setter swaps it out wholesale.
        ''' </summary>
        Public Property Impuestos() As List(Of CLS_Impuestos)
            Get
                Return m_List_Imp
            End Get
            Set(ByVal value As List(Of CLS_Impuestos))
                m_List_Imp = value
            End Set
        End Property
        Public Property OperacionId() As Integer
            Get
                Return m_OperacionId
            End Get
            Set(value As Integer)
                m_OperacionId = value
            End Set
        End Property
        Public Property RFC() As String
            Get
                Return m_RFC
            End Get
            Set(value As String)
                m_RFC = value
            End Set
        End Property
        ''' <summary>
        ''' Typed String rather than Boolean, matching its field, so checks against it are string
        ''' comparisons. An unset value reads as an empty string.
        ''' </summary>
        Public Property IsGenerated() As String
            Get
                Return m_IsGenerated
            End Get
            Set(value As String)
                m_IsGenerated = value
            End Set
        End Property
        Public Property ComprobanteId As String
            Get
                Return m_ComprobanteId
            End Get
            Set(value As String)
                m_ComprobanteId = value
            End Set
        End Property
        Public Property ComprobanteBookId As String
            Get
                Return m_ComprobanteBookId
            End Get
            Set(value As String)
                m_ComprobanteBookId = value
            End Set
        End Property

    End Class
End Namespace
