Imports System.Data.SqlClient

'GuardataCore
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.QueryLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.Helper
Imports LORVAVEX.MINETRA.CoreFoundation.Common.CommonEnums
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.CommonEnums
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA


Namespace DataLayer

    Public Class CLS_UserSerieDAO
        Inherits CLS_BaseDataObject

        ''' <summary>
        ''' Not read by any method in this class; every lookup and write here uses
        ''' CatUserSerie.m_BookName as the book name.
        ''' </summary>
        Public Const m_BookNamePrefix As String = "Aud_UserSerie"

        ''' <summary>
        ''' Returns one CLS_UserSerieInfo per row that Filtro selects. Filtro goes as raw text into
        ''' the second slot of CLS_UserSerieQL.SQL_Select, and the resolved table name goes into the
        ''' first, so the caller must pass a complete condition for that template. A query that
        ''' matches nothing returns an empty list, not Nothing.
        ''' </summary>
        Public Function GetUserSerie(ByVal Filtro As String) As List(Of CLS_UserSerieInfo)
            Dim Result As List(Of CLS_UserSerieInfo) = Nothing
            Dim Lista As List(Of CLS_UserSerieInfo) = New List(Of CLS_UserSerieInfo)
            Try
                ' The table name is looked up on each call through a new CLS_MAESTRA, which gets
                ' this object's connection string before GetHeaderTableName is called.
                Dim Maestra = New CLS_MAESTRA()
                Maestra.ConnectionString = ConnectionString
                Dim TableName As String = Maestra.GetHeaderTableName(CatUserSerie.m_BookName)
                Dim BookName As String
                If Not String.IsNullOrEmpty(TableName) Then
                    BookName = TableName
                End If
                ' Stops with a Spanish message when the book has no registered table, so no SELECT
                ' is built with an empty table name.
                If String.IsNullOrEmpty(BookName) Then Throw New Exception("No se encontró la tabla de series de usuario.")
                Dim SQL As String = String.Format(CLS_UserSerieQL.SQL_Select, BookName, Filtro)
                Dim DT As DataTable = SqlHelper.ExecuteDatatable(SQL, ConnectionString)
                ' A Nothing table or zero rows leaves Lista empty, and that empty list is what the
                ' method returns.
                If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
                    For Each DR As DataRow In DT.Rows
                        Dim entity As New CLS_UserSerieInfo
                        With entity
                            ' Id is read without a DBNull check, so the select must return a
                            ' non-null Id in every row; a null Usuario or Serie leaves that
                            ' property at its default value.
                            .Id = DR(CatUserSerie.Id)
                            If Not IsDBNull(DR(CatUserSerie.Usuario)) Then .Usuario = DR(CatUserSerie.Usuario)
                            If Not IsDBNull(DR(CatUserSerie.Serie)) Then .Serie = DR(CatUserSerie.Serie)
                        End With
                        Lista.Add(entity)
                    Next
                End If
                Result = Lista
            Catch ex As Exception
                ' Passes the error on to the caller without the console log and the message prefix
                ' that the write methods add.
                Throw ex
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Inserts a link row with only the Usuario and Serie text fields, because the Id is not
        ''' sent. The return value is whatever InsertinBook reports for the book
        ''' CatUserSerie.m_BookName with this object's connection string.
        ''' </summary>
        Public Function Insert(ByVal UserSerieInfo As CLS_UserSerieInfo) As Integer
            Dim Result As Integer
            Dim ValueList As List(Of CLS_FieldValues)
            Try
                ' A Nothing argument is rejected with the UserSerieInfoMissing message, and the
                ' catch below then wraps that message like any other failure.
                If UserSerieInfo Is Nothing Then Throw New Exception(UserSerieInfoMissing)
                ValueList = New List(Of CLS_FieldValues)
                With UserSerieInfo
                ValueList.Add(New CLS_FieldValues(CatUserSerie.Usuario, .Usuario, ModEnums.FieldType.TextFT))
                ValueList.Add(New CLS_FieldValues(CatUserSerie.Serie, .Serie, ModEnums.FieldType.TextFT))
                End With
                Result = InsertinBook(CatUserSerie.m_BookName, ValueList, Nothing, ConnectionString)
            Catch ex As Exception
                ' Every failure, including the Nothing check above, is written to the console and
                ' thrown again as a plain Exception whose text is the Spanish prefix plus the
                ' original message. The original exception type and inner exception are lost.
                Dim message As String = String.Format("Error al insertar la serie del usuario: {0}", ex.Message)
                Console.WriteLine(message)
                Throw New Exception(message)
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Sends Id as a number together with both text fields. The same Id, converted to Long, is
        ''' passed as the record key, and the method returns the integer that UpdateinBook gives
        ''' back.
        ''' </summary>
        Public Function Update(ByVal UserSerieInfo As CLS_UserSerieInfo) As Integer
            Dim Result As Integer
            Dim ValueList As List(Of CLS_FieldValues)
            Try
                ' A Nothing argument gets the BaseEntityIdMissing message, the same text that
                ' DeleteByUser uses for an empty filter.
                If UserSerieInfo Is Nothing Then Throw New Exception(BaseEntityIdMissing)
                ValueList = New List(Of CLS_FieldValues)
                With UserSerieInfo
                ValueList.Add(New CLS_FieldValues(CatUserSerie.Id, .Id, ModEnums.FieldType.NumberFT))
                ValueList.Add(New CLS_FieldValues(CatUserSerie.Usuario, .Usuario, ModEnums.FieldType.TextFT))
                ValueList.Add(New CLS_FieldValues(CatUserSerie.Serie, .Serie, ModEnums.FieldType.TextFT))
                End With
                Dim rec As Integer
                ' This call goes to the module-level UpdateinBook and passes no connection string
                ' argument, unlike the InsertinBook call in Insert.
                rec = CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(CatUserSerie.m_BookName, ValueList, Nothing, CLng(UserSerieInfo.Id))
                Result = rec
            Catch ex As Exception
                Dim message As String = String.Format("Error al actualizar la serie del usuario: {0}", ex.Message)
                Console.WriteLine(message)
                Throw New Exception(message)
            End Try
            Return Result
        End Function


        ''' <summary>
        ''' Deletes every link row that Filtro matches, with Filtro filling the second slot of
        ''' CLS_UserSerieQL.SQL_Delete. Returns the affected-row count from ExecuteNonQuery, so the
        ''' result is 0 when nothing matched.
        ''' </summary>
        Public Function DeleteByUser(ByVal Filtro As String) As Integer
            Dim Result As Integer
            Dim BookName As String
            Try
                ' An empty or Nothing filter is refused, so a DELETE without a condition is never
                ' formatted.
                If String.IsNullOrEmpty(Filtro) Then Throw New Exception(BaseEntityIdMissing)
                ' Here the table name comes from the module-level GetHeaderTableName, not from a
                ' CLS_MAESTRA instance as in GetUserSerie.
                Dim TableName As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(CatUserSerie.m_BookName)
                If Not String.IsNullOrEmpty(TableName) Then
                    BookName = TableName
                End If
                Dim recs As Integer = SqlHelper.ExecuteNonQuery(String.Format(CLS_UserSerieQL.SQL_Delete, BookName, Filtro), ConnectionString)
                Result = recs
            Catch ex As Exception
                Dim message As String = String.Format("Error al eliminar las series del usuario: {0}", ex.Message)
                Console.WriteLine(message)
                Throw New Exception(message)
            End Try
            Return Result
        End Function


    End Class

End Namespace

Namespace DataLayer

    ''' <summary>
    ''' Mirrors CLS_UserSerieDAO for user-to-Sucursal links. It uses CatUserSucursal columns and the
    ''' CLS_UserSucursalQL templates, and its read, write and error handling work the same way.
    ''' </summary>
    Public Class CLS_UserSucursalDAO
        Inherits CLS_BaseDataObject

        ''' <summary>
        ''' Not read by any method in this class; all book access here goes through
        ''' CatUserSucursal.m_BookName.
        ''' </summary>
        Public Const m_BookNamePrefix As String = "Aud_UserSucursal"

        ''' <summary>
        ''' Filtro is placed verbatim into the second slot of CLS_UserSucursalQL.SQL_Select. The
        ''' result is an empty list when no rows match.
        ''' </summary>
        Public Function GetUserSucursal(ByVal Filtro As String) As List(Of CLS_UserSucursalInfo)
            Dim Result As List(Of CLS_UserSucursalInfo) = Nothing
            Dim Lista As List(Of CLS_UserSucursalInfo) = New List(Of CLS_UserSucursalInfo)
            Try
                Dim Maestra = New CLS_MAESTRA()
                Maestra.ConnectionString = ConnectionString

                Dim TableName As String = Maestra.GetHeaderTableName(CatUserSucursal.m_BookName)
                Dim BookName As String
                If Not String.IsNullOrEmpty(TableName) Then
                    BookName = TableName
                End If
                ' Stops before any SQL is formatted if the book resolves to no table.
                If String.IsNullOrEmpty(BookName) Then Throw New Exception("No se encontró la tabla de sucursales de usuario.")
                Dim SQL As String = String.Format(CLS_UserSucursalQL.SQL_Select, BookName, Filtro)
                Dim DT As DataTable = SqlHelper.ExecuteDatatable(SQL, ConnectionString)
                If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
                    For Each DR As DataRow In DT.Rows
                        Dim entity As New CLS_UserSucursalInfo
                        With entity
                            ' Id must be non-null in every row; Usuario and Sucursal are skipped
                            ' when they are DBNull.
                            .Id = DR(CatUserSucursal.Id)
                            If Not IsDBNull(DR(CatUserSucursal.Usuario)) Then .Usuario = DR(CatUserSucursal.Usuario)
                            If Not IsDBNull(DR(CatUserSucursal.Sucursal)) Then .Sucursal = DR(CatUserSucursal.Sucursal)
                        End With
                        Lista.Add(entity)
                    Next
                End If

                Result = Lista
            Catch ex As Exception
                Throw ex
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Only Usuario and Sucursal are sent, both as text, and the store assigns the Id.
        ''' </summary>
        Public Function Insert(ByVal UserSucursalInfo As CLS_UserSucursalInfo) As Integer
            Dim Result As Integer
            Dim ValueList As List(Of CLS_FieldValues)
            Try
                If UserSucursalInfo Is Nothing Then Throw New Exception(UserSucursalInfoMissing)
                ValueList = New List(Of CLS_FieldValues)
                With UserSucursalInfo
                ValueList.Add(New CLS_FieldValues(CatUserSucursal.Usuario, .Usuario, ModEnums.FieldType.TextFT))
                ValueList.Add(New CLS_FieldValues(CatUserSucursal.Sucursal, .Sucursal, ModEnums.FieldType.TextFT))
                End With
                Result = InsertinBook(CatUserSucursal.m_BookName, ValueList, Nothing, ConnectionString)
            Catch ex As Exception
                ' Failures are logged to the console and thrown again as a new Exception that
                ' keeps only the message text.
                Dim message As String = String.Format("Error al insertar la sucursal del usuario: {0}", ex.Message)
                Console.WriteLine(message)
                Throw New Exception(message)
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' The entity's Id is both written as a field and passed as the Long record key to
        ''' UpdateinBook.
        ''' </summary>
        Public Function Update(ByVal UserSucursalInfo As CLS_UserSucursalInfo) As Integer
            Dim Result As Integer
            Dim ValueList As List(Of CLS_FieldValues)
            Try
                If UserSucursalInfo Is Nothing Then Throw New Exception(BaseEntityIdMissing)
                ValueList = New List(Of CLS_FieldValues)
                With UserSucursalInfo
                ValueList.Add(New CLS_FieldValues(CatUserSucursal.Id, .Id, ModEnums.FieldType.NumberFT))
                ValueList.Add(New CLS_FieldValues(CatUserSucursal.Usuario, .Usuario, ModEnums.FieldType.TextFT))
                ValueList.Add(New CLS_FieldValues(CatUserSucursal.Sucursal, .Sucursal, ModEnums.FieldType.TextFT))
                End With
                Dim rec As Integer
                rec = CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(CatUserSucursal.m_BookName, ValueList, Nothing, CLng(UserSucursalInfo.Id))
                Result = rec
            Catch ex As Exception
                Dim message As String = String.Format("Error al actualizar la sucursal del usuario: {0}", ex.Message)
                Console.WriteLine(message)
                Throw New Exception(message)
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Returns the ExecuteNonQuery row count for CLS_UserSucursalQL.SQL_Delete filled with the
        ''' table name and Filtro. An empty filter is rejected first.
        ''' </summary>
        Public Function DeleteByUser(ByVal Filtro As String) As Integer
            Dim Result As Integer
            Dim BookName As String
            Try
                If String.IsNullOrEmpty(Filtro) Then Throw New Exception(BaseEntityIdMissing)
                Dim TableName As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(CatUserSucursal.m_BookName)
                If Not String.IsNullOrEmpty(TableName) Then
                    BookName = TableName
                End If
                Dim recs As Integer = SqlHelper.ExecuteNonQuery(String.Format(CLS_UserSucursalQL.SQL_Delete, BookName, Filtro), ConnectionString)
                Result = recs
            Catch ex As Exception
                Dim message As String = String.Format("Error al eliminar las sucursales del usuario: {0}", ex.Message)
                Console.WriteLine(message)
                Throw New Exception(message)
            End Try
            Return Result
        End Function

    End Class

End Namespace
