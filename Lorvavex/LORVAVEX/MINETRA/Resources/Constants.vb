Namespace LORVAVEX.MINETRA.Resources
    Public Class Constants
        ''' <summary>Nombre del ensamblado raíz de Guardata (el de CLS_Guardata.m_AssemblyName), dueño de sus estructuras de libro.</summary>
        Public Const ELEMENT_GUARDATA_ROOT As String = "Guardata"
    End Class
End Namespace
