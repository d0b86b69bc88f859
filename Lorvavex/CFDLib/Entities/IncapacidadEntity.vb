Namespace CFDLib.Entities
    ''' <summary>Una incapacidad del complemento de nómina; TipoIncapacidad es la clave del catálogo c_TipoIncapacidad (01 riesgo de trabajo, 02 enfermedad, 03 maternidad).</summary>
    Public Class IncapacidadEntity
        Public Property TipoIncapacidad As String = ""
    End Class
End Namespace
