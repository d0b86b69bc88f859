Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
    ''' <summary>Libros y bloques de folios (tabla eBook_Conf_Bloq): el último folio dado de cada libro y si una carga lo tiene bloqueado.</summary>
    Public Class CLS_Conf_Bloq
        Inherits CLS_BaseDataObject

        ''' <summary>Id del libro en el catálogo; 0 si no existe.</summary>
        Public Function GetBookId(ByVal BookName As String) As Integer
            Return New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetBook(BookName).Id
        End Function

        ''' <summary>
        ''' Aparta Cantidad folios del libro y lo deja bloqueado hasta Desbloquear; devuelve el primero.
        ''' El primer bloque de un libro parte del mayor valor de su llave en la tabla de encabezado.
        ''' </summary>
        Public Function GetFolio(ByVal BookName As String, ByVal Cantidad As Integer) As Integer
            Dim oBook As EntityObjects.CLS_BookInfo = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetBook(BookName)
            If oBook.HeaderTable = "" Then Throw New Exception(String.Format("El libro {0} no está en el catálogo", BookName))
            Using Transaction As New CLS_SqlCommandWithTransaction(ConnectionString)
                Dim oBloqueado As Object = Transaction.ExecuteScalar("SELECT Bloqueado FROM eBook_Conf_Bloq WHERE BookId = @BookId", New SqlParameter("@BookId", oBook.Id))
                If oBloqueado Is Nothing Then
                    Transaction.ExecuteNonQuery(String.Format("INSERT INTO eBook_Conf_Bloq (BookId, UltimoFolio, Bloqueado) SELECT @BookId, ISNULL(MAX([{1}]), 0), 0 FROM [{0}]", oBook.HeaderTable, If(oBook.PrimaryKey = "", "Id", oBook.PrimaryKey)),
                                                New SqlParameter("@BookId", oBook.Id))
                ElseIf CBool(oBloqueado) Then
                    Throw New Exception(String.Format("El libro {0} está bloqueado por otra carga", BookName))
                End If
                Dim Folio As Integer = CInt(Transaction.ExecuteScalar("SELECT UltimoFolio + 1 FROM eBook_Conf_Bloq WHERE BookId = @BookId", New SqlParameter("@BookId", oBook.Id)))
                Transaction.ExecuteNonQuery("UPDATE eBook_Conf_Bloq SET UltimoFolio = UltimoFolio + @Cantidad, Bloqueado = 1 WHERE BookId = @BookId",
                                            New SqlParameter("@Cantidad", Cantidad), New SqlParameter("@BookId", oBook.Id))
                Transaction.CommitTransaction()
                Return Folio
            End Using
        End Function

        Public Sub Desbloquear(ByVal BookName As String)
            SqlHelper.ExecuteNonQuery("UPDATE eBook_Conf_Bloq SET Bloqueado = 0 WHERE BookId = @BookId", ConnectionString, New SqlParameter("@BookId", GetBookId(BookName)))
        End Sub
    End Class
End Namespace
