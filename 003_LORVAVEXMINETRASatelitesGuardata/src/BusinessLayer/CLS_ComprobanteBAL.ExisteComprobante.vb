' Locates existing vouchers, reshapes book detail rows and adjusts operation data for the
' CLS_ComprobanteBAL business class, mostly by delegating lookups to m_ComprobanteDAO. The two
' ExisteComprobante overloads choose a lookup by voucher version and write the found Id, or 0,
' back into the passed object, so callers read the result from both the return value and
' ComprobanteInfo.Id. GetBookDetailInfoAduanera expands comma-packed customs fields into one row
' per entry. GetOperationDataTable names its header table OperacionTable, the name AplicaAnticipos
' reads when it swaps pedimento values for PartIDs.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.ServiceModel
Namespace BusinessLayer

    Partial Public Class CLS_ComprobanteBAL

        ''' <summary>
        ''' Passes the operation type straight to the data layer; no mapping is done here.
        ''' </summary>
        Public Function GetCFDTypeByOperType(ByVal OperType As Integer) As Integer
            Return m_ComprobanteDAO.GetCFDTypeByOperType(OperType)
        End Function

        Private Function GeneraNombreArchivo(ComprobanteInfo As CLS_ComprobanteInfo, PrefijoRuta As String) As String
            Try
                '' Define el directorio donde se guardara el Archivo XML
                PrefijoRuta = PrefijoRuta + "\XML"

                ' Only the directory is returned, e.g. C:\Datos becomes C:\Datos\XML; no file name
                ' is appended.
                Return PrefijoRuta

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function ExisteComprobante(ComprobanteInfo As CLS_ComprobanteInfo, Optional ByVal Fechafacturacion As Date = Nothing) As Boolean
            Try
                Dim EncontroUUID As CLS_ComprobanteInfo = Nothing
                ' Versions 5.0 and 4.0 are matched only by UUID; every other version, including
                ' 3.3, goes through serie/folio plus the billing date.
                If ComprobanteInfo.Version = "5.0" OrElse ComprobanteInfo.Version = "4.0" Then
                    Dim mEncontroUUID As CLS_ComprobanteInfo = m_ComprobanteDAO.GetComprobanteByUUID(ComprobanteInfo)
                    EncontroUUID = mEncontroUUID
                Else
                    'esta es la consulta corregida que localizaba dos registros para un mismo uuid sin importar el credito 2.0
                    Dim mEncontroUUID As CLS_ComprobanteInfo = m_ComprobanteDAO.GetComprobanteBySerieFolio(ComprobanteInfo, Fechafacturacion)

                    EncontroUUID = mEncontroUUID
                    If Not EncontroUUID Is Nothing Then
                        ' When serie/folio finds a record whose UUID differs from the incoming
                        ' one, the result is replaced by a UUID lookup, which may come back
                        ' Nothing and so report no match.
                        If Not EncontroUUID.UUID = ComprobanteInfo.UUID Then
                            Dim mComprobanteInfo As CLS_ComprobanteInfo = m_ComprobanteDAO.GetComprobanteByUUID(ComprobanteInfo)
                            EncontroUUID = mComprobanteInfo
                        End If
                    End If
                End If
                If Not EncontroUUID Is Nothing Then
                    ' The found Id is written into the caller's object; on a miss it is reset to
                    ' 0, so an earlier Id does not survive the call.
                    ComprobanteInfo.Id = EncontroUUID.Id
                    Return True
                Else
                    ComprobanteInfo.Id = 0
                    Return False
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function ExisteComprobante(ComprobanteInfo As CLS_ComprobanteInfo, Book_Name As String) As Boolean
            Try
                Dim EncontroUUID As CLS_ComprobanteInfo = Nothing
                ' Unlike the date-based overload, 3.3 is also looked up by UUID here, both lookups
                ' are scoped to Book_Name, and there is no UUID cross-check after the serie/folio
                ' search.
                If ComprobanteInfo.Version = "5.0" OrElse ComprobanteInfo.Version = "4.0" OrElse ComprobanteInfo.Version = "3.3" Then
                    Dim mEncontroUUID As CLS_ComprobanteInfo = m_ComprobanteDAO.GetComprobanteByUUID(ComprobanteInfo, Book_Name)
                    EncontroUUID = mEncontroUUID
                Else

                    '' Se cambio esta linea, ya que esta volvio a traer los dos folios
                    Dim mEncontroUUID As CLS_ComprobanteInfo = m_ComprobanteDAO.GetComprobanteBySerieFolio(ComprobanteInfo, Book_Name)
                    EncontroUUID = mEncontroUUID
                End If
                If Not EncontroUUID Is Nothing Then
                    ComprobanteInfo.Id = EncontroUUID.Id
                    Return True
                Else
                    ComprobanteInfo.Id = 0
                    Return False
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function GetBookDetailInfoAduanera(ByVal dtBookDetail As DataTable) As DataTable
            Try
                '' Crea la estructura del Header
                Dim dtBookDetailInfo As New DataTable("BookDetailInfo")
                ' The output schema copies every source column except ScrapD_Name, so that column
                ' is not carried into the result.
                For Each dc As DataColumn In dtBookDetail.Columns
                    If dc.ColumnName = "ScrapD_Name" Then
                        Continue For
                    End If
                    dtBookDetailInfo.Columns.Add(dc.ColumnName, dc.DataType)
                Next

                Dim drBookDetailInfo As DataRow
                Dim sDecopar As Array
                Dim sCtaGastopar As Array
                Dim sPedNumeroPar As Array
                Dim i As Integer
                Dim contador As Integer = 0

                For Each drBookDetail As DataRow In dtBookDetail.Rows
                    contador += 1
                    ' This is the same row object as the source, so the CtdoOrden numbering and
                    ' the per-entry overwrites below also change the rows of dtBookDetail.
                    drBookDetailInfo = drBookDetail
                    drBookDetailInfo.Item("CtdoOrden") = contador
                    '' La cadena del aviso viene separada por comas
                    If String.IsNullOrEmpty(drBookDetailInfo.Item("ADUANA_Aviso").ToString.Trim) Then
                        ' Rows without an aviso are kept as they are, even if the other two fields
                        ' contain commas.
                        dtBookDetailInfo.ImportRow(drBookDetailInfo)
                        Continue For
                    End If
                    sDecopar = Split(drBookDetailInfo.Item("ADUANA_Aviso").ToString.Trim, ",")
                    sCtaGastopar = Split(drBookDetailInfo.Item("ADUANA_pedino").ToString.Trim, ",")
                    sPedNumeroPar = Split(drBookDetailInfo.Item("Pedimento").ToString.Trim, ",")
                    ' All three lists must have the same count; otherwise the row is left out of
                    ' the result, e.g. two avisos with three pedimentos.
                    If Not (sDecopar.Length = sCtaGastopar.Length) Or Not (sDecopar.Length = sPedNumeroPar.Length) Or Not (sCtaGastopar.Length = sPedNumeroPar.Length) Then
                        Continue For
                    Else
                        If sDecopar.Length > 1 Then
                            ' Example: avisos A1,A2 with pedinos P1,P2 and pedimentos X,Y give two
                            ' imported rows, (A1,P1,X) and (A2,P2,Y), both sharing the same
                            ' CtdoOrden.
                            For i = 0 To sDecopar.Length - 1 'sDecopar es el numero de avisos
                                drBookDetailInfo.Item("ADUANA_Aviso") = sDecopar.GetValue(i).ToString.Trim
                                drBookDetailInfo.Item("ADUANA_pedino") = sCtaGastopar.GetValue(i).ToString.Trim
                                drBookDetailInfo.Item("Pedimento") = sPedNumeroPar.GetValue(i).ToString.Trim
                                dtBookDetailInfo.ImportRow(drBookDetailInfo) 'aqui incrementa la tabla con los datos separados por comas
                            Next
                        Else 'agarra el original sin copiar nada
                            '' Copia el resto de valores
                            dtBookDetailInfo.ImportRow(drBookDetailInfo)
                        End If

                    End If
                Next

                GetBookDetailInfoAduanera = dtBookDetailInfo

            Catch ex As Exception
                ' Any failure is written to the console and rethrown as a new exception that
                ' carries only the message text.
                Dim sMensaje As String = String.Format("Error al obtener los detalles de Facturas extranjeras. {0}", ex.Message)
                Console.WriteLine(sMensaje)
                Throw New System.Exception(sMensaje)
            End Try
        End Function

        '' Funcion para obtener los datos de Temporales en Extranjeros y mostrar la informacion en el detalle del comprobante.
        Public Function GetOperationDataTable(ByVal BookId As Integer, ByVal OperationId As Integer) As DataTable
            Try
                ' Filters the book to TT vouchers whose folio equals OperationId; the id is
                ' formatted directly into the filter text.
                Dim BookDataset As CLS_BookDataset = New CLS_BookDataset(BookId, String.Format("Facturacion.CtdoTipoComprobante in ('TT') and Facturacion.CtdoFolio = {0}", OperationId))
                If Not BookDataset Is Nothing Then
                    If Not BookDataset.HeaderTable Is Nothing AndAlso BookDataset.HeaderTable.Rows.Count > 0 Then
                        ' Renamed so AplicaAnticipos can find it by name inside the book DataSet.
                        BookDataset.HeaderTable.TableName = "OperacionTable"
                        Return BookDataset.HeaderTable
                    End If
                End If
                ' No header table, no rows, or any exception all yield Nothing, so callers must
                ' check for it.
                Return Nothing
            Catch
                Return Nothing
            End Try
        End Function

        Private Function AplicaAnticipos(ByVal dsBook As DataSet) As DataSet
            Try
                ' If the helper returns Nothing, no query runs and the DataSet is returned
                ' untouched.
                Dim sTaux As String = (New CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName("DBA_PEDIMENTO_G1")
                If Not IsNothing(sTaux) Then
                    If dsBook.Tables("OperacionTable") IsNot Nothing AndAlso dsBook.Tables("OperacionTable").Rows.Count > 0 Then
                        ' Only the first row of OperacionTable is read and updated.
                        Dim aCampoPedimento = dsBook.Tables("OperacionTable")(0)(PedimentoField).ToString.Split(",")
                        Dim sCampoPedimento As String = String.Empty
                        For iIndex As Integer = 0 To aCampoPedimento.Length - 1
                            Dim sTmp As String = aCampoPedimento(iIndex).Replace("'", "''")
                            ' Builds a quoted IN list with single quotes doubled, e.g. A,B'C
                            ' becomes 'A','B''C'.
                            sCampoPedimento = String.Format("{0}{1}'{2}'", sCampoPedimento, IIf(sCampoPedimento = String.Empty, String.Empty, ","), sTmp)
                        Next
                        ' The helper's text is placed after the IN condition and before GROUP BY,
                        ' so it must be valid SQL at that point; the grouping returns each PartID
                        ' once.
                        Dim dtTmp As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT G3.PartID FROM [dbo].[DBA_PEDIMENTO_G1] G1 LEFT JOIN [dbo].[DBA_PEDIMENTO_G3] G3 ON G1.PedImpID = G3.PedImpID WHERE G3.PeiDescTasa IN ({1}) {0} GROUP BY G3.PartID", sTaux, sCampoPedimento), ConnectionString)
                        If Not IsDBNull(dtTmp) Then
                            Dim sPedimento As String = String.Empty
                            For Each drTmp As DataRow In dtTmp.Rows
                                sPedimento = String.Format("{0}{1}{2}", sPedimento, IIf(sPedimento = String.Empty, String.Empty, ","), drTmp("PartID"))
                            Next
                            If sPedimento <> String.Empty Then
                                ' The pedimento field is replaced by the comma-joined PartIDs;
                                ' when nothing matches, the original value stays.
                                dsBook.Tables("OperacionTable")(0)(PedimentoField) = sPedimento
                            End If
                        End If
                    End If
                End If
                AplicaAnticipos = dsBook
            Catch
                ' Any error returns the DataSet as received, and the caller gets no signal that
                ' the replacement was skipped.
                AplicaAnticipos = dsBook
            End Try
        End Function

    End Class

End Namespace
