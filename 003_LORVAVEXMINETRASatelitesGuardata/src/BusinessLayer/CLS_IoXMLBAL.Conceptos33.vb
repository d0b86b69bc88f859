' Reads the line items of an invoice from a DataSet and turns each into a
' CLS_gComprobanteDetalleInfo, with the transferred and withheld taxes attached to each item. Each
' item row is linked to its taxes through a chain of tables: Concepto to Impuestos by ConceptoId,
' then to Traslados or Retenciones by ImpuestoId, then to Traslado or Retencion by TrasladoId or
' RetencionId. Column names and filter expressions all come from CurrentInvoice, so the DataSet's
' layout must match those names. Every tax detail row goes into a per-item list, while the item's
' flat Tras_ and Ret_ fields keep the values of the last row read. Any exception is rethrown with
' the method name in front of its message.
Imports System.Data.SqlClient
Imports System.Web.Mail
Imports System.Xml
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Xml
Imports System.Xml.Serialization
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CFDv3
Imports LORVAVEX.MINETRA.Satelites.Sealife.Core.EntityObjects
Imports System.Xml.Schema
Imports LORVAVEX.MINETRA.WEBSERVICE.LIBRARY.AppWebservice

Namespace BusinessLayer
    Partial Public Class CLS_IoXMLBAL

