' Builds report query text and runs a report script for the satellite invoice books, in a partial
' section of CLS_gMaestraDAL. Each of the three private builders takes a TipoFactura value and
' resolves physical header table names through CLS_MAESTRA and book ids through CLS_Book. It then
' concatenates formatted segments, one per line, and returns the text without running it.
' GerReporteVentasClientes8020GenericScript follows the same lookup pattern, but it collects its
' segments in a StringBuilder and runs them at once against ConnectionString. It then returns a
' type string to the caller. The builders depend on the current user's login, so their output
' depends on who is signed in when they are called.
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer

    Partial Public Class CLS_gMaestraDAL
        ''' <summary>
        ''' Connection string that GerReporteVentasClientes8020GenericScript passes to
        ''' SqlHelper.ExecuteNonQuery. It must be set before that method is called. The three query
        ''' builders do not read it, because they give their own CLS_MAESTRA a connection string
        ''' directly.
        ''' </summary>
        Public Property ConnectionString As String

#Region "Reportes"

        ''' <summary>
        ''' Returns the accounts-payable report text for one invoice type without running it. The
        ''' caller decides when and how to run it.
        ''' </summary>
        Private Function LoadQueryReporteCXP(ByVal TipoFactura As String) As String

            ' A new CLS_MAESTRA is created per call and given its connection before any
            ' header-table lookup, because the GetHeaderTableName calls below rely on it.
            Dim Maestra As New CLS_MAESTRA
            Maestra.ConnectionString = ho
            ' Each book name is mapped to its physical header table at call time, so the text
            ' follows whatever table the book currently points to instead of a fixed name.
            Dim TableMaestraVenta As String = Maestra.GetHeaderTableName("SATELITES.. Facturas Ventas")
            Dim TableMaestraCompras As String = Maestra.GetHeaderTableName("SATELITES.. Facturas Compras")
            Dim TableMaestraVentaAsimilados As String = Maestra.GetHeaderTableName("SATELITES.. Facturas Ventas Asimilados")
            Dim InfoBook As New CLS_BookInfo
            Dim Book As New CLS_Book
            ' If GetBook returns Nothing for either name, reading .Id throws a
            ' NullReferenceException before any query text is built.
            Dim IdMaestraVenta As Integer = Book.GetBook("SATELITES.. Facturas Ventas").Id
            Dim IdMaestraCompras As Integer = Book.GetBook("SATELITES.. Facturas Compras").Id

            ' Each segment is joined with vbCrLf so it lands on its own line. The segment order is
            ' sales, then assimilated sales, then two blocks that each pair a sales section (sales
            ' table, sales book id, user login) with a purchases section (purchases table,
            ' purchases book id, user login), then a closing segment on TipoFactura. The segment
            ' on TableMaestraVentaAsimilados is formatted twice: the inner result becomes the
            ' outer format string, so any braces it contains are parsed as placeholders and can
            ' raise a FormatException.
            Dim Query As String = "" & String.Format("", TableMaestraVenta) & vbCrLf & _
                "" & String.Format("", TableMaestraVenta, LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Login) & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format(String.Format("", TableMaestraVentaAsimilados)) & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("", TableMaestraVenta, TipoFactura) & vbCrLf & _
                String.Format("", TableMaestraVenta) & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("", TableMaestraVentaAsimilados) & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("", TipoFactura, TableMaestraVenta) & vbCrLf & _
                "" & String.Format("", TableMaestraVenta, IdMaestraVenta, LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Login) & vbCrLf & _
                String.Format("", IdMaestraVenta) & vbCrLf & _
                String.Format("", TableMaestraCompras) & vbCrLf & _
                String.Format("", TipoFactura, TableMaestraCompras) & vbCrLf & _
                "" & String.Format("", TableMaestraCompras, IdMaestraCompras, LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Login) & vbCrLf & _
                String.Format("", IdMaestraCompras) & vbCrLf & _
                "" & String.Format("", TableMaestraVenta) & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("", TableMaestraVentaAsimilados) & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("", TipoFactura, TableMaestraVenta) & vbCrLf & _
                "" & String.Format("", TableMaestraVenta, IdMaestraVenta, LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Login) & vbCrLf & _
                String.Format("", IdMaestraVenta) & vbCrLf & _
                String.Format("", TableMaestraCompras) & vbCrLf & _
                String.Format("", TipoFactura, TableMaestraCompras) & vbCrLf & _
                "" & String.Format("", TableMaestraCompras, IdMaestraCompras, LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Login) & vbCrLf & _
                String.Format("", IdMaestraCompras) & vbCrLf & _
                "" & String.Format("", TipoFactura) & vbCrLf

            ' Only the built text is returned. Nothing here opens a connection or runs the query.
            Return Query

        End Function

        ''' <summary>
        ''' Returns the accounts-receivable report text for one invoice type. It uses the same
        ''' lookups and the same segment sequence as LoadQueryReporteCXP, so a change to one usually
        ''' needs matching care in the other.
        ''' </summary>
        Private Function LoadQueryReporteCXC(ByVal TipoFactura As String) As String

            ' Same connection setup as in the payables builder. It must come before the
            ' header-table lookups that follow.
            Dim Maestra As New CLS_MAESTRA
            Maestra.ConnectionString = ho
            ' Sales, purchases and assimilated-sales tables are resolved by book name, so a
            ' renamed book changes the text this method produces.
            Dim TableMaestraVenta As String = Maestra.GetHeaderTableName("SATELITES.. Facturas Ventas")
            Dim TableMaestraCompras As String = Maestra.GetHeaderTableName("SATELITES.. Facturas Compras")
            Dim TableMaestraVentaAsimilados As String = Maestra.GetHeaderTableName("SATELITES.. Facturas Ventas Asimilados")
            Dim InfoBook As New CLS_BookInfo
            Dim Book As New CLS_Book
            ' Book ids are read separately from table names. Both are needed because the segments
            ' take the table and the numeric id as separate arguments.
            Dim IdMaestraVenta As Integer = Book.GetBook("SATELITES.. Facturas Ventas").Id
            Dim IdMaestraCompras As Integer = Book.GetBook("SATELITES.. Facturas Compras").Id

            ' Segments are laid out the same way as in the payables builder: header sections on
            ' the sales and assimilated tables, then two sales/purchases pairs tagged with book id
            ' and login, then the closing TipoFactura segment. Each is separated by vbCrLf.
            Dim Query As String = "" & String.Format("", TableMaestraVenta) & vbCrLf & _
                "" & String.Format("", TableMaestraVenta, LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Login) & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format(String.Format("", TableMaestraVentaAsimilados)) & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("", TableMaestraVenta, TipoFactura) & vbCrLf & _
                String.Format("", TableMaestraVenta) & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("", TableMaestraVentaAsimilados) & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("", TipoFactura, TableMaestraVenta) & vbCrLf & _
                "" & String.Format("", TableMaestraVenta, IdMaestraVenta, LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Login) & vbCrLf & _
                String.Format("", IdMaestraVenta) & vbCrLf & _
                String.Format("", TableMaestraCompras) & vbCrLf & _
                String.Format("", TipoFactura, TableMaestraCompras) & vbCrLf & _
                "" & String.Format("", TableMaestraCompras, IdMaestraCompras, LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Login) & vbCrLf & _
                String.Format("", IdMaestraCompras) & vbCrLf & _
                "" & String.Format("", TableMaestraVenta) & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("", TableMaestraVentaAsimilados) & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("", TipoFactura, TableMaestraVenta) & vbCrLf & _
                "" & String.Format("", TableMaestraVenta, IdMaestraVenta, LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Login) & vbCrLf & _
                String.Format("", IdMaestraVenta) & vbCrLf & _
                String.Format("", TableMaestraCompras) & vbCrLf & _
                String.Format("", TipoFactura, TableMaestraCompras) & vbCrLf & _
                "" & String.Format("", TableMaestraCompras, IdMaestraCompras, LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Login) & vbCrLf & _
                String.Format("", IdMaestraCompras) & vbCrLf & _
                "" & String.Format("", TipoFactura) & vbCrLf

            ' The caller receives the text only and is responsible for running it.
            Return Query

        End Function

        ''' <summary>
        ''' Returns the sales report text for one invoice type. Its segments reference only the
        ''' sales and assimilated-sales tables and the sales book id.
        ''' </summary>
        Private Function LoadQueryReporteVentas(ByVal TipoFactura As String) As String

            Dim Maestra As New CLS_MAESTRA
            Maestra.ConnectionString = ho
            ' The three header tables are resolved exactly as in the other builders, keeping the
            ' lookup order and connection setup identical across them.
            Dim TableMaestraVenta As String = Maestra.GetHeaderTableName("SATELITES.. Facturas Ventas")
            Dim TableMaestraCompras As String = Maestra.GetHeaderTableName("SATELITES.. Facturas Compras")
            Dim TableMaestraVentaAsimilados As String = Maestra.GetHeaderTableName("SATELITES.. Facturas Ventas Asimilados")
            Dim InfoBook As New CLS_BookInfo
            Dim Book As New CLS_Book
            ' Both book ids are resolved, so a missing purchases book still stops this method with
            ' an exception even though its segments use only the sales id.
            Dim IdMaestraVenta As Integer = Book.GetBook("SATELITES.. Facturas Ventas").Id
            Dim IdMaestraCompras As Integer = Book.GetBook("SATELITES.. Facturas Compras").Id

            ' Sequence: sales header sections, then a sales section with the sales book id and
            ' login, then the assimilated-sales section, then a second sales section with id and
            ' login, ending with the TipoFactura segment. There are no purchases sections in
            ' between.
            Dim Query As String = "" & String.Format("", TableMaestraVenta) & vbCrLf & _
                "" & String.Format("", TableMaestraVenta, LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Login) & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format(String.Format("", TableMaestraVentaAsimilados)) & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("", TableMaestraVenta, TipoFactura) & vbCrLf & _
                String.Format("", TableMaestraVenta) & vbCrLf & _
                String.Format("", TipoFactura, TableMaestraVenta) & vbCrLf & _
                "" & String.Format("", TableMaestraVenta, IdMaestraVenta, LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Login) & vbCrLf & _
                String.Format("", IdMaestraVenta) & vbCrLf & _
                "" & String.Format("", TableMaestraVenta) & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("", TableMaestraVentaAsimilados) & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("") & vbCrLf & _
                String.Format("", TipoFactura, TableMaestraVenta) & vbCrLf & _
                "" & String.Format("", TableMaestraVenta, IdMaestraVenta, LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Login) & vbCrLf & _
                String.Format("", IdMaestraVenta) & vbCrLf & _
                "" & String.Format("", TipoFactura) & vbCrLf

            ' As with the other builders, nothing is run here. The joined text is returned as is.
            Return Query

        End Function
#End Region

#Region "Proveedores 80/20"
        ''' <summary>
        ''' Builds a script from the caller's column names and runs it in a single batch against
        ''' ConnectionString. Satellite picks which table-name path is taken, and FieldMaestra
        ''' supplies every column name, so the script never hard-codes them. It returns the Tipo
        ''' string chosen in the branch.
        ''' </summary>
        Public Function GerReporteVentasClientes8020GenericScript(ByVal Satellite As Integer, ByVal FieldMaestra As CLS_gMaestraInfo.FieldNames) As String
            Try
                ' Unlike the query builders, this CLS_MAESTRA is not given a connection string
                ' here, so its lookups use whatever default that class has.
                Dim Maestra As New CLS_MAESTRA
                Dim TableMaestraVenta As String = String.Empty
                Dim TableMaestraCompras As String = String.Empty
                Dim RFCValidacion As String = String.Empty
                Dim Tipo As String = String.Empty

                ' The reception table is resolved once and reused by both join segments further
                ' down.
                Dim MaestraRecepcion As String = Maestra.GetHeaderTableName("")
                ' Satellite 1 and every other value each resolve the sales table and set the
                ' purchases table and Tipo. String.Format with "{0}" returns its argument
                ' unchanged, so the first branch resolves the same book name as the literal in the
                ' second.
                If Satellite = 1 Then
                    TableMaestraVenta = Maestra.GetHeaderTableName(String.Format("{0}", "SATELITES.. Facturas Ventas"))
                    TableMaestraCompras = ""
                    Tipo = ""
                Else
                    TableMaestraVenta = Maestra.GetHeaderTableName("SATELITES.. Facturas Ventas")
                    TableMaestraCompras = ""
                    Tipo = ""
                End If

                ' All script lines are collected first and run as one batch at the end, so the
                ' statements see each other's context within that single execution.
                Dim utilitiesScript As New StringBuilder
                ' Satelity decides which RFC column label is used for the first segment: "Rfc
                ' Receptor" when it returns False, "RFC Emisor" when it returns True.
                If Not Satelity(TableMaestraCompras) Then
                    RFCValidacion = "Rfc Receptor"
                Else
                    RFCValidacion = "RFC Emisor"
                End If
                ' The first segment combines the chosen RFC label with the purchases table name.
                utilitiesScript.AppendLine(String.Format("", RFCValidacion, TableMaestraCompras))
                utilitiesScript.AppendLine("")
                utilitiesScript.AppendLine("")
                utilitiesScript.AppendLine("")
                utilitiesScript.AppendLine("")
                utilitiesScript.AppendLine("")
                utilitiesScript.AppendLine("")
                ' AppendLine with no argument writes only a line terminator, separating groups of
                ' statements in the script.
                utilitiesScript.AppendLine()
                utilitiesScript.AppendLine("")
                utilitiesScript.AppendLine("")
                utilitiesScript.AppendLine()
                utilitiesScript.AppendLine("")
                ' First of two blocks that repeat the same field pattern: receiver RFC and
                ' business name, then IVA, subtotal and total, each also formatted together with
                ' the exchange-rate column.
                utilitiesScript.AppendLine(String.Format("", FieldMaestra.RFCReceptor, FieldMaestra.RazonSocialReceptor))
                utilitiesScript.AppendLine("")
                ' The exchange-rate column is paired with each amount, so IVA, subtotal and total
                ' each get one segment with TipoDeCambio and one without it.
                utilitiesScript.AppendLine(String.Format("", FieldMaestra.TipoDeCambio, FieldMaestra.Iva))
                utilitiesScript.AppendLine(String.Format("", FieldMaestra.Iva))
                utilitiesScript.AppendLine("")
                utilitiesScript.AppendLine("")
                utilitiesScript.AppendLine(String.Format("", FieldMaestra.TipoDeCambio, FieldMaestra.Subtotal))
                utilitiesScript.AppendLine(String.Format("", FieldMaestra.Subtotal))
                utilitiesScript.AppendLine("")
                utilitiesScript.AppendLine("")
                utilitiesScript.AppendLine(String.Format("", FieldMaestra.TipoDeCambio, FieldMaestra.Total))
                utilitiesScript.AppendLine(String.Format("", FieldMaestra.Total))
                utilitiesScript.AppendLine("")
                ' The sales table is the source of this block, and it is joined to the reception
                ' table on the receiver RFC column.
                utilitiesScript.AppendLine(String.Format("", TableMaestraVenta))
                utilitiesScript.AppendLine(String.Format("", MaestraRecepcion, FieldMaestra.RFCReceptor))
                utilitiesScript.AppendLine("")
                ' Origin, receipt type, cancelled flag and invoice date close the block; these are
                ' the columns used to narrow the rows.
                utilitiesScript.AppendLine(String.Format("", FieldMaestra.Origen, FieldMaestra.TipoComprobante))
                utilitiesScript.AppendLine(String.Format("", FieldMaestra.Cancelado, FieldMaestra.FechaFacturacion))
                utilitiesScript.AppendLine()
                utilitiesScript.AppendLine("")
                ' Second block with the same column sequence as the first, again reading the sales
                ' table and joining the reception table on receiver RFC.
                utilitiesScript.AppendLine(String.Format("", FieldMaestra.RFCReceptor, FieldMaestra.RazonSocialReceptor))
                utilitiesScript.AppendLine("")
                utilitiesScript.AppendLine(String.Format("", FieldMaestra.TipoDeCambio, FieldMaestra.Iva))
                utilitiesScript.AppendLine(String.Format("", FieldMaestra.Iva))
                utilitiesScript.AppendLine("")
                utilitiesScript.AppendLine("")
                utilitiesScript.AppendLine(String.Format("", FieldMaestra.TipoDeCambio, FieldMaestra.Subtotal))
                utilitiesScript.AppendLine(String.Format("", FieldMaestra.Subtotal))
                utilitiesScript.AppendLine("")
                utilitiesScript.AppendLine("")
                utilitiesScript.AppendLine(String.Format("", FieldMaestra.TipoDeCambio, FieldMaestra.Total))
                utilitiesScript.AppendLine(String.Format("", FieldMaestra.Total))
                utilitiesScript.AppendLine("")
                utilitiesScript.AppendLine(String.Format("", TableMaestraVenta))
                utilitiesScript.AppendLine(String.Format("", MaestraRecepcion, FieldMaestra.RFCReceptor))
                utilitiesScript.AppendLine("")
                utilitiesScript.AppendLine(String.Format("", FieldMaestra.Origen, FieldMaestra.TipoComprobante))
                utilitiesScript.AppendLine(String.Format("", FieldMaestra.Cancelado, FieldMaestra.FechaFacturacion))
                ' Separator before the closing group of script lines.
                utilitiesScript.AppendLine()
                utilitiesScript.AppendLine("")
                utilitiesScript.AppendLine("")
                utilitiesScript.AppendLine("")
                utilitiesScript.AppendLine("")
                utilitiesScript.AppendLine("")
                utilitiesScript.AppendLine("")
                utilitiesScript.AppendLine("")
                utilitiesScript.AppendLine()
                utilitiesScript.AppendLine("")
                utilitiesScript.AppendLine("")
                ' The whole script runs as one non-query call on ConnectionString. Any result sets
                ' are discarded, so the effect is only what the script writes.
                SqlHelper.ExecuteNonQuery(utilitiesScript.ToString(), ConnectionString)

                ' Tipo is returned only after the script succeeds. If execution fails, control
                ' goes to the Catch instead.
                Return Tipo
            Catch ex As Exception
                Throw ex
            End Try
        End Function
#End Region

    End Class
End Namespace
