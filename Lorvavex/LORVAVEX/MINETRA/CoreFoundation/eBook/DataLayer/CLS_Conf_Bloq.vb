Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
    Public Class CLS_Conf_Bloq
        Private m_ConnectionString As String

        ''' <summary>Sin asignar (o vacía) es la cadena de conexión del sistema.</summary>
        Public Property ConnectionString As String
            Get
                If String.IsNullOrEmpty(m_ConnectionString) Then Return LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
                Return m_ConnectionString
            End Get
            Set(ByVal value As String)
                m_ConnectionString = value
            End Set
        End Property

        ''' <summary>Id del libro en el catálogo; 0 si no existe.</summary>
        Public Function GetBookId(ByVal BookName As String) As Integer
            Return New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetBook(BookName).Id
        End Function
    End Class
End Namespace
