' Pairs two complement objects, VehiculoUsado and CCE. Neither backing field is initialized, so
' both read as Nothing until assigned, and callers must check before dereferencing them.
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.Complementos

Namespace EntityObjects
Public Class CLS_ComplementoInfo

    Private m_VehiculoUsado As CLS_VehiculoUsadoInfo
    Public Property VehiculoUsado() As CLS_VehiculoUsadoInfo
        Get
            Return m_VehiculoUsado
        End Get
        Set(value As CLS_VehiculoUsadoInfo)
            m_VehiculoUsado = value
        End Set
    End Property

    Private m_CCE As CLS_ComercioExteriorInfo
    Public Property CCE() As CLS_ComercioExteriorInfo
        Get
            Return m_CCE
        End Get
        Set(value As CLS_ComercioExteriorInfo)
            m_CCE = value
        End Set
    End Property

End Class
End Namespace
