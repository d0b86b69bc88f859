Imports System.IO
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

''' <summary>Payroll receipts: the nomina/nomina12 complement of a CFDI read and kept in the gRecibo book.</summary>
Public Class CLS_ReciboBALTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' The fixture parameter is not kept. The tests reach the database through
    ''' CONFIG.SystemConnectionString.
    ''' </summary>
    Public Sub New(ByVal Db As SqlServerFixture)
    End Sub

    ''' <summary>
    ''' Writes a CFDI 3.3 with a fixed issuer and receptor to a new temp file, with the given XML
    ''' inside cfdi:Complemento, and returns its path.
    ''' </summary>
    Private Shared Function Archivo(ByVal Complemento As String) As String
        Dim sPath As String = Path.GetTempFileName()
        File.WriteAllText(sPath, "<cfdi:Comprobante xmlns:cfdi=""http://www.sat.gob.mx/cfd/3"" Version=""3.3""><cfdi:Emisor Rfc=""EMP010101AAA""/><cfdi:Receptor Rfc=""TRAB800101AB1""/>" &
                                 "<cfdi:Complemento>" & Complemento & "</cfdi:Complemento></cfdi:Comprobante>")
        Return sPath
    End Function

    <Fact>
    Public Sub Save_Nomina12WritesReciboRowAndGivesItsIdAndPaymentDate()
        ' A nomina12 complement whose attributes and child nodes each land in a gRecibo column
        ' checked below.
        Dim sPath As String = Archivo("<nomina12:Nomina xmlns:nomina12=""http://www.sat.gob.mx/nomina12"" Version=""1.2"" TipoNomina=""O"" FechaPago=""2023-06-15"" FechaInicialPago=""2023-06-01"" FechaFinalPago=""2023-06-15"" NumDiasPagados=""15"" TotalPercepciones=""5000.00"" TotalDeducciones=""600.00"">" &
                                      "<nomina12:Emisor RegistroPatronal=""Y1234567890""/><nomina12:Receptor Curp=""XEXX800101HDFXXX01"" NumEmpleado=""E-17"" PeriodicidadPago=""04""/></nomina12:Nomina>")
        ' The issuer and receptor are also passed as an object, apart from the file.
        Dim oComprobante As New cfdv3_2.Comprobante With {.Emisor = New cfdv3_2.ComprobanteEmisor With {.rfc = "EMP010101AAA"}, .Receptor = New cfdv3_2.ComprobanteReceptor With {.rfc = "TRAB800101AB1"}}
        ' Save fills this string by reference with the payment date.
        Dim sFecha As String = String.Empty

        ' The returned key is the new gRecibo row's Id, as text.
        Dim sClave As String = New CLS_ReciboBAL().Save(sPath, oComprobante, sFecha, "33333333-CCCC-4000-8000-000000000001")

        Assert.Equal("2023-06-15", sFecha)
        Dim oRow As DataRow = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("SELECT * FROM gRecibo WHERE Id = @Id", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, New SqlClient.SqlParameter("@Id", CInt(sClave))).Rows(0)
        ' The UUID argument is stored as given.
        Assert.Equal("33333333-CCCC-4000-8000-000000000001", oRow("UUID"))
        Assert.Equal("O", oRow("TipoNomina"))
        Assert.Equal("04", oRow("PeriodicidadPago"))
        Assert.Equal("E-17", oRow("NumEmpleado"))
        Assert.Equal("Y1234567890", oRow("RegistroPatronal"))
        ' The receptor's RFC comes from the CFDI, not from the nomina node.
        Assert.Equal("TRAB800101AB1", oRow("RFCReceptor"))
        Assert.Equal("5000.00", oRow("TotalPercepciones"))
    End Sub

    <Fact>
    Public Sub GetNominaObject_Nomina11TakesWorkerFromNominaNodeAndReadsItsLines()
        ' In version 1.1 the worker's data are attributes of the Nomina node itself, with one line
        ' each of perceptions, deductions, disabilities and overtime.
        Dim sPath As String = Archivo("<nomina:Nomina xmlns:nomina=""http://www.sat.gob.mx/nomina"" Version=""1.1"" NumEmpleado=""9"" CURP=""XEXX800101HDFXXX02"" Antiguedad=""5"" CLABE=""012345678901234567"" RegistroPatronal=""R1"" FechaInicioRelLaboral=""2010-03-01"" PeriodicidadPago=""quincenal"">" &
                                      "<nomina:Percepciones><nomina:Percepcion TipoPercepcion=""001"" Clave=""P01"" Concepto=""Sueldo""/></nomina:Percepciones>" &
                                      "<nomina:Deducciones><nomina:Deduccion TipoDeduccion=""002"" Clave=""D02"" Concepto=""ISR""/></nomina:Deducciones>" &
                                      "<nomina:Incapacidades><nomina:Incapacidad TipoIncapacidad=""2""/></nomina:Incapacidades>" &
                                      "<nomina:HorasExtras><nomina:HorasExtra TipoHoras=""Dobles""/></nomina:HorasExtras></nomina:Nomina>")

        ' Only the path is needed; the file is parsed from disk.
        Dim oNomina As CFDLib.Entities.NominaEntity = New CLS_ReciboBAL().GetNominaObject(sPath)

        Assert.Equal("9", oNomina.Receptor.NumEmpleado)
        Assert.Equal("XEXX800101HDFXXX02", oNomina.Receptor.Curp)
        Assert.Equal("5", oNomina.Receptor.Antigüedad)
        ' CLABE is read into CuentaBancaria.
        Assert.Equal("012345678901234567", oNomina.Receptor.CuentaBancaria)
        ' FechaInicioRelLaboral is parsed from "2010-03-01" into a date.
        Assert.Equal(New Date(2010, 3, 1), oNomina.Receptor.FechaInicioRelLaboral)
        ' RegistroPatronal goes to the issuer even though it sits on the Nomina node.
        Assert.Equal("R1", oNomina.Emisor.RegistroPatronal)
        Assert.Equal("P01", Assert.Single(oNomina.PercepcionesEntity.PersepcionEntity).Clave)
        Assert.Equal("ISR", Assert.Single(oNomina.DeduccionesEntity.DeduccionEntity).Concepto)
        Assert.Equal("2", Assert.Single(oNomina.IncapacidadEntity).TipoIncapacidad)
        Assert.Equal("Dobles", Assert.Single(oNomina.HorasExtraEntity).TipoHoras)
    End Sub

    <Fact>
    Public Sub GetNomina12BookDataSet_List_OneReciboRowPerNominaNode()
        ' Two Nomina nodes in one complement, with different employees and payment dates.
        Dim sPath As String = Archivo("<nomina12:Nomina xmlns:nomina12=""http://www.sat.gob.mx/nomina12"" Version=""1.2"" FechaPago=""2023-07-15""><nomina12:Receptor NumEmpleado=""E-1""/></nomina12:Nomina>" &
                                      "<nomina12:Nomina xmlns:nomina12=""http://www.sat.gob.mx/nomina12"" Version=""1.2"" FechaPago=""2023-07-20""><nomina12:Receptor NumEmpleado=""E-2""/></nomina12:Nomina>")
        ' metodoDePago is set so that it can be seen copied into the Metodo column.
        Dim oComprobante As New cfdv3_2.Comprobante With {.metodoDePago = "PUE", .Emisor = New cfdv3_2.ComprobanteEmisor With {.rfc = "EMP010101AAA"}, .Receptor = New cfdv3_2.ComprobanteReceptor With {.rfc = "TRAB800101AB1"}}

        Dim lRecibos = New CLS_ReciboBAL().GetNomina12BookDataSet_List(sPath, oComprobante, "66666666-FFFF-4000-8000-000000000001")

        ' There is one item per node, in document order, and each header table holds a single row.
        Assert.Equal({"E-1", "E-2"}, lRecibos.Select(Function(r) CStr(Assert.Single(r.HeaderTable.Rows.Cast(Of DataRow))("NumEmpleado"))).ToArray)
        Dim oRow As DataRow = lRecibos(1).HeaderTable.Rows(0)
        ' The UUID argument lands in NumConceptoComplemento.
        Assert.Equal("66666666-FFFF-4000-8000-000000000001", oRow("NumConceptoComplemento"))
        ' FechaPago of the second node becomes its FechaUltimoPago.
        Assert.Equal("2023-07-20", oRow("FechaUltimoPago"))
        Assert.Equal("PUE", oRow("Metodo"))
    End Sub
End Class
