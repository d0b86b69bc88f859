' Business-layer methods for gMaestra records. Almost every public member passes its arguments to
' fp or gMaestraDAL and returns the result. Most of them catch any failure and rethrow it as a new
' plain System.Exception that keeps only the message, sometimes with a Spanish prefix. Save
' chooses between update and insert by whether ID is positive. After an insert it can attach a
' file from disk and then updates the record again, so the attachment id is stored with it.
' CambiarTipoFecha resets a record's Mes and Año from one of its two dates, using GetMes for the
' month name. GetOrCreateResumenMensual builds the "Resumen Mensual" SQL report and its filter
' questions, and saves them.
Imports System.Data.SqlClient
Imports System.IO
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Guardata.Core.LogicLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace BusinessLayer
Partial Public Class CLS_gMaestraBAL

    Public Function GetDTbyAño(ByVal Anio As Integer, ByVal FieldName As CLS_gMaestraInfo.FieldNames) As DataTable
        Return gMaestraDAL.GetDTbyAño(Anio, FieldName)
    End Function


    ''' <summary>
    ''' Callers get a plain System.Exception carrying only the original message, so they cannot
    ''' catch by the original exception type or see the original stack trace. The same wrapping
    ''' pattern repeats in the methods below.
    ''' </summary>
    Public Overridable Function GetEntityObjects() As List(Of CLS_gMaestraInfo)
        Try
            Return fp.GetEntityObjects()
        Catch ex As System.Exception
            Throw New System.Exception(ex.Message)
        End Try
    End Function


    Public Function GetEntityObjectsByUUID(ByVal UUID As String) As CLS_gMaestraInfo
        Try
            Return fp.GetEntityObjectsByUUID(UUID)
        Catch ex As System.Exception
            Throw New System.Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Behaves the same as the plural GetEntityObjectsByUUID(UUID, conn) overload that follows;
    ''' both names call the same fp method.
    ''' </summary>
    Public Function GetEntityObjectByUUID(ByVal UUID As String, ByVal conn As String) As CLS_gMaestraInfo
        Try
            Return fp.GetEntityObjectsByUUID(UUID, conn)
        Catch ex As System.Exception
            Throw New System.Exception(ex.Message)
        End Try
    End Function
    Public Function GetEntityObjectsByUUID(ByVal UUID As String, ByVal conn As String) As CLS_gMaestraInfo
        Try
            Return fp.GetEntityObjectsByUUID(UUID, conn)
        Catch ex As System.Exception
            Throw New System.Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Has no Try block, so exceptions from the transactional lookup reach the caller with their
    ''' original type.
    ''' </summary>
    Public Function GetEntityObjectsByUUID(ByVal UUID As String, ByVal Transaction As CLS_SqlCommandWithTransaction) As CLS_gMaestraInfo

        Return fp.GetEntityObjectsByUUID(UUID, Transaction)


    End Function
    ''' <summary>
    ''' Origen defaults to one comma-separated string naming three origins, and it is passed through
    ''' unchanged. The FieldName overloads go to gMaestraDAL instead of fp.
    ''' </summary>
    Public Function GetEntityObjectsbyMesAño_MISATIX(ByVal Mes As String, ByVal Anio As Integer, ByVal IncludeXML As Boolean, ByVal FieldName As CLS_gMaestraInfo.FieldNames, Optional Origen As String = "Clientes,Proveedores,Recibos de Nómina") As List(Of CLS_gMaestraInfo)
        Try
            Return gMaestraDAL.GetEntityObjectsbyMesAño_MISATIX(Mes, Anio, IncludeXML, FieldName, Origen)
        Catch ex As System.Exception
            Throw New System.Exception(ex.Message)
        End Try
    End Function

    Public Function GetEntityObjectsByUUID(ByVal UUID As String, ByVal FieldName As CLS_gMaestraInfo.FieldNames) As CLS_gMaestraInfo
        Try
            Return gMaestraDAL.GetEntityObjectsByUUID(UUID, FieldName)
        Catch ex As System.Exception
            Throw New System.Exception(ex.Message)
        End Try
    End Function

    Public Function GetComprobanteId(ByVal UUID As String) As Integer
        Try
            Dim Id As Integer = gMaestraDAL.GetComprobanteId(UUID)
            Return Id
        Catch ex As System.Exception
            Throw New System.Exception(ex.Message)
        End Try
    End Function

    Public Function GetComprobanteStatus(ByVal UUID As String) As Boolean
        Try
            Dim Status As Boolean = gMaestraDAL.GetComprobanteStatus(UUID)
            Return Status
        Catch ex As System.Exception
            Throw New System.Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Has no Try block, so failures propagate unchanged.
    ''' </summary>
    Public Overridable Function GetEntityObjectsNoContablilizadas() As List(Of CLS_gMaestraInfo)
        Return fp.GetEntityObjectsNoContablilizadas()
    End Function

    Public Function GetEntityObjectsbyMesAñoDt(ByVal Mes As String, ByVal Anio As Integer) As DataTable
        Try
            Return fp.GetEntityObjectsbyMesAñoDt(Mes, Anio)
        Catch ex As System.Exception
            Throw New System.Exception(ex.Message)
        End Try
    End Function

    Public Function GetEntityObjectsbyMesAñoDt(ByVal Mes As String, ByVal Anio As Integer, ByVal FieldName As CLS_gMaestraInfo.FieldNames) As DataTable
        Try
            Return gMaestraDAL.GetEntityObjectsbyMesAñoDt(Mes, Anio, FieldName)
        Catch ex As System.Exception
            Throw New System.Exception(ex.Message)
        End Try
    End Function
    Public Overridable Function ExistComprobante(ByVal UUID As String) As Boolean
        Try
            ' Any id of zero or below counts as absent, so an unknown UUID is expected to yield 0
            ' rather than throw.
            Return GetComprobanteId(UUID) > 0
        Catch ex As System.Exception
            Throw New System.Exception(ex.Message)
        End Try
    End Function

    Public Overridable Function StatusComprobante(ByVal UUID As String) As Boolean
        Try
            Return GetComprobanteStatus(UUID)
        Catch ex As System.Exception
            Throw New System.Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' If gMaestraInfo is Nothing, no branch returns and the function yields the Integer default,
    ''' 0. A positive ID means an existing record, which is updated, and that ID is returned. An ID
    ''' of zero or below leads to an insert.
    ''' </summary>
    Public Overridable Function Save(ByVal gMaestraInfo As CLS_gMaestraInfo, ByVal FullFileNAme As String, ByVal Transaction As CLS_SqlCommandWithTransaction, ByVal conn As String) As Integer
        If Not gMaestraInfo Is Nothing Then
            If gMaestraInfo.ID > 0 Then
                If Transaction Is Nothing Then
                    fp.Update(gMaestraInfo, conn)
                Else
                    fp.Update(gMaestraInfo, Transaction)
                End If
                Return gMaestraInfo.ID
            Else
                Dim IdRef As Integer = 0
                If Transaction Is Nothing Then
                    IdRef = fp.Insert(gMaestraInfo, conn)
                Else
                    ' The return value of the transactional Insert is ignored here. IdRef is read
                    ' back from gMaestraInfo.ID, so that call must have set the ID on the object
                    ' for IdRef to be nonzero.
                    fp.Insert(gMaestraInfo, Transaction)
                    IdRef = gMaestraInfo.ID
                End If
                gMaestraInfo.ID = IdRef

                ' The attachment is tried only when a path is given, and either the insert
                ' produced a positive id or a transaction is in use. Under a transaction it goes
                ' ahead even when IdRef is 0.
                If Not String.IsNullOrEmpty(FullFileNAme) AndAlso (IdRef > 0 Or Transaction IsNot Nothing) Then
                    If System.IO.File.Exists(FullFileNAme.Replace("@", "A")) Then
                        ' The attachment is saved with its own connection string from CONFIG and
                        ' is not given conn or Transaction.
                        Dim oFileAttach As New CoreFoundation.eBook.BusinessLayer.CLS_FileAttach With {.ConnectionString = CONFIG.SystemConnectionString}
                        Dim oFile As New CoreFoundation.eBook.EntityObjects.CLS_FileAttachInfo
                        oFile.AttachDate = Now.Date
                        oFile.IdSec = IdRef
                        oFile.ProgramSec = "gMaestra"
                        ' Keeps the text after the last backslash. A path without any backslash
                        ' keeps the whole string.
                        oFile.FileName = FullFileNAme.Split("\"c).Last.Replace("@", "A")
                        oFile.FileData = File.ReadAllBytes(FullFileNAme.Replace("@", "A"))
                        oFile.ContentType = "True"
                        Dim idattach As Integer = oFileAttach.Save(oFile)
                        ' IdPDF changes only when the attachment save returns a positive id;
                        ' otherwise it keeps whatever value it had.
                        If idattach > 0 Then
                            gMaestraInfo.IdPDF = idattach
                        End If
                    End If

                End If
                ' This second update stores IdPDF, which did not exist when the insert ran. It
                ' happens even when no file was attached.
                If Transaction Is Nothing Then
                    fp.Update(gMaestraInfo, conn)
                Else
                    fp.Update(gMaestraInfo, Transaction)
                End If
                Return IdRef

            End If
        End If
    End Function


    ''' <summary>
    ''' Same flow as the overload above, but without a connection string. Here the transactional
    ''' Insert's return value is used directly as the new id.
    ''' </summary>
    Public Overridable Function Save(ByVal gMaestraInfo As CLS_gMaestraInfo, ByVal FullFileNAme As String, ByVal Transaction As CLS_SqlCommandWithTransaction) As Integer
        If Not gMaestraInfo Is Nothing Then
            If gMaestraInfo.ID > 0 Then
                If Transaction Is Nothing Then
                    fp.Update(gMaestraInfo)
                Else
                    fp.Update(gMaestraInfo, Transaction)
                End If
                Return gMaestraInfo.ID
            Else
                Dim IdRef As Integer = 0
                If Transaction Is Nothing Then
                    IdRef = fp.Insert(gMaestraInfo)
                Else
                    IdRef = fp.Insert(gMaestraInfo, Transaction)
                End If
                gMaestraInfo.ID = IdRef

                ' The same "@" to "A" path handling and attachment rules as in the conn overload
                ' apply here.
                If Not String.IsNullOrEmpty(FullFileNAme) AndAlso (IdRef > 0 Or Transaction IsNot Nothing) Then
                    If System.IO.File.Exists(FullFileNAme.Replace("@", "A")) Then
                        Dim oFileAttach As New CoreFoundation.eBook.BusinessLayer.CLS_FileAttach With {.ConnectionString = CONFIG.SystemConnectionString}
                        Dim oFile As New CoreFoundation.eBook.EntityObjects.CLS_FileAttachInfo
                        oFile.AttachDate = Now.Date
                        oFile.IdSec = IdRef
                        oFile.ProgramSec = "gMaestra"
                        oFile.FileName = FullFileNAme.Split("\"c).Last.Replace("@", "A")
                        oFile.FileData = File.ReadAllBytes(FullFileNAme.Replace("@", "A"))
                        oFile.ContentType = "True"
                        Dim idattach As Integer = oFileAttach.Save(oFile)
                        If idattach > 0 Then
                            gMaestraInfo.IdPDF = idattach
                        End If
                    End If

                End If
                ' A second update after the insert, which stores IdPDF when an attachment was
                ' saved.
                If Transaction Is Nothing Then
                    fp.Update(gMaestraInfo)
                Else
                    fp.Update(gMaestraInfo, Transaction)
                End If
                Return IdRef
            End If
        End If
    End Function

    Public Function UpdateIdAgrupaciones(ByVal newIdAgrupacion As Integer, oldIdAgrupacion As Integer, transaction As CLS_SqlCommandWithTransaction) As Integer
        Try
            ' Passes gMaestraDAL.BookName as the book. The transaction is handed on, so the
            ' regrouping commits or rolls back with the caller's other work.
            Return gMaestraDAL.UpdateIdAgrupaciones(gMaestraDAL.BookName, newIdAgrupacion, oldIdAgrupacion, transaction)
        Catch ex As System.Exception
            Throw New System.Exception(String.Format("No fue posibloe actualizar la Agrupación de las facturas.{0}", ex.Message))
        End Try
    End Function

    Public Function ExistenFacturas(ByVal IdAgrupacion As Integer) As Boolean
        Try
            ' Failures are rethrown with a Spanish prefix and the original message appended.
            Return gMaestraDAL.ExistenFacturas(IdAgrupacion)
        Catch ex As System.Exception
            Throw New System.Exception(String.Format("Error al buscar las facturas asociadas a la póliza.{0}", ex.Message))
        End Try


    End Function

    Public Overridable Function Delete(ByVal Id As Integer) As Integer

        Try
            Return fp.Delete(Id)
        Catch ex As System.Exception
            Throw New System.Exception(ex.Message)
        End Try
    End Function

    Public Overridable Sub AltergMaestra()
        Try
            fp.AltergMaestra()
        Catch ex As System.Exception
            ' Throw ex rethrows the same exception object but restarts its stack trace at this
            ' line.
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Neither this method nor DesmarcarPoliza catches anything, so their exceptions reach the
    ''' caller unchanged.
    ''' </summary>
    Public Function DownloadXml(ByVal XML As String) As String
        Return fp.DownloadXml(XML)
    End Function

    Public Overridable Function DesmarcarPoliza(ByVal Ids As List(Of String)) As Boolean
        Return fp.DesmarcarPoliza(Ids)
    End Function

    Public Function CambiarTipoFecha(ByVal gMaestraInfo As CLS_gMaestraInfo, ByVal TipoFecha As String) As Boolean
        Try
            ' Case-sensitive exact match. In this branch the record is updated only when its ID is
            ' positive. Otherwise control skips to the final Return False, and nothing is written.
            If String.Equals(TipoFecha, "Fecha de timbrado") Then
                If gMaestraInfo.ID > 0 Then
                    ' FechaTimbrado goes through Convert.ToDateTime. A value that cannot be
                    ' converted throws, and the exception is rewrapped below.
                    gMaestraInfo.Mes = GetMes(Convert.ToDateTime(gMaestraInfo.FechaTimbrado))
                    gMaestraInfo.Año = Convert.ToDateTime(gMaestraInfo.FechaTimbrado).Year
                    gMaestraDAL.Update(gMaestraInfo)
                    Return True
                End If
            ElseIf Not String.IsNullOrEmpty(TipoFecha) Then
                gMaestraInfo.Mes = GetMes(gMaestraInfo.FechaFacturacion)
                gMaestraInfo.Año = gMaestraInfo.FechaFacturacion.Year
                gMaestraDAL.Update(gMaestraInfo)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw New System.Exception(String.Format("No fue posible Actualizar la información de la facturar.{0}", ex.Message))
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Maps a month number to its Spanish name. DateTime.Month is always 1 to 12, so the empty
    ''' default is never returned.
    ''' </summary>
    Private Function GetMes(ByVal fecha As DateTime) As String
        Dim sMes As String = String.Empty
        Select Case fecha.Month
            Case 1
                sMes = "Enero"
            Case 2
                sMes = "Febrero"
            Case 3
                sMes = "Marzo"
            Case 4
                sMes = "Abril"
            Case 5
                sMes = "Mayo"
            Case 6
                sMes = "Junio"
            Case 7
                sMes = "Julio"
            Case 8
                sMes = "Agosto"
            Case 9
                sMes = "Septiembre"
            Case 10
                sMes = "Octubre"
            Case 11
                sMes = "Noviembre"
            Case 12
                sMes = "Diciembre"
        End Select
        Return sMes
    End Function


    Public Overridable Function GetOrCreateResumenMensual() As Integer
        Dim Id As Integer = 0
        ' The report SQL comes from the gMaestraPolizasSelect template. Each "gMaestraView" in it
        ' is replaced by the header table name resolved for "gMaestra".
        Dim MaestraHt As String = New CLS_MAESTRA().GetHeaderTableName("gMaestra")
        Dim ReportSQLStatement As String = CLS_SistemaBAL.gMaestraPolizasSelect.Replace("gMaestraView", MaestraHt)
        Dim oReportBLL As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
        ' An existing report named "Resumen Mensual" is reused. If none is found, or its Id is not
        ' positive, a new one is built. Either way, its name, description, type and SQL are
        ' overwritten below.
        Dim oReportInfo As CoreFoundation.eBook.EntityObjects.CLS_ReportInfo = oReportBLL.GetReport("Resumen Mensual")
        If oReportInfo Is Nothing OrElse oReportInfo.Id <= 0 Then
            oReportInfo = New CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
        End If
        With oReportInfo
            .Name = "Resumen Mensual"
            .Description = "Clientes - Proveedores - Recibos de Nómina"
            .ReportType = eBook.EntityObjects.CLS_ReportInfo.eReportType.Sql
            .SQLStatement = ReportSQLStatement
        End With

        ' Five questions are added in the order Mes, Año, Sel, OrigenBDD, Origen. The Sel question
        ' has an empty prompt. OrigenBDD is a drop-down, and Origen uses the Origen field type.
        Dim oReportParameters As New List(Of CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo)
        Dim oMes As New CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
        With oMes
            .FilterName = "Mes"
            .FilterPrompt = "Mes"
            .FieldType = CoreFoundation.eBook.EntityObjects.CLS_ReportInfo.eReportFieldType.StringType
            .CompareOperator = CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo.eCompareOperator.Equal
            oReportParameters.Add(oMes)
        End With
        Dim oAño As New CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
        With oAño
            .FilterName = "Año"
            .FilterPrompt = "Año"
            .FieldType = CoreFoundation.eBook.EntityObjects.CLS_ReportInfo.eReportFieldType.StringType
            .CompareOperator = CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo.eCompareOperator.Equal
            oReportParameters.Add(oAño)
        End With
        Dim oSel As New CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
        With oSel
            .FilterName = "Sel"
            .FilterPrompt = ""
            .FieldType = CoreFoundation.eBook.EntityObjects.CLS_ReportInfo.eReportFieldType.StringType
            .CompareOperator = CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo.eCompareOperator.Equal
            oReportParameters.Add(oSel)
        End With
        Dim oOrigenBDD As New CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
        With oOrigenBDD
            .FilterName = "OrigenBDD"
            .FilterPrompt = "Base de Datos origen"
            .FieldType = CoreFoundation.eBook.EntityObjects.CLS_ReportInfo.eReportFieldType.DropDownList
            .CompareOperator = CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo.eCompareOperator.Equal
            oReportParameters.Add(oOrigenBDD)
        End With
        Dim oOrigen As New CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
        With oOrigen
            .FilterName = "Origen"
            .FilterPrompt = "Origen"
            .FieldType = CoreFoundation.eBook.EntityObjects.CLS_ReportInfo.eReportFieldType.Origen
            .CompareOperator = CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo.eCompareOperator.Equal
            oReportParameters.Add(oOrigen)
        End With
        ' The report and its questions are saved only when ActualizarPorChk is true. When it is
        ' false, nothing is written and the existing Id is reported.
        If oReportInfo.ActualizarPorChk Then
            Id = oReportBLL.Save(oReportInfo, oReportParameters)
        End If
        ' A positive Id on the report object takes priority. Otherwise the method keeps the value
        ' returned by Save, or 0 when no save ran.
        If oReportInfo.Id > 0 Then
            Id = oReportInfo.Id
        Else
            Id = Id
        End If
        oReportInfo = Nothing
        Return Id
    End Function

End Class
End Namespace
