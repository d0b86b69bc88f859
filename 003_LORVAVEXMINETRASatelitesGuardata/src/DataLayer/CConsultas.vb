Namespace DataLayer
    ''' <summary>SQL de los objetos de datos de Guardata: {0} es la tabla del libro.</summary>
    Public Class CConsultas
        Public Const FilesAttached_SelectAll As String = "SELECT * FROM [{0}]"
        Public Const FilesAttached_SelectBy As String = "SELECT * FROM [{0}] WHERE Id = {1}"
        ''' <summary>Los archivos de un registro de la maestra.</summary>
        Public Const FilesAttached_SelectByComprobanteIdMaestra As String = "SELECT * FROM [{0}] WHERE gMaestraId = {1}"
        ''' <summary>Devuelve cuántos registros borró.</summary>
        Public Const FilesAttached_Delete As String = "DELETE FROM [{0}] WHERE Id = {1}; SELECT @@ROWCOUNT"
    End Class

    ''' <summary>SQL de la exportación a Espirit. Los textos que sus llamadas no muestran no están en el repositorio y quedan vacíos (el README los lista).</summary>
    Public Class CConsultasEspirit
        Public Const SELECT_TEST_CONEXION As String = "SELECT 1"
        Public Const SELECT_TEST_TABLE As String = ""
        Public Const INSERT_CLASIFICADOR_EMPRESA As String = ""
        Public Const INSERT_CLASIFICADOR_SUCURSAL As String = ""
        Public Const INSERT_CLASIFICADOR_DEPTOS_PUESTOS As String = ""
    End Class
End Namespace
