Namespace BusinessLayer
    Partial Public Class CLS_gMaestraBAL
        ''' <summary>Estatus ante el SAT guardados en gMaestra.EstatusSAT (el servicio los da en mayúsculas).</summary>
        Public Class ComprobanteEstatus
            Public Const Cancelado As String = "CANCELADO"
        End Class

        ''' <summary>Tabla vacía con las columnas del encabezado del libro.</summary>
        Public Function GetTableSchemaG(ByVal Book As String) As DataTable
            Return GetTableSchemaG(Book, "E")
        End Function
    End Class
End Namespace
