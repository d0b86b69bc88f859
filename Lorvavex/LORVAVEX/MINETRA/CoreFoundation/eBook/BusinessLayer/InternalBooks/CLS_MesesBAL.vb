Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
    ''' <summary>Libro interno de meses (tabla eBook_Meses).</summary>
    Public Class CLS_MesesBAL
        ''' <summary>Id de la ayuda de meses en TAB_EST; la crea si no existe.</summary>
        Public Shared Function GetHelp_Meses() As Integer
            Return New CLS_HELP().GetOrCreate(New CLS_TabEstInfo With {.Description = "Meses", .Code = "SELECT a.Mes AS CODIGO, a.Nombre AS DESCRIPCION",
                                                                       .TableName = "eBook_Meses", .Field1 = "Mes", .Field2 = "Nombre", .Header1 = "Mes", .Header2 = "Nombre"})
        End Function
    End Class
End Namespace
