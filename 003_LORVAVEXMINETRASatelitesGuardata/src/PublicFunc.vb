''' <summary>Textos de procedimientos almacenados que Guardata crea cuando faltan en la base.</summary>
Public Class PublicFunc
    Public Class gSQLStores
        ''' <summary>
        ''' CREATE PROCEDURE GetEntradasSalidas, con las marcas #FROMTABLE, #WHEREPREFIX y WherePrefix que reemplaza
        ''' CLS_gMaestraBAL.ValidExistProcedures. Su texto no está en el repositorio: vacío.
        ''' </summary>
        Public Const GetEntradasSalidas As String = ""
    End Class
End Class
