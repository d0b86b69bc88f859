Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.Util
    ''' <summary>Nombres de filtros, parámetros, libros y reportes comunes.</summary>
    Public Class MyDic
        Public Const YEAR As String = "Anio"
        Public Const STR_Meses As String = "Mes"
        Public Const IdPeriodo As String = "IdPeriodo"
        Public Const CompanyId As String = "CompanyId"
        Public Const TitleReport As String = "TitleReport"
        Public Const TitleReportL2 As String = "TitleReportL2"
        ''' <summary>Valor inicial del título del reporte.</summary>
        Public Const ReportName As String = "Reporte de facturas y pagos"
        ''' <summary>Libro de los pagos que usa la ayuda de facturas y pagos (no está en el repositorio).</summary>
        Public Const ClaimBook As String = ""
        Public Const CLIENTSELECTMAPS As String = "CLIENTSELECTMAPS"
        Public Const Reporte_Comprobantes_de_Pago As String = "REPORTE.COMPROBANTES.DE.PAGO"
        ''' <summary>Plantilla SQL del reporte de comprobantes de pago (no está en el repositorio).</summary>
        Public Const CcomplmentosPagoReport As String = ""
    End Class
End Namespace
