Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace DataLayer
    Partial Public Class CLS_gComprobanteDAL
        ''' <summary>La columna del Id del comprobante en su libro.</summary>
        Public ReadOnly Property GetIdComprobanteColumnName As String
            Get
                Return CLS_gComprobanteInfo.FieldNames.Id
            End Get
        End Property
    End Class
End Namespace
