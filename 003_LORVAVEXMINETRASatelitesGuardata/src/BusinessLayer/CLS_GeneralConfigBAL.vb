Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace BusinessLayer
    ''' <summary>Configuración general (libro gGeneralConfig) a través de CLS_GeneralConfigDAL.</summary>
    Public Class CLS_GeneralConfigBAL
        Private _GeneralConfigDAL As New CLS_GeneralConfigDAL

        Public Property ConnectionString() As String
            Get
                Return _GeneralConfigDAL.ConnectionString
            End Get
            Set(ByVal value As String)
                _GeneralConfigDAL.ConnectionString = value
            End Set
        End Property

        ''' <summary>El registro de configuración; Nothing si el libro no tiene ninguno.</summary>
        Public Function GetGeneralConfig() As CLS_GeneralConfigInfo
            Return _GeneralConfigDAL.GetEntityObjects()
        End Function
    End Class
End Namespace
