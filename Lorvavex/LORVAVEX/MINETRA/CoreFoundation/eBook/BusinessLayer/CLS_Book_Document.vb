Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
    ''' <summary>Un documento (encabezado y renglones) de un libro: se importa de un registro y se guarda como registro nuevo.</summary>
    Public Class CLS_Book_Document
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        Public Property dtEnc As DataTable
        Private m_Book As CLS_BookInfo
        Private m_dtDet As DataTable

        Public Sub New(ByVal Book As CLS_BookInfo)
            m_Book = Book
        End Sub

        ''' <summary>Carga en dtEnc el registro OperationId del libro BookId, y sus renglones si el libro los lleva.</summary>
        Public Sub ImportDocument(ByVal BookId As Integer, ByVal OperationId As Integer)
            m_Book = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetBook(BookId)
            If m_Book.HeaderTable = "" Then Throw New Exception(String.Format("El libro {0} no está en el catálogo", BookId))
            dtEnc = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}] WHERE [{1}] = @Id", m_Book.HeaderTable, KeyColumn()), ConnectionString, New SqlParameter("@Id", OperationId))
            m_dtDet = Nothing
            If m_Book.DetailTable <> "" AndAlso m_Book.LinkColumn <> "" Then
                m_dtDet = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}] WHERE [{1}] = @Id", m_Book.DetailTable, m_Book.LinkColumn), ConnectionString, New SqlParameter("@Id", OperationId))
            End If
        End Sub

        ''' <summary>Inserta el primer renglón de dtEnc (sin su llave) y los renglones importados como un documento nuevo; devuelve su Id.</summary>
        Public Function Save() As Integer
            Dim lDetails As List(Of List(Of CLS_FieldValues)) = Nothing
            If m_dtDet IsNot Nothing Then lDetails = m_dtDet.Rows.Cast(Of DataRow).Select(Function(dr) Fields(dr, m_Book.LinkColumn)).ToList
            Return Functions.InsertinBook(m_Book.Id, Fields(dtEnc.Rows(0), Nothing), lDetails, ConnectionString)
        End Function

        Private Function Fields(ByVal dr As DataRow, ByVal LinkColumn As String) As List(Of CLS_FieldValues)
            Return dr.Table.Columns.Cast(Of DataColumn).Where(Function(c) Not String.Equals(c.ColumnName, KeyColumn(), StringComparison.OrdinalIgnoreCase) AndAlso Not String.Equals(c.ColumnName, LinkColumn, StringComparison.OrdinalIgnoreCase)) _
                .Select(Function(c) New CLS_FieldValues(c.ColumnName, dr(c))).ToList
        End Function

        Private Function KeyColumn() As String
            Return If(m_Book.PrimaryKey = "", "Id", m_Book.PrimaryKey)
        End Function

        Private m_NumDocto As Integer

        ''' <summary>Fija el documento (valor de la llave del encabezado) con el que trabaja Delete.</summary>
        Public Sub SetNumDocto(ByVal NumDocto As Integer)
            m_NumDocto = NumDocto
        End Sub

        ''' <summary>Borra el documento fijado con SetNumDocto: sus renglones, si el libro los lleva, y su encabezado.</summary>
        Public Sub Delete()
            If m_Book.DetailTable <> "" AndAlso m_Book.LinkColumn <> "" Then
                SqlHelper.ExecuteNonQuery(String.Format("DELETE FROM [{0}] WHERE [{1}] = @Id", m_Book.DetailTable, m_Book.LinkColumn), ConnectionString, New SqlParameter("@Id", m_NumDocto))
            End If
            SqlHelper.ExecuteNonQuery(String.Format("DELETE FROM [{0}] WHERE [{1}] = @Id", m_Book.HeaderTable, KeyColumn()), ConnectionString, New SqlParameter("@Id", m_NumDocto))
        End Sub
    End Class
End Namespace
