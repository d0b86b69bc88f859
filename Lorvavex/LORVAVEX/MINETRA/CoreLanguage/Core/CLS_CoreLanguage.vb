Namespace LORVAVEX.MINETRA.CoreLanguage.Core
    ''' <summary>Textos del idioma del sistema: nombres de columnas comunes de los resultados.</summary>
    Public Class CLS_CoreLanguage
        Public Property CampoCustom1 As String = "CampoCustom1"

        Public Shared Function GetLenguageText() As CLS_CoreLanguage
            Return New CLS_CoreLanguage
        End Function
    End Class
End Namespace
