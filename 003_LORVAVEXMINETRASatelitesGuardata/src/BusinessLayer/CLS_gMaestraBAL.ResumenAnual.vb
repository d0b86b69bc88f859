' Defines and stores report definitions, and runs the summary queries those reports describe. Each
' GetOrCreate method follows the same steps. It builds SQL text from a resource template, a
' gMaestraDAL generator or a StringBuilder, and looks up an existing report by name through
' CLS_ReportBAL, creating a new CLS_ReportInfo when none is found. It then fills in the name,
' description, type and SQL, attaches a list of filter questions, saves only when ActualizarPorChk
' is set, and returns the report id. The Get methods pass a Hashtable of named parameters, always
' including the current user's initials from gUsuario, to a stored procedure on
' CONFIG.SystemConnectionString and return the resulting DataTable. The remaining methods forward
' directly to fp or gMaestraDAL.
Imports System.Text
Imports System.Windows.Forms
Imports MinetraLogic.CRE.Global
Imports MinetraLogic.CRE.Global.CLS_MinetraClient
Imports CFDLib
Imports eFacturasCore
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_gMaestraBAL
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer.CLS_gMaestraDAL
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.Global.CLS_Global
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.Properties
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.ReportesResources
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.Resources
Imports LORVAVEX.PROCNASA.CLS_GLOBAL
Imports LORVAVEX.PROCNASA.GLOBAL
Namespace BusinessLayer
Partial Public Class CLS_gMaestraBAL

    ''' <summary>
    ''' Registers the yearly summary report and returns its id. The result is the report's Id when
    ''' positive, otherwise whatever ReportBAL.Save returned. A report that is new and not saved
    ''' yields 0.
    ''' </summary>
    Public Overridable Function GetOrCreateResumenAnual() As Integer
        Dim SqlText As String
        Dim intReturn As Integer = 0
        SqlText = gMaestraResources.ResumenAnualSQL
        ' The placeholder token in the resource SQL is replaced with the real header table name
        ' before the text is stored. Without this step the saved statement would still contain the
        ' token.
        SqlText = SqlText.Replace(gMaestraResources.Campo_Before_Header, New CLS_MAESTRA().GetHeaderTableName(gMaestraResources.MaestraHeader_Alias))
        Dim ReportBAL As New CLS_ReportBAL
        ' The lookup key is the same resource value later written to .Name, so each call finds the
        ' report the previous call saved.
        Dim Report As CLS_ReportInfo = ReportBAL.GetReport($"{gMaestraResources.ResumenAnual_NombreReporte}")
        ' A report returned with an Id of zero or less is treated as absent and replaced by a
        ' fresh instance. Every property below is then written onto that new object.
        If Report Is Nothing OrElse Report.Id <= 0 Then Report = New CLS_ReportInfo
        With Report
            .Name = $"{gMaestraResources.ResumenAnual_NombreReporte}"
            .Description = $"{gMaestraResources.Resumen_Description}"
            .ReportType = 1
            .SQLStatement = SqlText
            'Procesar paràmetros
            Dim ReportQuestions As New List(Of CLS_ReportQuestionInfo)
            ' Year filter: an integer answer matched with equality against the year field, using
            ' the same resource key that GetResumenAnual passes to its stored procedure.
            Dim ReportQuestionAnio As New CLS_ReportQuestionInfo
            With ReportQuestionAnio
                .FilterName = gMaestraResources.Anio_IField_Date
                .FilterPrompt = gMaestraResources.PromptSeleccionarAnio
                .FieldType = CLS_ReportQuestionInfo.eFieldType.NumberInteger
                .CompareOperator = CLS_ReportQuestionInfo.eCompareOperator.Igual_A
                ReportQuestions.Add(ReportQuestionAnio)
            End With
            Dim ReportQuestionOrigen As New CLS_ReportQuestionInfo
            With ReportQuestionOrigen
                .FilterName = gSatelite_MaestraResources.Origen_IField_Text
                .FilterPrompt = gSatelite_MaestraResources.Origen_Prompt
                .FieldType = CLS_ReportQuestionInfo.eFieldType.Texto
                .CompareOperator = CLS_ReportQuestionInfo.eCompareOperator.Igual_A
                ReportQuestions.Add(ReportQuestionOrigen)
            End With
            ' User filter on the same user field that GetResumenAnual fills with the current
            ' user's initials.
            Dim ReportQuestionUsuario As New CLS_ReportQuestionInfo
            With ReportQuestionUsuario
                .FilterName = gMaestraResources.Usuario_IField_Text
                .FilterPrompt = gMaestraResources.PromptUsuario
                .FieldType = CLS_ReportQuestionInfo.eFieldType.Texto
                .CompareOperator = CLS_ReportQuestionInfo.eCompareOperator.Igual_A
                ReportQuestions.Add(ReportQuestionUsuario)
            End With
            ' Saving depends on the flag already held by the report object. This method never sets
            ' it, so for a newly constructed CLS_ReportInfo the outcome depends on that class's
            ' initial value.
            If .ActualizarPorChk Then
                intReturn = ReportBAL.Save(Report, ReportQuestions)
            End If
            ' The stored Id takes precedence over Save's return value. For example, an existing
            ' report with Id 42 returns 42; a new report whose Id stays 0 returns Save's value, or
            ' 0 when no save ran.
            If .Id > 0 Then
                intReturn = .Id
            Else
                intReturn = intReturn
            End If
        End With

        Return intReturn
    End Function
    ''' <summary>
    ''' Registers the monthly cancelled-documents report. It has the same structure as the yearly
    ''' one but adds a month question, so the filters run in the order year, month, origin, user.
    ''' </summary>
    Public Overridable Function GetOrCreateResumenMensualCancelados() As Integer
        Dim SqlText As String
        Dim intReturn As Integer = 0
        Dim BookHeader As String = New CLS_MAESTRA().GetHeaderTableName(gMaestraResources.MaestraHeader_Alias)
        ' The SQL resource is stored exactly as loaded, with no header table substitution applied.
        SqlText = gMaestraResources.ResumenMensualCancelados
        Dim ReportBAL As New CLS_ReportBAL
        Dim Report As CLS_ReportInfo = ReportBAL.GetReport(gMaestraResources.ResumenMensualCanceladoReportName)
        If Report Is Nothing OrElse Report.Id <= 0 Then Report = New CLS_ReportInfo
        With Report
            .Name = gMaestraResources.ResumenMensualCanceladoReportName
            .Description = My.Resources.c_ResumenMensualCanceladoReportDescription
            .ReportType = 1
            .SQLStatement = SqlText
            'Procesar paràmetros
            Dim ReportQuestions As New List(Of CLS_ReportQuestionInfo)
            Dim ReportQuestionAnio As New CLS_ReportQuestionInfo
            With ReportQuestionAnio
                .FilterName = gMaestraResources.Anio_IField_Date
                .FilterPrompt = gMaestraResources.PromptSeleccionarAnio
                .FieldType = CLS_ReportQuestionInfo.eFieldType.NumberInteger
                .CompareOperator = CLS_ReportQuestionInfo.eCompareOperator.Igual_A
                ReportQuestions.Add(ReportQuestionAnio)
            End With
            ' Month filter: an integer compared with equality. It uses the same month field key
            ' that GetResumenMensualCancelados sends to its stored procedure.
            Dim ReportQuestionMes As New CLS_ReportQuestionInfo
            With ReportQuestionMes
                .FilterName = gSatelite_MaestraResources.Mes_IField_Date
                .FilterPrompt = gSatelite_MaestraResources.Mes_Question_Prompt
                .FieldType = CLS_ReportQuestionInfo.eFieldType.NumberInteger
                .CompareOperator = CLS_ReportQuestionInfo.eCompareOperator.Igual_A

                ReportQuestions.Add(ReportQuestionMes)
            End With
            Dim ReportQuestionOrigen As New CLS_ReportQuestionInfo
            With ReportQuestionOrigen
                .FilterName = gSatelite_MaestraResources.Origen_IField_Text
                .FilterPrompt = gSatelite_MaestraResources.Origen_Prompt
                .FieldType = CLS_ReportQuestionInfo.eFieldType.Texto
                .CompareOperator = CLS_ReportQuestionInfo.eCompareOperator.Igual_A
                ReportQuestions.Add(ReportQuestionOrigen)
            End With
            Dim ReportQuestionUsuario As New CLS_ReportQuestionInfo
            With ReportQuestionUsuario
                .FilterName = gMaestraResources.Usuario_IField_Text
                .FilterPrompt = gMaestraResources.PromptUsuario
                .FieldType = CLS_ReportQuestionInfo.eFieldType.Texto
                .CompareOperator = CLS_ReportQuestionInfo.eCompareOperator.Igual_A
                ReportQuestions.Add(ReportQuestionUsuario)
            End With
            If .ActualizarPorChk Then
                intReturn = ReportBAL.Save(Report, ReportQuestions)
            End If
            If .Id > 0 Then
                intReturn = .Id
            Else
                intReturn = intReturn
            End If
        End With

        Return intReturn
    End Function
    ''' <summary>
    ''' Forwards paging and date-range arguments unchanged to fp. Any exception is rethrown as a
    ''' plain Exception carrying only the original message, so callers cannot catch the original
    ''' exception type.
    ''' </summary>
    Public Function Comprobantes_Sat_Paginado(Numero_pagina As String, TamañoPagina As String, Count As Integer, Fecha_inicial As Date, fecha_final As Date, origen As String) As DataTable
        Try
            Dim response As DataTable
            response = fp.Comprobantes_Sat_Paginado(Numero_pagina, TamañoPagina, Count, Fecha_inicial, fecha_final, origen)
            Return response

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the yearly summary stored procedure. The parameter keys are the same resource values
    ''' used as filter names in GetOrCreateResumenAnual. Unlike the monthly methods, Origen is
    ''' passed through unchanged even when empty. Hashtable.Add throws if two resource keys resolve
    ''' to the same string.
    ''' </summary>
    Public Function GetResumenAnual(Anio As Integer, Origen As String) As DataTable
        Dim Params As New Hashtable
        Params.Add(gMaestraResources.Anio_IField_Date, Anio)
        Params.Add(gSatelite_MaestraResources.Origen_IField_Text, Origen)
        ' Results are scoped to the signed-in user through their initials, so gUsuario must be set
        ' before this call.
        Params.Add(gMaestraResources.Usuario_IField_Text, gUsuario.Iniciales)
        Return DataAccess.SqlHelper.GetTableFromStoredProcedure(gMaestraResources.sp_GetDataResumenAnual, Params, CONFIG.SystemConnectionString)
    End Function
    ''' <summary>
    ''' Runs the monthly summary stored procedure. A null or empty Origen falls back to the export
    ''' origin value before the parameters are built.
    ''' </summary>
    Public Overridable Function GetResumenMensual(Anio As Integer, Mes As Integer, MostrarCancelados As Boolean, Origen As String) As DataTable
        If String.IsNullOrEmpty(Origen) Then Origen = gSatelite_MaestraResources.Origen_Value_Exportacion
        Dim Params As New Hashtable
        Params.Add(gMaestraResources.Anio_IField_Date, Anio)
        Params.Add(gSatelite_MaestraResources.Mes_IField_Date, Mes)
        ' IIf returns an Object holding 1 for True and 0 for False. Checking the option yields 1;
        ' leaving it unchecked yields 0.
        Params.Add(gSatelite_MaestraResources.MostrarCancelados_formParam, IIf(MostrarCancelados, 1, 0))
        Params.Add(gSatelite_MaestraResources.Origen_IField_Text, Origen)
        Params.Add(gMaestraResources.Usuario_IField_Text, gUsuario.Iniciales)
        Return DataAccess.SqlHelper.GetTableFromStoredProcedure(gMaestraResources.sp_GetDataResumenMensual, Params, CONFIG.SystemConnectionString, 9999)
    End Function
    ''' <summary>
    ''' Same parameter set as GetResumenMensual minus the cancelled flag, with the same empty-Origen
    ''' fallback. The procedure name is not fixed: it comes from the resource format string with
    ''' NombreReporte substituted into its placeholder, so the caller's report name decides which
    ''' procedure runs.
    ''' </summary>
    Public Overridable Function GetResumenMensualCancelados(Anio As Integer, Mes As Integer, Origen As String, NombreReporte As String) As DataTable
        If String.IsNullOrEmpty(Origen) Then Origen = gSatelite_MaestraResources.Origen_Value_Exportacion
        Dim Params As New Hashtable
        Params.Add(gMaestraResources.Anio_IField_Date, Anio)
        Params.Add(gSatelite_MaestraResources.Mes_IField_Date, Mes)
        Params.Add(gSatelite_MaestraResources.Origen_IField_Text, Origen)
        Params.Add(gMaestraResources.Usuario_IField_Text, gUsuario.Iniciales)

        Return DataAccess.SqlHelper.GetTableFromStoredProcedure(String.Format(gMaestraResources.ResumenMensualCancelados_sp, NombreReporte), Params, CONFIG.SystemConnectionString)
    End Function


    ''' <summary>
    ''' Registers the unpaid related-documents report for clients or suppliers. The SQL is assembled
    ''' here from resource field names rather than taken from the DAL. The returned id follows the
    ''' same Id-first rule as the other GetOrCreate methods.
    ''' </summary>
    Public Function GetOrCreateGetGenericPayments(Satellite As Integer) As Integer
        Dim SqlText As String
        Dim intReturn As Integer = 0
        Dim Maestra As New CLS_MAESTRA()
        ' Column list for the main record. Some names carry the m or hm alias and others are
        ' unqualified, so the unqualified ones must resolve unambiguously in the final query.
        Dim _Campos_Maestra As String = $"m.{gSatelite_MaestraResources.RFCEmisor_IField_Text}, m.{gMaestraResources.RFCReceptor_IField_Text},m.{gMaestraResources.Serie_IField_Text}, {gMaestraResources.Folio_IField_Text}, {gMaestraResources.Fecha_IField_Date},{gMaestraResources.Total_IField_Numeric}, hm.{gMaestraResources.UUID_IField_Text},m.{gSatelite_MaestraResources.Origen_IField_Text}"
        Dim sbQuery As New StringBuilder($"SELECT {_Campos_Maestra} ")
        sbQuery.AppendLine()
        sbQuery.AppendLine($", hpl.{gSatelite_MaestraResources.FechaPagoComplemento_IField_Date} FechaPago, a.{gSatelite_Asociation_MaestraPagosResources.TipoCambioPagado_IField_Numeric} ")
        ' Literal columns give every row fixed values under these names; the PagosPago_ID column
        ' is taken from m.ID.
        sbQuery.AppendLine($",0 Maestra_ID, m.ID PagosPago_ID,  ")
        sbQuery.AppendLine($"'Pago recibido' tipo_comprobante, 'I' Tipo_dr,  ")
        sbQuery.AppendLine($"0 Maestr., 0 Get, a.ID, {gAsociationResources.ImportePagado_IField_Numeric},  ")
        sbQuery.AppendLine($"f.{gSatelite_Asociation_MaestraPagosResources.TipoDeCambio_IField_Text} F_TipoCambio, m.{gSatelite_Asociation_MaestraPagosResources.FechaTipoCambio_IField_date} ")
        sbQuery.AppendLine($",m.Satellite Satellite_id, 'DRNP' SatelliteClavePADRE, m.FechaCancelacion, bt.ClaveComprobante ")
        sbQuery.AppendLine($"f.{gSatelite_Asociation_MaestraPagosResources.TipoDeCambio_IField_Text} F_TipoCambio, m.{gSatelite_Asociation_MaestraPagosResources.FechaTipoCambio_IField_date} ")
        sbQuery.AppendLine($",'' Facturacion_PUE_RelacionPadreHijo, m.CostCenter_id, m.CostCenterClave,m.CostCenter,m.Project_id, m.ProjectClave, m.Project  ")
        sbQuery.AppendLine($",m.Branch_id, m.BranchName BranchClave, m.Branch, mm.Total  ")

        SqlText = sbQuery.ToString
        Dim ReportBAL As New CLS_ReportBAL
        ' Any Satellite value other than Guardata_Clientes is treated as suppliers. For example,
        ' passing Guardata_Proveedores or any unrelated number both select the suppliers report
        ' name.
        Dim strReportName As String = If(Satellite = gSatelliteType.Guardata_Clientes, gMaestraResources.DRsNoPagadosClientes_Name, gMaestraResources.DRsNoPagadosProveedores_Name)

        Dim Report As CLS_ReportInfo = ReportBAL.GetReport(strReportName)

        If Report Is Nothing OrElse Report.Id <= 0 Then Report = New CLS_ReportInfo
        With Report
            .Name = strReportName
            .Description = $"Lista los documentos relacionados que no han sido pagados de {If(Satellite = gSatelliteType.Guardata_Clientes, "Clientes", "Proveedores")}"
            .ReportType = 1
            .SQLStatement = SqlText

            Dim ReportQuestions As New List(Of CLS_ReportQuestionInfo)
            ' A single satellite filter, marked optional, so the report can run without an answer.
            Dim ReportQuestionOrigen As New CLS_ReportQuestionInfo
            With ReportQuestionOrigen
                .FilterName = gSatelite_MaestraResources.Satellite_Param
                .FilterPrompt = gSatelite_MaestraResources.Satellite_Prompt
                .FieldType = CLS_ReportQuestionInfo.eFieldType.Texto
                .CompareOperator = CLS_ReportQuestionInfo.eCompareOperator.Igual_A
                .Obligatorio = False
                ReportQuestions.Add(ReportQuestionOrigen)
            End With

            ' The flag is cleared on the object before Save, so the definition handed to Save
            ' carries False.
            If .ActualizarPorChk Then
                .ActualizarPorChk = False
                intReturn = ReportBAL.Save(Report, ReportQuestions)
            End If
            If .Id > 0 Then
                intReturn = .Id
            End If
        End With

        Return intReturn
    End Function

    ''' <summary>
    ''' Registers the duplicate-receipts report. The SQL comes from gMaestraDAL, built from the
    ''' three field-name sets, and the report name and description suffix are chosen by Satellite,
    ''' with clients and everything else treated as suppliers.
    ''' </summary>
    Public Function GetOrCreateGetGenericRecibosDuplicados(Satellite As Integer, FieldsMaestra As CLS_gMaestraInfo.FieldNames, _
                                                           FieldsComprobante As CLS_gComprobanteInfo.FieldNames, _
                                                           FieldsRecibo As CLS_ReciboInfo.FieldNames) As Integer
        Dim SqlText As String
        Dim intReturn As Integer = 0
        Dim Maestra As New CLS_MAESTRA()
        SqlText = gMaestraDAL.GetRecibosDuplicados(Satellite, FieldsMaestra, FieldsComprobante, FieldsRecibo)

        Dim ReportBAL As New CLS_ReportBAL
        Dim strReportName As String = If(Satellite = gSatelliteType.Guardata_Clientes, gMaestraResources.RecibosDuplicadosClientes_Name, gMaestraResources.RecibosDuplicadosProveedores_Name)

        Dim Report As CLS_ReportInfo = ReportBAL.GetReport(strReportName)

        If Report Is Nothing OrElse Report.Id <= 0 Then Report = New CLS_ReportInfo
        With Report
            .Name = strReportName
            .Description = $"{gMaestraResources.ListaRecibosDuplicados}{If(Satellite = gSatelliteType.Guardata_Clientes, "Clientes", "Proveedores")}"
            .ReportType = 1
            .SQLStatement = SqlText
            'Procesar paràmetros
            Dim ReportQuestions As New List(Of CLS_ReportQuestionInfo)

            ' The two required date questions below share the acceptance-date field, one with
            ' greater-or-equal and one with less-or-equal. A receipt accepted on day D is included
            ' when start ≤ D ≤ end, including both end days.
            Dim ReportQuestionAceptada As New CLS_ReportQuestionInfo
            With ReportQuestionAceptada
                .FilterName = gReciboResources.Recibo_FechaAceptado_Field
                .FilterPrompt = gMaestraResources.FechaAceptadoInicial
                .FieldType = CLS_ReportQuestionInfo.eFieldType.Date
                .CompareOperator = CLS_ReportQuestionInfo.eCompareOperator.Mayor_Que_Or_Igual_A
                .Obligatorio = True
                ReportQuestions.Add(ReportQuestionAceptada)
            End With
            Dim ReportQuestionAceptada_End As New CLS_ReportQuestionInfo
            With ReportQuestionAceptada_End
                .FilterName = gReciboResources.Recibo_FechaAceptado_Field
                .FilterPrompt = gMaestraResources.FechaAceptadoFinal
                .FieldType = CLS_ReportQuestionInfo.eFieldType.Date
                .CompareOperator = CLS_ReportQuestionInfo.eCompareOperator.Menor_Que_Or_Igual_A
                .Obligatorio = True
                ReportQuestions.Add(ReportQuestionAceptada_End)
            End With

            ' Saving depends on the flag already held by the report object, as in the yearly
            ' summary method.
            If .ActualizarPorChk Then
                intReturn = ReportBAL.Save(Report, ReportQuestions)
            End If
            If .Id > 0 Then
                intReturn = .Id
            End If
        End With

        Return intReturn
    End Function
    ''' <summary>
    ''' Registers the payroll export report. The SQL comes from gMaestraDAL.GetNominaExcel, and the
    ''' report name is chosen by Satellite, with clients and everything else treated as suppliers.
    ''' </summary>
    Public Function GetOrCreateGetGenericGetNominaExcel(Satellite As Integer, FieldsMaestra As CLS_gMaestraInfo.FieldNames, _
                                                           FieldsComprobante As CLS_gComprobanteInfo.FieldNames, _
                                                           FieldsRecibo As CLS_ReciboInfo.FieldNames) As Integer
        Dim SqlText As String
        Dim intReturn As Integer = 0
        Dim Maestra As New CLS_MAESTRA()
        SqlText = gMaestraDAL.GetNominaExcel(Satellite, FieldsMaestra, FieldsComprobante, FieldsRecibo)

        Dim ReportBAL As New CLS_ReportBAL
        Dim strReportName As String = If(Satellite = gSatelliteType.Guardata_Clientes, gMaestraResources.NominaTrabajadoresClientes_Name, gMaestraResources.NominaTrabajadoresProveedores_Name)

        Dim Report As CLS_ReportInfo = ReportBAL.GetReport(strReportName)

        If Report Is Nothing OrElse Report.Id <= 0 Then Report = New CLS_ReportInfo
        With Report
            .Name = strReportName
            .Description = $"{gMaestraResources.ListaNominaExcel}{If(Satellite = gSatelliteType.Guardata_Clientes, "Clientes", "Proveedores")}"
            .ReportType = 1
            .SQLStatement = SqlText
            'Procesar paràmetros
            Dim ReportQuestions As New List(Of CLS_ReportQuestionInfo)


            ' Both required filters are integers compared with equality, one for the accounting
            ' year and one for the accounting month, so the report selects one exact year and
            ' month.
            Dim ReportQuestiongGetAccountedDate As New CLS_ReportQuestionInfo
            With ReportQuestiongGetAccountedDate
                .FilterName = gMaestraResources.AccountantYear_IField_Numberic
                .FilterPrompt = gMaestraResources.FechaAceptadoInicial
                .FieldType = CLS_ReportQuestionInfo.eFieldType.NumberInteger
                .CompareOperator = CLS_ReportQuestionInfo.eCompareOperator.Igual_A
                .Obligatorio = True
                ReportQuestions.Add(ReportQuestiongGetAccountedDate)
            End With
            Dim ReportQuestionAccountedDate As New CLS_ReportQuestionInfo
            With ReportQuestionAccountedDate
                .FilterName = gMaestraResources.AccountedMonth_IField_Numeric
                .FilterPrompt = gMaestraResources.FechaAceptadoFinal
                .FieldType = CLS_ReportQuestionInfo.eFieldType.NumberInteger
                .CompareOperator = CLS_ReportQuestionInfo.eCompareOperator.Igual_A
                .Obligatorio = True
                ReportQuestions.Add(ReportQuestionAccountedDate)
            End With

            If .ActualizarPorChk Then
                intReturn = ReportBAL.Save(Report, ReportQuestions)
            End If
            If .Id > 0 Then
                intReturn = .Id
            End If
        End With

        Return intReturn
    End Function

    ''' <summary>
    ''' Registers the payments listing report. No return type is declared, so the Integer id is
    ''' returned boxed as Object. The name depends on both Satellite and Origen, with the import
    ''' origin picking the fiscal-document variant and any other origin the payment-complement
    ''' variant.
    ''' </summary>
    Public Function GetOrCreateGenericPagosProveedoresClientes(Satellite As Integer, Origen As String, FieldsMaestra As CLS_gMaestraInfo.FieldNames, _
                                                               FieldsPagosPago As CLS_Pago.FieldNames, _
                                                               FieldsDocumenRel As CLS_DoctoRelacionado.FieldNames)
        Dim SqlText As String
        Dim intReturn As Integer = 0
        Dim Maestra As New CLS_MAESTRA()
        SqlText = gMaestraDAL.GetPagosProveedoresClientes(Satellite, Origen, FieldsMaestra, FieldsPagosPago, FieldsDocumenRel)

        Dim ReportBAL As New CLS_ReportBAL
        Dim strReportName As String = String.Empty
        If Satellite = gSatelliteType.Guardata_Clientes Then
            If Origen = gSatelite_MaestraResources.Origen_Value_Importacion Then
                strReportName = gMaestraResources.ListaPagosCliente_Name
            Else
                strReportName = gMaestraResources.ListaPagosClienteComplementoPago_Name
            End If
        End If
        ' Two independent checks: a Satellite value that matches neither leaves the name at its
        ' initial empty value.
        If Satellite = gSatelliteType.Guardata_Proveedores Then
            If Origen = gSatelite_MaestraResources.Origen_Value_Importacion Then
                strReportName = gMaestraResources.ListaPagosProveedo_Name
            Else
                strReportName = gMaestraResources.ListaPagosProvedoresComplementoPago_Name
            End If
        End If

        Dim Report As CLS_ReportInfo = ReportBAL.GetReport(strReportName)

        If Report Is Nothing OrElse Report.Id <= 0 Then Report = New CLS_ReportInfo
        With Report
            .Name = strReportName
            ' Example: with the import origin and the suppliers satellite, the pieces join as
            ' "Listado de Pagos de " + "Comprobantes Fiscales " + "del proveedor " + "de " +
            ' "Proveedores". With clients and any other origin, the result has " complemento de
            ' pago " and no supplier phrase.
            .Description = $"Listado de Pagos de {If(Origen = gSatelite_MaestraResources.Origen_Value_Importacion, "Comprobantes Fiscales ", " complemento de pago ")}{If(Satellite = gSatelliteType.Guardata_Proveedores, "del proveedor ", String.Empty)}de {If(Satellite = gSatelliteType.Guardata_Clientes, "Clientes", "Proveedores")}"
            .ReportType = 1
            .SQLStatement = SqlText
            ' Forcing the flag on means every call rewrites the stored definition with the current
            ' SQL and questions, whatever the loaded report held.
            .ActualizarPorChk = True
            'Procesar paràmetros
            Dim ReportQuestions As New List(Of CLS_ReportQuestionInfo)
            Dim ReportQuestionAnio As New CLS_ReportQuestionInfo
            With ReportQuestionAnio
                .FilterName = gMaestraResources.AnioPago_IField_Numeric
                .FilterPrompt = gMaestraResources.PromptSeleccionarAnio
                .FieldType = CLS_ReportQuestionInfo.eFieldType.NumberInteger
                .CompareOperator = CLS_ReportQuestionInfo.eCompareOperator.Igual_A
                ' Attaches the help id returned by CLS_AniosBAL.GetHelp_Anios to the year prompt;
                ' the month prompt below does the same with CLS_MesesBAL.
                .HelpId = LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_AniosBAL.GetHelp_Anios()
                .Obligatorio = True
                ReportQuestions.Add(ReportQuestionAnio)
            End With
            Dim ReportQuestionMes As New CLS_ReportQuestionInfo
            With ReportQuestionMes
                .FilterName = gSatelite_MaestraResources.Mes_IField_Date
                .FilterPrompt = gSatelite_MaestraResources.Mes_Question_Prompt
                .FieldType = CLS_ReportQuestionInfo.eFieldType.NumberInteger
                .CompareOperator = CLS_ReportQuestionInfo.eCompareOperator.Igual_A
                .HelpId = LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_MesesBAL.GetHelp_Meses()
                .Obligatorio = True
                ReportQuestions.Add(ReportQuestionMes)
            End With
            ' Start and end payment-date questions both target the same field with equality and
            ' text type. Their default answers, "[4]" and "[5]", are stored verbatim; how they are
            ' interpreted is left to whatever runs the report.
            Dim ReportQuestionFechaInicio_Pago As New CLS_ReportQuestionInfo
            With ReportQuestionFechaInicio_Pago
                .FilterName = gSatelite_DoctoRelacionado_PagosResources.FechaPago_IField_Date
                .FilterPrompt = gSatelite_DoctoRelacionado_PagosResources.FechaInicio_Pago_Prompt
                .FieldType = CLS_ReportQuestionInfo.eFieldType.Texto
                .CompareOperator = CLS_ReportQuestionInfo.eCompareOperator.Igual_A
                .Obligatorio = True
                .DefaultValue = "[4]"

                ReportQuestions.Add(ReportQuestionFechaInicio_Pago)
            End With
            Dim ReportQuestionFechaFin_Pago As New CLS_ReportQuestionInfo
            With ReportQuestionFechaFin_Pago
                .FilterName = gSatelite_DoctoRelacionado_PagosResources.FechaPago_IField_Date
                .FilterPrompt = gSatelite_DoctoRelacionado_PagosResources.FechaFinal_Pago_Prompt
                .FieldType = CLS_ReportQuestionInfo.eFieldType.Texto
                .CompareOperator = CLS_ReportQuestionInfo.eCompareOperator.Igual_A
                .Obligatorio = True
                .DefaultValue = "[5]"

                ReportQuestions.Add(ReportQuestionFechaFin_Pago)
            End With

            ' The flag is turned off just before Save, after having been forced on above, so the
            ' save always happens.
            If .ActualizarPorChk Then
                .ActualizarPorChk = False
                intReturn = ReportBAL.Save(Report, ReportQuestions)
            End If
            If .Id > 0 Then
                intReturn = .Id
            End If
        End With

        Return intReturn
    End Function
    ''' <summary>
    ''' Forwards the book and type arguments to fp and returns its schema table unchanged.
    ''' </summary>
    Public Function GetTableSchemaG(Book As String, tipo As String) As DataTable

        Return fp.GetTableSchemaG(Book, tipo)

    End Function
    ''' <summary>
    ''' Registers the yearly payments summary report. No return type is declared, so the id comes
    ''' back as Object. The header table substitution works as in GetOrCreateResumenAnual, but here
    ''' all four filters are required.
    ''' </summary>
    Public Function GetOrCreateResumenAnualPagosG()
        Dim SqlText As String
        Dim intReturn As Integer = 0
        Dim BookHeader As String = New CLS_MAESTRA().GetHeaderTableName(gMaestraResources.MaestraHeader_Alias)
        SqlText = gMaestraResources.ReporteResumenAnualPagosSQL_Tree.Replace(gMaestraResources.Campo_Before_Header, BookHeader)

        Dim ReportBAL As New CLS_ReportBAL
        Dim Report As CLS_ReportInfo = ReportBAL.GetReport(gMaestraResources.ReporteResumenAnualPagosGuardata_Name)
        If Report Is Nothing OrElse Report.Id <= 0 Then Report = New CLS_ReportInfo
        With Report
            .Name = gMaestraResources.ReporteResumenAnualPagosGuardata_Name
            .Description = gMaestraResources.ReporteResumenAnualPagosGuardata_ReportDescrio
            .ReportType = 1
            .SQLStatement = SqlText
            'Procesar paràmetros
            Dim ReportQuestions As New List(Of CLS_ReportQuestionInfo)
            Dim ReportQuestionAnio As New CLS_ReportQuestionInfo
            With ReportQuestionAnio
                .FilterName = gMaestraResources.Anio_IField_Date
                .FilterPrompt = gMaestraResources.PromptSeleccionarAnio
                .FieldType = CLS_ReportQuestionInfo.eFieldType.NumberInteger
                .CompareOperator = CLS_ReportQuestionInfo.eCompareOperator.Igual_A
                .Obligatorio = True
                ReportQuestions.Add(ReportQuestionAnio)
            End With
            Dim ReportQuestionSatellite As New CLS_ReportQuestionInfo
            With ReportQuestionSatellite
                .FilterName = gSatelite_MaestraResources.Origen_IField_Text
                .FilterPrompt = gSatelite_MaestraResources.Origen_Prompt
                .FieldType = CLS_ReportQuestionInfo.eFieldType.Texto
                .CompareOperator = CLS_ReportQuestionInfo.eCompareOperator.Igual_A
                .Obligatorio = True

                ReportQuestions.Add(ReportQuestionSatellite)
            End With
            Dim ReportQuestionUsuario As New CLS_ReportQuestionInfo
            With ReportQuestionUsuario
                .FilterName = gMaestraResources.Usuario_IField_Text
                .FilterPrompt = gMaestraResources.PromptUsuario
                .FieldType = CLS_ReportQuestionInfo.eFieldType.Texto
                .CompareOperator = CLS_ReportQuestionInfo.eCompareOperator.Igual_A
                .Obligatorio = True
                ReportQuestions.Add(ReportQuestionUsuario)
            End With
            ' Visibility parameter as a required numeric answer compared with equality. The
            ' comprobantes report declares the same parameter as text with a default.
            Dim ReportQuestionHideAccountingData As New CLS_ReportQuestionInfo
            With ReportQuestionHideAccountingData
                .FilterName = gReportesResources.IsVisible_Parameter
                .FilterPrompt = gReportesResources.IsVisible_Parameter_Prompt
                .FieldType = CLS_ReportQuestionInfo.eFieldType.Numerico
                .CompareOperator = CLS_ReportQuestionInfo.eCompareOperator.Igual_A
                .Obligatorio = True
                ReportQuestions.Add(ReportQuestionHideAccountingData)
            End With
            ' Saving depends on the flag already held by the report object, as in the yearly
            ' summary method.
            If .ActualizarPorChk Then
                intReturn = ReportBAL.Save(Report, ReportQuestions)
            End If
            If .Id > 0 Then
                intReturn = .Id
            Else
                intReturn = intReturn
            End If
        End With

        Return intReturn
    End Function

    ''' <summary>
    ''' Registers the fiscal documents report for clients or suppliers using SQL from gMaestraDAL.
    ''' No return type is declared, so the id comes back as Object. Satellite values other than the
    ''' two checked leave the report name empty.
    ''' </summary>
    Public Function GerCreateGenericComprobantes(Satellite As Integer, FieldsMaestra As CLS_gMaestraInfo.FieldNames, _
                                                 FieldsComprobante As CLS_gComprobanteInfo.FieldNames)
        Dim SqlText As String
        Dim intReturn As Integer = 0
        Dim Maestra As New CLS_MAESTRA()
        SqlText = gMaestraDAL.GetGenericScriptComprobantes(Satellite, FieldsMaestra, FieldsComprobante)

        Dim ReportBAL As New CLS_ReportBAL
        Dim strReportName As String = String.Empty
        If Satellite = gSatelliteType.Guardata_Clientes Then strReportName = gMaestraResources.ReportComprobantesFiscalesCliente_ReportName
        If Satellite = gSatelliteType.Guardata_Proveedores Then strReportName = gMaestraResources.ReportComprobantesFiscalesProveedo_ReportName

        Dim Report As CLS_ReportInfo = ReportBAL.GetReport(strReportName)

        If Report Is Nothing OrElse Report.Id <= 0 Then Report = New CLS_ReportInfo
        With Report
            .Name = strReportName
            .Description = $"{gMaestraResources.ComprobantesRecibidosImportacion} de {If(Satellite = gSatelliteType.Guardata_Clientes, "Clientes", "Proveedores")}"
            .ReportType = 1
            .SQLStatement = SqlText
            ' The flag is forced on, so the save below always runs. Unlike the payments methods,
            ' it is not cleared first, so the object passed to Save still has it set.
            .ActualizarPorChk = True
            'Procesar paràmetros
            Dim ReportQuestions As New List(Of CLS_ReportQuestionInfo)
            Dim ReportQuestionaceptadofecha1 As New CLS_ReportQuestionInfo
            With ReportQuestionaceptadofecha1
                .FilterName = gReciboResources.Recibo_FechaAceptado_Field
                .FilterPrompt = gMaestraResources.FechaAceptadoInicial
                .FieldType = CLS_ReportQuestionInfo.eFieldType.Date
                .CompareOperator = CLS_ReportQuestionInfo.eCompareOperator.Mayor_Que_Or_Igual_A
                .Obligatorio = True
                ReportQuestions.Add(ReportQuestionaceptadofecha1)
            End With
            Dim ReportQuestionaceptadofecha2 As New CLS_ReportQuestionInfo
            With ReportQuestionaceptadofecha2
                ' This uses the same field as the previous question, with >=/<= forming an
                ' inclusive range between the start and end dates.
                .FilterName = gReciboResources.Recibo_FechaAceptado_Field
                .FilterPrompt = gMaestraResources.FechaAceptadoFinal
                .FieldType = CLS_ReportQuestionInfo.eFieldType.Date
                .CompareOperator = CLS_ReportQuestionInfo.eCompareOperator.Menor_Que_Or_Igual_A
                .Obligatorio = True
                ReportQuestions.Add(ReportQuestionaceptadofecha2)
            End With

            ' Required origin filter; its prompt comes from ReportOriginPrompt rather than the
            ' origin prompt used by the other reports.
            Dim ReportQuestionSatellite As New CLS_ReportQuestionInfo
            With ReportQuestionSatellite
                .FilterName = gSatelite_MaestraResources.Origen_IField_Text
                .FilterPrompt = gMaestraResources.ReportOriginPrompt
                .FieldType = CLS_ReportQuestionInfo.eFieldType.Texto
                .CompareOperator = CLS_ReportQuestionInfo.eCompareOperator.Igual_A
                .Obligatorio = True
                ReportQuestions.Add(ReportQuestionSatellite)
            End With
            ' The visibility parameter is declared here as text with the literal default "[4]",
            ' which is stored unchanged as the default answer.
            Dim ReportQuestionHideAccoutingData As New CLS_ReportQuestionInfo
            With ReportQuestionHideAccoutingData
                .FilterName = gReportesResources.IsVisible_Parameter
                .FilterPrompt = gReportesResources.IsVisible_Parameter_Prompt
                .FieldType = CLS_ReportQuestionInfo.eFieldType.Texto
                .CompareOperator = CLS_ReportQuestionInfo.eCompareOperator.Igual_A
                .DefaultValue = "[4]"
                .Obligatorio = True
                ReportQuestions.Add(ReportQuestionHideAccoutingData)
            End With
            If .ActualizarPorChk Then
                intReturn = ReportBAL.Save(Report, ReportQuestions)
            End If
            If .Id > 0 Then
                intReturn = .Id
            End If
        End With

        Return intReturn
    End Function

    ''' <summary>
    ''' Passes the record to gMaestraDAL and returns its Boolean result unchanged, with no checks of
    ''' its own.
    ''' </summary>
    Public Overridable Function ActualizarFechaCambioEstatus(gMaestraInfo As CLS_gMaestraInfo) As Boolean
        Return gMaestraDAL.ActualizarFechaCambioEstatus(gMaestraInfo)
    End Function
End Class
End Namespace
