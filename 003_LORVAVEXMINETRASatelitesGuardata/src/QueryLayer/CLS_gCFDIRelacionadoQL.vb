Namespace QueryLayer
    ''' <summary>SQL del libro gCFDIRelacionado: {0} es su tabla, {1} la operación.</summary>
    Public Class CLS_gCFDIRelacionadoQL
        Public Const SQL_SELECT As String = "SELECT * FROM [{0}] WHERE [" & EntityObjects.CLS_gCFDIRelacionadoInfo.Fields.OperacionId & "] = {1}"
        ''' <summary>Devuelve cuántos registros borró.</summary>
        Public Const SQL_DELETE As String = "DELETE FROM [{0}] WHERE [" & EntityObjects.CLS_gCFDIRelacionadoInfo.Fields.OperacionId & "] = {1}; SELECT @@ROWCOUNT"
    End Class
End Namespace
