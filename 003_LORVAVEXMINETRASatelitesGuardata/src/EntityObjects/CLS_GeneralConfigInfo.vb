' Holds the program's general settings in memory: import folders, tax account codes, tax display
' flags, auto-import switches, export naming, status validation, and layout and migration codes.
' The nested DataBaseFieldName class gives the column name for each setting, so code that reads or
' writes a row can pair each property with its column. Apart from the constructor setting Id to
' -1, no member here runs any logic. Every setting starts at its type default until a caller
' assigns it.
Imports DevExpress.XtraEditors.Controls
Imports System.Net.Mail
Imports System.Data.Common
Imports System.Windows.Forms
Imports LORVAVEX.MINETRA.Client.DataAccess

Namespace EntityObjects
Public Class CLS_GeneralConfigInfo

#Region " Propiedades "

    ''' <summary>
    ''' The constructor sets this to -1 rather than the Integer default 0, and it maps to the
    ''' "Num_Doc" column, not a column named Id.
    ''' </summary>
    Public Property Id() As Integer
        Get
            Return m_Id
        End Get
        Set(ByVal Value As Integer)
            m_Id = Value
        End Set
    End Property
    Private m_Id As Integer


    Public Property TipoFecha() As String
        Get
            Return m_TipoFecha
        End Get
        Set(ByVal Value As String)
            m_TipoFecha = Value
        End Set
    End Property
    Private m_TipoFecha As String

    Public Property ImportXmlPath() As String
        Get
            Return m_ImportXmlPath
        End Get
        Set(ByVal Value As String)
            m_ImportXmlPath = Value
        End Set
    End Property
    Private m_ImportXmlPath As String

    Public Property ImportProcesedPath() As String
        Get
            Return m_ImportProcesedPath
        End Get
        Set(ByVal Value As String)
            m_ImportProcesedPath = Value
        End Set
    End Property
    Private m_ImportProcesedPath As String

    Public Property ImportErrorPath() As String
        Get
            Return m_ImportErrorPath
        End Get
        Set(ByVal Value As String)
            m_ImportErrorPath = Value
        End Set
    End Property
    Private m_ImportErrorPath As String

    Public Property CtaIvaXPagar() As String
        Get
            Return m_CtaIvaXPagar
        End Get
        Set(ByVal Value As String)
            m_CtaIvaXPagar = Value
        End Set
    End Property
    Private m_CtaIvaXPagar As String

    Public Property CtaIvaXCobrar() As String
        Get
            Return m_CtaIvaXCobrar
        End Get
        Set(ByVal Value As String)
            m_CtaIvaXCobrar = Value
        End Set
    End Property
    Private m_CtaIvaXCobrar As String
    ''' <summary>
    ''' This is a public auto-property, not a private field, and it holds the value
    ''' MostrarImpuestosSum reads and writes, so setting either name changes what the other returns.
    ''' </summary>
    Public Property m_MostrarImpuestosSum As Boolean
    Public Property MostrarImpuestosSum() As Boolean
        Get
            Return m_MostrarImpuestosSum
        End Get
        Set(value As Boolean)
            m_MostrarImpuestosSum = value
        End Set
    End Property

    ''' <summary>
    ''' Public storage for MostrarImpuestosDet, following the same pattern as m_MostrarImpuestosSum:
    ''' both names share one value.
    ''' </summary>
    Public Property m_MostrarImpuestosDet As Boolean
    Public Property MostrarImpuestosDet() As Boolean
        Get
            Return m_MostrarImpuestosDet
        End Get
        Set(value As Boolean)
            m_MostrarImpuestosDet = value
        End Set
    End Property
    ''' <summary>
    ''' Public storage for MostrarImpuestos: writing this or MostrarImpuestos updates the same
    ''' Boolean.
    ''' </summary>
    Public Property m_MostrarImpuestos As Boolean
    Public Property MostrarImpuestos() As Boolean
        Get
            Return m_MostrarImpuestos
        End Get
        Set(value As Boolean)
            m_MostrarImpuestos = value
        End Set
    End Property




