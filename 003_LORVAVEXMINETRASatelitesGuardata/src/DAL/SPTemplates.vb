Namespace DAL
    ''' <summary>
    ''' Plantillas de procedimientos almacenados de los libros; sus marcadores son &lt;@TABLANAME@&gt;, &lt;@BOOKNAME@&gt; y &lt;@TABLEFATHER@&gt;.
    ''' El texto no está en el repositorio y queda vacío (el README lo lista).
    ''' </summary>
    Public Class SPTemplates
        Public Const StoredProcedureInsertDeleteUpdateTemplate As String = ""
    End Class
End Namespace
