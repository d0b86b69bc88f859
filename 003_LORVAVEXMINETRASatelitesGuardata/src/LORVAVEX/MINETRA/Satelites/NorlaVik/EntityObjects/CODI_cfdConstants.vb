Namespace Global.LORVAVEX.MINETRA.Satelites.NorlaVik.EntityObjects
    ''' <summary>Los mismos espacios de nombres que CLS_cfdConstants, bajo el nombre que usan otros llamadores.</summary>
    Public Class CODI_cfdConstants
        Inherits CLS_cfdConstants
    End Class
End Namespace
