Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
    Partial Public Class CLS_gMaestraDAL

        ''' <summary>Tabla de la carga por lotes registrada con el nombre de su libro (BooksList la busca por TableName).</summary>
        Public Function AddDTToProcessG(ByVal Data As DataTable, ByVal BookName As String) As GuardataBooks
            Return New GuardataBooks With {.TableName = BookName, .DataContent = Data}
        End Function

        ''' <summary>UUID de la maestra que ya están entre los de la lista ('uuid1', 'uuid2', ... como la arma la importación).</summary>
        Public Function GetListaUUIDG(ByVal ListaUUIDs As String) As DataTable
            Return GetListaUUIDG(ListaUUIDs, "uuid AS UUID")
        End Function

        ''' <summary>Como GetListaUUIDG, con el estatus SAT de cada uno en la segunda columna.</summary>
        Public Function GetListaUUIDGStatus(ByVal ListaUUIDs As String) As DataTable
            Return GetListaUUIDG(ListaUUIDs, "uuid AS UUID, EstatusSAT")
        End Function

        Private Function GetListaUUIDG(ByVal ListaUUIDs As String, ByVal Columns As String) As DataTable
            Dim Parameters As New List(Of SqlParameter)
            For Each Literal As Match In Regex.Matches(If(ListaUUIDs, ""), "'((?:[^']|'')*)'")
                Parameters.Add(New SqlParameter("@u" & Parameters.Count, Literal.Groups(1).Value.Replace("''", "'")))
            Next
            Dim TableName As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            Dim Lista As String = If(Parameters.Count = 0, "NULL", String.Join(", ", Parameters.Select(Function(p) p.ParameterName)))
            Return SqlHelper.ExecuteDatatable(String.Format("SELECT {0} FROM [{1}] WHERE uuid IN ({2})", Columns, TableName, Lista), ConnectionString, Parameters.ToArray)
        End Function
    End Class
End Namespace