#End Region
    ''' <summary>
    ''' Only the Id is set here; strings stay Nothing, Booleans False and Integers 0, so
    ''' ImportSource starts at 0, which is OriginImportSource.XML.
    ''' </summary>
    Public Sub New()

        m_Id = -1

    End Sub
    ''' <summary>
    ''' Column names are compile-time constants, so they can be used in Select Case or constant
    ''' expressions. Some differ from the property names: ImportProcesedPath maps to "ProcesedPath"
    ''' and Id to "Num_Doc".
    ''' </summary>
    Public Class DataBaseFieldName

        Public Const Id As String = "Num_Doc"
        Public Const ImportXmlPath As String = "ImportXmlPath"
        Public Const ImportProcesedPath As String = "ProcesedPath"
        Public Const ImportErrorPath As String = "ImportErrorPath"
        Public Const CtaIvaXPagar As String = "CtaIvaXPagar"
        Public Const CtaIvaXCobrar As String = "CtaIvaXCobrar"
        Public Const TipoFecha As String = "TipoFecha"
        Public Const MostrarImpuestosSum As String = "MostrarImpuestosSum"
        Public Const MostrarImpuestosDet As String = "MostrarImpuestosDet"
        Public Const MostrarImpuestos As String = "MostrarImpuestos"
        Public Const ImportSource As String = "ImportSource"

        ''' <summary>
        ''' These column names are lowercase and shorter than the properties; for example,
        ''' AutoImportProducts maps to "importProduct".
        ''' </summary>
        Public Const AutoImportClient As String = "importClient"
        Public Const AutoImportSupplier As String = "importSupplier"
        Public Const AutoImportTrabajador As String = "importTrabajador"
        Public Const AutoImportProducts As String = "importProduct"
        Public Const AutoImportSupplierProducts As String = "importSupplierProduct"
        Public Const AutoImportTrabajadorProducts As String = "importTrabajadorProduct"

        Public Const ImportarEspirit As String = "ImportarEspirit"
        Public Const IDProyEspirit As String = "IDProyEspirit"

        Public Const ExportNameFormat As String = "ExportNameFormat"

        Public Const ValidarEstatusSAT As String = "ValidarEstatusSAT"

        Public Const LayoutToUse As String = "LayoutToUse"
        Public Const TipoMigracion As String = "TipoMigracion"

    End Class

#Region " layout "

    ''' <summary>
    ''' ImportSource is typed Integer, so callers compare it with CInt(OriginImportSource.XML) or
    ''' similar; any other integer is accepted but has no name here.
    ''' </summary>
    Public Enum OriginImportSource
        XML = 0
        TXT_Estándar = 1
    End Enum

#End Region

    Public Property ImportSource As Integer
    Public Property AutoImportClient As Boolean
    Public Property AutoImportSupplier As Boolean
    Public Property AutoImportTrabajador As Boolean
    Public Property AutoImportProducts As Boolean
    Public Property AutoImportSupplierProducts As Boolean
    Public Property AutoImportTrabajadorProducts As Boolean

    ''' <summary>
    ''' Public storage for ImportarEspirit, using the same shared-value pattern as the
    ''' MostrarImpuestos properties.
    ''' </summary>
    Public Property m_ImportarEspirit As Boolean
    Public Property ImportarEspirit As Boolean
        Get
            Return m_ImportarEspirit
        End Get
        Set(value As Boolean)
            m_ImportarEspirit = value
        End Set
    End Property
    ''' <summary>
    ''' Public storage for IDProyEspirit; it is Nothing until assigned.
    ''' </summary>
    Public Property m_IDProyEspirit As String
    Public Property IDProyEspirit As String
        Get
            Return m_IDProyEspirit
        End Get
        Set(value As String)
            m_IDProyEspirit = value
        End Set
    End Property

    Public Property ExportNameFormat As String

    Public Property ValidarEstatusSAT As Boolean

    ''' <summary>
    ''' Plain integer codes that default to 0; no check on their range is made here.
    ''' </summary>
    Public Property LayoutToUse As Integer
    Public Property TipoMigracion As Integer

End Class
End Namespace
