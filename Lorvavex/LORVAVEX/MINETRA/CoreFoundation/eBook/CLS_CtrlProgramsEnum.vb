Namespace LORVAVEX.MINETRA.CoreFoundation.eBook
    ''' <summary>Programas del sistema; su número es el ProgramSec con que se guardan sus adjuntos.</summary>
    Public Enum CLS_CtrlProgramsEnum
        ADM_Reports = 1
    End Enum
End Namespace
