Namespace DataLayer
    ''' <summary>
    ''' Plantillas SQL de los reportes de impuestos por mes; sus marcadores son cadenas ocultas (StringTable.GetText).
    ''' Los textos no están en el repositorio y quedan vacíos (el README los lista).
    ''' </summary>
    Public Class QueryTemplates
        Private Const SQL_IMPUESTOS_SUM_33 As String = ""
        Private Const SQL_FACTURAS_IMPUESTOS_SUM As String = ""
        Private Const SQL_FACTURAS_IMPUESTOS_SUM_33 As String = ""

        Public Shared Function GetImpuestosSum33Query() As String
            Return SQL_IMPUESTOS_SUM_33
        End Function

        Public Shared Function GetFacturasImpuestosSumQuery() As String
            Return SQL_FACTURAS_IMPUESTOS_SUM
        End Function

        Public Shared Function GetFacturasImpuestosSum33Query() As String
            Return SQL_FACTURAS_IMPUESTOS_SUM_33
        End Function
    End Class
End Namespace
