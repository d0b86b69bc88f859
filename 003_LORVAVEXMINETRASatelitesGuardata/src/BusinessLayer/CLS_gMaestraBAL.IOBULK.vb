Namespace BusinessLayer
    Partial Public Class CLS_gMaestraBAL
        ''' <summary>Tabla vacía con las columnas del encabezado del libro.</summary>
        Public Function GetTableSchemaG(ByVal Book As String) As DataTable
            Return GetTableSchemaG(Book, "E")
        End Function
    End Class
End Namespace
