Namespace CFDLib.Entities
    ''' <summary>Complemento de nómina (nomina 1.1 o nomina12) de un CFDI: datos del pago, emisor, receptor, percepciones, deducciones, horas extra e incapacidades.</summary>
    Public Class NominaEntity
        Public Property Version As String = ""
        Public Property TipoNomina As String = ""
        Public Property FechaPago As String = ""
        Public Property FechaInicialPago As String = ""
        Public Property FechaFinalPago As String = ""
        Public Property NumDiasPagados As String = ""
        Public Property TotalPercepciones As String = ""
        Public Property TotalDeducciones As String = ""
        Public Property Emisor As EmisorNominaEntity
        Public Property Receptor As ReceptorNominaEntity = New ReceptorNominaEntity
        ''' <summary>Nothing cuando el complemento no trae el nodo Percepciones.</summary>
        Public Property PercepcionesEntity As Global.CFDLib.Entities.PercepcionesEntity
        ''' <summary>Nothing cuando el complemento no trae el nodo Deducciones.</summary>
        Public Property DeduccionesEntity As Global.CFDLib.Entities.DeduccionesEntity
        Public Property HorasExtraEntity As New List(Of HoraExtraEntity)
        Public Property IncapacidadEntity As New List(Of Global.CFDLib.Entities.IncapacidadEntity)
    End Class
End Namespace
