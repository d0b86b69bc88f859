Imports System.Data.SqlClient

Namespace LORVAVEX.PROCNASA.DataAccess
    ''' <summary>Acceso a SQL Server por System.Data.SqlClient.</summary>
    Public Class SqlHelper
        ''' <summary>Indica si se puede abrir una conexión con la cadena dada.</summary>
        Public Shared Function VerifyDatabaseConnection(ByVal ConnectionString As String) As Boolean
            Try
                Using cn As New SqlConnection(ConnectionString)
                    cn.Open()
                End Using
                Return True
            Catch
                Return False
            End Try
        End Function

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

        Public Shared Function ExecuteScalar(ByVal Query As String, ByVal ConnectionString As String, ByVal ParamArray Parameters() As SqlParameter) As Object
            Using cn As New SqlConnection(ConnectionString)
                Using cmd As New SqlCommand(Query, cn)
                    cmd.Parameters.AddRange(Parameters)
                    cn.Open()
                    Return cmd.ExecuteScalar()
                End Using
            End Using
        End Function
    End Class
End Namespace
