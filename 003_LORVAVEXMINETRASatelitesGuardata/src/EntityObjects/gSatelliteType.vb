Namespace EntityObjects
    ''' <summary>Lado de la maestra: 0 los clientes, 1 los proveedores (como CLS_gMaestraInfo.Satellite).</summary>
    Public Enum gSatelliteType
        Guardata_Clientes = 0
        Guardata_Proveedores = 1
    End Enum
End Namespace
