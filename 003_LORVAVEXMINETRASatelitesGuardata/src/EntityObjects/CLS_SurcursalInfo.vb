#Region " Importaciones "

Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer

#End Region ' Importaciones

Namespace EntityObjects
    ''' <summary>
    ''' A branch: its name, RFC, postal address, phone and place of issue. Each address part is a
    ''' separate string with no format check, and there are no column-name constants here.
    ''' </summary>
    Public Class CLS_SurcursalInfo
        ''' <summary>
        ''' Id
        ''' </summary>
        Private m_Id As Integer = 0

        ''' <summary>
        ''' Nombre
        ''' </summary>
        Private m_Nombre As String = String.Empty

        ''' <summary>
        ''' Rfc
        ''' </summary>
        Private m_Rfc As String = String.Empty

        ''' <summary>
        ''' Calle
        ''' </summary>
        Private m_Calle As String = String.Empty

        ''' <summary>
        ''' NoExterior
        ''' </summary>
        Private m_NoExterior As String = String.Empty

        ''' <summary>
        ''' NoInterior
        ''' </summary>
        Private m_NoInterior As String = String.Empty

        ''' <summary>
        ''' Referencia
        ''' </summary>
        Private m_Referencia As String = String.Empty

        ''' <summary>
        ''' Colonia
        ''' </summary>
        Private m_Colonia As String = String.Empty

        ''' <summary>
        ''' Localidad
        ''' </summary>
        Private m_Localidad As String = String.Empty

        ''' <summary>
        ''' Municipio
        ''' </summary>
        Private m_Municipio As String = String.Empty

        ''' <summary>
        ''' Estado
        ''' </summary>
        Private m_Estado As String = String.Empty

        ''' <summary>
        ''' Pais
        ''' </summary>
        Private m_Pais As String = String.Empty

        ''' <summary>
        ''' CodigoPostal
        ''' </summary>
        Private m_CodigoPostal As String = String.Empty

        ''' <summary>
        ''' Telefono
        ''' </summary>
        Private m_Telefono As String = String.Empty

        ''' <summary>
        ''' LugarExpedicion
        ''' </summary>
        Private m_LugarExpedicion As String = String.Empty

#Region " Propiedades "

        ''' <summary>
        ''' Obtiene o establece el Id
        ''' </summary>
        ''' <value>Propiedad de tipo Integer</value>
        Public Property Id() As Integer
            Get
                ' Starts at 0, and nothing in this class assigns it.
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
                Return m_Nombre
            End Get
            Set(ByVal Value As String)
                m_Nombre = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el Rfc 
        ''' </summary>
        ''' <value>Propiedad de tipo String</value>
        Public Property Rfc() As String
            Get
                ' Reads go through ParseRfcString, so Rfc may return something other than what was
                ' set. Only m_Rfc holds the text as it was assigned.
                Return ParseRfcString(m_Rfc)
            End Get
            Set(ByVal Value As String)
                m_Rfc = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el Calle 
        ''' </summary>
        ''' <value>Propiedad de tipo String</value>
        Public Property Calle() As String
            Get
                ' All address fields default to an empty string. Joining them into one address
                ' meets Nothing only if a setter was given Nothing.
                Return m_Calle
            End Get
            Set(ByVal Value As String)
                m_Calle = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el NoExterior 
        ''' </summary>
        ''' <value>Propiedad de tipo String</value>
        Public Property NoExterior() As String
            Get
                ' The exterior and interior numbers are text, so values that contain letters are
                ' kept as entered.
                Return m_NoExterior
            End Get
            Set(ByVal Value As String)
                m_NoExterior = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el NoInterior 
        ''' </summary>
        ''' <value>Propiedad de tipo String</value>
        Public Property NoInterior() As String
            Get
                Return m_NoInterior
            End Get
            Set(ByVal Value As String)
                m_NoInterior = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el Referencia 
        ''' </summary>
        ''' <value>Propiedad de tipo String</value>
        Public Property Referencia() As String
            Get
                Return m_Referencia
            End Get
            Set(ByVal Value As String)
                m_Referencia = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el Colonia 
        ''' </summary>
        ''' <value>Propiedad de tipo String</value>
        Public Property Colonia() As String
            Get
                Return m_Colonia
            End Get
            Set(ByVal Value As String)
                m_Colonia = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el Localidad 
        ''' </summary>
        ''' <value>Propiedad de tipo String</value>
        Public Property Localidad() As String
            Get
                Return m_Localidad
            End Get
            Set(ByVal Value As String)
                m_Localidad = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el Municipio 
        ''' </summary>
        ''' <value>Propiedad de tipo String</value>
        Public Property Municipio() As String
            Get
                Return m_Municipio
            End Get
            Set(ByVal Value As String)
                m_Municipio = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el Estado 
        ''' </summary>
        ''' <value>Propiedad de tipo String</value>
        Public Property Estado() As String
            Get
                Return m_Estado
            End Get
            Set(ByVal Value As String)
                m_Estado = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el Pais 
        ''' </summary>
        ''' <value>Propiedad de tipo String</value>
        Public Property Pais() As String
            Get
                Return m_Pais
            End Get
            Set(ByVal Value As String)
                ' The country is free text and is not checked against any code list here.
                m_Pais = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el CodigoPostal 
        ''' </summary>
        ''' <value>Propiedad de tipo String</value>
        Public Property CodigoPostal() As String
            Get
                ' The postal code is text, so leading zeros are kept; a numeric type would drop
                ' them.
                Return m_CodigoPostal
            End Get
            Set(ByVal Value As String)
                m_CodigoPostal = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el Telefono 
        ''' </summary>
        ''' <value>Propiedad de tipo String</value>
        Public Property Telefono() As String
            Get
                ' The phone is text, so separators and a leading plus sign or zero are kept as
                ' entered.
                Return m_Telefono
            End Get
            Set(ByVal Value As String)
                m_Telefono = Value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene o establece el LugarExpedicion 
        ''' </summary>
        ''' <value>Propiedad de tipo String</value>
        Public Property LugarExpedicion() As String
            Get
                ' Kept independently of CodigoPostal. Nothing here ties the two together.
                Return m_LugarExpedicion
            End Get
            Set(ByVal Value As String)
                m_LugarExpedicion = Value
            End Set
        End Property

#End Region 'Propiedades

    End Class
End Namespace
