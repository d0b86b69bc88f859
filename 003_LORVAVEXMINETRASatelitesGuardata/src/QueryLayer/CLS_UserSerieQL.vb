Namespace QueryLayer
    ''' <summary>SQL del libro de series por usuario: {0} es su tabla, {1} el usuario.</summary>
    Public Class CLS_UserSerieQL
        Public Const SQL_Select As String = "SELECT * FROM [{0}] WHERE [" & EntityObjects.CatUserSerie.Usuario & "] = '{1}'"
        Public Const SQL_Delete As String = "DELETE FROM [{0}] WHERE [" & EntityObjects.CatUserSerie.Usuario & "] = '{1}'"
    End Class
End Namespace
