Imports System.Data.SqlClient

Namespace LORVAVEX.PROCNASA.DataAccess
    ''' <summary>
    ''' Base de los objetos de datos: cadena de conexión (por omisión la del sistema) y consultas sobre ella.
    ''' Los marcadores "?" de la consulta toman, en orden, los Valores con los nombres de Campos.
    ''' </summary>
    Public Class CLS_BaseDataObject
        ''' <summary>Tabla de los libros de comprobantes emitidos por periodo (Id, FullPath, ...) y prefijo de sus nombres.</summary>
        Public Const TABLE_PREFIX As String = "eFacturas"
        ''' <summary>
        ''' Same text as TABLE_PREFIX followed by "TMP"; the LOG constant below is built the same
        ''' way, so both names start with TABLE_PREFIX.
        ''' </summary>
        Public Const TABLE_TMP_PREFIX As String = "eFacturasTMP"
        Public Const TABLE_LOG_PREFIX As String = "eFacturasLOG"

        ''' <summary>
        ''' Nothing or "" here makes the getter fall back to the system connection string.
        ''' </summary>
        Private m_ConnectionString As String

        Public Property ConnectionString As String
            Get
                ' The fallback is read again on every access, so CONFIG changes are picked up.
                ' Assigning "" or Nothing brings the fallback back.
                If String.IsNullOrEmpty(m_ConnectionString) Then Return [GLOBAL].CONFIG.SystemConnectionString
                Return m_ConnectionString
            End Get
            Set(ByVal value As String)
                m_ConnectionString = value
            End Set
        End Property

        Public Function ExecuteDatatable(ByVal Query As String, Optional ByVal Campos() As String = Nothing, Optional ByVal Valores() As Object = Nothing) As DataTable
            Return SqlHelper.ExecuteDatatable(Bind(Query, Campos), ConnectionString, Parameters(Campos, Valores))
        End Function

        Public Function ExecuteScalar(ByVal Query As String, Optional ByVal Campos() As String = Nothing, Optional ByVal Valores() As Object = Nothing) As Object
            Return SqlHelper.ExecuteScalar(Bind(Query, Campos), ConnectionString, Parameters(Campos, Valores))
        End Function

        Public Function ExecuteNonQuery(ByVal Query As String, Optional ByVal Campos() As String = Nothing, Optional ByVal Valores() As Object = Nothing) As Integer
            Return SqlHelper.ExecuteNonQuery(Bind(Query, Campos), ConnectionString, Parameters(Campos, Valores))
        End Function

        Private Shared Function Bind(ByVal Query As String, ByVal Campos() As String) As String
            If Campos Is Nothing Then Return Query
            ' Example: "WHERE a = ? AND b = ?" splits into 3 parts, which is 2 markers for Campos
            ' {"A","B"}, and becomes "WHERE a = @A AND b = @B". A "?" inside a string literal also
            ' counts as a marker.
            Dim sParts() As String = Query.Split("?"c)
            If sParts.Length - 1 <> Campos.Length Then Throw New ArgumentException("La consulta no tiene un marcador ""?"" por cada campo")
            Dim sb As New Text.StringBuilder(sParts(0))
            For i As Integer = 0 To Campos.Length - 1
                sb.Append("@").Append(Campos(i)).Append(sParts(i + 1))
            Next
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Valores is matched to Campos by position. If Valores is Nothing or shorter than Campos
        ''' while Campos is given, indexing it throws.
        ''' </summary>
        Private Shared Function Parameters(ByVal Campos() As String, ByVal Valores() As Object) As SqlParameter()
            ' An empty array rather than Nothing, because SqlHelper passes it straight to
            ' Parameters.AddRange.
            If Campos Is Nothing Then Return New SqlParameter() {}
            ' A Nothing value is sent as DBNull.Value, so the column receives NULL.
            Return Campos.Select(Function(c, i) New SqlParameter("@" & c, If(Valores(i), DBNull.Value))).ToArray
        End Function
    End Class
End Namespace
