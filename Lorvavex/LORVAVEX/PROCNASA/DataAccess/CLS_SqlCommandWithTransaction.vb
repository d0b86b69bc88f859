Imports System.Data.SqlClient

Namespace LORVAVEX.PROCNASA.DataAccess
    ''' <summary>Conexión y transacción abiertas al construirse; lo no confirmado con CommitTransaction se revierte en Dispose.</summary>
    Public Class CLS_SqlCommandWithTransaction
        Implements IDisposable

        ''' <summary>
        ''' A single connection for the object's lifetime; every command runs on it inside
        ''' m_Transaction.
        ''' </summary>
        Private ReadOnly m_Connection As SqlConnection
        ''' <summary>
        ''' Set to Nothing after a commit or rollback. Commands run after that still use the
        ''' connection, but outside any transaction.
        ''' </summary>
        Private m_Transaction As SqlTransaction

        ''' <summary>
        ''' The connection opens and the transaction begins right away, so the object must be
        ''' disposed (Using) to give the connection back.
        ''' </summary>
        Public Sub New(ByVal ConnectionString As String)
            m_Connection = New SqlConnection(ConnectionString)
            m_Connection.Open()
            m_Transaction = m_Connection.BeginTransaction()
        End Sub

        Public Function ExecuteDatable(ByVal Query As String, ByVal ParamArray Parameters() As SqlParameter) As DataTable
            ' SqlHelper.Fill uses whatever connection and transaction the command carries, so
            ' reads here see this transaction's uncommitted changes.
            Return Run(Query, Parameters, AddressOf SqlHelper.Fill)
        End Function

        Public Function ExecuteScalar(ByVal Query As String, ByVal ParamArray Parameters() As SqlParameter) As Object
            Return Run(Query, Parameters, Function(cmd) cmd.ExecuteScalar())
        End Function

        Public Function ExecuteNonQuery(ByVal Query As String, ByVal ParamArray Parameters() As SqlParameter) As Integer
            Return Run(Query, Parameters, Function(cmd) cmd.ExecuteNonQuery())
        End Function

        Public Sub CommitTransaction()
            m_Transaction.Commit()
            ' Clearing the field makes Dispose and RollBackTransaction skip the rollback
            ' afterwards.
            m_Transaction = Nothing
        End Sub

        ''' <summary>Ejecuta en la conexión y la transacción; al terminar, los parámetros quedan libres para otro comando.</summary>
        Private Function Run(Of T)(ByVal Query As String, ByVal Parameters() As SqlParameter, ByVal Action As Func(Of SqlCommand, T)) As T
            Using cmd As New SqlCommand(Query, m_Connection, m_Transaction)
                If Parameters IsNot Nothing Then cmd.Parameters.AddRange(Parameters)
                Try
                    Return Action(cmd)
                Finally
                    ' An SqlParameter can belong to only one parameter collection. Clearing it,
                    ' even when Action throws, lets callers pass the same parameter objects to a
                    ' later command.
                    cmd.Parameters.Clear()
                End Try
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Connection becomes Nothing once the transaction has completed, for example after the
            ' server rolled it back; calling Rollback then would throw InvalidOperationException.
            If m_Transaction IsNot Nothing AndAlso m_Transaction.Connection IsNot Nothing Then m_Transaction.Rollback()
            m_Transaction = Nothing
            ' Closing comes after the rollback, because the rollback needs the open connection.
            m_Connection.Dispose()
        End Sub

        ''' <summary>Revierte lo no confirmado; tras CommitTransaction o un RollBackTransaction anterior no hace nada.</summary>
        Public Sub RollBackTransaction()
            If m_Transaction IsNot Nothing AndAlso m_Transaction.Connection IsNot Nothing Then m_Transaction.Rollback()
            m_Transaction = Nothing
        End Sub
    End Class
End Namespace
