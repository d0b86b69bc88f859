Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
    ''' <summary>Impuestos de cada renglón de comprobante, en el libro gImpuestoProducto.</summary>
    Public Class CLS_ImpuestoProducto_DAL
        ''' <summary>
        ''' Name of the book that every insert and update in this class targets. It is passed to
        ''' InsertinBook and UpdateinBook as a name, not as a numeric book Id.
        ''' </summary>
        Public Const BookName As String = "gImpuestoProducto"

        ''' <summary>
        ''' Defaults to the system connection from CONFIG. Every method here passes it on, so set it
        ''' before calling to work against another database.
        ''' </summary>
        Public Property ConnectionString As String = CONFIG.SystemConnectionString
        Public Property CallBack As LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack

        ''' <summary>
        ''' Builds the seven field/value pairs, keyed by the entity's FieldName constants, so that
        ''' Insert and Update write the same columns. Id is not among them because Update passes it
        ''' separately as the row key.
        ''' </summary>
        Private Function GetFieldValues(ByVal Info As EntityObjects.CLS_ImpuestoProducto_Info) As List(Of CLS_FieldValues)
            With Info
                Return New List(Of CLS_FieldValues) From {New CLS_FieldValues(EntityObjects.CLS_ImpuestoProducto_Info.FieldName.IdDetalle, .IdDetalle), New CLS_FieldValues(EntityObjects.CLS_ImpuestoProducto_Info.FieldName.Tipo, .Tipo),
                    New CLS_FieldValues(EntityObjects.CLS_ImpuestoProducto_Info.FieldName.Impuesto, .Impuesto), New CLS_FieldValues(EntityObjects.CLS_ImpuestoProducto_Info.FieldName.TipoFactor, .TipoFactor),
                    New CLS_FieldValues(EntityObjects.CLS_ImpuestoProducto_Info.FieldName.TasaOCuota, .TasaOCuota), New CLS_FieldValues(EntityObjects.CLS_ImpuestoProducto_Info.FieldName.Base, .Base),
                    New CLS_FieldValues(EntityObjects.CLS_ImpuestoProducto_Info.FieldName.Importe, .Importe)}
            End With
        End Function

        ''' <summary>Agrega el impuesto; devuelve su Id.</summary>
        Public Function Insert(ByVal Info As EntityObjects.CLS_ImpuestoProducto_Info) As Integer
            Try
                ' The skipped optional argument keeps InsertinBook's default. Whatever
                ' InsertinBook returns is passed through as the new Id.
                Return InsertinBook(BookName, GetFieldValues(Info), , ConnectionString)
            Catch ex As Exception
                ' Only the message is kept, so callers always receive a plain Exception, whatever
                ' type was thrown inside.
                Throw New Exception(ex.Message)
            End Try
        End Function

        Public Function Update(ByVal Info As EntityObjects.CLS_ImpuestoProducto_Info) As Integer
            Try
                ' Info.Id picks the row to rewrite. All seven fields are written, so a field left
                ' at its default in Info overwrites the stored value.
                Return UpdateinBook(BookName, GetFieldValues(Info), , Info.Id, ConnectionString)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>Agrega cada renglón de la tabla al libro; las columnas de la tabla son las del libro.</summary>
        Public Sub GuardaImpuestosDeLosProductos(ByVal dt As DataTable)
            Try
                ' An empty table inserts nothing. Each row is a separate InsertinBook call, so
                ' rows inserted before a failing row are not undone here.
                For Each Row As DataRow In dt.Rows
                    ' Every column of dt is sent under its own column name, so dt must carry only
                    ' book columns. For example, columns IdDetalle, Tipo and Importe with two rows
                    ' give two inserts of three fields each.
                    InsertinBook(BookName, (From Column As DataColumn In dt.Columns Select New CLS_FieldValues(Column.ColumnName, Row(Column))).ToList, , ConnectionString)
                Next
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Sub

        ''' <summary>Id, UUID y XML de los comprobantes de gMaestra del año, mes y origen dados.</summary>
        Public Function GetXMLs(ByVal Year As Integer, ByVal Month As String, ByVal Origin As String) As DataTable
            Try
                ' Looks up the physical header table of the gMaestra book through CLS_MAESTRA on
                ' this class's connection. A table name cannot be a SQL parameter, so it has to be
                ' formatted into the text.
                Dim TableName As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(CLS_gMaestraDAL.m_BookName)
                ' Column and table names come from the entity constants and the catalog, while the
                ' three filter values travel as parameters. Month is a string, so it must match
                ' the stored Mes text exactly.
                Return SqlHelper.ExecuteDatatable(String.Format("SELECT {0}, {1}, {2} FROM {3} WHERE {4} = @Year AND {5} = @Month AND {6} = @Origin", EntityObjects.CLS_gMaestraInfo.fName.ID, EntityObjects.CLS_gMaestraInfo.fName.uuid,
                                                                EntityObjects.CLS_gMaestraInfo.fName.XML, TableName, EntityObjects.CLS_gMaestraInfo.fName.Año, EntityObjects.CLS_gMaestraInfo.fName.Mes, EntityObjects.CLS_gMaestraInfo.fName.Origen),
                                                  ConnectionString, New SqlParameter("@Year", Year), New SqlParameter("@Month", Month), New SqlParameter("@Origin", Origin))
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function
    End Class
End Namespace
