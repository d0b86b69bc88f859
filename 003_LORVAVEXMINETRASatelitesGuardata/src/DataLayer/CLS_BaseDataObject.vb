Namespace DataLayer
    ''' <summary>El objeto base de datos de PROCNASA bajo el nombre que usa el Core.</summary>
    Public Class CLS_BaseDataObject
        Inherits LORVAVEX.PROCNASA.DataAccess.CLS_BaseDataObject
    End Class
End Namespace
