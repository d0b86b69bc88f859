Namespace CFDLib.Entities
    ''' <summary>Trabajador del complemento de nómina (nodo Receptor de nomina12; atributos del nodo Nomina en 1.1).</summary>
    Public Class ReceptorNominaEntity
        Public Property Curp As String = ""
        Public Property NumEmpleado As String = ""
        Public Property Departamento As String = ""
        Public Property Puesto As String = ""
        Public Property Antigüedad As String = ""
        Public Property NumSeguridadSocial As String = ""
        Public Property RiesgoPuesto As String = ""
        Public Property TipoRegimen As String = ""
        Public Property TipoJornada As String = ""
        Public Property TipoContrato As String = ""
        Public Property Sindicalizado As String = ""
        ''' <summary>Sin fecha en el complemento queda en el valor por omisión (año 1).</summary>
        Public Property FechaInicioRelLaboral As Date
        Public Property PeriodicidadPago As String = ""
        Public Property ClaveEntFed As String = ""
        Public Property SalarioBaseCotApor As String = ""
        Public Property SalarioDiarioIntegrado As String = ""
        Public Property Banco As String = ""
        Public Property CuentaBancaria As String = ""
    End Class
End Namespace
