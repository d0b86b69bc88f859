Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports Columna = LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_IoXMLBAL.ColumnasComprobante

''' <summary>
''' Ejemplo de uso del Core: guarda cada CFDI 3.3 de la línea de comandos en los libros (gMaestra, gComprobante con sus
''' partidas, gTraslados, gRetenciones) con las llamadas del Core en el orden en que las une su importación
''' (StartImportation, Save_Pago), y muestra lo guardado o el mensaje del Core para el archivo que no toma.
''' </summary>
Module ImportarCfdi

    Function Main(ByVal Archivos() As String) As Integer
        ' La configuración, como el inicio de DownloadFIEL: lorvavex.sys junto al programa.
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.GetCultureInfo("es-MX")
        [GLOBAL].CONFIG = New CLS_Config99("Lorvavex")
        With [GLOBAL].CONFIG
            .Read()
            .CONN_STRING_SIST = .EstuderConnectionString
            .CONN_STRING_PASS = .PassConnectionString
            .CONN_STRING_BOOK = .SystemConnectionString
            .CLAVE_SISTEMA = "ImportarCfdi"
        End With
        Dim sConn As String = [GLOBAL].CONFIG.SystemConnectionString
        If Not SqlHelper.VerifyDatabaseConnection(sConn) Then
            Console.WriteLine("No hay conexión a la base de datos, o verificar lorvavex.sys")
            Return 1
        End If

        Dim iRechazados As Integer = 0
        For Each sArchivo As String In Archivos
            Try
                ' La lectura de GetXmlFileInfo: IsValid (archivo vacío o ilegible; carga la compañía), el CFDI, su origen por
                ' el RFC de la compañía, el timbre. GetXmlFileInfo mismo llega a las cadenas ocultas de GetComercioExterior.
                Dim oBal As New CLS_IoXMLBAL
                oBal.IsValid(sArchivo)
                Dim oCfdi As cfdv3_3.Comprobante = cfdv3_3.Comprobante.LoadFromFile(sArchivo)
                Dim oLeido As CLS_gComprobanteInfo = CLS_IoXMLBAL.CreategComprobanteObject3_3(Nothing, sArchivo, 0)
                Dim oRow As DataRow = oBal.GetTableSchema().NewRow()
                For Each oPar In New Dictionary(Of String, Object) From {
                        {Columna.ORIGEN, oBal.GetComprobanteOrigen3_3(oCfdi)}, {Columna.TIPO_COMPROBANTE, oCfdi.TipoDeComprobante},
                        {Columna.SERIE, oCfdi.Serie}, {Columna.FOLIO, oCfdi.Folio}, {Columna.FECHA_TIMBRADO, oLeido.FechaTimbrado.ToString("s")},
                        {Columna.FECHA_FACTURA, oCfdi.Fecha.ToString("s")}, {Columna.FISCAL_EMISOR, oCfdi.Emisor.Rfc}, {Columna.FISCAL_RECEPTOR, oCfdi.Receptor.Rfc},
                        {Columna.NOMBRE_EMISOR, oCfdi.Emisor.Nombre}, {Columna.NOMBRE_RECEPTOR, oCfdi.Receptor.Nombre}, {Columna.SUBTOTAL, oCfdi.SubTotal},
                        {Columna.TOTAL, oCfdi.Total}, {Columna.IVA, oLeido.Iva}, {Columna.XML, oBal.ReadTextFile(sArchivo)}, {"uuid", oLeido.UUID},
                        {Columna.PERIODO, oLeido.FechaTimbrado.Year}, {Columna.MES, oBal.GetMonthName(oLeido.FechaTimbrado)}, {Columna.MONEDA, oCfdi.Moneda},
                        {Columna.TIPO_DE_CAMBIO, oCfdi.TipoCambio}, {Columna.FORMA_PAGO, oCfdi.FormaPago}, {Columna.METODOPAGO, oCfdi.MetodoPago},
                        {Columna.VERSION, CLS_IoXMLBAL.cfdv3_3Comprobante.VERSION_33}, {"Cancelado", False}}
                    oRow(oPar.Key) = If(oPar.Value, DBNull.Value)
                Next

                ' gMaestra y gComprobante con sus partidas en una transacción; después los impuestos.
                Dim oMaestra As CLS_gMaestraInfo = CLS_IoXMLBAL.CreategMaestraObject(oRow)
                Dim iComprobante As Integer
                Using oTran As New CLS_SqlCommandWithTransaction(sConn)
                    oMaestra.ID = New CLS_gMaestraBAL().Save(oMaestra, Nothing, oTran)
                    iComprobante = New CLS_gComprobanteBAL().Save(CLS_IoXMLBAL.CreategComprobanteObject3_3(Nothing, sArchivo, oMaestra.ID), oTran)
                    oTran.CommitTransaction()
                End Using
                Dim lTraslados As List(Of Integer) = CLS_IoXMLBAL.ImpuestosTrasladosComprobante3_3(Nothing, sArchivo, oMaestra.ID).
                    Select(Function(t) New CLS_gTrasladosBAL().Save(t, sConn)).ToList()
                Dim lRetenciones As List(Of Integer) = CLS_IoXMLBAL.ImpuestosRetencionesComprobante(sArchivo, oMaestra.ID, CLS_IoXMLBAL.cfdv3_3Comprobante.VERSION_33).
                    Select(Function(r) New CLS_gRetencionesBAL().Save(r, sConn)).ToList()

                Console.WriteLine("{0}: UUID {1}; gMaestra {2}, gComprobanteENC {3}, gTraslados [{4}], gRetenciones [{5}]; subtotal {6:N2}, IVA {7:N2}, total {8:N2}",
                                  IO.Path.GetFileName(sArchivo), oMaestra.uuid, oMaestra.ID, iComprobante, String.Join(", ", lTraslados),
                                  String.Join(", ", lRetenciones), oMaestra.Subtotal, oMaestra.Iva, oMaestra.Total)
            Catch ex As Exception
                iRechazados += 1
                Console.WriteLine("{0}: {1}", IO.Path.GetFileName(sArchivo), ex.Message)
            End Try
        Next
        Return If(iRechazados = 0, 0, 2)
    End Function

End Module
