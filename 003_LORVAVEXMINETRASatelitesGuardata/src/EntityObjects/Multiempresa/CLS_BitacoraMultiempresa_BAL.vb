Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess

Namespace EntityObjects.Multiempresa
    ''' <summary>
    ''' Bitácora de las importaciones masivas: una corrida (encabezado) con el resultado de cada archivo (detalle).
    ''' Está junto a CLS_BitacoraMultiempresa_Info porque los llamadores nombran ambas como Multiempresa.X desde BusinessLayer.
    ''' </summary>
    Public Class CLS_BitacoraMultiempresa_BAL
        ''' <summary>
        ''' Catalog name passed to CLS_MAESTRA.GetBook, which supplies the header table, detail
        ''' table and link column that Save inserts into.
        ''' </summary>
        Public Const BookName As String = "gBitacoraMultiempresa"

        ''' <summary>
        ''' Read at construction from the system configuration; Save passes the same string to the
        ''' transaction and to CLS_MAESTRA, so the lookup and the inserts reach one database.
        ''' </summary>
        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>Guarda la corrida y sus detalles en una transacción; devuelve el Id de la corrida.</summary>
        Public Function Save(ByVal BitacoraInfo As CLS_BitacoraMultiempresa_Info) As Integer
            Try
                ' CommitTransaction is reached only after the header and every detail have been
                ' inserted; any exception skips it.
                Using Transaction As New CLS_SqlCommandWithTransaction(ConnectionString)
                    ' The lookup runs on the same transaction as the inserts.
                    Dim oBook = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetBook(BookName, Transaction)
                    ' Visual Basic treats Nothing as equal to "", so a book returned with no
                    ' header table name also stops here, before any insert.
                    If oBook.HeaderTable = "" Then Throw New Exception(String.Format("El libro {0} no está en el catálogo", BookName))
                    With BitacoraInfo
                        Dim Encabezado As New Dictionary(Of String, Object) From {
                            {CLS_BitacoraMultiempresa_Info.FieldName.FechaEjecucion, .FechaEjecucion}, {CLS_BitacoraMultiempresa_Info.FieldName.FechaTerminacion, .FechaTerminacion},
                            {CLS_BitacoraMultiempresa_Info.FieldName.FechaInicio, .FechaInicio}, {CLS_BitacoraMultiempresa_Info.FieldName.FechaFin, .FechaFin},
                            {CLS_BitacoraMultiempresa_Info.FieldName.RFC, .RFC}, {CLS_BitacoraMultiempresa_Info.FieldName.NumBuscados, .NumBuscados},
                            {CLS_BitacoraMultiempresa_Info.FieldName.NumError, .NumError}, {CLS_BitacoraMultiempresa_Info.FieldName.NumImportados, .NumImportados}}
                        ' The SELECT runs in the same batch as the INSERT, so SCOPE_IDENTITY
                        ' returns this header's new Id, which is written back into BitacoraInfo
                        ' and used as the link value of every detail.
                        .Id = CInt(Transaction.ExecuteScalar(Insertar(oBook.HeaderTable, Encabezado) & "; SELECT CAST(SCOPE_IDENTITY() AS INT)", Parametros(Encabezado)))
                        ' When details is Nothing, an empty list stands in and only the header is
                        ' saved.
                        For Each Detalle As CLS_BitacoraMultiempresa_Info.detailsInfo In If(.details, New List(Of CLS_BitacoraMultiempresa_Info.detailsInfo))
                            Dim Valores As New Dictionary(Of String, Object) From {
                                {oBook.LinkColumn, .Id}, {CLS_BitacoraMultiempresa_Info.FieldName.Details.UUID, Detalle.UUID},
                                {CLS_BitacoraMultiempresa_Info.FieldName.Details.FechaCreacion, Detalle.FechaCreacion}, {CLS_BitacoraMultiempresa_Info.FieldName.Details.RealizadoPor, Detalle.RealizadoPor},
                                {CLS_BitacoraMultiempresa_Info.FieldName.Details.Archivo, Detalle.Archivo}, {CLS_BitacoraMultiempresa_Info.FieldName.Details.RFCEmpresa, Detalle.RFCEmpresa},
                                {CLS_BitacoraMultiempresa_Info.FieldName.Details.Status, Detalle.Status}, {CLS_BitacoraMultiempresa_Info.FieldName.Details.Mensaje, Detalle.Mensaje}}
                            Transaction.ExecuteNonQuery(Insertar(oBook.DetailTable, Valores), Parametros(Valores))
                        Next
                    End With
                    Transaction.CommitTransaction()
                End Using
                Return BitacoraInfo.Id
            Catch ex As Exception
                ' The caller receives a new Exception carrying only the message text; the original
                ' exception type is not kept.
                Throw New Exception(ex.Message)
            End Try
        End Function

        Private Shared Function Insertar(ByVal Tabla As String, ByVal Valores As Dictionary(Of String, Object)) As String
            Return String.Format("INSERT INTO [{0}] ({1}) VALUES ({2})", Tabla, String.Join(", ", Valores.Keys.Select(Function(k) "[" & k & "]")), String.Join(", ", Valores.Keys.Select(Function(k) "@" & k)))
        End Function

        ''' <summary>Fechas sin asignar (año 1) y textos Nothing van como NULL.</summary>
        Private Shared Function Parametros(ByVal Valores As Dictionary(Of String, Object)) As SqlParameter()
            ' An unset FechaFin thus goes as NULL instead of year 1, which a SQL Server datetime
            ' column could not store; an empty string is sent as is, not as NULL.
            Return Valores.Select(Function(v) New SqlParameter("@" & v.Key, If(v.Value Is Nothing OrElse (TypeOf v.Value Is Date AndAlso CDate(v.Value) = Date.MinValue), DBNull.Value, v.Value))).ToArray
        End Function
    End Class
End Namespace
