Namespace LORVAVEX.MINETRA.CoreFoundation
    ''' <summary>Constantes de los libros del sistema.</summary>
    Public Class ConstantBooks
        ''' <summary>Módulos dueños de adjuntos (ProgramSec).</summary>
        Public Enum ModuleName
            ReportEngine = eBook.CLS_CtrlProgramsEnum.ADM_Reports
        End Enum
    End Class
End Namespace
