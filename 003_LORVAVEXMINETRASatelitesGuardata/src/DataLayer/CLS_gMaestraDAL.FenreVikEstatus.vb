Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports System.Text
Imports System.Windows.Forms
Imports LORVAVEX.PROCNASA.DataAccess


Namespace DataLayer

    Partial Public Class CLS_gMaestraDAL

#Region "Atributos"

#End Region

        ''' <summary>
        ''' Builds a multi-line text block from the maestra and comprobante field-name sets, plus
        ''' three table names chosen by Satellite. Only the value 1 selects the FenreVik names;
        ''' every other value, including 0 or negatives, falls to Case Else. Nothing is executed
        ''' here: the caller gets the text back.
        ''' </summary>
        Public Function GetGenericScriptComprobantes(ByVal Satellite As Integer, ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsComp As CLS_gComprobanteInfo.FieldNames) As String
            Try
                ' No ConnectionString is assigned to this CLS_MAESTRA instance, unlike the other
                ' methods of the class. The GetHeaderTableName calls below run with whatever the
                ' instance holds on its own.
                Dim gMaestraDal As New CLS_MAESTRA
                ' All three names start empty. Both Select branches assign all of them, so after
                ' the Select they hold the resolved names, or whatever GetHeaderTableName
                ' returned.
                Dim tableHeaderNameCertificados As String = String.Empty
                Dim tableHeaderNameAcuses As String = String.Empty
                Dim tableHeaderNameCabecerasCOMPROBANTE As String = String.Empty
                Select Case Satellite
                    Case 1
                        ' The format produces the book name
                        ' "GuardataMaestraFenreVik_Cabeceras_aux_COMPROBANTE", which is resolved
                        ' to its header table name.
                        Dim tableHeaderNameCabecerasCOMPROBANTEFenreVik As String = gMaestraDal.GetHeaderTableName(String.Format("{0}_Cabeceras_aux_COMPROBANTE", "GuardataMaestraFenreVik"))
                        Dim tableHeaderNameCertificadosFenreVik As String = gMaestraDal.GetHeaderTableName("GuardataCertificado_FenreVik")
                        ' This Informacion table name is a literal that is not passed through
                        ' GetHeaderTableName. It becomes tableHeaderNameAcuses and is printed in
                        ' the first slot of the MetodoDePago line.
                        Dim tableHeaderNameCertificadosFenreVikInformacion As String = "GuardataMaestraFenreVik_Certificados_Informacion"
                        tableHeaderNameCertificados = tableHeaderNameCertificadosFenreVik
                        tableHeaderNameCabecerasCOMPROBANTE = tableHeaderNameCabecerasCOMPROBANTEFenreVik
                        tableHeaderNameAcuses = tableHeaderNameCertificadosFenreVikInformacion
                    Case Else
                        ' For any satellite other than 1, the header name comes from the base
                        ' GuardataMaestraFenreVik book itself, not from a _Cabeceras_aux_ variant.
                        Dim tableHeaderNameCabecerasCOMPROBANTECOMSA As String = gMaestraDal.GetHeaderTableName("GuardataMaestraFenreVik")
                        Dim tableHeaderNameCertificadosGALBETIX As String = gMaestraDal.GetHeaderTableName("GuardataCertificado_GALBETIX")
                        Dim tableHeaderNameCertificadosFenreVikInformacion As String = "GuardataMaestraReporteZALRILOR_Certificados_Informacion"
                        tableHeaderNameCertificados = tableHeaderNameCertificadosGALBETIX
                        tableHeaderNameCabecerasCOMPROBANTE = tableHeaderNameCabecerasCOMPROBANTECOMSA
                        tableHeaderNameAcuses = tableHeaderNameCertificadosFenreVikInformacion
                End Select
                ' Each AppendLine adds a line terminator, and String.Format("") adds an empty
                ' line, so the result starts and ends with a blank line.
                Dim Script As New StringBuilder
                Script.AppendLine(String.Format(""))
                Script.AppendLine(String.Format("        Origen: {0} - TipoComprobante: {1}", FieldsMaestra.Origen, FieldsMaestra.TipoComprobante))
                ' String.Format fills only placeholders {0} to {3}. The extra FechaFacturacion and
                ' FechaTimbrado arguments are evaluated but do not appear in this line.
                Script.AppendLine(String.Format("        Serie: {0} - Folio:{1} - UUID:{2} - FechaPago:{3}", FieldsComp.Serie, FieldsComp.Folio, FieldsComp.UUID, FieldsMaestra.FechaPago, FieldsMaestra.FechaFacturacion, FieldsMaestra.FechaTimbrado))
                Script.AppendLine(String.Format("        Descuento: {0} - Iva:{1} - Subtotal:{2} - Total:{3}", FieldsComp.Descuento, FieldsComp.Iva, FieldsComp.Subtotal, FieldsComp.Total))
                Script.AppendLine(String.Format("        ISHPorcentaje: {0} - ISHImporte:{1} - MontoPago:{2} - Moneda:{3} - TipoDeCambio:{4}", FieldsMaestra.ISHPorcentaje, FieldsMaestra.ISHImporte, FieldsMaestra.MontoPago, FieldsMaestra.Moneda, FieldsMaestra.TipoDeCambio))
                Script.AppendLine(String.Format("        EmisorRFC: {0} - EmisorRazonSocial:{1} - EmisorNoExterior:{2} - EmisorCalle:{3} - EmisorCodigoPostal:{4}", FieldsComp.EmisorRFC, FieldsComp.EmisorRazonSocial, FieldsComp.EmisorNoExterior, FieldsComp.EmisorCalle, FieldsComp.EmisorCodigoPostal))
                Script.AppendLine(String.Format("        EmisorColonia: {0} - EmisorEstado:{1} - EmisorMunicipio:{2} - EmisorPais:{3}", FieldsComp.EmisorColonia, FieldsComp.EmisorEstado, FieldsComp.EmisorMunicipio, FieldsComp.EmisorPais))
                Script.AppendLine(String.Format("        EmisorColonia: {0} - EmisorEstado:{1} - EmisorMunicipio:{2} - EmisorPais:{3}", FieldsComp.ReceptorRFC, FieldsComp.ReceptorRazonSocial, FieldsComp.ReceptorNoExterior, FieldsComp.ReceptorCalle))
                Script.AppendLine(String.Format("        EmisorRFC: {0} - EmisorRazonSocial:{1} - EmisorNoExterior:{2} - EmisorCalle:{3} - EmisorCodigoPostal:{4}", FieldsComp.ReceptorCodigoPostal, FieldsComp.ReceptorColonia, FieldsComp.ReceptorEstado, FieldsComp.ReceptorMunicipio, FieldsComp.ReceptorPais))
                ' The first slot is the Acuses table name chosen in the Select, not a field name.
                Script.AppendLine(String.Format("        {0} - MetodoDePago:{1} - CondicionesDePago:{2} - FormaDePago:{3}", tableHeaderNameAcuses, FieldsMaestra.MetodoDePago, FieldsComp.CondicionesDePago, FieldsComp.FormaDePago))
                Script.AppendLine(String.Format("        Mes:{0} - Año:{1}", FieldsMaestra.Mes, FieldsMaestra.Año))
                Script.AppendLine(String.Format("        Relacion UUID:{0} -  Tipo relacion:{1} - Residencia Fiscal:{2}", FieldsComp.CfdiRelacionadoUUID, FieldsComp.CfdiRelacionadoTipoRelacion, FieldsComp.ReceptorResidenciafiscal))
                Script.AppendLine(String.Format("        Relacion UUID:{0} -  Tipo relacion:{1} - Residencia Fiscal:{2}", FieldsComp.ReceptorNumRegIdTrib, FieldsComp.ReceptorUsoCFDI, FieldsComp.CantidadConLetra))
                Script.AppendLine(String.Format("        Información: {0} - Clave de Nomina:{1} - Tipo de Nómina:{2} - Periodicidad de Pago:{3} - AcuseCancelado:{4}", FieldsMaestra.Informacion, FieldsMaestra.ClaveNomina, FieldsMaestra.TipoNomina, FieldsMaestra.PeriodicidadPago, FieldsMaestra.AcuseCancelado))
                Script.AppendLine(String.Format(""))
                Script.AppendLine(String.Format("        Sello CFD: {0} - Sello SAT:{1}", FieldsComp.SelloCFD, FieldsComp.SelloSAT))
                Script.AppendLine(String.Format(""))
                ' The certificate table name resolved for the satellite is printed next to the
                ' NoCertificadoSAT field name.
                Script.AppendLine(String.Format("        No. Certificado SAT: {0} - {1}", FieldsComp.NoCertificadoSAT, tableHeaderNameCertificados))
                ' The comprobante header table name is printed beside the maestra ID and the
                ' comprobante IdgMaestra field names.
                Script.AppendLine(String.Format("        {0} - ID:{1} - IdgMaestra:{2}", tableHeaderNameCabecerasCOMPROBANTE, FieldsMaestra.ID, FieldsComp.IdgMaestra))
                Script.AppendLine(String.Format("        Fecha de Facturacion: {0}", FieldsMaestra.FechaFacturacion))
                Script.AppendLine(String.Format(""))
                Script.AppendLine(String.Format("        Origen: {0} - Cancelado:{1} - Fha de Cancelación:{2}", FieldsMaestra.Origen, FieldsMaestra.Cancelado, FieldsMaestra.FechaCancelacion))
                Script.AppendLine(String.Format(""))
                ' The returned text is the whole accumulated block, including the blank separator
                ' lines.
                Return Script.ToString

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Resolves the header table for Me.BookName on the given connection and stores it in
        ''' Me.hm. Me.hm is shared state that the UpdateStatus methods also overwrite. The method
        ''' then reads the rows whose uuid equals UUID and maps the first one through
        ''' GetEntityObjects.
        ''' </summary>
        Public Function GetEntityObjectsByUUIDFenreVik(ByVal UUID As String, ConexionFenreVik As String) As CLS_gMaestraInfo
            Try

                Dim gMaestraDal As New CLS_MAESTRA
                ' The connection is set before GetHeaderTableName, so the table name is looked up
                ' in the same database the query will run against.
                gMaestraDal.ConnectionString = ConexionFenreVik
                Me.hm = gMaestraDal.GetHeaderTableName(Me.BookName)

                Dim dt As DataTable
                Dim Query As String

                If Not String.IsNullOrEmpty(Me.hm) Then
                    ' Single quotes are doubled so the UUID stays inside the SQL literal. For
                    ' example, a'b becomes 'a''b'. If several distinct rows match, only the first
                    ' row returned is used.
                    Query = String.Format("Select DISTINCT * From {0} WHERE {1} = '{2}'", Me.hm, CLS_gMaestraInfo.FieldNames.uuid, Replace(UUID, "'", "''"))
                    dt = SqlHelper.ExecuteDatatable(Query, ConexionFenreVik, 0)
                    If Not dt Is Nothing Then
                        If dt.Rows.Count > 0 Then
                            Return GetEntityObjects(dt.Rows(0))
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Only the message is carried into the new Exception, so callers cannot catch by
                ' the original exception type.
                Throw New Exception(ex.Message)
            End Try
            ' Reached when the table name is empty, the DataTable is Nothing, or no row matches.
            Return Nothing
        End Function


        ''' <summary>
        ''' Resolves the FenreVik maestra header table and the FenreVik book Id on the given
        ''' connection. It then runs the composed script with bound parameters and returns the
        ''' IdgEnvioCorreos value of the first result row, or String.Empty.
        ''' </summary>
        Public Function InsertarNominaWsFenreVik(ByVal gMaestraInfo As CLS_gMaestraInfo, ConexionFenreVik As String) As String
            Try
                Dim gMaestraDal As New CLS_MAESTRA With {
                    .ConnectionString = ConexionFenreVik
                }
                Dim tableHeaderNameMaeLC As String = gMaestraDal.GetHeaderTableName("GuardataMaestraFenreVik")
                Dim tableHeaderNameBooksFenreVik As String = gMaestraDal.GetHeaderTableName("Books")

                Dim ClientesFenreVik As CLS_Book = New CLS_Book
                ClientesFenreVik.ConnectionString = ConexionFenreVik
                Dim InfoFenreVik As CLS_BookInfo = New CLS_BookInfo
                ' This book Id is written directly into the script text, both in the UPDATE's
                ' WHERE clause and on a line of its own, rather than bound as a parameter.
                Dim IdNominaFenreVik = ClientesFenreVik.GetBook("GuardataMaestraFenreVik").Id

                ' Two ways of inserting values are mixed here. The @names are bound as
                ' SqlParameters at execution time. The dates, Total, Descuento, Subtotal,
                ' AgrupacionId, Año and the book Id are formatted straight into the text. The
                ' first date lines use HH and the later ones hh, so 15:30 appears as 15:30 on one
                ' line and 03:30 on the other. The final literal segments have no vbCrLf between
                ' them, so they run together on one line.
                Dim Script As String =
                     vbCrLf & "     INSERT INTO " & String.Format("{0} VALUES (@uuid) -- ", tableHeaderNameMaeLC) & vbCrLf &
                                                String.Format("FECHA DE TIMBRADO:") & vbCrLf &
                                                vbCrLf &
                                                String.Format("    Serie: @Serie - Folio: @Folio") & vbCrLf &
                                                String.Format("    Origen: @Origen - TipoComprobante:@TipoComprobante") & vbCrLf &
                                                String.Format("    FechaFacturacion: {0} - tRFCEmisor: @RFCEmisor - tRazonSocialEmisor:@RazonSocialEmisor", gMaestraInfo.FechaTimbrado.ToString("yyyy-MM-dd HH:mm:ss")) & vbCrLf &
                                                String.Format("    tRFCReceptor: @RFCReceptor - tRazonSocialReceptor: @RazonSocialReceptor - Total: {0} - Fha: {1}", gMaestraInfo.Total, gMaestraInfo.FechaFacturacion.ToString("yyyy-MM-dd HH:mm:ss")) & vbCrLf &
                                                String.Format("            .............Factura") & vbCrLf &
                                                String.Format("    DescripcionNomina: {0} @Observaciones1 - Descuento: {1} - Subtotal: {2}", gMaestraInfo.AgrupacionId, gMaestraInfo.Descuento, gMaestraInfo.Subtotal) & vbCrLf &
                                                String.Format("      INSERT INTO {0} VALUES (@uuid)", tableHeaderNameMaeLC) & vbCrLf &
                                                "-----------------------------------------------------------------------------------------------" & vbCrLf &
                                                vbCrLf &
                                                String.Format("        EmisorRFC: {0}", tableHeaderNameMaeLC) & vbCrLf &
                                                String.Format("    UUID: @uuid - Serie: @Serie - Folio: @Folio - Origen: @Origen - TipoComprobante: @TipoComprobante") & vbCrLf &
                                                String.Format("xml            {0} - @RFCEmisor - @RazonSocialEmisor - @RFCReceptor", gMaestraInfo.FechaTimbrado.ToString("yyyy-MM-dd hh:mm:ss")) & vbCrLf &
                                                String.Format("pdf            @RazonSocialReceptor - {0} - {1} - {2} - @Mes", gMaestraInfo.Total, gMaestraInfo.FechaFacturacion.ToString("yyyy-MM-dd hh:mm:ss"), gMaestraInfo.Año) & vbCrLf &
                                                String.Format("        Subtotal: {0} - @Observaciones1 - Descuento: {1} - Total: {2}", gMaestraInfo.AgrupacionId, gMaestraInfo.Descuento, gMaestraInfo.Subtotal) & vbCrLf &
                                                String.Format("") & vbCrLf &
                                                "            UPDATE " &
                                                String.Format("{1}  SET NumeroDeFoliosAcumulados='ok' WHERE ID={0}", IdNominaFenreVik, tableHeaderNameMaeLC) & vbCrLf &
                                                String.Format("@uuid") & vbCrLf &
                                                String.Format("        {0}", IdNominaFenreVik) & vbCrLf &
                                                String.Format("") & vbCrLf &
                                                vbCrLf &
                                                "GuardataCertificado_FenreVik" &
                                                "No. Certificado SAT: " &
                                                "Sello SAT: " &
                                                String.Format("----------------------------------------------------------------------------------------------------") & vbCrLf &
                                                "        Serie: " &
                                                "        MontoPago: " &
                                                "        ReceptorRFC: " &
                                                "        Moneda: "

                ' Eleven parameters are bound by name. A name such as @uuid that appears several
                ' times in the text uses the one parameter each time.
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(Script.ToString(), ConexionFenreVik, New SqlClient.SqlParameter("@uuid", gMaestraInfo.uuid), New SqlClient.SqlParameter("@Serie", gMaestraInfo.Serie), New SqlClient.SqlParameter("@Folio", gMaestraInfo.Folio),
                                                                 New SqlClient.SqlParameter("@Origen", gMaestraInfo.Origen), New SqlClient.SqlParameter("@TipoComprobante", gMaestraInfo.TipoComprobante), New SqlClient.SqlParameter("@RFCEmisor", gMaestraInfo.RFCEmisor),
                                                                 New SqlClient.SqlParameter("@RazonSocialEmisor", gMaestraInfo.RazonSocialEmisor), New SqlClient.SqlParameter("@RFCReceptor", gMaestraInfo.RFCReceptor), New SqlClient.SqlParameter("@RazonSocialReceptor", gMaestraInfo.RazonSocialReceptor),
                                                                 New SqlClient.SqlParameter("@Observaciones1", gMaestraInfo.Observaciones1), New SqlClient.SqlParameter("@Mes", gMaestraInfo.Mes))
                ' The IdgEnvioCorreos value is returned only when the first row has a non-empty
                ' value. Zero rows or an empty value give String.Empty.
                If dt.Rows.Count >= 1 Then
                    If Not String.IsNullOrEmpty(dt(0)(CLS_gMaestraInfo.FieldNames.IdgEnvioCorreos).ToString()) Then
                        Return dt(0)(CLS_gMaestraInfo.FieldNames.IdgEnvioCorreos).ToString()
                    End If
                End If
                Return String.Empty

            Catch ex As Exception
                ' The message box is shown before the exception leaves the method, so the caller
                ' waits until the user closes it. Throw without an argument keeps the original
                ' stack trace.
                MessageBox.Show(ex.Message, "Script ", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Deletes every row with the given IdgAgrupacion from two tables on Me.ConnectionString,
        ''' in one batch. The result of ExecuteNonQuery is returned as text.
        ''' </summary>
        Public Function resetAgrupacionByIdAgrupacion(ByVal IdAgrupacion As Integer) As String

            ' Here the header names are resolved with Me.ConnectionString, the same connection the
            ' batch runs on.
            Dim gMaestraDal As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
            Dim tableHeaderNameAuxComprob As String = gMaestraDal.GetHeaderTableName("GuardataMaestraFenreVik")
            Dim tableHeaderNameAuxComprobNomina As String = gMaestraDal.GetHeaderTableName("Books")
            Dim script As New StringBuilder
            script.AppendLine(String.Format("           DECLARE @TN_Comprobante TABLE (id_COMPROBANTE int)"))
            ' The Books header table is deleted first, then the FenreVik comprobante table. Both
            ' statements run in the same batch, in this order. IdAgrupacion is an Integer, so it
            ' is written as plain digits.
            script.AppendLine(String.Format("           DELETE MN FROM [{0}] as MN WHERE MN.IdgAgrupacion={1}", tableHeaderNameAuxComprobNomina, IdAgrupacion))
            script.AppendLine(String.Format("           "))
            ' Placeholder {0} is not used; {1} and {2} give the table and the grouping id. OUTPUT
            ' copies each deleted id_COMPROBANTE into the @TN_Comprobante table variable declared
            ' at the start of the batch.
            script.AppendLine(String.Format("           DELETE A OUTPUT DELETED.id_COMPROBANTE INTO @TN_Comprobante FROM [{1}] As A WHERE A.IdgAgrupacion={2}", tableHeaderNameAuxComprob, tableHeaderNameAuxComprob, IdAgrupacion))
            script.AppendLine(String.Format("           "))
            script.AppendLine(String.Format("           DECLARE @idx_COMPROBANTE INT"))
            Return CStr(SqlHelper.ExecuteNonQuery(script.ToString(), Me.ConnectionString))
        End Function

        'Limpiar
        Public Function UpdateStatus(ByVal gMaestraId As Integer, ByVal Estatus As Boolean) As Object
            ' The table name is resolved through Me.ho, but the UPDATE runs on
            ' Me.ConnectionString. Both must point to the same database for the resolved name to
            ' exist there.
            Dim gMaestraDal As New CLS_MAESTRA
            gMaestraDal.ConnectionString = Me.ho
            ' Me.hm is overwritten on every call, replacing the value any earlier method stored.
            Me.hm = gMaestraDal.GetHeaderTableName(Me.BookName)
            ' Convert.ToInt32 maps True to 1 and False to 0, so Cancelado receives 1 or 0.
            ' gMaestraId is an Integer and is written unquoted.
            SqlHelper.ExecuteNonQuery(String.Format("Update {0} SET " & CLS_gMaestraInfo.FieldNames.Cancelado & " = {1} WHERE " & CLS_gMaestraInfo.FieldNames.ID & " = {2} ",
                                              Me.hm,
                                              Convert.ToInt32(Estatus),
                                              gMaestraId), Me.ConnectionString)
        End Function
        'Actualiza Estatus dependiente del UUID
        Public Function UpdateStatus_UUIDs(ByVal UUID As String) As Object
            ' Sets Cancelado to 1 on every row that has the given uuid, using the same table
            ' resolution through Me.ho as UpdateStatus.
            Dim gMaestraDal As New CLS_MAESTRA
            gMaestraDal.ConnectionString = Me.ho
            Me.hm = gMaestraDal.GetHeaderTableName(Me.BookName)
            ' Quotes in the UUID are doubled before it goes inside the SQL literal.
            SqlHelper.ExecuteNonQuery(String.Format("Update {0} SET " & CLS_gMaestraInfo.FieldNames.Cancelado & " = 1 WHERE " & CLS_gMaestraInfo.FieldNames.uuid & " = '{1}' ",
                                              Me.hm,
                                              Replace(UUID, "'", "''")), Me.ConnectionString)
        End Function

        ''' <summary>
        ''' Sets Cancelado from Estatus (True gives 1, False gives 0) and sets FechaCancelacion, for
        ''' the row with the given ID.
        ''' </summary>
        Public Function UpdateStatusAndFhaCancel(ByVal gMaestraId As Integer, ByVal Estatus As Boolean, ByVal FhaCancelacion As Date) As Object
            Dim gMaestraDal As New CLS_MAESTRA
            gMaestraDal.ConnectionString = Me.ho
            Me.hm = gMaestraDal.GetHeaderTableName(Me.BookName)
            ' The date is formatted as yyyy-MM-dd, so any time of day in FhaCancelacion is
            ' dropped. Only year, month and day go into the quoted literal.
            SqlHelper.ExecuteNonQuery(String.Format("Update {0} SET " & CLS_gMaestraInfo.FieldNames.Cancelado & " = {1}, " & CLS_gMaestraInfo.FieldNames.FechaCancelacion & " = '{2}' WHERE " & CLS_gMaestraInfo.FieldNames.ID & " = {3} ",
                                              Me.hm,
                                              Convert.ToInt32(Estatus),
                                              FhaCancelacion.ToString("yyyy-MM-dd"),
                                              gMaestraId), Me.ConnectionString)
        End Function
    End Class

End Namespace
