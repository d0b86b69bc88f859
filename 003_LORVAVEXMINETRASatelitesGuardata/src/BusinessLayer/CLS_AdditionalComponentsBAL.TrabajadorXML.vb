Imports MinetraLogic
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.Net.Mail
Imports MinetraLogic.CLS_CacheBAL
Imports LORVAVEX.MINETRA.CoreFoundation.SAT.CatalogEntities
Imports LORVAVEX.MINETRA.CoreFoundation.SAT.SAT
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.CommonObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports CFDLib.Tools.CadenaOriginalBAL
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CancellationObjects
Imports System.Xml
Imports LORVAVEX.MINETRA.CoreFoundation.Infrastructure.Resource.ExpressionObjects
Imports CFDLib
Imports CFDLib.Entities.Complementos.Nomina12

Namespace BusinessLayer
    Partial Public Class CLS_AdditionalComponentsBAL

        Partial Public Class eTrabajador
            Inherits DefaultBooks.Client

            ''' <summary>
            ''' Builds a one-row worker dataset from the receptor of a 3.2 or 3.3 invoice. It
            ''' returns Nothing when that RFC is already registered or when the file matches neither
            ''' version.
            ''' </summary>
            Public Function GetTrabajadorFromXML(ByVal XmlPath As String) As CLS_BookDataset
                'Add the XML to a temporal component
                Dim cop As New CLS_ComprobanteInfo
                Dim ioXML As New CLS_IoXMLBAL
                ' The raw text is read here only to detect the schema version. The typed
                ' comprobante is loaded again from the same path below.
                cop.CFDXML = ioXML.ReadTextFile(XmlPath, Nothing)

                Dim xmlString As String = cop.CFDXML

                ' InStr returns the 1-based position of the marker, or 0 when it is absent. With
                ' Or, the result is nonzero when either marker is present, and nonzero converts to
                ' True.
                If InStr(1, xmlString, Advanced.Constant40) Or InStr(1, xmlString, Advanced.Constant38) Then 'Si es CFDI
                    'Instanciamos el comprobante
                    Try
                        If Not String.IsNullOrEmpty(XmlPath) Then
                            Dim CfdiComprobante As cfdv3_2.Comprobante = cfdv3_2.Comprobante.LoadFromFile(XmlPath)
                            Dim trabajadores As List(Of CLS_ClientInfo)
                            Dim trabajadorBAL As New DefaultBooks.Trabajador
                            trabajadorBAL.ConnectionString = ConnectionString
                            ' Any existing worker with the same RFC stops the import. The Nothing
                            ' returned then looks the same as an unrecognised file.
                            trabajadores = trabajadorBAL.FindBy(New CLS_ClientInfo With {.RFC = CfdiComprobante.Receptor.rfc})

                            If trabajadores IsNot Nothing Then
                                If trabajadores.Count >= 1 Then
                                    Return Nothing
                                End If
                            End If
                            Dim bkdTrabajadores As New CLS_BookDataset("TODOS.CP.CLIENTES", "NOMINATRABAJADORES", Nothing, ConnectionString)
                            Dim rowTrabajadores As DataRow = bkdTrabajadores.HeaderTable.NewRow
                            If CfdiComprobante.Receptor.Domicilio IsNot Nothing Then
                                rowTrabajadores.Item("DOMICILIO_FISCAL") = CfdiComprobante.Receptor.Domicilio.referencia
                            End If
                            rowTrabajadores.Item("RFC") = CfdiComprobante.Receptor.rfc
                            rowTrabajadores.Item("RAZON_SOCIAL") = CfdiComprobante.Receptor.nombre
                            rowTrabajadores.Item("NOMBRE_FISCAL") = CfdiComprobante.Receptor.nombre
                            If CfdiComprobante.Receptor.Domicilio IsNot Nothing Then
                                rowTrabajadores.Item("CALLE") = CfdiComprobante.Receptor.Domicilio.calle
                                rowTrabajadores.Item("NUMERO_EXTERIOR") = CfdiComprobante.Receptor.Domicilio.noExterior
                                rowTrabajadores.Item("NUMERO_INTERIOR") = CfdiComprobante.Receptor.Domicilio.noInterior
                                rowTrabajadores.Item("COLONIA") = CfdiComprobante.Receptor.Domicilio.colonia
                                rowTrabajadores.Item("LOCALIDAD") = CfdiComprobante.Receptor.Domicilio.localidad
                                rowTrabajadores.Item("MUNICIPIO") = CfdiComprobante.Receptor.Domicilio.municipio
                                rowTrabajadores.Item("ESTADO") = CfdiComprobante.Receptor.Domicilio.estado
                                rowTrabajadores.Item("PAIS") = CfdiComprobante.Receptor.Domicilio.pais
                                rowTrabajadores.Item("CODIGO_POSTAL") = CfdiComprobante.Receptor.Domicilio.codigoPostal
                            End If
                            bkdTrabajadores.HeaderTable.Rows.Add(rowTrabajadores)
                            Return bkdTrabajadores
                        End If
                    Catch ex As Exception
                        ' Only the message survives; the original exception type and stack trace
                        ' are not kept.
                        Throw New Exception(ex.Message)
                    End Try

                ElseIf InStr(1, xmlString, Advanced.Constant42) Or InStr(1, xmlString, Advanced.Constant44) Then
                    'Instanciamos el comprobante
                    Try
                        If Not String.IsNullOrEmpty(XmlPath) Then
                            Dim Comprobante As cfdv3_3.Comprobante = cfdv3_3.Comprobante.LoadFromFile(XmlPath)
                            Dim trabajadores As List(Of CLS_ClientInfo)
                            Dim trabajadorBAL As New DefaultBooks.Trabajador
                            trabajadorBAL.ConnectionString = ConnectionString
                            trabajadores = trabajadorBAL.FindBy(New CLS_ClientInfo With {.RFC = Comprobante.Receptor.Rfc})

                            If trabajadores IsNot Nothing Then
                                If trabajadores.Count >= 1 Then
                                    Return Nothing
                                End If
                            End If
                            Dim bkdTrabajadores As New CLS_BookDataset("TODOS.CP.CLIENTES", "NOMINATRABAJADORES", Nothing, ConnectionString)
                            Dim rowTrabajadores As DataRow
                            rowTrabajadores = bkdTrabajadores.HeaderTable.NewRow
                            ' In this schema version the receptor carries no address, so the
                            ' address columns are stored as empty strings. PAIS takes
                            ' ResidenciaFiscal, which may itself be empty.
                            rowTrabajadores.Item("DOMICILIO_FISCAL") = String.Empty
                            rowTrabajadores.Item("RFC") = Comprobante.Receptor.Rfc
                            rowTrabajadores.Item("RAZON_SOCIAL") = Comprobante.Receptor.Nombre
                            rowTrabajadores.Item("NOMBRE_FISCAL") = Comprobante.Receptor.Nombre
                            rowTrabajadores.Item("CALLE") = String.Empty
                            rowTrabajadores.Item("NUMERO_EXTERIOR") = String.Empty
                            rowTrabajadores.Item("NUMERO_INTERIOR") = String.Empty
                            rowTrabajadores.Item("COLONIA") = String.Empty
                            rowTrabajadores.Item("LOCALIDAD") = String.Empty
                            rowTrabajadores.Item("MUNICIPIO") = String.Empty
                            rowTrabajadores.Item("ESTADO") = String.Empty
                            rowTrabajadores.Item("PAIS") = Comprobante.Receptor.ResidenciaFiscal
                            rowTrabajadores.Item("CODIGO_POSTAL") = String.Empty
                            bkdTrabajadores.HeaderTable.Rows.Add(rowTrabajadores)
                            Return bkdTrabajadores
                        End If
                    Catch ex As Exception
                        Throw New Exception(ex.Message)
                    End Try
                End If
                ' Reached when neither version marker is found. It is also reached when XmlPath is
                ' empty, because both branches then skip building the row.
                Return Nothing
            End Function

            ''' <summary>
            ''' Builds a one-row employee dataset from the receptor and its payroll complement. It
            ''' returns Nothing when an employee with the complement's NumEmpleado already exists.
            ''' </summary>
            Public Function GetEmployeeFromXML(ByVal XmlPath As String) As CLS_BookDataset
                'Add the XML to a temporal component
                Dim cop As New CLS_ComprobanteInfo
                Dim ioXML As New CLS_IoXMLBAL
                cop.CFDXML = ioXML.ReadTextFile(XmlPath, Nothing)

                Dim xmlString As String = cop.CFDXML

                ' Declared as Object so the same code below, including Complemento.Any, binds at
                ' run time to whichever schema type was loaded. This depends on late binding being
                ' allowed.
                Dim CfdiComprobante As Object

                Dim rfcEmpleado As String
                Dim numEmpleado As String
                Dim email As String
                Dim razonSocial As String
                Dim curp As String
                Try

                    rfcEmpleado = String.Empty
                    numEmpleado = String.Empty
                    email = String.Empty
                    razonSocial = String.Empty
                    curp = String.Empty

                    If InStr(1, xmlString, Advanced.Constant40) Or InStr(1, xmlString, Advanced.Constant38) Then
                        'Instanciamos el comprobante
                        CfdiComprobante = cfdv3_2.Comprobante.LoadFromFile(XmlPath)
                        ' Empty source values leave the default empty string in place, so a later
                        ' 3.3 load can still fill them.
                        If Not String.IsNullOrEmpty(CfdiComprobante.Receptor.rfc) Then
                            rfcEmpleado = CfdiComprobante.Receptor.rfc
                        End If
                        If Not String.IsNullOrEmpty(CfdiComprobante.Receptor.NumCliente) Then
                            numEmpleado = CfdiComprobante.Receptor.NumCliente
                        End If
                        If Not String.IsNullOrEmpty(CfdiComprobante.Receptor.Email) Then
                            email = CfdiComprobante.Receptor.Email
                        End If
                        If Not String.IsNullOrEmpty(CfdiComprobante.Receptor.nombre) Then
                            razonSocial = CfdiComprobante.Receptor.nombre
                        End If
                        If Not String.IsNullOrEmpty(CfdiComprobante.CURP) Then
                            curp = CfdiComprobante.CURP
                        End If
                    End If
                    ' Not an ElseIf: when the text carries markers of both versions, the 3.3 load
                    ' runs last and its non-empty values overwrite the ones taken from 3.2. When
                    ' neither marker is found, CfdiComprobante stays Nothing and the Complemento
                    ' access below throws.
                    If InStr(1, xmlString, Advanced.Constant42) Or InStr(1, xmlString, Advanced.Constant44) Then
                        CfdiComprobante = cfdv3_3.Comprobante.LoadFromFile(XmlPath)
                        If Not String.IsNullOrEmpty(CfdiComprobante.Receptor.Rfc) Then
                            rfcEmpleado = CfdiComprobante.Receptor.Rfc
                        End If
                        If Not String.IsNullOrEmpty(CfdiComprobante.Receptor.NumCliente) Then
                            numEmpleado = CfdiComprobante.Receptor.NumCliente
                        End If
                        If Not String.IsNullOrEmpty(CfdiComprobante.Receptor.Email) Then
                            email = CfdiComprobante.Receptor.Email
                        End If
                        If Not String.IsNullOrEmpty(CfdiComprobante.Receptor.Nombre) Then
                            razonSocial = CfdiComprobante.Receptor.Nombre
                        End If
                        If Not String.IsNullOrEmpty(CfdiComprobante.Curp) Then
                            curp = CfdiComprobante.Curp
                        End If
                    End If

                    Dim employeeBAL As New DefaultBooks.CLS_EmployeeBAL With {.ConnectionString = Me.ConnectionString}
                    Dim bkdEmployee As New CLS_BookDataset("TODOS.CP.CLIENTES", "NOMINATRABAJADORES", Nothing, ConnectionString)
                    Dim rowEmployee As DataRow = bkdEmployee.HeaderTable.NewRow()
                    Dim reciboBAL As New CLS_ReciboBAL
                    Dim nomina As NominaEntity

                    ' Complemento.Any holds the complement XML nodes, which are parsed into a
                    ' NominaEntity. nomina.Receptor is read below without a check, so the
                    ' complement must carry a Receptor. Emisor is checked at its use.
                    nomina = reciboBAL.CreateReceptorNominaObject(CfdiComprobante.Complemento.Any)
                    If Not String.IsNullOrEmpty(rfcEmpleado) Then
                        rowEmployee("RFC") = rfcEmpleado
                    End If
                    If Not String.IsNullOrEmpty(numEmpleado) Then
                        rowEmployee.Item("NOMINATRABAJADORES.NUMEMPLEADO") = numEmpleado
                    End If
                    If Not String.IsNullOrEmpty(nomina.Receptor.Curp) Then
                        rowEmployee.Item("NOMINATRABAJADORES.CURP") = nomina.Receptor.Curp
                    End If
                    If Not String.IsNullOrEmpty(nomina.Receptor.NumEmpleado) Then
                        ' The complement's NumEmpleado overwrites the value taken from
                        ' Receptor.NumCliente, so the payroll complement wins whenever both are
                        ' present.
                        rowEmployee.Item("NOMINATRABAJADORES.NUMEMPLEADO") = nomina.Receptor.NumEmpleado
                    End If
                    If Not String.IsNullOrEmpty(nomina.Receptor.Departamento) Then
                        rowEmployee.Item("NOMINATRABAJADORES.DEPARTAMENTO") = nomina.Receptor.Departamento
                    End If
                    If Not String.IsNullOrEmpty(nomina.Receptor.Puesto) Then
                        rowEmployee.Item("NOMINATRABAJADORES.PUESTO") = nomina.Receptor.Puesto
                    End If
                    If Not String.IsNullOrEmpty(nomina.Receptor.Antigüedad) Then
                        rowEmployee.Item("NOMINATRABAJADORES.ANTIGUEDAD") = nomina.Receptor.Antigüedad
                    End If
                    If Not String.IsNullOrEmpty(nomina.Receptor.NumSeguridadSocial) Then
                        rowEmployee.Item("NOMINATRABAJADORES.NSS") = nomina.Receptor.NumSeguridadSocial
                    End If
                    If Not String.IsNullOrEmpty(nomina.Receptor.RiesgoPuesto) Then
                        rowEmployee.Item("NOMINATRABAJADORES.RIESGOPUESTO") = nomina.Receptor.RiesgoPuesto
                    End If
                    If Not String.IsNullOrEmpty(nomina.Receptor.TipoRegimen) Then
                        rowEmployee.Item("NOMINATRABAJADORES.TIPOREGIMEN") = nomina.Receptor.TipoRegimen
                    End If
                    If Not String.IsNullOrEmpty(nomina.Receptor.TipoJornada) Then
                        rowEmployee.Item("NOMINATRABAJADORES.TIPOJORNADA") = nomina.Receptor.TipoJornada
                    End If
                    If Not String.IsNullOrEmpty(nomina.Receptor.TipoContrato) Then
                        rowEmployee.Item("NOMINATRABAJADORES.TIPOCONTRATO") = nomina.Receptor.TipoContrato
                    End If
                    If Not String.IsNullOrEmpty(nomina.Receptor.Sindicalizado) Then
                        rowEmployee.Item("NOMINATRABAJADORES.SINDICALIZADO") = nomina.Receptor.Sindicalizado
                    End If
                    If Not String.IsNullOrEmpty(nomina.Receptor.FechaInicioRelLaboral) Then
                        ' A year of 1 is the DateTime default, so an unset start date is left out
                        ' instead of being stored as that value.
                        If Not nomina.Receptor.FechaInicioRelLaboral.Year = 1 Then
                            rowEmployee.Item("NOMINATRABAJADORES.FECHAINICIORELLAB") = nomina.Receptor.FechaInicioRelLaboral
                        End If
                    End If
                    If Not String.IsNullOrEmpty(nomina.Receptor.PeriodicidadPago) Then
                        rowEmployee.Item("NOMINATRABAJADORES.PERIODICIDADPAGO") = nomina.Receptor.PeriodicidadPago
                    End If
                    If Not String.IsNullOrEmpty(nomina.Receptor.SalarioBaseCotApor) Then
                        ' The SALARIODIARIO column receives SalarioBaseCotApor.
                        rowEmployee.Item("NOMINATRABAJADORES.SALARIODIARIO") = nomina.Receptor.SalarioBaseCotApor
                    End If
                    If Not String.IsNullOrEmpty(nomina.Receptor.SalarioDiarioIntegrado) Then
                        rowEmployee.Item("NOMINATRABAJADORES.SALARIODIARIOINT") = nomina.Receptor.SalarioDiarioIntegrado
                    End If
                    If Not String.IsNullOrEmpty(nomina.Receptor.CuentaBancaria) Then
                        rowEmployee.Item("NOMINATRABAJADORES.CUENTABANCARIA") = nomina.Receptor.CuentaBancaria
                    End If
                    If Not String.IsNullOrEmpty(nomina.Receptor.Banco) Then
                        rowEmployee.Item("NOMINATRABAJADORES.BANCO") = nomina.Receptor.Banco
                    End If
                    If Not String.IsNullOrEmpty(nomina.Receptor.ClaveEntFed) Then
                        rowEmployee.Item("NOMINATRABAJADORES.ClaveEntFed") = nomina.Receptor.ClaveEntFed
                    End If
                    If Not String.IsNullOrEmpty(email) Then
                        rowEmployee.Item("EMAIL") = email
                    End If
                    If Not String.IsNullOrEmpty(razonSocial) Then
                        rowEmployee.Item("RAZON_SOCIAL") = razonSocial
                    End If
                    If Not String.IsNullOrEmpty(curp) Then
                        rowEmployee.Item("CURP") = curp
                    End If
                    ' New employee records always start with SANCIONADO = 0.
                    rowEmployee.Item("SANCIONADO") = 0
                    If Not nomina.Emisor Is Nothing Then
                        If Not String.IsNullOrEmpty(nomina.Emisor.RegistroPatronal) Then
                            rowEmployee.Item("NOMINATRABAJADORES.PATRONALREGISTRY") = nomina.Emisor.RegistroPatronal
                        End If
                    End If
                    Dim oEmployee As CLS_EmployeeInfo
                    ' The duplicate lookup uses the complement's NumEmpleado, not the NumCliente
                    ' fallback. An existing employee with Id > 0 makes the whole method return
                    ' Nothing, even though the row was already filled.
                    oEmployee = employeeBAL.GetEmployeeByNumEmpleado(nomina.Receptor.NumEmpleado)
                    If Not oEmployee Is Nothing Then
                        If oEmployee.Id > 0 Then
                            Return Nothing
                        End If
                    End If

                    ' The row is added only after the duplicate check, so a returned dataset holds
                    ' exactly one header row.
                    bkdEmployee.HeaderTable.Rows.Add(rowEmployee)
                    Return bkdEmployee
                Catch ex As Exception
                    Throw New Exception(ex.Message)
                End Try
            End Function

            Public Function SaveTrabajador(ByVal XmlPath As String) As Integer
                ' Writes only when a row was produced. An existing employee or an unrecognised
                ' file causes no update.
                Dim Books As CLS_BookDataset = GetEmployeeFromXML(XmlPath)
                If Books IsNot Nothing Then
                    If Books.HeaderTable IsNot Nothing AndAlso Books.HeaderTable.Rows.Count > 0 Then
                        Books.Update()
                        Return Books.HeaderTable.Rows.Count
                    End If
                End If
                Return 0
            End Function

            ''' <summary>
            ''' Merges the employee read from XmlPath into BookDataSet, which is the caller's batch
            ''' and may be replaced.
            ''' </summary>
            Public Function SaveTrabajador(ByVal XmlPath As String, ByRef BookDataSet As CLS_BookDataset) As Boolean
                Dim books As CLS_BookDataset
                books = GetEmployeeFromXML(XmlPath)
                If Not BookDataSet Is Nothing AndAlso Not BookDataSet.HeaderTable Is Nothing AndAlso BookDataSet.HeaderTable.Rows.Count > 0 Then
                    If Not books Is Nothing AndAlso Not books.HeaderTable Is Nothing AndAlso books.HeaderTable.Rows.Count > 0 Then
                        Dim rowEmployee As DataRow = BookDataSet.HeaderTable.NewRow()
                        ' Copies by column name from the single row GetEmployeeFromXML produces.
                        ' Every source column must also exist in the target table, or the
                        ' assignment fails.
                        For Each objCol As DataColumn In books.HeaderTable.Columns
                            rowEmployee(objCol.ColumnName) = books.HeaderTable.Rows(0)(objCol.ColumnName)
                        Next
                        ' Batch de-duplication: the copied row is added only when no row already
                        ' in BookDataSet has the same NOMINATRABAJADORES.NUMEMPLEADO value.
                        Dim rows As DataRow() = BookDataSet.HeaderTable.Select("[NOMINATRABAJADORES.NUMEMPLEADO]='" & Convert.ToString(rowEmployee("NOMINATRABAJADORES.NUMEMPLEADO")).Replace("'", "''") & "'")
                        If rows Is Nothing OrElse rows.Count < 1 Then BookDataSet.HeaderTable.Rows.Add(rowEmployee)
                    End If
                Else
                    ' An empty or missing batch is replaced outright by the new dataset. That
                    ' dataset is Nothing when the employee already exists.
                    BookDataSet = books
                End If
                ' Always True, whether a row was added or not. Callers see the effect only through
                ' the contents of BookDataSet.
                Return True
            End Function
        End Class

    End Class
End Namespace
