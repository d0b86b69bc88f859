Namespace BusinessLayer
    ''' <summary>Nombres, descripciones y preguntas de los reportes y tableros de GuarData.</summary>
    Public Class DictionaryGuardata
        Public Const FacturasPagosClientes As String = "REPORTE.FACTURAS.PAGOS.CLIENTES"
        Public Const FacturasPagosProveedores As String = "REPORTE.FACTURAS.PAGOS.PROVEEDORES"
        ''' <summary>{0} clientes o proveedores; {1} y {2} el origen de los RFC.</summary>
        Public Const ReportDesc As String = "Facturas y pagos de {0}{1}{2}"
        Public Const ReportClientes As String = "clientes"
        Public Const ReportProveedores As String = "proveedores"
        Public Const FromRFCF As String = " (Facturak)"
        Public Const FromRFCG As String = " (GuarData)"
        Public Const ComprobantesconPagoLineal As String = "Comprobantes con pago"
        Public Const LabelNoExisteTablaTest As String = "No existe el libro {0}"
        Public Const SelectAnio As String = "Seleccione el año"
        Public Const SelectMes As String = "Seleccione el mes"
        Public Const SelectPeriodo As String = "Seleccione el periodo"
        Public Const TitleL1 As String = "Título"
        Public Const TitleL2 As String = "Subtítulo"
        ''' <summary>Diseño XML del tablero Empresas vs SAT Anual (no está en el repositorio).</summary>
        Public Const xReporteEmpresasVsSATAnual As String = ""
    End Class
End Namespace
