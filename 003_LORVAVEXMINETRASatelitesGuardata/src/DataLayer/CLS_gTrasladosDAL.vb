Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports System.Xml.Serialization
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace DataLayer

Public Class CLS_gTrasladosDAL

    ''' <summary>
    ''' Holds the same text that BookName returns; BookName can be overridden in a subclass, but
    ''' this constant cannot.
    ''' </summary>
    Public Const m_BookName As String = "gTraslados"

#Region " Variables "

    ''' <summary>
    ''' Table name resolved from BookName. Every public method overwrites it before use, so it only
    ''' ever holds the name from the most recent call.
    ''' </summary>
    Private m_book As String = String.Empty
    ''' <summary>
    ''' Created once per instance and handed out through FieldName. Its members supply the column
    ''' names used to read rows and to build the insert and update lists.
    ''' </summary>
    Private m_field As Object = New Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo.FieldNames

    ''' <summary>
    ''' Connection used for the header-table lookups, queries and writes in every method that does
    ''' not take its own connection argument.
    ''' </summary>
    Private m_ConnectionString As String
#End Region

#Region " Constructors "

    ''' <summary>
    ''' The connection is copied from the global configuration only when that value is non-blank.
    ''' Otherwise it stays Nothing until a caller assigns ConnectionString.
    ''' </summary>
    Public Sub New()
        If Not String.IsNullOrWhiteSpace(PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then
            Me.ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        End If
    End Sub

#End Region

#Region " Propiedades "

    Public Property ConnectionString() As String
        Get
            Return m_ConnectionString
        End Get
        Set(ByVal value As String)
            m_ConnectionString = value
        End Set
    End Property

    ''' <summary>
    ''' Most lookups go through this property, so a subclass override changes the resolved table.
    ''' The FieldNames overloads of Insert and Update still pass the literal "gTraslados" to the
    ''' write helpers.
    ''' </summary>
    Public Overridable ReadOnly Property BookName() As String
        Get
            Return "gTraslados"
        End Get
    End Property

    ''' <summary>
    ''' Returns the Object held in m_field, converted to the FieldNames type on each read.
    ''' </summary>
    Public Overridable ReadOnly Property FieldName() As Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo.FieldNames
        Get
            Return m_field
        End Get
    End Property

#End Region

#Region " Metodos Publicos "

    ''' <summary>
    ''' Reads the first row matching a caller-written WHERE clause from the database named by conn,
    ''' not the instance connection. The table name is resolved against conn too, and the row is
    ''' mapped by the DataRow overload. The result is Nothing when the table name is empty or no row
    ''' matches.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Filtro As String, ByVal conn As String) As Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo
        Try
            Dim odtRow As DataTable
            Dim oEntityObjects As New Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo
            Dim dataBase As New CLS_MAESTRA
            dataBase.ConnectionString = Me.m_ConnectionString
            m_book = Functions.GetHeaderTableName(Me.BookName, conn)
            If Not String.IsNullOrEmpty(m_book) Then
                ' Filtro is appended verbatim after WHERE. For example, "IdComprobante = 5"
                ' produces SELECT * FROM [table] WHERE IdComprobante = 5. Only the first returned
                ' row is used.
                odtRow = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}] WHERE {1}", m_book, Filtro), conn, 0)
                If Not odtRow Is Nothing Then
                    If odtRow.Rows.Count > 0 Then
                        ' The DataRow overload resolves the table name from m_ConnectionString.
                        ' Swapping in conn makes that lookup hit the same database as the query,
                        ' and Finally restores the caller's connection even if mapping throws.
                        Dim prevConn As String = Me.m_ConnectionString
                        Me.m_ConnectionString = conn
                        Try
                            Return Me.GetEntityObjects(odtRow.Rows(0))
                        Finally
                            Me.m_ConnectionString = prevConn
                        End Try
                    End If
                End If
            End If
            Return Nothing
        Catch ex As Exception
            ' Callers receive a new plain Exception that carries only the original message text,
            ' not the original exception type.
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Maps one row into a new entity using the column names from FieldName. A DBNull column leaves
    ''' that property at its default. The table name is still resolved first, so a valid row yields
    ''' Nothing if the lookup returns an empty name.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Row As DataRow) As Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo
        Try
            Dim dataBase As New CLS_MAESTRA
            dataBase.ConnectionString = Me.m_ConnectionString
            m_book = dataBase.GetHeaderTableName(Me.BookName)

            If Not String.IsNullOrEmpty(m_book) Then
                Dim orow As New Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo

                ' Indexing a row by a name the table lacks throws, and the Catch below rewraps
                ' that error. CInt and CDec likewise throw on values they cannot convert.
                If Not IsDBNull(Row(Me.FieldName.Id)) Then
                    orow.Id = CInt(Row(Me.FieldName.Id))
                End If

                If Not IsDBNull(Row(Me.FieldName.IdComprobante)) Then
                    orow.IdComprobante = CInt(Row(Me.FieldName.IdComprobante))
                End If
                If Not IsDBNull(Row(Me.FieldName.Clave_Impuesto)) Then
                    orow.Clave_Impuesto = CStr(Row(Me.FieldName.Clave_Impuesto))
                End If
                If Not IsDBNull(Row(Me.FieldName.impuesto)) Then
                    orow.impuesto = CStr(Row(Me.FieldName.impuesto))
                End If
                If Not IsDBNull(Row(Me.FieldName.TipoFactor)) Then
                    orow.TipoFactor = CStr(Row(Me.FieldName.TipoFactor))
                End If
                If Not IsDBNull(Row(Me.FieldName.tasa)) Then
                    orow.tasa = CDec(Row(Me.FieldName.tasa))
                End If
                If Not IsDBNull(Row(Me.FieldName.importe)) Then
                    orow.importe = CDec(Row(Me.FieldName.importe))
                End If

                Return orow
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same mapping as the previous overload, but the column names come from the FieldNames
    ''' argument. The FIeldName parameter shadows the FieldName property inside this method.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Row As DataRow, ByVal FIeldName As Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo.FieldNames) As Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo
        Try
            Dim dataBase As New CLS_MAESTRA
            dataBase.ConnectionString = Me.m_ConnectionString
            m_book = dataBase.GetHeaderTableName(Me.BookName)

            If Not String.IsNullOrEmpty(m_book) Then
                Dim orow As New Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo

                ' Each lookup uses the parameter, so a row whose columns are named differently can
                ' be mapped by passing a matching FieldNames.
                If Not IsDBNull(Row(FIeldName.Id)) Then
                    orow.Id = CInt(Row(FIeldName.Id))
                End If


                If Not IsDBNull(Row(FIeldName.IdComprobante)) Then
                    orow.IdComprobante = CInt(Row(FIeldName.IdComprobante))
                End If
                If Not IsDBNull(Row(FIeldName.Clave_Impuesto)) Then
                    orow.Clave_Impuesto = CStr(Row(FIeldName.Clave_Impuesto))
                End If
                If Not IsDBNull(Row(FIeldName.impuesto)) Then
                    orow.impuesto = CStr(Row(FIeldName.impuesto))
                End If
                If Not IsDBNull(Row(FIeldName.TipoFactor)) Then
                    orow.TipoFactor = CStr(Row(FIeldName.TipoFactor))
                End If
                If Not IsDBNull(Row(FIeldName.tasa)) Then
                    orow.tasa = CDec(Row(FIeldName.tasa))
                End If
                If Not IsDBNull(Row(FIeldName.importe)) Then
                    orow.importe = CDec(Row(FIeldName.importe))
                End If

                Return orow
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Loads every row of the resolved table into a list. An empty table gives Nothing rather than
    ''' an empty list, so callers must test for Nothing before iterating.
    ''' </summary>
    Public Function GetEntityObjects() As List(Of Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo)
        Try
            Dim odtable As DataTable
            Dim dataBase As New CLS_MAESTRA
            dataBase.ConnectionString = Me.m_ConnectionString
            m_book = dataBase.GetHeaderTableName(Me.BookName)
            If Not String.IsNullOrEmpty(m_book) Then
                odtable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}] ", m_book), Me.ConnectionString)
                If Not odtable Is Nothing Then
                    If odtable.Rows.Count > 0 Then
                        Dim olist As New List(Of Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo)
                        ' Each row goes through the DataRow overload, which repeats the table-name
                        ' lookup. With three rows, that is one lookup at the start plus three
                        ' inside the loop.
                        For Each orow As DataRow In odtable.Rows
                            olist.Add(Me.GetEntityObjects(orow))
                        Next
                        Return olist
                    End If
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fetches the row whose Id column equals the given integer, using the instance connection.
    ''' Nothing is returned when the table name is empty or no row has that Id.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Id As Integer) As Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo
        Try
            Dim odtable As DataTable
            Dim dataBase As New CLS_MAESTRA
            dataBase.ConnectionString = Me.m_ConnectionString
            m_book = dataBase.GetHeaderTableName(Me.BookName)
            If Not String.IsNullOrEmpty(m_book) Then
                ' Id is an Integer, so it formats as plain digits. For example, 42 gives WHERE Id
                ' = 42.
                odtable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}] WHERE Id = {1}", m_book, Id), Me.ConnectionString)
                If Not odtable Is Nothing Then
                    If odtable.Rows.Count > 0 Then
                        Return Me.GetEntityObjects(odtable.Rows(0))
                    End If
                End If
            End If
            Return Nothing
        Catch ex As Exception
            ' Unlike the other methods, this rethrows the caught exception object itself instead
            ' of wrapping its message in a new Exception.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds a list of column name, value and field type for six columns and passes it to
    ''' Functions.InsertinBook on the instance connection. Id is not in the list, so its value is
    ''' left to the insert helper or the database. The method returns the helper's result; a Nothing
    ''' entity or an empty table name returns Nothing, which is 0 for an Integer.
    ''' </summary>
    Public Function Insert(ByVal gTrasladosInfo As Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo) As Integer
        Try
            Dim dataBase As New CLS_MAESTRA
            dataBase.ConnectionString = Me.m_ConnectionString
            m_book = dataBase.GetHeaderTableName(Me.BookName)
            If Not gTrasladosInfo Is Nothing Then
                With gTrasladosInfo
                    Dim cernp As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)


                    ' Numeric properties are converted to text with CStr and tagged as Numeric.
                    ' For example, a tasa of 0.16 travels as its string form, with Numeric telling
                    ' the helper how to treat it.
                    cernp.Add(New CLS_FieldValues(Me.FieldName.IdComprobante, CStr(.IdComprobante), FieldType.Numeric))


                    cernp.Add(New CLS_FieldValues(Me.FieldName.Clave_Impuesto, .Clave_Impuesto, FieldType.Text))


                    cernp.Add(New CLS_FieldValues(Me.FieldName.impuesto, .impuesto, FieldType.Text))


                    cernp.Add(New CLS_FieldValues(Me.FieldName.TipoFactor, .TipoFactor, FieldType.Text))


                    cernp.Add(New CLS_FieldValues(Me.FieldName.tasa, CStr(.tasa), FieldType.Numeric))


                    cernp.Add(New CLS_FieldValues(Me.FieldName.importe, CStr(.importe), FieldType.Numeric))


                    ' The resolved table name only gates the call. The helper receives BookName,
                    ' not m_book.
                    If Not String.IsNullOrWhiteSpace(m_book) Then
                        Return Functions.InsertinBook(Me.BookName, cernp, Nothing, Me.ConnectionString)
                    End If
                End With
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same insert, but both the table lookup and the write use ConexionDataBase, leaving the
    ''' instance ConnectionString untouched.
    ''' </summary>
    Public Function Insert(ByVal gTrasladosInfo As Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo, ByVal ConexionDataBase As String) As Integer
        Try
            Dim dataBase As New CLS_MAESTRA
            dataBase.ConnectionString = ConexionDataBase
            m_book = dataBase.GetHeaderTableName(Me.BookName)
            If Not gTrasladosInfo Is Nothing Then
                With gTrasladosInfo
                    Dim cernp As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)


                    cernp.Add(New CLS_FieldValues(Me.FieldName.IdComprobante, CStr(.IdComprobante), FieldType.Numeric))


                    cernp.Add(New CLS_FieldValues(Me.FieldName.Clave_Impuesto, .Clave_Impuesto, FieldType.Text))


                    cernp.Add(New CLS_FieldValues(Me.FieldName.impuesto, .impuesto, FieldType.Text))


                    cernp.Add(New CLS_FieldValues(Me.FieldName.TipoFactor, .TipoFactor, FieldType.Text))


                    cernp.Add(New CLS_FieldValues(Me.FieldName.tasa, CStr(.tasa), FieldType.Numeric))


                    cernp.Add(New CLS_FieldValues(Me.FieldName.importe, CStr(.importe), FieldType.Numeric))


                    If Not String.IsNullOrWhiteSpace(m_book) Then
                        ' dataBase.ConnectionString here holds ConexionDataBase, set at the top of
                        ' the method.
                        Return Functions.InsertinBook(Me.BookName, cernp, Nothing, dataBase.ConnectionString)
                    End If
                End With
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same insert on the instance connection, but the column names come from the FieldNames
    ''' argument.
    ''' </summary>
    Public Function Insert(ByVal gTrasladosInfo As Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo, ByVal FieldName As Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo.FieldNames) As Integer
        Try
            Dim dataBase As New CLS_MAESTRA
            dataBase.ConnectionString = Me.m_ConnectionString
            m_book = dataBase.GetHeaderTableName(Me.BookName)
            If Not gTrasladosInfo Is Nothing Then
                With gTrasladosInfo
                    Dim cernp As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)


                    cernp.Add(New CLS_FieldValues(FieldName.IdComprobante, CStr(.IdComprobante), FieldType.Numeric))


                    cernp.Add(New CLS_FieldValues(FieldName.Clave_Impuesto, .Clave_Impuesto, FieldType.Text))


                    cernp.Add(New CLS_FieldValues(FieldName.impuesto, .impuesto, FieldType.Text))


                    cernp.Add(New CLS_FieldValues(FieldName.TipoFactor, .TipoFactor, FieldType.Text))


                    cernp.Add(New CLS_FieldValues(FieldName.tasa, CStr(.tasa), FieldType.Numeric))


                    cernp.Add(New CLS_FieldValues(FieldName.importe, CStr(.importe), FieldType.Numeric))


                    If Not String.IsNullOrWhiteSpace(m_book) Then
                        ' The book name is the literal "gTraslados", so an overridden BookName
                        ' affects only the table lookup above, not the insert.
                        Return Functions.InsertinBook("gTraslados", cernp, Nothing, Me.ConnectionString)
                    End If
                End With
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sends the same six columns to Functions.UpdateinBook, with the entity's Id passed separately
    ''' to pick the row. Id itself is never among the written columns. A Nothing entity or an empty
    ''' table name returns 0.
    ''' </summary>
    Public Function Update(ByVal gTrasladosInfo As Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo) As Integer
        Try
            Dim dataBase As New CLS_MAESTRA
            dataBase.ConnectionString = Me.m_ConnectionString
            m_book = dataBase.GetHeaderTableName(Me.BookName)
            If Not gTrasladosInfo Is Nothing Then
                With gTrasladosInfo
                    Dim cernp As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)


                    cernp.Add(New CLS_FieldValues(Me.FieldName.IdComprobante, CStr(.IdComprobante), FieldType.Numeric))


                    cernp.Add(New CLS_FieldValues(Me.FieldName.Clave_Impuesto, .Clave_Impuesto, FieldType.Text))


                    cernp.Add(New CLS_FieldValues(Me.FieldName.impuesto, .impuesto, FieldType.Text))


                    cernp.Add(New CLS_FieldValues(Me.FieldName.TipoFactor, .TipoFactor, FieldType.Text))


                    cernp.Add(New CLS_FieldValues(Me.FieldName.tasa, CStr(.tasa), FieldType.Numeric))


                    cernp.Add(New CLS_FieldValues(Me.FieldName.importe, CStr(.importe), FieldType.Numeric))


                    If Not String.IsNullOrWhiteSpace(m_book) Then
                        ' .Id comes from the entity. An entity built with New and never given an
                        ' Id carries the Integer default, 0.
                        Return Functions.UpdateinBook(Me.BookName, cernp, Nothing, .Id, Me.m_ConnectionString)
                    End If
                End With
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Update variant that takes column names from the FieldNames argument and passes the literal
    ''' "gTraslados" as the book name. It still uses the instance connection.
    ''' </summary>
    Public Function Update(ByVal gTrasladosInfo As Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo, ByVal FieldName As Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo.FieldNames) As Integer
        Try
            Dim dataBase As New CLS_MAESTRA
            dataBase.ConnectionString = Me.m_ConnectionString
            m_book = dataBase.GetHeaderTableName(Me.BookName)
            If Not gTrasladosInfo Is Nothing Then
                With gTrasladosInfo
                    Dim cernp As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)


                    cernp.Add(New CLS_FieldValues(FieldName.IdComprobante, CStr(.IdComprobante), FieldType.Numeric))


                    cernp.Add(New CLS_FieldValues(FieldName.Clave_Impuesto, .Clave_Impuesto, FieldType.Text))


                    cernp.Add(New CLS_FieldValues(FieldName.impuesto, .impuesto, FieldType.Text))


                    cernp.Add(New CLS_FieldValues(FieldName.TipoFactor, .TipoFactor, FieldType.Text))


                    cernp.Add(New CLS_FieldValues(FieldName.tasa, CStr(.tasa), FieldType.Numeric))


                    cernp.Add(New CLS_FieldValues(FieldName.importe, CStr(.importe), FieldType.Numeric))


                    If Not String.IsNullOrWhiteSpace(m_book) Then
                        Return Functions.UpdateinBook("gTraslados", cernp, Nothing, .Id, Me.m_ConnectionString)
                    End If
                End With
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deletes by Id and returns how many rows were removed. For example, the result is 1 when the
    ''' row existed and 0 when it did not. An empty table name also returns 0, so callers cannot
    ''' tell that case apart from a missing row by the value alone.
    ''' </summary>
    Public Function Delete(ByVal Id As Integer) As Integer
        Try
            Dim dataBase As New CLS_MAESTRA
            dataBase.ConnectionString = Me.m_ConnectionString
            m_book = dataBase.GetHeaderTableName(Me.BookName)
            If Not String.IsNullOrEmpty(m_book) Then
                ' The batch runs DELETE and then SELECT @@ROWCOUNT, so the scalar read is the
                ' DELETE's affected-row count. CInt turns it into the Integer result.
                Return CInt(PROCNASA.DataAccess.SqlHelper.ExecuteScalar(String.Format("DELETE FROM [{0}] WHERE Id = {1}; SELECT @@ROWCOUNT", m_book, Id), Me.ConnectionString, 0))
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

#End Region

End Class
End Namespace
