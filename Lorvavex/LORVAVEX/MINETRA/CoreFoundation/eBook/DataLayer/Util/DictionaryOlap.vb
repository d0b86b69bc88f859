Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.Util
    ''' <summary>Nombres y diseño de los cubos OLAP.</summary>
    Public Class DictionaryOlap
        Public Const GuardataClientes As String = "Guardata Clientes"
        Public Const GuardataProveedores As String = "Guardata Proveedores"
        ''' <summary>Diseño XML del cubo (no está en el repositorio).</summary>
        Public Const sCubeCustom As String = ""
    End Class
End Namespace
