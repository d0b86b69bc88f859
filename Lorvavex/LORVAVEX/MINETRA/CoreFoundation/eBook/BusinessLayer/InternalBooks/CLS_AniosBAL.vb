Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
    ''' <summary>Libro interno de años (tabla eBook_Anios).</summary>
    Public Class CLS_AniosBAL
        ''' <summary>Id de la ayuda de años en TAB_EST; la crea si no existe.</summary>
        Public Shared Function GetHelp_Anios() As Integer
            Return New CLS_HELP().GetOrCreate(New CLS_TabEstInfo With {.Description = "Años", .Code = "SELECT a.Anio AS CODIGO, a.Anio AS DESCRIPCION",
                                                                       .TableName = "eBook_Anios", .Field1 = "Anio", .Header1 = "Año"})
        End Function
    End Class
End Namespace
