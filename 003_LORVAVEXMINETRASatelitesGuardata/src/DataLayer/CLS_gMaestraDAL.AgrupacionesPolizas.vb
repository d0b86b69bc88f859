Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
    ''' <summary>Consultas y cambios de la maestra que llama CLS_gMaestraBAL (tablas por mes y UUID, agrupaciones, pólizas, estructura).</summary>
    Partial Public Class CLS_gMaestraDAL

        ''' <summary>Comprobantes del mes y año con origen en la lista Origen, como tabla; sin la columna XML si IncludeXML es falso.</summary>
        Public Function GetEntityObjectsbyMesAño2dt(ByVal Mes As String, ByVal Anio As Integer, ByVal IncludeXML As Boolean, ByVal FieldName As CLS_gMaestraInfo.FieldNames, Optional Origen As String = "Clientes,Proveedores,Recibos de Nómina") As DataTable
            Try
                Dim Parametros As New List(Of SqlParameter) From {New SqlParameter("@Mes", Mes), New SqlParameter("@Anio", Anio)}
                Return TablaPor(String.Format("[{0}] = @Mes AND [{1}] = @Anio", CLS_gMaestraInfo.FieldNames.Mes, CLS_gMaestraInfo.FieldNames.Año), Origen, IncludeXML, Parametros)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>El comprobante con ese UUID y origen en la lista Origen, como tabla; sin la columna XML si IncludeXML es falso.</summary>
        Public Function GetEntitydtbyUUID(ByVal IncludeXML As Boolean, ByVal FieldName As CLS_gMaestraInfo.FieldNames, ByVal UUID As String, Optional Origen As String = "Clientes,Proveedores,Recibos de Nómina") As DataTable
            Try
                Dim Parametros As New List(Of SqlParameter) From {New SqlParameter("@UUID", UUID)}
                Return TablaPor(String.Format("[{0}] = @UUID", CLS_gMaestraInfo.FieldNames.uuid), Origen, IncludeXML, Parametros)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        Private Function TablaPor(ByVal Condicion As String, ByVal Origen As String, ByVal IncludeXML As Boolean, ByVal Parametros As List(Of SqlParameter)) As DataTable
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}] WHERE {1} AND {2} ORDER BY [{3}]", TablaMaestra(), Condicion,
                                                                           CondicionEn(CLS_gMaestraInfo.FieldNames.Origen, Origen, "@Origen", Parametros), CLS_gMaestraInfo.FieldNames.ID), ConnectionString, Parametros.ToArray)
            If Not IncludeXML AndAlso dt.Columns.Contains(CLS_gMaestraInfo.FieldNames.XML) Then dt.Columns.Remove(CLS_gMaestraInfo.FieldNames.XML)
            Return dt
        End Function

        ''' <summary>SQL del reporte de recibos de nómina de los clientes (Satellite 0) o proveedores. El texto no está en el repositorio y queda vacío (el README lo lista).</summary>
        Public Function GetNomina(ByVal Satellite As Integer, ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsComprobante As CLS_gComprobanteInfo.FieldNames, ByVal FieldsRecibo As CLS_ReciboInfo.FieldNames) As String
            Return String.Empty
        End Function

        ''' <summary>SQL del reporte de recibos de nómina por RFC para Excel. El texto no está en el repositorio y queda vacío (el README lo lista).</summary>
        Public Function GetNominaExcelRFC(ByVal Satellite As Integer, ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsComprobante As CLS_gComprobanteInfo.FieldNames, ByVal FieldsRecibo As CLS_ReciboInfo.FieldNames) As String
            Return String.Empty
        End Function

        ''' <summary>Pasa los comprobantes del libro de la agrupación oldIdAgrupacion a newIdAgrupacion dentro de la transacción; devuelve cuántos cambió.</summary>
        Public Function UpdateIdAgrupaciones(ByVal BookName As String, ByVal newIdAgrupacion As Integer, ByVal oldIdAgrupacion As Integer, ByVal Transaction As CLS_SqlCommandWithTransaction) As Integer
            Dim sTabla As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName, Transaction)
            If String.IsNullOrEmpty(sTabla) Then Throw New Exception(String.Format("El libro {0} no está en el catálogo", BookName))
            Return Transaction.ExecuteNonQuery(String.Format("UPDATE [{0}] SET [{1}] = @Nueva WHERE [{1}] = @Anterior", sTabla, CLS_gMaestraInfo.FieldNames.AgrupacionId),
                                               New SqlParameter("@Nueva", newIdAgrupacion), New SqlParameter("@Anterior", oldIdAgrupacion))
        End Function

        ''' <summary>Si algún comprobante pertenece a la agrupación.</summary>
        Public Function ExistenFacturas(ByVal IdAgrupacion As Integer) As Boolean
            Return CInt(SqlHelper.ExecuteScalar(String.Format("SELECT COUNT(*) FROM [{0}] WHERE [{1}] = @Id", TablaMaestra(), CLS_gMaestraInfo.FieldNames.AgrupacionId), ConnectionString, New SqlParameter("@Id", IdAgrupacion))) > 0
        End Function

        ''' <summary>Borra el comprobante; devuelve cuántos borró.</summary>
        Public Function Delete(ByVal Id As Integer) As Integer
            Try
                Return SqlHelper.ExecuteNonQuery(String.Format("DELETE FROM [{0}] WHERE [{1}] = @Id", TablaMaestra(), CLS_gMaestraInfo.FieldNames.ID), ConnectionString, New SqlParameter("@Id", Id))
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>Agrega a la tabla de la maestra las columnas de CLS_gMaestraInfo.FieldNames que le faltan, del tipo de la propiedad del mismo nombre.</summary>
        Public Sub AltergMaestra()
            Dim sTabla As String = TablaMaestra()
            Dim Existentes = SqlHelper.ExecuteDatatable("SELECT COLUMN_NAME FROM information_schema.Columns WHERE TABLE_NAME = @Tabla", ConnectionString, New SqlParameter("@Tabla", sTabla)) _
                             .Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString.ToUpper).ToList
            For Each Campo In GetType(CLS_gMaestraInfo.FieldNames).GetFields().Select(Function(f) f.GetValue(Nothing).ToString)
                If Existentes.Contains(Campo.ToUpper) Then Continue For
                Dim Propiedad = GetType(CLS_gMaestraInfo).GetProperty(Campo)
                Dim Tipo As String = If(Campo.StartsWith("Fecha"), "DATETIME", If(Campo.StartsWith("Id"), "INT", "NVARCHAR(MAX)"))
                If Propiedad IsNot Nothing Then
                    Select Case Type.GetTypeCode(Propiedad.PropertyType)
                        Case TypeCode.Int32 : Tipo = "INT"
                        Case TypeCode.Boolean : Tipo = "BIT"
                        Case TypeCode.Double : Tipo = "DECIMAL(18,6)"
                    End Select
                End If
                SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE [{0}] ADD [{1}] {2} NULL", sTabla, Campo, Tipo), ConnectionString)
            Next
        End Sub

        ''' <summary>Escribe el XML en un archivo temporal y devuelve su ruta.</summary>
        Public Function DownloadXml(ByVal XML As String) As String
            Dim Ruta As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
            System.IO.File.WriteAllText(Ruta, XML, System.Text.Encoding.UTF8)
            Return Ruta
        End Function

        ''' <summary>Quita la marca de póliza generada (y su fecha) de los comprobantes con esos Id.</summary>
        Public Function DesmarcarPoliza(ByVal Ids As List(Of String)) As Boolean
            Try
                Dim Parametros As New List(Of SqlParameter)
                Dim Query As String = String.Format("UPDATE [{0}] SET [{1}] = 0, [{2}] = NULL WHERE {3}", TablaMaestra(), CLS_gMaestraInfo.FieldNames.PolizaGenerada,
                                                    CLS_gMaestraInfo.FieldNames.FechaGeneracionPoliza, CondicionEn(CLS_gMaestraInfo.FieldNames.ID, String.Join(",", Ids), "@Id", Parametros))
                Return SqlHelper.ExecuteNonQuery(Query, ConnectionString, Parametros.ToArray) > 0
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

    End Class
End Namespace
