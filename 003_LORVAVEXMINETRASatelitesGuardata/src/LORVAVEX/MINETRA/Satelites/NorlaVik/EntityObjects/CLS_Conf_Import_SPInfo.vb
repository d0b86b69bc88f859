' Holds a flat set of connection and call settings as plain get/set properties, with a nested
' class of constant name strings for the same values. Each property only writes or reads its own
' private field. Nothing is validated, computed or shared between properties, so an instance holds
' only what its caller sets.
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core
Namespace Global.LORVAVEX.MINETRA.Satelites.NorlaVik.EntityObjects
Public Class CLS_Conf_Import_SPInfo
    ''' <summary>
    ''' String constants that name each stored value. Most equal their property name. Id is the
    ''' exception: its string is "Num_Doc". This class never reads these constants itself; they are
    ''' there for code that maps the properties by name.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Servidor As String = "Servidor"
        Public Const USR As String = "USR"
        Public Const Password As String = "Password"
        Public Const DataBase As String = "DataBase"
        Public Const Service_Name As String = "Service_Name"
        Public Const Puerto As String = "Puerto"
        Public Const Protocolo As String = "Protocolo"
        Public Const Origen As String = "Origen"
        Public Const Paquete As String = "Paquete"
        Public Const Funcion As String = "Funcion"
        Public Const Procedimiento As String = "Procedimiento"
        Public Const MultiEmpresa As String = "MultiEmpresa"
        Public Const Id_Proyecto As String = "Id_Proyecto"
        Public Const LicenciaM As String = "LicenciaM"
        Public Const TipoAccion As String = "TipoAccion"
        Public Const TablaCancelaciones As String = "TablaCancelaciones"
    End Class

    ''' <summary>
    ''' None of the backing fields has an initializer, so a new instance starts with Integer 0,
    ''' Boolean False and String Nothing. Callers must handle Nothing in any text property they read
    ''' before it is set.
    ''' </summary>
    Private _Id As Integer
    Private _Servidor As String
    Private _USR As String
    Private _Password As String
    Private _DataBase As String
    Private _Service_Name As String
    ''' <summary>
    ''' The port is kept as text and is never parsed here, so a non-numeric value is stored
    ''' unchanged.
    ''' </summary>
    Private _Puerto As String
    Private _Protocolo As String
    Private _Origen As String
    Private _Paquete As String
    Private _Funcion As String
    Private _Procedimiento As String
    Private _MultiEmpresa As Boolean
    Private _Id_Proyecto As Integer
    Private _LicenciaM As String
    ''' <summary>
    ''' Any Integer is accepted; no set of allowed values is enforced.
    ''' </summary>
    Private _TipoAccion As Integer
    Private _TablaCancelaciones As String

    Public Property Id As Integer
        Set(ByVal value As Integer)
            _Id = value
        End Set
        Get
            Return _Id
        End Get
    End Property

    Public Property Servidor As String
        Set(ByVal value As String)
            _Servidor = value
        End Set
        Get
            Return _Servidor
        End Get
    End Property

    Public Property USR As String
        Set(ByVal value As String)
            _USR = value
        End Set
        Get
            Return _USR
        End Get
    End Property

    Public Property Password As String
        Set(ByVal value As String)
            _Password = value
        End Set
        Get
            Return _Password
        End Get
    End Property

    Public Property DataBase As String
        Set(ByVal value As String)
            _DataBase = value
        End Set
        Get
            Return _DataBase
        End Get
    End Property

    Public Property Service_Name As String
        Set(ByVal value As String)
            _Service_Name = value
        End Set
        Get
            Return _Service_Name
        End Get
    End Property

    Public Property Puerto As String
        Set(ByVal value As String)
            _Puerto = value
        End Set
        Get
            Return _Puerto
        End Get
    End Property

    Public Property Protocolo As String
        Set(ByVal value As String)
            _Protocolo = value
        End Set
        Get
            Return _Protocolo
        End Get
    End Property

    Public Property Origen As String
        Set(ByVal value As String)
            _Origen = value
        End Set
        Get
            Return _Origen
        End Get
    End Property

    Public Property Paquete As String
        Set(ByVal value As String)
            _Paquete = value
        End Set
        Get
            Return _Paquete
        End Get
    End Property

    Public Property Funcion As String
        Set(ByVal value As String)
            _Funcion = value
        End Set
        Get
            Return _Funcion
        End Get
    End Property

    Public Property Procedimiento As String
        Set(ByVal value As String)
            _Procedimiento = value
        End Set
        Get
            Return _Procedimiento
        End Get
    End Property

    Public Property MultiEmpresa As Boolean
        Set(ByVal value As Boolean)
            _MultiEmpresa = value
        End Set
        Get
            Return _MultiEmpresa
        End Get
    End Property

    Public Property Id_Proyecto As Integer
        Set(ByVal value As Integer)
            _Id_Proyecto = value
        End Set
        Get
            Return _Id_Proyecto
        End Get
    End Property

    Public Property LicenciaM As String
        Set(ByVal value As String)
            _LicenciaM = value
        End Set
        Get
            Return _LicenciaM
        End Get
    End Property

    ''' <summary>
    ''' The property name is spelled TipoAcccion, with three c's. It reads and writes _TipoAccion.
    ''' Code that reaches this value by name must use the three-c spelling, while
    ''' FieldNames.TipoAccion holds the two-c spelling "TipoAccion".
    ''' </summary>
    Public Property TipoAcccion As Integer
        Set(ByVal value As Integer)
            _TipoAccion = value
        End Set
        Get
            Return _TipoAccion
        End Get
    End Property

    Public Property TablaCancelaciones As String
        Set(ByVal value As String)
            _TablaCancelaciones = value
        End Set
        Get
            Return _TablaCancelaciones
        End Get
    End Property
End Class
End Namespace
