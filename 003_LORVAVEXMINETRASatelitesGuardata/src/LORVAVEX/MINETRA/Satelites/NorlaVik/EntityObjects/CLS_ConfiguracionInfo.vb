' Holds one module's runtime settings: directories, mail and printer switches, copy counts, retry
' count, the selected interface/import/feedback flow, the text encoding, and database connection
' text. It has no behaviour beyond get/set properties over private fields. Three nested enums and
' the FieldName constants describe the values a loader would store and look up. Defaults set in
' the field initializers define what a fresh instance reports before anything is loaded.
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core
Namespace Global.LORVAVEX.MINETRA.Satelites.NorlaVik.EntityObjects
Public Class CLS_ConfiguracionInfo


    ''' <summary>
    ''' Name strings for most settings. Only some properties have one: ModuleName,
    ''' ApplicationDirectory, SucursalPrefix, RfcCompany and the five database properties have no
    ''' constant here. Id maps to "num_doc", which is lower case, unlike "Num_Doc" in
    ''' CLS_Conf_Import_SPInfo. Case-sensitive lookups would treat these two strings as different.
    ''' </summary>
    Public Class FieldName
        Public Const Id As String = "num_doc"
        Public Const Code As String = "Clave"
        Public Const InputDirectory As String = "DirEntrada"
        Public Const OutputDirectory As String = "DirSalida"
        Public Const TempDirectory As String = "DirTemporal"
        Public Const DefaultMail As String = "EmailDefault"
        Public Const ErrorMailAdmon As String = "ErrorMailAdmon"
        Public Const MessageToClient As String = "MensajeCliente"
        Public Const AutomaticSendToMailFactura As String = "CorreoEnvioAuto"
        Public Const AutomaticSendToMailNota As String = "CorreoEnvioNotaAuto"
        Public Const AutomaticSendToPrinterFactura As String = "ImpresionAuto"
        Public Const PrinterNameFacturas As String = "Impresora"
        ''' <summary>
        ''' The constant is named PrinterAux and holds "ImpresoraAux". No property uses that exact
        ''' name, so map it with care.
        ''' </summary>
        Public Const PrinterAux As String = "ImpresoraAux"
        Public Const NumberOfCopiesFactura As String = "NumCopias"
        Public Const AutomaticSendToPrinterNota As String = "ImpresionAutoNC"
        Public Const PrinterNameNotas As String = "ImpresoraNC"
        Public Const NumberOfCopiesNotas As String = "NoCopiasNC"
        Public Const AutoStart As String = "AutoIniciar"
        Public Const InterfaseType As String = "InterfaseType"
        Public Const ImportProcess As String = "ImportProcess"
        Public Const FeedBackProcess As String = "FeedBackProcess"
        Public Const AutoSaveClients As String = "AutoSaveClients"
        Public Const AutoSaveProducts As String = "AutoSaveProducts"
        Public Const AutoPrintPreInvoice As String = "AutoPrintPreInvoice"
        Public Const Encoding As String = "Encoding"
        Public Const Attemps As String = "Attemps"
        Public Const AutomaticSendToPrinterPagos As String = "ImpresionAutoPagos"
        Public Const AutomaticSendToMailPagos As String = "CorreoEnvioPagosAuto"
        Public Const SavePrePago As String = "SavePrePago"
    End Class

    ''' <summary>
    ''' Most string fields start as String.Empty, so their getters return "" rather than Nothing on
    ''' a fresh instance. _PrinterNameFacturasAux is the exception.
    ''' </summary>
    Private _Id As Integer = 0
    Private _ModuleName As String = String.Empty
    Private _ApplicationDirectory As String = String.Empty
    Private _InputDirectory As String = String.Empty
    Private _OutputDirectory As String = String.Empty
    Private _TempDirectory As String = String.Empty
    Private _DefaultMail As String = String.Empty
    Private _ErrorMailAdmon As String = String.Empty
    ''' <summary>
    ''' Invoices and notes both default to 2 copies until a loaded value replaces them.
    ''' </summary>
    Private _NumberOfCopiesFactura As Integer = 2
    Private _NumberOfCopiesNotas As Integer = 2
    ''' <summary>
    ''' Defaults to 1, so a fresh instance reports a single attempt.
    ''' </summary>
    Private _Attemps As Integer = 1
    Private _PrinterNameFacturas As String = String.Empty
    ''' <summary>
    ''' This field has no initializer, so PrinterNameFacturasAux returns Nothing, not "", until it
    ''' is set.
    ''' </summary>
    Private _PrinterNameFacturasAux As String
    Private _PrinterNameNotas As String = String.Empty
    Private _AutomaticSendToPrinterFactura As Boolean = False
    Private _AutomaticSendToPrinterNota As Boolean = False
    Private _AutomaticSendToMailFactura As Boolean = False
    Private _AutomaticSendToMailNota As Boolean = False
    Private _AutoStart As Boolean = False
    Private _MessageToClient As String = String.Empty
    Private _SucursalPrefix As String = String.Empty
    ''' <summary>
    ''' Set explicitly to File, which is 0 and matches the enum's own default.
    ''' </summary>
    Private _InterfaseType As eInterfaseType = eInterfaseType.File
    ''' <summary>
    ''' These two fields have no initializer, so they start at 0, which is None in both enums.
    ''' </summary>
    Private _ImportProcess As eImportProcess
    Private _FeedBackProcess As eFeedBackProcess
    Private _AutoSaveClients As Boolean = False
    Private _AutoSaveProducts As Boolean = False
    ''' <summary>
    ''' No initializer, so the value starts False. It is exposed through the AutoPrintPreInvoice
    ''' property despite the different field spelling.
    ''' </summary>
    Private _AutpPrintPreInvoice As Boolean
    ''' <summary>
    ''' Starts at ASCII (1), not at [_Default] (0). A fresh instance therefore reports ASCII until
    ''' Encoding is set.
    ''' </summary>
    Private _Encoding As eEncodingType = eEncodingType.ASCII
    Private _RfcCompany As String = String.Empty
    Private _ServerDatabase As String = String.Empty
    Private _UserDatabase As String = String.Empty
    Private _PassDatabase As String = String.Empty
    Private _FacturakDatabase As String = String.Empty
    Private _SucursalDatabase As String = String.Empty
    Private _AutomaticSendToPrinterPagos As Boolean = False
    Private _AutomaticSendToMailPagos As Boolean = False
    Private _SavePrepago As Boolean = False

    ''' <summary>
    ''' Every member has an explicit number, 0 to 4, so reordering members does not change any
    ''' member's numeric value. The setter below accepts any value of the enum's underlying Integer
    ''' type, including numbers with no named member.
    ''' </summary>
    Public Enum eInterfaseType
        File = 0
        GenericSQL = 1
        Addsa = 2
        MultiEmpresa = 3
        SendAddenda = 4
    End Enum

    Public Property ModuleName As String
        Set(ByVal value As String)
            _ModuleName = value
        End Set
        Get
            Return _ModuleName
        End Get
    End Property

    Public Property Id As Integer
        Set(ByVal value As Integer)
            _Id = value
        End Set
        Get
            Return _Id
        End Get
    End Property

    Public Property ApplicationDirectory As String
        Set(ByVal value As String)
            _ApplicationDirectory = value
        End Set
        Get
            Return _ApplicationDirectory
        End Get
    End Property

    Public Property InputDirectory As String
        Set(ByVal value As String)
            _InputDirectory = value
        End Set
        Get
            Return _InputDirectory
        End Get
    End Property

    Public Property OutputDirectory As String
        Set(ByVal value As String)
            _OutputDirectory = value
        End Set
        Get
            Return _OutputDirectory
        End Get
    End Property

    Public Property TempDirectory As String
        Set(ByVal value As String)
            _TempDirectory = value
        End Set
        Get
            Return _TempDirectory
        End Get
    End Property

    Public Property DefaultMail As String
        Set(ByVal value As String)
            _DefaultMail = value
        End Set
        Get
            Return _DefaultMail
        End Get
    End Property

    Public Property ErrorMailAdmon As String
        Set(ByVal value As String)
            _ErrorMailAdmon = value
        End Set
        Get
            Return _ErrorMailAdmon
        End Get
    End Property

    ''' <summary>
    ''' No range check: 0 or a negative count is stored as given. The same applies to
    ''' NumberOfCopiesNotas and Attemps.
    ''' </summary>
    Public Property NumberOfCopiesFactura As Integer
        Set(ByVal value As Integer)
            _NumberOfCopiesFactura = value
        End Set
        Get
            Return _NumberOfCopiesFactura
        End Get
    End Property

    Public Property NumberOfCopiesNotas As Integer
        Set(ByVal value As Integer)
            _NumberOfCopiesNotas = value
        End Set
        Get
            Return _NumberOfCopiesNotas
        End Get
    End Property

    Public Property Attemps As Integer
        Set(ByVal value As Integer)
            _Attemps = value
        End Set
        Get
            Return _Attemps
        End Get
    End Property

    Public Property PrinterNameFacturas As String
        Set(ByVal value As String)
            _PrinterNameFacturas = value
        End Set
        Get
            Return _PrinterNameFacturas
        End Get
    End Property
    ''' <summary>
    ''' Unlike the other printer names, this one returns Nothing until it is assigned, because its
    ''' field has no initializer.
    ''' </summary>
    Public Property PrinterNameFacturasAux As String
        Set(ByVal value As String)
            _PrinterNameFacturasAux = value
        End Set
        Get
            Return _PrinterNameFacturasAux
        End Get
    End Property

    Public Property PrinterNameNotas As String
        Set(ByVal value As String)
            _PrinterNameNotas = value
        End Set
        Get
            Return _PrinterNameNotas
        End Get
    End Property

    Public Property AutomaticSendToPrinterFactura As Boolean
        Set(ByVal value As Boolean)
            _AutomaticSendToPrinterFactura = value
        End Set
        Get
            Return _AutomaticSendToPrinterFactura
        End Get
    End Property

    Public Property AutomaticSendToPrinterNota As Boolean
        Set(ByVal value As Boolean)
            _AutomaticSendToPrinterNota = value
        End Set
        Get
            Return _AutomaticSendToPrinterNota
        End Get
    End Property

    Public Property AutomaticSendToMailFactura As Boolean
        Set(ByVal value As Boolean)
            _AutomaticSendToMailFactura = value
        End Set
        Get
            Return _AutomaticSendToMailFactura
        End Get
    End Property

    Public Property AutomaticSendToMailNota As Boolean
        Set(ByVal value As Boolean)
            _AutomaticSendToMailNota = value
        End Set
        Get
            Return _AutomaticSendToMailNota
        End Get
    End Property

    Public Property AutoStart As Boolean
        Set(ByVal value As Boolean)
            _AutoStart = value
        End Set
        Get
            Return _AutoStart
        End Get
    End Property

    Public Property MessageToClient As String
        Set(ByVal value As String)
            _MessageToClient = value
        End Set
        Get
            Return _MessageToClient
        End Get
    End Property

    Public Property SucursalPrefix As String
        Set(ByVal value As String)
            _SucursalPrefix = value
        End Set
        Get
            Return _SucursalPrefix
        End Get
    End Property

    Public Property AutoSaveClients As Boolean
        Set(ByVal value As Boolean)
            _AutoSaveClients = value
        End Set
        Get
            Return _AutoSaveClients
        End Get
    End Property

    Public Property AutoSaveProducts As Boolean
        Set(ByVal value As Boolean)
            _AutoSaveProducts = value
        End Set
        Get
            Return _AutoSaveProducts
        End Get
    End Property

    ''' <summary>
    ''' Writes and reads _AutpPrintPreInvoice. The property name and the FieldName constant
    ''' AutoPrintPreInvoice use the "Auto" spelling, while the field does not.
    ''' </summary>
    Public Property AutoPrintPreInvoice As Boolean
        Set(ByVal value As Boolean)
            _AutpPrintPreInvoice = value
        End Set
        Get
            Return _AutpPrintPreInvoice
        End Get
    End Property

    Public Property InterfaseType As eInterfaseType
        Set(ByVal value As eInterfaseType)
            _InterfaseType = value
        End Set
        Get
            Return _InterfaseType
        End Get
    End Property

    ''' <summary>
    ''' Members are numbered explicitly and run consecutively from 0 to 29. None (0) is what a fresh
    ''' instance reports. A new member needs its own unused number so existing numbers keep their
    ''' meaning.
    ''' </summary>
    Public Enum eImportProcess
        None = 0
        SAPB1_To_Facturak = 1
        XMLBrisavanMerida_To_Facturak = 2
        AgenciasSelnelia_To_Facturak = 3
        GenericFiles_To_Facturak = 4
        DBFContpaqAdminPaq_To_Facturak = 5
        Tactica_To_Facturak = 6
        AccessBrarara_To_Facturak = 7
        XMLOperaQR_To_Facturak = 8
        CostaVerde_To_Facturak = 9
        XMLHotelPlayaDelCarmen_To_Facturak = 10
        GrupoForestal_To_Facturak = 11
        PDFFensaBex_To_Facturak = 12
        OasisHotels_To_Facturak = 13
        AcostaVerde2012_To_Facturak = 14
        PelriVia_To_Facturak = 15
        AlmacenDeDrogasSales_To_Facturak = 16
        XmlCFD_To_Facturak = 17
        XmlCFDI_To_Facturak = 18
        GenericStoreProcedure_To_Facturak = 19
        XMLOrthodontics_To_Facturak = 20
        PDFBrisavanMerida_To_Facturak = 21
        CasaBlanca_To_Facturak = 22
        GrupoVelbeRo_To_Facturak = 23
        BriroRel_To_Facturak = 24
        AlmacenDeDrogas_To_Facturak = 25
        Fenmeren_To_Facturak = 26
        VelrazoSAP_To_Facturak = 27
        Veldavik_To_Facturak = 28
        OasisCooler_To_Facturak = 29
    End Enum

    Public Property ImportProcess As eImportProcess
        Set(ByVal value As eImportProcess)
            _ImportProcess = value
        End Set
        Get
            Return _ImportProcess
        End Get
    End Property


    ''' <summary>
    ''' Members run from 0 to 6 with explicit numbers. None (0) is the value of a fresh instance,
    ''' because _FeedBackProcess has no initializer.
    ''' </summary>
    Public Enum eFeedBackProcess
        None = 0
        Facturak_To_SAPB1 = 1
        Facturak_To_Fenrero = 2
        Facturak_To_GrupoDalmelio = 3
        Facturak_To_SimpleDirectory = 4
        Facturak_To_MsDynamicsGP = 5
        Facturak_To_VelrazoSAP = 6
    End Enum

    Public Property FeedBackProcess As eFeedBackProcess
        Set(ByVal value As eFeedBackProcess)
            _FeedBackProcess = value
        End Set
        Get
            Return _FeedBackProcess
        End Get
    End Property

    ''' <summary>
    ''' [_Default] is bracketed to escape the identifier and equals 0. It is not the value a fresh
    ''' instance starts with, because the field initializer picks ASCII.
    ''' </summary>
    Public Enum eEncodingType
        [_Default] = 0
        ASCII = 1
        UTF7 = 2
        UTF8 = 3
    End Enum

    Public Property RfcCompany As String
        Set(ByVal value As String)
            _RfcCompany = value
        End Set
        Get
            Return _RfcCompany
        End Get
    End Property

    Public Property ServerDatabase As String
        Set(ByVal value As String)
            _ServerDatabase = value
        End Set
        Get
            Return _ServerDatabase
        End Get
    End Property

    Public Property UserDatabase As String
        Set(ByVal value As String)
            _UserDatabase = value
        End Set
        Get
            Return _UserDatabase
        End Get
    End Property

    ''' <summary>
    ''' The database password is kept as ordinary text and is returned unchanged by the getter.
    ''' </summary>
    Public Property PassDatabase As String
        Set(ByVal value As String)
            _PassDatabase = value
        End Set
        Get
            Return _PassDatabase
        End Get
    End Property
    ''' <summary>
    ''' FacturakDatabase and SucursalDatabase both start as String.Empty and have no FieldName
    ''' constant.
    ''' </summary>
    Public Property FacturakDatabase As String
        Set(ByVal value As String)
            _FacturakDatabase = value
        End Set
        Get
            Return _FacturakDatabase
        End Get
    End Property
    Public Property SucursalDatabase As String
        Set(ByVal value As String)
            _SucursalDatabase = value
        End Set
        Get
            Return _SucursalDatabase
        End Get
    End Property
    ''' <summary>
    ''' Returns the enum value only. Nothing in this class turns it into an actual text encoding
    ''' object.
    ''' </summary>
    Public Property Encoding As eEncodingType
        Set(ByVal value As eEncodingType)
            _Encoding = value
        End Set
        Get
            Return _Encoding
        End Get
    End Property

    Public Property AutomaticSendToPrinterPagos As Boolean
        Set(ByVal value As Boolean)
            _AutomaticSendToPrinterPagos = value
        End Set
        Get
            Return _AutomaticSendToPrinterPagos
        End Get
    End Property

    Public Property AutomaticSendToMailPagos As Boolean
        Set(ByVal value As Boolean)
            _AutomaticSendToMailPagos = value
        End Set
        Get
            Return _AutomaticSendToMailPagos
        End Get
    End Property

    ''' <summary>
    ''' The property is SavePrepago, while the FieldName constant is SavePrePago with the string
    ''' "SavePrePago". VB identifiers ignore case, but string lookups may not.
    ''' </summary>
    Public Property SavePrepago As Boolean
        Set(ByVal value As Boolean)
            _SavePrepago = value
        End Set
        Get
            Return _SavePrepago
        End Get
    End Property
End Class
End Namespace
