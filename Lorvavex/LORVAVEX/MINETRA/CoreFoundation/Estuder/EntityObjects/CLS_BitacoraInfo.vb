Namespace LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
    ''' <summary>Entrada de la bitácora de Estuder (tabla Est_Bitacora).</summary>
    Public Class CLS_BitacoraInfo
        ''' <summary>Tipo de la entrada; se guarda su nombre.</summary>
        Public Enum eType
            Informacion
        End Enum
    End Class
End Namespace
