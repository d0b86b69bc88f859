Namespace EntityObjects
    ''' <summary>
    ''' One row that gives a user the use of a branch. Usuario maps to column AsignadoAUsuario, not
    ''' to a column named after the property.
    ''' </summary>
    Public Class CLS_UserSucursalInfo
        ''' <summary>
        ''' Id
        ''' </summary>
        Private m_Id As Integer
        ''' <summary>
        ''' Usuario
        ''' </summary>
        Private m_Usuario As String = String.Empty
        ''' <summary>
        ''' Sucursal
        ''' </summary>
        Private m_Sucursal As String = String.Empty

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
        ''' Obtiene o establece el Usuario 
        ''' </summary>
        ''' <value>Propiedad de tipo String</value>
        Public Property Usuario() As String
            Get
                Return m_Usuario
            End Get
            Set(ByVal Value As String)
                m_Usuario = Value
            End Set
        End Property
        ''' <summary>
        ''' Obtiene o establece la Sucursal 
        ''' </summary>
        ''' <value>Propiedad de tipo String</value>
        Public Property Sucursal() As String
            Get
                Return m_Sucursal
            End Get
            Set(ByVal Value As String)
                m_Sucursal = Value
            End Set
        End Property

#Region " Definiciones "

        ''' <summary>
        ''' Constants are compiled into callers, so changing a column name needs every caller
        ''' rebuilt.
        ''' </summary>
        Public Class FieldName
            Public Const Id As String = "num_doc"
            Public Const Usuario As String = "AsignadoAUsuario"
            Public Const Sucursal As String = "Sucursal"
        End Class

#End Region ' Definiciones

    End Class
End Namespace
