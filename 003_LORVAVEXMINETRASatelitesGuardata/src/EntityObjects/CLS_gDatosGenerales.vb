Namespace EntityObjects
    ''' <summary>Nombres de los libros generales de Guardata que leen los reportes de pólizas.</summary>
    Public Class CLS_gDatosGenerales
        Public Class Polizas
            Public Class Cuentas
                ''' <summary>Cuentas de las notas de crédito.</summary>
                Public Const NotasCredito As String = "NotasCredito"
            End Class

            Public Class Actualizaciones
                ''' <summary>Pólizas por actualizar (tGEN_POLIZAS_ACTUALIZAR).</summary>
                Public Const Poliza As String = "tGEN_POLIZAS_ACTUALIZAR"
            End Class
        End Class
    End Class
End Namespace
