Option Explicit On
Option Strict On
Imports CLS_CompaniaInfo = LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.Complementos
Imports System.Windows

Namespace BusinessLayer

    Partial Public Class CLS_IoXMLBAL

        ''' <summary>
        ''' Stays Nothing until a caller assigns a data set.
        ''' </summary>
        Public ActualDataSet As DataSet = Nothing
        ''' <summary>
        ''' Starts as an empty table with no columns, not Nothing, so it can be filled without a
        ''' null check.
        ''' </summary>
        Public dtRegimen As DataTable = New DataTable
#Region "Attributes"
        Private _ConnectionString As String
        Private _IsWebImporting As Boolean
        Private _FacturakInfo As CLS_CompaniaInfo
        Private _CompanyList As List(Of CLS_CompConInfo)
        ''' <summary>
        ''' Public field with no initial value; it is Nothing until a caller assigns a list.
        ''' </summary>
        Public ComplementoComercioExteriorInfoFile As List(Of CLS_ComercioExteriorInfo)
        Private _ListXMLImport As List(Of String)
        Private _ListXMLError As List(Of String)
        Private _Callback As PROCNASA.BackgroundTask.CLS_BackgroundCallBack
        Private _KeepFiles As Boolean
        Private _MoveFileXML As Boolean
        Private _ShowRow As Boolean
        Private _BitacoraInfo As Multiempresa.CLS_BitacoraMultiempresa_Info
        Private _BitacoraDetails As List(Of Multiempresa.CLS_BitacoraMultiempresa_Info.detailsInfo)
#End Region

#Region "Properties"
        ''' <summary>
        ''' Cadena de conexión.
        ''' </summary>
        Public Property ConnectionString() As String
            Get
                Return Me._ConnectionString
            End Get
            Set(ByVal value As String)
                Me._ConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' Indica si se importará desde web.
        ''' </summary>
        Public Property IsWebImporting() As Boolean
            Get
                Return Me._IsWebImporting
            End Get
            Set(ByVal value As Boolean)
                Me._IsWebImporting = value
            End Set
        End Property

        Public Property FacturakInfo() As CLS_CompaniaInfo
            Get
                Return Me._FacturakInfo
            End Get
            Set(ByVal value As CLS_CompaniaInfo)
                Me._FacturakInfo = value
            End Set
        End Property

        ''' <summary>
        ''' The getter returns the same list object it holds, so items added through it change this
        ''' instance's list.
        ''' </summary>
        Public Property CompanyList() As List(Of CLS_CompConInfo)
            Get
                Return Me._CompanyList
            End Get
            Set(ByVal value As List(Of CLS_CompConInfo))
                Me._CompanyList = value
            End Set
        End Property

        ''' <summary>
        ''' Lista que contiene las rutas de los archivos XML que se estan importando.
        ''' </summary>
        Public Property ListXMLImport() As List(Of String)
            Get
                Return Me._ListXMLImport
            End Get
            Set(ByVal value As List(Of String))
                Me._ListXMLImport = value
            End Set
        End Property

        ''' <summary>
        ''' Lista que contiene las rutas de los archivos XML que se estan importando.
        ''' </summary>
        Public Property ListXMLError() As List(Of String)
            Get
                Return Me._ListXMLError
            End Get
            Set(ByVal value As List(Of String))
                Me._ListXMLError = value
            End Set
        End Property

        ''' <summary>
        ''' Objeto que sirve de apoyo para mantener informados a los usuarios acerca del progreso de los procesos
        ''' </summary>
        Public Property Callback() As PROCNASA.BackgroundTask.CLS_BackgroundCallBack
            Get
                Return Me._Callback
            End Get
            Set(ByVal value As PROCNASA.BackgroundTask.CLS_BackgroundCallBack)
                Me._Callback = value
            End Set
        End Property

        ''' <summary>
        ''' Indica si quiere que conserve los archivos de respaldo o sólo baje el info en la base de datos
        ''' </summary>
        Public Property KeepFiles() As Boolean
            Get
                Return Me._KeepFiles
            End Get
            Set(ByVal value As Boolean)
                Me._KeepFiles = value
            End Set
        End Property
        ''' <summary>
        ''' Defaults to True for every new instance; the constructor does not change it.
        ''' </summary>
        Public GuardarBitacora As Boolean = True
        ''' <summary>
        ''' Both strings start empty rather than Nothing, so they can be appended to or compared
        ''' without a null check.
        ''' </summary>
        Public XMLImportados As String = String.Empty
        Public XLMErrorImport As String = String.Empty
        ''' <summary>
        ''' Indica si quiere que conserve los archivos de respaldo o sólo baje el info en la base de datos
        ''' </summary>
        Public Property MoveFileXML() As Boolean
            Get
                Return Me._MoveFileXML
            End Get
            Set(ByVal value As Boolean)
                Me._MoveFileXML = value
            End Set
        End Property

        ''' <summary>
        ''' Muestra los renglones de los archivos importados en la grid al finalizar el proceso de importación.
        ''' </summary>
        Public Property ShowRow() As Boolean
            Get
                Return Me._ShowRow
            End Get
            Set(ByVal value As Boolean)
                Me._ShowRow = value
            End Set
        End Property
        ''' <summary>
        ''' Objeto con la infura de bitacora para importar los xml
        ''' </summary>
        Public Property BitacoraInfo() As Multiempresa.CLS_BitacoraMultiempresa_Info
            Get
                Return Me._BitacoraInfo
            End Get
            Set(ByVal value As Multiempresa.CLS_BitacoraMultiempresa_Info)
                Me._BitacoraInfo = value
            End Set
        End Property
        ''' <summary>
        ''' Lista de detalles de la bitacora
        ''' </summary>
        Public Property BitacoraDetails() As List(Of Multiempresa.CLS_BitacoraMultiempresa_Info.detailsInfo)
            Get
                Return Me._BitacoraDetails
            End Get
            Set(ByVal value As List(Of Multiempresa.CLS_BitacoraMultiempresa_Info.detailsInfo))
                Me._BitacoraDetails = value
            End Set
        End Property
#End Region

        'Añadimos una variable static llamada cont y la inicializamos en 0
        Public Shared cont As Integer = 0
        ''' <summary>
        '''     Constructor Standard.
        ''' </summary>
        Public Sub New()
            Me.FacturakInfo = New CLS_CompaniaInfo
            ' Only these members get defaults here. ListXMLImport, ListXMLError, Callback,
            ' BitacoraInfo and BitacoraDetails stay Nothing, so callers must assign them before
            ' use.
            Me.CompanyList = New List(Of CLS_CompConInfo)
            Me.KeepFiles = False
            Me.MoveFileXML = False
            Me.ShowRow = True
            ' AndAlso short-circuits, so Trim is never called on a Nothing value. A value of only
            ' spaces, such as "   ", counts as empty and is skipped, leaving ConnectionString as
            ' Nothing until a caller sets it.
            If PROCNASA.GLOBAL.CONFIG.SystemConnectionString IsNot Nothing AndAlso PROCNASA.GLOBAL.CONFIG.SystemConnectionString.Trim().Length > 0 Then
                ' Copies the global string as it is at construction time; later changes to the
                ' global setting do not reach this instance.
                Me.ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            End If

        End Sub
    End Class
End Namespace
