Imports System.Configuration

Namespace MinetraLogic
    ''' <summary>Etiquetas del comprobante impreso, de la configuración del programa (appSettings con el nombre de cada miembro); sin valor son vacías.</summary>
    Public Module ConfigMinetra
        Public ReadOnly Property vTagCFDI_ComprobantePDF As String = Valor("vTagCFDI_ComprobantePDF")
        Public ReadOnly Property vTagCFD_ComprobantePDF As String = Valor("vTagCFD_ComprobantePDF")
        Public ReadOnly Property vTagRFC_ComprobantePDF As String = Valor("vTagRFC_ComprobantePDF")
        Public ReadOnly Property vTagTelefono_ComprobantePDF As String = Valor("vTagTelefono_ComprobantePDF")
        Public ReadOnly Property vTagPADDOR_ComprobantePDF As String = Valor("vTagPADDOR_ComprobantePDF")
        Public ReadOnly Property vTagNO_EXISTE_ComprobantePDF As String = Valor("vTagNO_EXISTE_ComprobantePDF")

        Private Function Valor(ByVal Nombre As String) As String
            Return If(ConfigurationManager.AppSettings(Nombre), "")
        End Function
    End Module
End Namespace
