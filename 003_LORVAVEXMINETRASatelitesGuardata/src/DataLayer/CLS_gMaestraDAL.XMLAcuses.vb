Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
    ''' <summary>Consultas de la maestra que llama CLS_gMaestraBAL (XML, acuses, comprobantes por mes y por día).</summary>
    Partial Public Class CLS_gMaestraDAL

        ''' <summary>Tabla de encabezado del libro de la maestra.</summary>
        Private Function TablaMaestra() As String
            ' Resolves Me.BookName's header table through a new CLS_MAESTRA on the public
            ' ConnectionString; every query here calls it before running.
            Dim sTabla As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(Me.BookName)
            ' A Nothing or empty name stops the query with an exception naming the book.
            If String.IsNullOrEmpty(sTabla) Then Throw New Exception(String.Format("El libro {0} no está en el catálogo", Me.BookName))
            Return sTabla
        End Function

        ''' <summary>Una columna del comprobante cuya columna Campo vale Valor ("" si no hay).</summary>
        Private Function ValorPor(ByVal Columna As String, ByVal Campo As String, ByVal Valor As Object) As String
            Try
                ' Only the value is a parameter; the column and table names are formatted into the
                ' text in brackets. GetXML(5) reads the XML column where the ID column is 5.
                Dim o As Object = SqlHelper.ExecuteScalar(String.Format("SELECT [{0}] FROM [{1}] WHERE [{2}] = @Valor", Columna, TablaMaestra(), Campo), ConnectionString, New SqlParameter("@Valor", Valor))
                ' Nothing and DBNull both become an empty string, so callers cannot tell an absent
                ' result from a NULL column.
                Return If(o Is Nothing OrElse IsDBNull(o), "", o.ToString)
            Catch ex As Exception
                ' Only the message survives; the type and stack trace are dropped, including those
                ' of TablaMaestra's exception.
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>Condición "Columna IN (@p0, @p1, ...)" con un parámetro por elemento de la lista separada por comas (sin comillas).</summary>
        Private Function CondicionEn(ByVal Columna As String, ByVal Lista As String, ByVal Prefijo As String, ByVal Parametros As List(Of SqlParameter)) As String
            ' Quotes are stripped and items trimmed, so "'A', 'B'" and "A,B" give the same two
            ' values; an empty list yields one empty item, and Nothing throws at Replace.
            Dim Items = Lista.Replace("'", "").Split(","c).Select(Function(i) i.Trim()).ToArray()
            For i As Integer = 0 To Items.Length - 1
                ' Parameters are named prefix plus index, e.g. @Origen0; calls sharing one
                ' Parametros list need different prefixes.
                Parametros.Add(New SqlParameter(Prefijo & i, Items(i)))
            Next
            ' Gives e.g. "[Origen] IN (@Origen0, @Origen1)", using the same names as the
            ' parameters just added.
            Return String.Format("[{0}] IN ({1})", Columna, String.Join(", ", Items.Select(Function(x, i) Prefijo & i)))
        End Function

        Public Function GetXML(ByVal gMaestraID As Integer) As String
            ' An Integer argument looks up by ID; a String picks the UUID overload below.
            Return ValorPor(CLS_gMaestraInfo.FieldNames.XML, CLS_gMaestraInfo.FieldNames.ID, gMaestraID)
        End Function

        Public Function GetXML(ByVal UUID As String) As String
            Return ValorPor(CLS_gMaestraInfo.FieldNames.XML, CLS_gMaestraInfo.FieldNames.uuid, UUID)
        End Function

        ''' <summary>El XML del comprobante por UUID, cualquiera que sea su origen.</summary>
        Public Function GetGenericXML(ByVal gMaestraUUID As String) As String
            ' Delegates to GetXML(String); the origin plays no part.
            Return GetXML(gMaestraUUID)
        End Function

        Public Function GetUUIDByID(ByVal ID As String) As String
            ' CInt runs before ValorPor's Try, so a non-numeric ID like "abc" reaches the caller
            ' as an unwrapped InvalidCastException.
            Return ValorPor(CLS_gMaestraInfo.FieldNames.uuid, CLS_gMaestraInfo.FieldNames.ID, CInt(ID))
        End Function

        Public Function GetAcuseCancelado(ByVal gMaestraID As Integer) As String
            Return ValorPor(CLS_gMaestraInfo.FieldNames.AcuseCancelado, CLS_gMaestraInfo.FieldNames.ID, gMaestraID)
        End Function

        Public Function GetAcuseCancelado(ByVal UUID As String) As String
            Return ValorPor(CLS_gMaestraInfo.FieldNames.AcuseCancelado, CLS_gMaestraInfo.FieldNames.uuid, UUID)
        End Function

        ''' <summary>
        ''' Comprobantes timbrados el día DateDay con origen en Origenes y emitidos o recibidos por alguno de los RFC de Sellos
        ''' (los RFC cuyos sellos se usaron en la descarga); ambas listas separadas por comas.
        ''' </summary>
        Public Function GetComprobantesSAT(ByVal DateDay As Date, ByVal Origenes As String, ByVal Sellos As String) As DataTable
            Try
                ' The day is a half-open range: any time on 3/5 becomes 3/5 00:00 up to, not
                ' including, 3/6 00:00.
                Dim Parametros As New List(Of SqlParameter) From {New SqlParameter("@Desde", DateDay.Date), New SqlParameter("@Hasta", DateDay.Date.AddDays(1))}
                ' Sellos feeds both RFC tests with separate prefixes, so "A,B" adds @Emisor0,
                ' @Emisor1, @Receptor0 and @Receptor1; a row matches if its emitter or receiver
                ' RFC is listed.
                Dim Query As String = String.Format("SELECT * FROM [{0}] WHERE [{1}] >= @Desde AND [{1}] < @Hasta AND {2} AND ({3} OR {4}) ORDER BY [{5}]", TablaMaestra(),
                                                    CLS_gMaestraInfo.FieldNames.FechaTimbrado, CondicionEn(CLS_gMaestraInfo.FieldNames.Origen, Origenes, "@Origen", Parametros),
                                                    CondicionEn(CLS_gMaestraInfo.FieldNames.RFCEmisor, Sellos, "@Emisor", Parametros),
                                                    CondicionEn(CLS_gMaestraInfo.FieldNames.RFCReceptor, Sellos, "@Receptor", Parametros), CLS_gMaestraInfo.FieldNames.ID)
                Return SqlHelper.ExecuteDatatable(Query, ConnectionString, Parametros.ToArray)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        Public Function GetEntityObjectsbyMesAño(ByVal Mes As String, ByVal Anio As Integer, ByVal IncludeXML As Boolean, Optional Origen As String = "'Clientes','Proveedores','Recibos de Nómina'") As List(Of CLS_gMaestraInfo)
            ' Supplies Me.FieldName; the quoted default Origen loses its quotes in CondicionEn, so
            ' it selects the same three origins as the other overload's default.
            Return GetEntityObjectsbyMesAño(Mes, Anio, IncludeXML, Me.FieldName, Origen)
        End Function

        ''' <summary>Comprobantes del mes y año con origen en la lista Origen (separada por comas, con o sin comillas); sin el XML si IncludeXML es falso.</summary>
        Public Function GetEntityObjectsbyMesAño(ByVal Mes As String, ByVal Anio As Integer, ByVal IncludeXML As Boolean, ByVal FieldName As CLS_gMaestraInfo.FieldNames, Optional Origen As String = "Clientes,Proveedores,Recibos de Nómina") As List(Of CLS_gMaestraInfo)
            Try
                ' Mes goes as text and Anio as an integer, the types Update writes them with.
                Dim Parametros As New List(Of SqlParameter) From {New SqlParameter("@Mes", Mes), New SqlParameter("@Anio", Anio)}
                Dim Query As String = String.Format("SELECT * FROM [{0}] WHERE [{1}] = @Mes AND [{2}] = @Anio AND {3} ORDER BY [{4}]", TablaMaestra(), CLS_gMaestraInfo.FieldNames.Mes,
                                                    CLS_gMaestraInfo.FieldNames.Año, CondicionEn(CLS_gMaestraInfo.FieldNames.Origen, Origen, "@Origen", Parametros), CLS_gMaestraInfo.FieldNames.ID)
                ' With IncludeXML False the XML is still read by SELECT * and only cleared in
                ' ALista.
                Return ALista(SqlHelper.ExecuteDatatable(Query, ConnectionString, Parametros.ToArray), IncludeXML, FieldName)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Una página (pPagina desde 1, pRows filas) de los comprobantes del mes y año, o de FechaTimbrado entre pFrom y pTo si pPorFechas;
        ''' con origen en Origen, de las agrupaciones de AgrupacionIdList (todas si está vacía), sin cancelados salvo IsCancelledVisible,
        ''' y de los RFC y UUID dados cuando no están vacíos. Avisa por BackgroundCallBack cuántos leyó; USUARIO queda en el aviso.
        ''' </summary>
        Public Function GetEntityObjectsbyMesAñoNewSP(ByVal Mes As String, ByVal Anio As Integer, ByVal IncludeXML As Boolean, ByVal USUARIO As String,
                                                      ByVal pFrom As Date, ByVal pTo As Date, ByVal pPorFechas As Boolean, ByVal pPagina As Integer,
                                                      ByVal pRows As Integer, Origen As String, ByVal AgrupacionIdList As List(Of Integer), ByVal IsCancelledVisible As Boolean, ByRef BackgroundCallBack As CLS_BackgroundCallBack, ByVal pRFCReceptor As String, ByVal pRFCEmisor As String,
                                                      ByVal pUUID As String) As List(Of CLS_gMaestraInfo)
            Try
                Dim F As New CLS_gMaestraInfo.FieldNames
                ' Pages start at 1: pPagina 3 with pRows 50 gives rows 101 to 150; a pPagina or
                ' pRows of 0 ends the range before row 1, so the list is empty.
                Dim Parametros As New List(Of SqlParameter) From {New SqlParameter("@Desde", (pPagina - 1) * pRows + 1), New SqlParameter("@Hasta", pPagina * pRows)}
                Dim Filtros As New List(Of String) From {CondicionEn(CLS_gMaestraInfo.FieldNames.Origen, Origen, "@Origen", Parametros)}
                If pPorFechas Then
                    Filtros.Add(String.Format("[{0}] >= @From AND [{0}] < @To", CLS_gMaestraInfo.FieldNames.FechaTimbrado))
                    ' Adding a day makes pTo inclusive: 3/5 to 3/7 covers 3/5 00:00 up to, not
                    ' including, 3/8 00:00.
                    Parametros.Add(New SqlParameter("@From", pFrom.Date)) : Parametros.Add(New SqlParameter("@To", pTo.Date.AddDays(1)))
                Else
                    Filtros.Add(String.Format("[{0}] = @Mes AND [{1}] = @Anio", CLS_gMaestraInfo.FieldNames.Mes, CLS_gMaestraInfo.FieldNames.Año))
                    Parametros.Add(New SqlParameter("@Mes", Mes)) : Parametros.Add(New SqlParameter("@Anio", Anio))
                End If
                ' A Nothing or empty list adds no condition, so every grouping passes; {4, 9}
                ' becomes @Agrupacion0 and @Agrupacion1.
                If AgrupacionIdList IsNot Nothing AndAlso AgrupacionIdList.Count > 0 Then Filtros.Add(CondicionEn(CLS_gMaestraInfo.FieldNames.AgrupacionId, String.Join(",", AgrupacionIdList), "@Agrupacion", Parametros))
                ' ISNULL treats a NULL flag as not cancelled, so those rows stay visible.
                If Not IsCancelledVisible Then Filtros.Add(String.Format("ISNULL([{0}], 0) = 0", CLS_gMaestraInfo.FieldNames.Cancelado))
                For Each Filtro In {({CLS_gMaestraInfo.FieldNames.RFCReceptor, pRFCReceptor}), ({CLS_gMaestraInfo.FieldNames.RFCEmisor, pRFCEmisor}), ({CLS_gMaestraInfo.FieldNames.uuid, pUUID})}
                    ' Each pair is field name and value; blank or whitespace values add no filter.
                    If Not String.IsNullOrWhiteSpace(Filtro(1)) Then
                        Filtros.Add(String.Format("[{0}] = @{0}", Filtro(0)))
                        ' The parameter is named after the field, matching the placeholder above,
                        ' and its value is trimmed.
                        Parametros.Add(New SqlParameter("@" & Filtro(0), Filtro(1).Trim()))
                    End If
                Next
                ' ROW_NUMBER over ID numbers the filtered rows and the outer query keeps @Desde to
                ' @Hasta, so paging runs in the database and the page comes back in ID order.
                Dim Query As String = String.Format("SELECT * FROM (SELECT *, ROW_NUMBER() OVER (ORDER BY [{0}]) AS NumFila FROM [{1}] WHERE {2}) Pagina WHERE NumFila BETWEEN @Desde AND @Hasta ORDER BY NumFila",
                                                    CLS_gMaestraInfo.FieldNames.ID, TablaMaestra(), String.Join(" AND ", Filtros))
                ' F is a fresh FieldNames instance, passed to ALista instead of Me.FieldName.
                Dim Lista As List(Of CLS_gMaestraInfo) = ALista(SqlHelper.ExecuteDatatable(Query, ConnectionString, Parametros.ToArray), IncludeXML, F)
                ' Fired only when a callback is given, with the user, this page's row count (not
                ' the total matched) and the list.
                If BackgroundCallBack IsNot Nothing Then BackgroundCallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StrValue = USUARIO, .IntValue = Lista.Count, .Obj = Lista})
                Return Lista
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        Private Function ALista(ByVal dt As DataTable, ByVal IncludeXML As Boolean, ByVal FieldName As CLS_gMaestraInfo.FieldNames) As List(Of CLS_gMaestraInfo)
            Dim Lista As New List(Of CLS_gMaestraInfo)
            ' An empty table yields an empty list; GetEntityObjects maps each row using FieldName.
            For Each Row As DataRow In dt.Rows
                Dim Info As CLS_gMaestraInfo = GetEntityObjects(Row, FieldName)
                ' Clearing happens after mapping, so only the returned objects lose the XML.
                If Not IncludeXML Then Info.XML = ""
                Lista.Add(Info)
            Next
            Return Lista
        End Function

    End Class
End Namespace