#Region "conceptos"
        ''' <summary>
        ''' Builds one line record per row of "Concepto", attaching the transferred
        ''' and withheld taxes linked to it through the chain of tax tables. Returns Nothing when
        ''' that table is absent, and an empty list when it exists but has no rows.
        ''' </summary>
        Public Shared Function GetConceptos3_3(ByVal ds As DataSet) As List(Of CLS_gComprobanteDetalleInfo)
            ' The whole body is in one Try, so any failed conversion or missing column anywhere in
            ' the nested loops ends the whole call through the Catch at the bottom, and no partial
            ' list is returned.
            Try
                ' Grows by one entry per Concepto row, in table order. Entries whose field columns
                ' are absent keep their property defaults.
                Dim Accesors As New List(Of CLS_gComprobanteDetalleInfo)
                Dim Accesor As CLS_gComprobanteDetalleInfo
                Dim row As DataRow
                Dim rows As DataRow()
                Dim rows0 As DataRow()
                Dim r0 As DataRow
                Dim rows1 As DataRow()
                Dim r1 As DataRow
                Dim rows2 As DataRow()
                Dim r2 As DataRow
                Dim fn_result As Boolean
                Dim r As DataRow
                Dim drimpretenciondet As DataRow()
                Dim objImpuestoProducto As CLS_ImpuestoProducto_Info
                Dim objImpuestoProductoBase As CLS_ImpuestoProducto_Info
                ' With no Concepto table the method returns Nothing rather than an empty list, so
                ' callers must check for both results.
                If ds.Tables.Contains("Concepto") Then
                    For Each row In ds.Tables("Concepto").Rows
                        'llena la clase conceptos
                        Accesor = New CLS_gComprobanteDetalleInfo()
                        'validaciones para no generar errores por no mandar datos en el xml
                        fn_result = ds.Tables("Concepto").Columns.Contains(CurrentInvoice.NoIdentificacion)
                        ' The Boolean goes to its string "True" or "False" and VB converts it back
                        ' to Boolean, so the branch runs only when the column exists. The same
                        ' pattern guards each optional field below.
                        If fn_result.ToString() Then
                            Accesor.NoIdentificacion = row(CurrentInvoice.NoIdentificacion).ToString()
                        End If
                        fn_result = ds.Tables("Concepto").Columns.Contains(CurrentInvoice.Cantidad)
                        If fn_result.ToString() Then
                            ' CDbl parses the cell's text in the current culture. An empty cell or
                            ' DBNull gives empty text, which makes CDbl throw, so Cantidad,
                            ' ValorUnitario and UnitarioValor must hold numbers whenever their
                            ' columns exist.
                            Accesor.Cantidad = CDbl(row(CurrentInvoice.Cantidad).ToString())
                        End If
                        fn_result = ds.Tables("Concepto").Columns.Contains(CurrentInvoice.Descripcion)
                        If fn_result.ToString() Then
                            Accesor.Descripcion = row(CurrentInvoice.Descripcion).ToString()
                        End If
                        fn_result = ds.Tables("Concepto").Columns.Contains(CurrentInvoice.ValorUnitario)
                        If fn_result.ToString() Then
                            ' The column named by CurrentInvoice.ValorUnitario fills Importe, and
                            ' the one named by UnitarioValor fills valorUnitario.
                            Accesor.Importe = CDbl(row(CurrentInvoice.ValorUnitario).ToString())
                        End If
                        fn_result = ds.Tables("Concepto").Columns.Contains(CurrentInvoice.Unidad)
                        If fn_result.ToString() Then
                            Accesor.Unidad = row(CurrentInvoice.Unidad).ToString()
                        End If
                        fn_result = ds.Tables("Concepto").Columns.Contains(CurrentInvoice.UnitarioValor)
                        If fn_result.ToString() Then
                            Accesor.valorUnitario = CDbl(row(CurrentInvoice.UnitarioValor).ToString())
                        End If
                        fn_result = ds.Tables("Concepto").Columns.Contains(CurrentInvoice.ClaveProdServ)
                        If fn_result.ToString() Then
                            Accesor.ClaveProdServ = row(CurrentInvoice.ClaveProdServ).ToString()
                        End If
                        fn_result = ds.Tables("Concepto").Columns.Contains(CurrentInvoice.ClaveUnidad)
                        If fn_result.ToString() Then
                            Accesor.ClaveUnidad = row(CurrentInvoice.ClaveUnidad).ToString()
                        End If
                        fn_result = ds.Tables("Concepto").Columns.Contains(CurrentInvoice.concepDescuento)
                        If fn_result.ToString() Then
                            ' IIf evaluates both arms before choosing. Empty text becomes 0, and
                            ' any other text is assigned as is and left to VB's implicit
                            ' conversion into DescuentoC's type.
                            Accesor.DescuentoC = IIf(row(CurrentInvoice.concepDescuento).ToString() = String.Empty, 0, row(CurrentInvoice.concepDescuento).ToString())
                        End If
                        'traslados
                        If ds.Tables.Contains("Impuestos") AndAlso ds.Tables("Impuestos").Rows.Count > 0 Then
                            ' Both tables need the ConceptoId column, because it is the only link
                            ' from an item to its tax rows. Without it the item is added with no
                            ' tax data and Impuesto is left untouched.
                            If ds.Tables("Concepto").Columns.Contains(CurrentInvoice.ConceptoId) AndAlso ds.Tables("Impuestos").Columns.Contains(CurrentInvoice.ConceptoId) Then
                                ' Select takes the filter expression in CurrentInvoice.Filtro,
                                ' formatted with this item's ConceptoId value, and returns the
                                ' Impuestos rows that belong to the item.
                                rows = ds.Tables("Impuestos").Select(String.Format(CurrentInvoice.Filtro, row(CurrentInvoice.ConceptoId)))

                                ' Only items with at least one matching Impuestos row get a tax
                                ' list. With a matching row but no Traslados or Retenciones data,
                                ' the item still gets a list, just an empty one.
                                If rows IsNot Nothing AndAlso rows.Count() > 0 Then
                                    'impuestos de producto lista
                                    Dim objListaImpuestosProducto As New List(Of CLS_ImpuestoProducto_Info)

                                    ' Transferred taxes are gathered first and withheld taxes
                                    ' second, so in the item's list all Traslado details come
                                    ' before all Retencion details.
                                    If ds.Tables.Contains("Traslados") AndAlso ds.Tables("Traslados").Rows.Count > 0 Then
                                        For Each rowImpuesto As DataRow In rows
                                            ' Filtro1, formatted with the Impuestos row's
                                            ' ImpuestoId, picks that row's Traslados rows. The
                                            ' Retenciones step below uses the same filter.
                                            rows0 = ds.Tables("Traslados").Select(String.Format(CurrentInvoice.Filtro1, rowImpuesto(CurrentInvoice.ImpuestoId)))
                                            If rows0 IsNot Nothing AndAlso rows0.Count > 0 Then
                                                If ds.Tables.Contains("Traslado") AndAlso ds.Tables("Traslado").Rows.Count > 0 Then
                                                    For Each r0 In rows0
                                                        ' Filtro3, formatted with the Traslados row's
                                                        ' TrasladoId, picks the individual Traslado rows.
                                                        ' These hold the actual tax figures.
                                                        rows1 = ds.Tables("Traslado").Select(String.Format(CurrentInvoice.Filtro3, r0(CurrentInvoice.TrasladoId)))
                                                        If rows1 IsNot Nothing AndAlso rows1.Count() > 0 Then
                                                            ' For each Traslado row, the item's flat Tras_
                                                            ' fields are overwritten and a detail object is
                                                            ' added to the list. For example, with two Traslado
                                                            ' rows, Tras_Importe holds the second row's amount
                                                            ' while the list holds both.
                                                            For Each r1 In rows1

                                                                If ds.Tables("Traslado").Columns.Contains(CurrentInvoice.Base) Then
                                                                    ' Empty text, which is also what DBNull gives,
                                                                    ' becomes 0. Otherwise the text itself is assigned
                                                                    ' and left to VB's implicit conversion.
                                                                    ' Tras_TasaoCuota and Tras_Importe below follow the
                                                                    ' same rule.
                                                                    Accesor.Tras_Base = If(r1(CurrentInvoice.Base).ToString() = String.Empty, 0, r1(CurrentInvoice.Base).ToString())
                                                                End If
                                                                fn_result = ds.Tables("Traslado").Columns.Contains(CurrentInvoice.Impuesto)
                                                                If fn_result.ToString() Then
                                                                    Accesor.Tras_Impuesto = r1(CurrentInvoice.Impuesto).ToString()
                                                                End If
                                                                fn_result = ds.Tables("Traslado").Columns.Contains(CurrentInvoice.TipoFactor)
                                                                If fn_result.ToString() Then
                                                                    Accesor.Tras_TipoFactor = r1(CurrentInvoice.TipoFactor).ToString()
                                                                End If
                                                                fn_result = ds.Tables("Traslado").Columns.Contains(CurrentInvoice.Tasaocuota)
                                                                If fn_result.ToString() Then
                                                                    Accesor.Tras_TasaoCuota = If(r1(CurrentInvoice.Tasaocuota).ToString() = String.Empty, 0, r1(CurrentInvoice.Tasaocuota).ToString())
                                                                End If
                                                                fn_result = ds.Tables("Traslado").Columns.Contains(CurrentInvoice.Importe)
                                                                If fn_result.ToString() Then
                                                                    ' Tras_Importe is set for every tax code, whereas
                                                                    ' Tras_Iva and Tras_IEPS depend on the code checked
                                                                    ' next.
                                                                    Accesor.Tras_Importe = If(r1(CurrentInvoice.Importe).ToString() = String.Empty, 0, r1(CurrentInvoice.Importe).ToString())
                                                                    ' Impuesto is compared only when it holds a value,
                                                                    ' so a null code leaves both Tras_Iva and Tras_IEPS
                                                                    ' as they were.
                                                                    If r1(CurrentInvoice.Impuesto) IsNot DBNull.Value Then
                                                                        Dim imp As Object = r1(CurrentInvoice.Impuesto)

                                                                        ' Codes "iva" or "002" fill Tras_Iva, and "ieps" or
                                                                        ' "003" fill Tras_IEPS. Any other code sets neither,
                                                                        ' though Tras_Importe is still set.
                                                                        If imp = "iva" OrElse imp = "002" Then
                                                                            ' The raw cell object is assigned, and a DBNull
                                                                            ' amount gives 0. For example, a row with code "002"
                                                                            ' and Importe "16.00" sets both Tras_Importe and
                                                                            ' Tras_Iva from "16.00".
                                                                            Accesor.Tras_Iva = If(r1(CurrentInvoice.Importe) IsNot DBNull.Value, r1(CurrentInvoice.Importe), 0)
                                                                        ElseIf imp = "ieps" OrElse imp = "003" Then
                                                                            Accesor.Tras_IEPS = If(r1(CurrentInvoice.Importe) IsNot DBNull.Value, r1(CurrentInvoice.Importe), 0)
                                                                        End If
                                                                    End If
                                                                End If

                                                                '--------------------------------------------------
                                                                objImpuestoProducto = New CLS_ImpuestoProducto_Info()
                                                                ' Unlike the guarded fields above, Base, Impuesto
                                                                ' and TipoFactor are read here without a column
                                                                ' check. The Traslado table must therefore have
                                                                ' those columns, or the lookup throws and the Catch
                                                                ' rewraps it.
                                                                With objImpuestoProducto


                                                                    If Not IsDBNull(r1(CurrentInvoice.Base)) Then
                                                                        ' The outer IsDBNull test has already excluded null,
                                                                        ' so the value's string form goes to
                                                                        ' Convert.ToDecimal, which parses it in the current
                                                                        ' culture. For example, "100.00" gives 100D. A null
                                                                        ' Base leaves the property at its default.
                                                                        .Base = If(r1(CurrentInvoice.Base) Is DBNull.Value, Convert.ToDecimal(0), Convert.ToDecimal(r1(CurrentInvoice.Base).ToString()))
                                                                    End If
                                                                    ' Importe and TasaOCuota are read only when their
                                                                    ' columns exist and hold a value. Otherwise those
                                                                    ' properties keep their defaults.
                                                                    If (ds.Tables("Traslado").Columns.Contains(CurrentInvoice.Importe)) Then
                                                                        If Not IsDBNull(r1(CurrentInvoice.Importe)) Then
                                                                            .Importe = If(r1(CurrentInvoice.Importe) Is DBNull.Value, Convert.ToDecimal(0), Convert.ToDecimal(r1(CurrentInvoice.Importe).ToString()))
                                                                        End If
                                                                    End If

                                                                    If Not IsDBNull(r1(CurrentInvoice.Impuesto)) Then
                                                                        .Impuesto = If(r1(CurrentInvoice.Impuesto) Is DBNull.Value, String.Empty, r1(CurrentInvoice.Impuesto).ToString())
                                                                    End If
                                                                    If (ds.Tables("Traslado").Columns.Contains(CurrentInvoice.Tasaocuota)) Then
                                                                        If Not IsDBNull(r1(CurrentInvoice.Tasaocuota)) Then
                                                                            .TasaOCuota = If(r1(CurrentInvoice.Tasaocuota) Is DBNull.Value, Convert.ToDecimal(0), Convert.ToDecimal(r1(CurrentInvoice.Tasaocuota).ToString()))
                                                                        End If
                                                                    End If
                                                                    ' This fixed Tipo label marks the entry as a
                                                                    ' transferred tax. Withheld details get a different
                                                                    ' label, which is how consumers of the shared list
                                                                    ' tell the two kinds apart.
                                                                    .Tipo = "Concepto_Impuestos_Traslados_Detalle"
                                                                    If Not IsDBNull(r1(CurrentInvoice.TipoFactor)) Then
                                                                        .TipoFactor = If(r1(CurrentInvoice.TipoFactor) Is DBNull.Value, String.Empty, r1(CurrentInvoice.TipoFactor).ToString())
                                                                    End If
                                                                End With
                                                                ' One detail per Traslado row is added, so duplicate
                                                                ' rows give duplicate entries.
                                                                objListaImpuestosProducto.Add(objImpuestoProducto)
                                                                '--------------------------------------------------
                                                            Next
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        Next
                                    End If


                                    ' Runs independently of the transferred block. It re-walks the
                                    ' same Impuestos rows, so an item may have transfers,
                                    ' withholdings, both or neither.
                                    If ds.Tables.Contains("Retenciones") AndAlso ds.Tables("Retenciones").Rows.Count > 0 Then
                                        For Each rowImpuesto As DataRow In rows
                                            ' Filtro1 and ImpuestoId link Impuestos rows to
                                            ' Retenciones rows, the same way they link to
                                            ' Traslados above.
                                            rows2 = ds.Tables("Retenciones").Select(String.Format(CurrentInvoice.Filtro1, rowImpuesto(CurrentInvoice.ImpuestoId)))
                                            If rows2 IsNot Nothing AndAlso rows2.Count > 0 Then
                                                If ds.Tables.Contains("Retencion") AndAlso ds.Tables("Retencion").Rows.Count > 0 Then
                                                    For Each r2 In rows2
                                                        ' Filtro4, formatted with the Retenciones row's
                                                        ' RetencionId, selects the Retencion rows that hold
                                                        ' the withheld tax figures.
                                                        drimpretenciondet = ds.Tables("Retencion").Select(String.Format(CurrentInvoice.Filtro4, r2(CurrentInvoice.RetencionId)))
                                                        If drimpretenciondet IsNot Nothing AndAlso drimpretenciondet.Count() > 0 Then
                                                            For Each row2 As DataRow In drimpretenciondet
                                                                ' Each Retencion row overwrites the item's Ret_
                                                                ' fields, so after the loop they describe the last
                                                                ' row read, while every row still goes into the
                                                                ' list.
                                                                r = row2


                                                                'retencion

                                                                fn_result = ds.Tables("Retencion").Columns.Contains(CurrentInvoice.Base)
                                                                If fn_result.ToString() Then
                                                                    ' Empty text becomes 0, otherwise the text is
                                                                    ' assigned. The same applies to the tasa and importe
                                                                    ' fields below.
                                                                    Accesor.Ret_Base = If(r(CurrentInvoice.Base).ToString() = String.Empty, 0, r(CurrentInvoice.Base).ToString())
                                                                End If
                                                                fn_result = ds.Tables("Retencion").Columns.Contains(CurrentInvoice.Impuesto)
                                                                If fn_result.ToString() Then
                                                                    Accesor.Ret_Impuesto = r(CurrentInvoice.Impuesto).ToString()
                                                                End If
                                                                fn_result = ds.Tables("Retencion").Columns.Contains(CurrentInvoice.TipoFactor)
                                                                If fn_result.ToString() Then
                                                                    Accesor.Ret_TipoFactor = r(CurrentInvoice.TipoFactor).ToString()
                                                                End If
                                                                fn_result = ds.Tables("Retencion").Columns.Contains(CurrentInvoice.RetTasaoCuota)
                                                                If fn_result.ToString() Then
                                                                    ' The flat Ret_TasaoCuota comes from the column
                                                                    ' named by CurrentInvoice.RetTasaoCuota. The detail
                                                                    ' object below reads its TasaOCuota from
                                                                    ' CurrentInvoice.Tasaocuota, so the two values can
                                                                    ' differ when the columns do.
                                                                    Accesor.Ret_TasaoCuota = If(r(CurrentInvoice.RetTasaoCuota).ToString() = String.Empty, 0, r(CurrentInvoice.RetTasaoCuota).ToString())
                                                                End If
                                                                fn_result = ds.Tables("Retencion").Columns.Contains(CurrentInvoice.Importe)
                                                                If fn_result.ToString() Then
                                                                    Accesor.Ret_Importe = If(r(CurrentInvoice.Importe).ToString() = String.Empty, 0, r(CurrentInvoice.Importe).ToString())
                                                                End If

                                                                ' Each withheld-tax row gets its own detail object
                                                                ' with the same fields as a transferred one. Only
                                                                ' the Tipo label differs.
                                                                objImpuestoProductoBase = New CLS_ImpuestoProducto_Info()
                                                                With objImpuestoProductoBase


                                                                    ' As with transfers, Base, Impuesto and TipoFactor
                                                                    ' are read without a column check, so the Retencion
                                                                    ' table must carry those columns.
                                                                    If Not IsDBNull(r(CurrentInvoice.Base)) Then
                                                                        .Base = If(r(CurrentInvoice.Base) Is DBNull.Value, Convert.ToDecimal(0), Convert.ToDecimal(r(CurrentInvoice.Base).ToString()))
                                                                    End If
                                                                    If (ds.Tables("Retencion").Columns.Contains(CurrentInvoice.Importe)) Then
                                                                        If Not IsDBNull(r(CurrentInvoice.Importe)) Then
                                                                            .Importe = If(r(CurrentInvoice.Importe) Is DBNull.Value, Convert.ToDecimal(0), Convert.ToDecimal(r(CurrentInvoice.Importe).ToString()))
                                                                        End If
                                                                    End If

                                                                    If Not IsDBNull(r(CurrentInvoice.Impuesto)) Then
                                                                        .Impuesto = If(r(CurrentInvoice.Impuesto) Is DBNull.Value, String.Empty, r(CurrentInvoice.Impuesto).ToString())
                                                                    End If
                                                                    ' TasaOCuota is filled only when the Tasaocuota
                                                                    ' column exists and the cell is not null. A table
                                                                    ' that has only the RetTasaoCuota column leaves it
                                                                    ' at its default.
                                                                    If (ds.Tables("Retencion").Columns.Contains(CurrentInvoice.Tasaocuota)) Then
                                                                        If Not IsDBNull(r(CurrentInvoice.Tasaocuota)) Then
                                                                            .TasaOCuota = If(r(CurrentInvoice.Tasaocuota) Is DBNull.Value, Convert.ToDecimal(0), Convert.ToDecimal(r(CurrentInvoice.Tasaocuota).ToString()))
                                                                        End If
                                                                    End If
                                                                    ' Tags the entry as a withheld tax, so it can be
                                                                    ' told apart from transferred entries in the same
                                                                    ' list.
                                                                    .Tipo = "Concepto_Impuestos_Retenciones_Detalle"
                                                                    If Not IsDBNull(r(CurrentInvoice.TipoFactor)) Then
                                                                        .TipoFactor = If(r(CurrentInvoice.TipoFactor) Is DBNull.Value, String.Empty, r(CurrentInvoice.TipoFactor).ToString())
                                                                    End If
                                                                End With
                                                                ' Withheld details are appended after all
                                                                ' transferred ones for the item.
                                                                objListaImpuestosProducto.Add(objImpuestoProductoBase)
                                                            Next
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        Next
                                    End If
                                    ' The list replaces any earlier value only when the item has
                                    ' matching rows in Impuestos.
                                    Accesor.Impuesto = objListaImpuestosProducto
                                End If

                            End If

                        End If
                        ' Each Concepto row is added once, whether or not any tax rows matched, so
                        ' the list count equals the Concepto row count.
                        Accesors.Add(Accesor)
                    Next
                    ' An existing but empty Concepto table yields an empty list here.
                    Return Accesors
                Else
                    ' A missing Concepto table yields Nothing. Callers must tell this apart from
                    ' the empty list returned for a table with no rows.
                    Return Nothing
                End If

            Catch ex As Exception
                ' Only the message of the caught exception is carried over, prefixed with the
                ' method name, as a new plain Exception. The original exception is not attached to
                ' it.
                Throw New Exception(String.Format("CLS_IoXMLBAL.GetConceptos3_3: [{0}].", ex.Message))
            End Try
        End Function
#End Region

    End Class
End Namespace
