Imports System.Data.SqlClient

Namespace LORVAVEX.PROCNASA.DataAccess
    ''' <summary>Acceso a SQL Server por System.Data.SqlClient.</summary>
    Public Class SqlHelper
        ''' <summary>Indica si se puede abrir una conexión con la cadena dada.</summary>
        Public Shared Function VerifyDatabaseConnection(ByVal ConnectionString As String) As Boolean
            ' Only opening the connection is tested, and no query is sent. Any exception,
            ' including a malformed connection string, returns False.
            Try
                Using cn As New SqlConnection(ConnectionString)
                    cn.Open()
                End Using
                Return True
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The connection is not opened here, because SqlDataAdapter.Fill opens a closed connection
        ''' and closes it again. The command keeps SqlClient's default timeout.
        ''' </summary>
        Public Shared Function ExecuteDatatable(ByVal Query As String, ByVal ConnectionString As String, ByVal ParamArray Parameters() As SqlParameter) As DataTable
            Using cn As New SqlConnection(ConnectionString)
                Using cmd As New SqlCommand(Query, cn)
                    cmd.Parameters.AddRange(Parameters)
                    Dim dt As New DataTable
                    Using da As New SqlDataAdapter(cmd)
                        da.Fill(dt)
                    End Using
                    Return dt
                End Using
            End Using
        End Function

        ''' <summary>
        ''' ExecuteScalar needs an open connection, so it is opened explicitly. It returns the first
        ''' column of the first row, Nothing when there are no rows, and DBNull for a NULL value.
        ''' </summary>
        Public Shared Function ExecuteScalar(ByVal Query As String, ByVal ConnectionString As String, ByVal ParamArray Parameters() As SqlParameter) As Object
            Using cn As New SqlConnection(ConnectionString)
                Using cmd As New SqlCommand(Query, cn)
                    cmd.Parameters.AddRange(Parameters)
                    cn.Open()
                    Return cmd.ExecuteScalar()
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Padded with spaces on both sides so that conditions can be joined with it directly.
        ''' </summary>
        Public Const AND_OPERATOR As String = " AND "

        ''' <summary>Las variantes con Timeout fijan el tiempo de espera del comando en segundos (0 = sin límite).</summary>
        Public Shared Function ExecuteDatatable(ByVal Query As String, ByVal ConnectionString As String, ByVal Timeout As Integer) As DataTable
            ' Execute opens the connection before Fill; the adapter leaves an open connection
            ' open, and the Using block closes it.
            Return Execute(Query, ConnectionString, Timeout, Nothing, AddressOf Fill)
        End Function

        ''' <summary>Sobre una conexión ya creada (abierta o no).</summary>
        Public Shared Function ExecuteDatatable(ByVal Query As String, ByVal Connection As SqlConnection, ByVal Timeout As Integer) As DataTable
            ' The connection is not opened, closed or disposed here. Fill opens it only if it is
            ' closed and closes it again, and the caller keeps ownership of it.
            Using cmd As New SqlCommand(Query, Connection) With {.CommandTimeout = Timeout}
                Return Fill(cmd)
            End Using
        End Function

        Public Shared Function ExecuteScalar(ByVal Query As String, ByVal ConnectionString As String, ByVal Timeout As Integer) As Object
            Return Execute(Query, ConnectionString, Timeout, Nothing, Function(cmd) cmd.ExecuteScalar())
        End Function

        Public Shared Function ExecuteNonQuery(ByVal Query As String, ByVal ConnectionString As String, ByVal ParamArray Parameters() As SqlParameter) As Integer
            ' Uses a fixed 30-second timeout; the Timeout overloads below are the way to change
            ' it.
            Return Execute(Query, ConnectionString, 30, Parameters, Function(cmd) cmd.ExecuteNonQuery())
        End Function

        Public Shared Function ExecuteNonQuery(ByVal Query As String, ByVal ConnectionString As String, ByVal Timeout As Integer) As Integer
            Return Execute(Query, ConnectionString, Timeout, Nothing, Function(cmd) cmd.ExecuteNonQuery())
        End Function

        ''' <summary>Ejecuta un procedimiento almacenado; las claves de Parameters son los nombres de sus parámetros (con o sin @).</summary>
        Public Shared Function GetTableFromStoredProcedure(ByVal ProcedureName As String, ByVal Parameters As Hashtable, ByVal ConnectionString As String, Optional ByVal Timeout As Integer = 30) As DataTable
            ' Example: key "Folio" becomes "@Folio", and "@Folio" stays as it is. Hashtable order
            ' is undefined, but stored procedure parameters are bound by name.
            Dim lParameters As New List(Of SqlParameter)
            If Parameters IsNot Nothing Then
                For Each de As DictionaryEntry In Parameters
                    Dim sName As String = de.Key.ToString
                    lParameters.Add(New SqlParameter(If(sName.StartsWith("@"), sName, "@" & sName), If(de.Value, DBNull.Value)))
                Next
            End If
            Return Execute(ProcedureName, ConnectionString, Timeout, lParameters.ToArray,
                           Function(cmd)
                               ' Set inside the delegate, after Execute has opened the connection,
                               ' so ProcedureName is run as a procedure name rather than as SQL
                               ' text.
                               cmd.CommandType = CommandType.StoredProcedure
                               Return Fill(cmd)
                           End Function)
        End Function

        Public Shared Function TableExists(ByVal TableName As String, ByVal ConnectionString As String) As Boolean
            ' Matches the bare table name in any schema, so "dbo.eFacturas" would count 0 while
            ' "eFacturas" can match.
            Return CInt(ExecuteScalar("SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = @Name", ConnectionString, New SqlParameter("@Name", TableName))) > 0
        End Function

        ''' <summary>Indica si el procedimiento almacenado existe en la base del sistema.</summary>
        Public Shared Function StoreProcedureExists(ByVal ProcedureName As String) As Boolean
            ' Always checks the system database, whatever database the caller works with.
            Return CInt(ExecuteScalar("SELECT COUNT(*) FROM INFORMATION_SCHEMA.ROUTINES WHERE ROUTINE_TYPE = 'PROCEDURE' AND ROUTINE_NAME = @Name",
                                      [GLOBAL].CONFIG.SystemConnectionString, New SqlParameter("@Name", ProcedureName))) > 0
        End Function

        Public Shared Function BuildSQLConnectionString(ByVal Server As String, ByVal User As String, ByVal Password As String, ByVal Database As String) As String
            ' The builder quotes values that contain ";" or "=", so a password such as "x=y"
            ' reaches the server intact.
            Return New SqlConnectionStringBuilder With {.DataSource = Server, .UserID = User, .Password = Password, .InitialCatalog = Database}.ConnectionString
        End Function

        ''' <summary>
        ''' The common path: it opens a new connection, attaches the optional parameters (Nothing is
        ''' allowed), runs Action and disposes everything, even when Action throws.
        ''' </summary>
        Private Shared Function Execute(Of T)(ByVal Query As String, ByVal ConnectionString As String, ByVal Timeout As Integer, ByVal Parameters() As SqlParameter, ByVal Action As Func(Of SqlCommand, T)) As T
            Using cn As New SqlConnection(ConnectionString)
                Using cmd As New SqlCommand(Query, cn) With {.CommandTimeout = Timeout}
                    If Parameters IsNot Nothing Then cmd.Parameters.AddRange(Parameters)
                    cn.Open()
                    Return Action(cmd)
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Friend so that CLS_SqlCommandWithTransaction can pass it as its Action.
        ''' </summary>
        Friend Shared Function Fill(ByVal cmd As SqlCommand) As DataTable
            Dim dt As New DataTable
            Using da As New SqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
            Return dt
        End Function
    End Class
End Namespace
