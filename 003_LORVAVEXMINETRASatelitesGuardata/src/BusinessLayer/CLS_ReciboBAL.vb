Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Xml
Imports CFDLib.Entities
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.Resources
Imports LORVAVEX.PROCNASA.DataAccess

Namespace BusinessLayer
    ''' <summary>
    ''' Recibos de nómina: el complemento nomina (1.1) o nomina12 del CFDI leído como NominaEntity y
    ''' guardado en el libro gRecibo; gMaestra guarda el Id del recibo como ClaveNomina.
    ''' </summary>
    Public Class CLS_ReciboBAL
        Public Const BookName As String = "gRecibo"

        ''' <summary>Columnas del libro gRecibo (además de Id), en el orden de su plantilla.</summary>
        Private Shared ReadOnly Campos() As String = {"IdComprobante", "UUID", "NumConceptoComplemento", "Version", "TipoNomina", "FechaPago", "FechaInicialPago", "FechaFinalPago", "NumDiasPagados",
                                                      "PeriodicidadPago", "MetodoPago", "RFCEmisor", "RegistroPatronal", "RFCReceptor", "Curp", "NumEmpleado", "TotalPercepciones",
                                                      "TotalDeducciones", gReciboResources.Recibo_FechaAceptado_Field}

        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        Private Function TablaRecibo() As String
            Dim Tabla As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            If String.IsNullOrEmpty(Tabla) Then Throw New Exception(String.Format("El libro {0} no está en el catálogo", BookName))
            Return Tabla
        End Function

        ''' <summary>
        ''' Guarda en gRecibo el recibo del CFDI del archivo Path (Comprobante es el mismo archivo ya leído) con
        ''' su UUID; deja en Fecha la fecha de pago y devuelve la clave del recibo (su Id).
        ''' </summary>
        Public Function Save(ByVal Path As String, ByVal Comprobante As cfdv3_2.Comprobante, ByRef Fecha As String, ByVal UUID As String) As String
            Try
                Dim Nomina As NominaEntity = GetNominaObject(Path)
                Fecha = Nomina.FechaPago
                Dim Valores As Dictionary(Of String, Object) = ValoresRecibo(Nomina, Comprobante, UUID)
                Dim Sql As String = String.Format("INSERT INTO [{0}] ({1}) VALUES ({2}); SELECT CAST(SCOPE_IDENTITY() AS INT)", TablaRecibo(),
                                                  String.Join(", ", Valores.Keys), String.Join(", ", Valores.Keys.Select(Function(k) "@" & k)))
                Return CStr(SqlHelper.ExecuteScalar(Sql, ConnectionString, Valores.Select(Function(v) New SqlParameter("@" & v.Key, If(v.Value, ""))).ToArray))
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Guarda el complemento de pagos del CFDI (el texto XML, o la ruta de su archivo si esArchivo) ligado al comprobante
        ''' IdgMaestra en la base ConnectionString: el complemento, sus pagos y de cada pago sus documentos relacionados y sus
        ''' impuestos con retenciones y traslados, cada uno con el Id de su padre en OperacionId. Devuelve el Id del complemento.
        ''' </summary>
        Public Function Save3_3Pagos(ByVal XML As String, ByVal IdgMaestra As Integer, ByVal ConnectionString As String, ByVal esArchivo As Boolean) As Integer
            Try
                Dim PagosBAL As New CLS_ComplementosPagosBAL
                Dim Complemento As New CLS_ComplementosPagosInfo With {.OperacionId = IdgMaestra, .Pagos = PagosBAL.GetListPagosFromXML(XML, esArchivo)}
                Complemento.Id = PagosBAL.Insert(Complemento, ConnectionString)
                For Each Pago As CLS_Pago In Complemento.Pagos
                    Pago.OperacionId = Complemento.Id
                    Pago.Id = PagosBAL.Insert2(Pago, ConnectionString)
                    For Each Documento As CLS_DoctoRelacionado In Pago.Documentos
                        Documento.OperacionId = Pago.Id
                        PagosBAL.Insert3(Documento, ConnectionString)
                    Next
                    For Each Impuestos As CLS_Impuestos In Pago.Impuestos
                        Impuestos.OperacionId = Pago.Id
                        Impuestos.Id = PagosBAL.Insert4(Impuestos, ConnectionString)
                        For Each Retencion As CLS_Retencion In Impuestos.Retenciones
                            Retencion.OperacionId = Impuestos.Id
                            PagosBAL.Insert5(Retencion, ConnectionString)
                        Next
                        For Each Traslado As CLS_Traslado In Impuestos.Traslados
                            Traslado.OperacionId = Impuestos.Id
                            PagosBAL.Insert6(Traslado, ConnectionString)
                        Next
                    Next
                Next
                Return Complemento.Id
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>Los valores del renglón de gRecibo para el complemento Nomina del CFDI Comprobante con su UUID (NumConceptoComplemento es el UUID).</summary>
        Private Function ValoresRecibo(ByVal Nomina As NominaEntity, ByVal Comprobante As cfdv3_2.Comprobante, ByVal UUID As String) As Dictionary(Of String, Object)
            Return New Dictionary(Of String, Object) From {
                {"UUID", UUID}, {"NumConceptoComplemento", UUID}, {"Version", Nomina.Version}, {"TipoNomina", Nomina.TipoNomina}, {"FechaPago", Nomina.FechaPago},
                {"FechaInicialPago", Nomina.FechaInicialPago}, {"FechaFinalPago", Nomina.FechaFinalPago}, {"NumDiasPagados", Nomina.NumDiasPagados},
                {"PeriodicidadPago", Nomina.Receptor.PeriodicidadPago}, {"MetodoPago", Comprobante.metodoDePago}, {"RFCEmisor", Comprobante.Emisor.rfc},
                {"RegistroPatronal", Nomina.Emisor.RegistroPatronal}, {"RFCReceptor", Comprobante.Receptor.rfc}, {"Curp", Nomina.Receptor.Curp},
                {"NumEmpleado", Nomina.Receptor.NumEmpleado}, {"TotalPercepciones", Nomina.TotalPercepciones}, {"TotalDeducciones", Nomina.TotalDeducciones}}
        End Function

        ''' <summary>
        ''' Un renglón nuevo de gRecibo por cada complemento Nomina del CFDI del archivo Path (Comprobante es el mismo archivo ya
        ''' leído), cada uno en su CLS_BookDataset; la tabla lleva además FechaUltimoPago y Metodo, los nombres con que la
        ''' importación con estatus lee FechaPago y MetodoPago.
        ''' </summary>
        Public Function GetNomina12BookDataSet_List(ByVal Path As String, ByVal Comprobante As cfdv3_2.Comprobante, ByVal UUID As String) As List(Of CLS_BookDataset)
            Try
                Dim Documento As New XmlDocument
                Documento.Load(Path)
                Dim Lista As New List(Of CLS_BookDataset)
                For Each Nodo As XmlElement In Documento.DocumentElement.SelectNodes(XPathNomina)
                    Dim Nomina As New NominaEntity
                    LeerNomina(Nodo, Nomina)
                    Dim Recibo As New CLS_BookDataset(BookName, BookName, Nothing, ConnectionString)
                    Recibo.HeaderTable.Columns.Add("FechaUltimoPago", GetType(String), "FechaPago")
                    Recibo.HeaderTable.Columns.Add("Metodo", GetType(String), "MetodoPago")
                    Dim Renglon As DataRow = Recibo.HeaderTable.NewRow
                    For Each Valor In ValoresRecibo(Nomina, Comprobante, UUID)
                        Renglon(Valor.Key) = If(Valor.Value, DBNull.Value)
                    Next
                    Recibo.HeaderTable.Rows.Add(Renglon)
                    Lista.Add(Recibo)
                Next
                Return Lista
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>El CLS_BookDataset del primer complemento Nomina del CFDI (Nothing si no trae).</summary>
        Public Function GetNominaBookDataSet(ByVal Path As String, ByVal Comprobante As cfdv3_2.Comprobante, ByVal UUID As String) As CLS_BookDataset
            Return GetNomina12BookDataSet_List(Path, Comprobante, UUID).FirstOrDefault
        End Function

        ''' <summary>Pasa al comprobante el tipo de nómina, la periodicidad y la fecha de pago del recibo del archivo.</summary>
        Public Sub FillgMaestraObjectWithRecibo(ByVal gMaestraInfo As CLS_gMaestraInfo, ByVal Path As String)
            Dim Nomina As NominaEntity = GetNominaObject(Path)
            gMaestraInfo.TipoNomina = Nomina.TipoNomina
            gMaestraInfo.PeriodicidadPago = Nomina.Receptor.PeriodicidadPago
            Dim FechaPago As Date
            If Date.TryParse(Nomina.FechaPago, CultureInfo.InvariantCulture, DateTimeStyles.None, FechaPago) Then gMaestraInfo.FechaPago = FechaPago
        End Sub

        ''' <summary>Como FillgMaestraObjectWithRecibo: el mismo lector toma el complemento 1.1 o nomina12.</summary>
        Public Sub FillgMaestraObjectWithRecibo12(ByVal gMaestraInfo As CLS_gMaestraInfo, ByVal Path As String)
            FillgMaestraObjectWithRecibo(gMaestraInfo, Path)
        End Sub

        ''' <summary>El complemento de nómina del CFDI guardado en XmlPath; sin complemento, un NominaEntity vacío.</summary>
        Public Function GetNominaObject(ByVal XmlPath As String) As NominaEntity
            Dim Documento As New XmlDocument
            Documento.Load(XmlPath)
            Dim Nomina As New Global.CFDLib.Entities.Complementos.Nomina12.NominaEntity
            Dim Nodo As XmlElement = Documento.DocumentElement.SelectSingleNode(XPathNomina)
            If Nodo IsNot Nothing Then LeerNomina(Nodo, Nomina)
            Return Nomina
        End Function

        ''' <summary>El complemento de nómina entre los nodos de Complemento.Any del CFDI.</summary>
        Public Function CreateReceptorNominaObject(ByVal Nodos As List(Of XmlElement)) As Global.CFDLib.Entities.Complementos.Nomina12.NominaEntity
            Dim Nomina As New Global.CFDLib.Entities.Complementos.Nomina12.NominaEntity
            Dim Nodo As XmlElement = Nodos.Select(Function(n) CType(n.SelectSingleNode(XPathNomina), XmlElement)).FirstOrDefault(Function(n) n IsNot Nothing)
            If Nodo IsNot Nothing Then LeerNomina(Nodo, Nomina)
            Return Nomina
        End Function

        ''' <summary>Los nodos Nomina (espacio http://www.sat.gob.mx/nomina o .../nomina12) del nodo o sus descendientes.</summary>
        Private Const XPathNomina As String = "descendant-or-self::*[local-name()='Nomina' and starts-with(namespace-uri(), 'http://www.sat.gob.mx/nomina')]"

        ''' <summary>Llena Nomina con el nodo Nomina del complemento.</summary>
        Private Sub LeerNomina(ByVal Nodo As XmlElement, ByVal Nomina As NominaEntity)
            ' En nomina 1.1 los datos del trabajador y el registro patronal son atributos del propio nodo Nomina.
            Dim Receptor As XmlElement = If(Hijo(Nodo, "Receptor"), Nodo)
            Dim Emisor As XmlElement = If(Hijo(Nodo, "Emisor"), Nodo)
            With Nomina
                .Version = Nodo.GetAttribute("Version")
                .TipoNomina = Nodo.GetAttribute("TipoNomina")
                .FechaPago = Nodo.GetAttribute("FechaPago")
                .FechaInicialPago = Nodo.GetAttribute("FechaInicialPago")
                .FechaFinalPago = Nodo.GetAttribute("FechaFinalPago")
                .NumDiasPagados = Nodo.GetAttribute("NumDiasPagados")
                .TotalPercepciones = Nodo.GetAttribute("TotalPercepciones")
                .TotalDeducciones = Nodo.GetAttribute("TotalDeducciones")
                .Emisor = New EmisorNominaEntity With {.RegistroPatronal = Emisor.GetAttribute("RegistroPatronal")}
                With .Receptor
                    .Curp = If(Receptor.HasAttribute("Curp"), Receptor.GetAttribute("Curp"), Receptor.GetAttribute("CURP"))
                    .Antigüedad = If(Receptor.HasAttribute("Antigüedad"), Receptor.GetAttribute("Antigüedad"), Receptor.GetAttribute("Antiguedad"))
                    .CuentaBancaria = If(Receptor.HasAttribute("CuentaBancaria"), Receptor.GetAttribute("CuentaBancaria"), Receptor.GetAttribute("CLABE"))
                    .NumEmpleado = Receptor.GetAttribute("NumEmpleado")
                    .Departamento = Receptor.GetAttribute("Departamento")
                    .Puesto = Receptor.GetAttribute("Puesto")
                    .NumSeguridadSocial = Receptor.GetAttribute("NumSeguridadSocial")
                    .RiesgoPuesto = Receptor.GetAttribute("RiesgoPuesto")
                    .TipoRegimen = Receptor.GetAttribute("TipoRegimen")
                    .TipoJornada = Receptor.GetAttribute("TipoJornada")
                    .TipoContrato = Receptor.GetAttribute("TipoContrato")
                    .Sindicalizado = Receptor.GetAttribute("Sindicalizado")
                    .PeriodicidadPago = Receptor.GetAttribute("PeriodicidadPago")
                    .ClaveEntFed = Receptor.GetAttribute("ClaveEntFed")
                    .SalarioBaseCotApor = Receptor.GetAttribute("SalarioBaseCotApor")
                    .SalarioDiarioIntegrado = Receptor.GetAttribute("SalarioDiarioIntegrado")
                    .Banco = Receptor.GetAttribute("Banco")
                    Dim FechaInicio As Date
                    If Date.TryParse(Receptor.GetAttribute("FechaInicioRelLaboral"), CultureInfo.InvariantCulture, DateTimeStyles.None, FechaInicio) Then .FechaInicioRelLaboral = FechaInicio
                End With
                Dim Percepciones As XmlElement = Hijo(Nodo, "Percepciones")
                If Percepciones IsNot Nothing Then
                    .PercepcionesEntity = New PercepcionesEntity
                    For Each Percepcion As XmlElement In Percepciones.SelectNodes("*[local-name()='Percepcion']")
                        .PercepcionesEntity.PersepcionEntity.Add(New PercepcionEntity With {.Clave = Percepcion.GetAttribute("Clave"), .Concepto = Percepcion.GetAttribute("Concepto")})
                    Next
                End If
                Dim Deducciones As XmlElement = Hijo(Nodo, "Deducciones")
                If Deducciones IsNot Nothing Then
                    .DeduccionesEntity = New DeduccionesEntity
                    For Each Deduccion As XmlElement In Deducciones.SelectNodes("*[local-name()='Deduccion']")
                        .DeduccionesEntity.DeduccionEntity.Add(New DeduccionEntity With {.Clave = Deduccion.GetAttribute("Clave"), .Concepto = Deduccion.GetAttribute("Concepto")})
                    Next
                End If
                ' HorasExtra cuelga de Nomina/HorasExtras en 1.1 y de cada Percepcion en nomina12.
                For Each HoraExtra As XmlElement In Nodo.SelectNodes(".//*[local-name()='HorasExtra']")
                    .HorasExtraEntity.Add(New HoraExtraEntity With {.TipoHoras = HoraExtra.GetAttribute("TipoHoras")})
                Next
                For Each Incapacidad As XmlElement In Nodo.SelectNodes(".//*[local-name()='Incapacidad']")
                    .IncapacidadEntity.Add(New IncapacidadEntity With {.TipoIncapacidad = Incapacidad.GetAttribute("TipoIncapacidad")})
                Next
            End With
        End Sub

        Private Function Hijo(ByVal Nodo As XmlElement, ByVal Nombre As String) As XmlElement
            Return Nodo.SelectSingleNode(String.Format("*[local-name()='{0}']", Nombre))
        End Function
    End Class
End Namespace
