Namespace BusinessLayer
    ''' <summary>Consultas de folio repetido y de UUID único en el libro del mes de una fecha.</summary>
    Partial Public Class CLS_ComprobanteBAL
        ''' <summary>True si el folio ya está en el libro del mes de Fecha.</summary>
        Public Function FolioRepetidoMensual(ByVal FolioNumber As String, ByVal Fecha As Date) As Boolean
            Return Me.m_ComprobanteDAO.FolioRepetidoBMensual(FolioNumber, Fecha)
        End Function

        ''' <summary>True si el libro del mes de Fecha existe y no tiene el UUID.</summary>
        Public Function UniqueUUIDBMes(ByVal UUID As String, ByVal Fecha As Date) As Boolean
            Return Me.m_ComprobanteDAO.UniqueUUIDBMes(UUID, Fecha)
        End Function
    End Class
End Namespace
