Imports System.Xml.Serialization

Namespace EntityObjects.DIOT
    ''' <summary>
    ''' Invoice row of a customs declaration. Clave, Patente, Pedimento and SeccionAduanera also
    ''' appear in the date, guide and item identifier classes. The guide class reads the patent and
    ''' declaration number from differently named columns.
    ''' </summary>
    Public Class CLS_Facturas_Info

#Region "Propiedades"

        ''' <summary>
        ''' Propiedad Num_Doc
        ''' </summary>
        Public Property Id As Integer

        ''' <summary>
        ''' Propiedad Clave
        ''' </summary>
        Public Property Clave As String

        ''' <summary>
        ''' Propiedad Patente
        ''' </summary>
        Public Property Patente As String

        ''' <summary>
        ''' Propiedad Pedimento
        ''' </summary>
        Public Property Pedimento As String

        ''' <summary>
        ''' Propiedad SeccionAduanera
        ''' </summary>
        Public Property SeccionAduanera As String

        ''' <summary>
        ''' Propiedad FechaFacturacion
        ''' </summary>
        Public Property FechaFacturacion As Date

        ''' <summary>
        ''' Propiedad NumeroFactura
        ''' </summary>
        Public Property NumeroFactura As String

        ''' <summary>
        ''' Propiedad TerminoFacturacion
        ''' </summary>
        Public Property TerminoFacturacion As String

        ''' <summary>
        ''' Propiedad MonedaFacturacion
        ''' </summary>
        Public Property MonedaFacturacion As String

        ''' <summary>
        ''' Propiedad ValorDolares
        ''' </summary>
        Public Property ValorDolares As Double

        ''' <summary>
        ''' Propiedad ValorMonedaExtranjera
        ''' </summary>
        Public Property ValorMonedaExtranjera As Double

        ''' <summary>
        ''' Propiedad PaisFacturacion
        ''' </summary>
        Public Property PaisFacturacion As String

        ''' <summary>
        ''' Propiedad EntidadFedFacturacion
        ''' </summary>
        Public Property EntidadFedFacturacion As String

        ''' <summary>
        ''' Propiedad IndentFiscalProveedor
        ''' </summary>
        Public Property IndentFiscalProveedor As String

        ''' <summary>
        ''' Propiedad ProveedorMercancia
        ''' </summary>
        Public Property ProveedorMercancia As String

        ''' <summary>
        ''' Propiedad CalleProveedor
        ''' </summary>
        Public Property CalleProveedor As String

        ''' <summary>
        ''' Propiedad NumInteriorProveedor
        ''' </summary>
        Public Property NumInteriorProveedor As String

        ''' <summary>
        ''' Propiedad NumExteriorProveedor
        ''' </summary>
        Public Property NumExteriorProveedor As String

        ''' <summary>
        ''' Propiedad CpProveedor
        ''' </summary>
        Public Property CpProveedor As String

        ''' <summary>
        ''' Propiedad MunicipioProveedor
        ''' </summary>
        Public Property MunicipioProveedor As String

        ''' <summary>
        ''' Propiedad FechaPagoReal
        ''' </summary>
        Public Property FechaPagoReal As Date

#End Region

        ''' <summary>
        ''' Column names the properties are read from, one constant per property under the same
        ''' name. Renaming a property does not rename its column, so each pair has to be kept in
        ''' step by hand.
        ''' </summary>
        Public Class FieldNames

#Region "Propiedades"

            ''' <summary>
            ''' The Id property reads from "Num_Doc", not from a column named Id. The same mapping
            ''' holds in every record class here.
            ''' </summary>
            Public Const Id As String = "Num_Doc"

            Public Const Clave As String = "Clave"

            Public Const Patente As String = "Patente"

            Public Const Pedimento As String = "Pedimento"

            Public Const SeccionAduanera As String = "SeccionAduanera"

            Public Const FechaFacturacion As String = "FechaFacturacion"

            Public Const NumeroFactura As String = "NumeroFactura"

            Public Const TerminoFacturacion As String = "TerminoFacturacion"

            Public Const MonedaFacturacion As String = "MonedaFacturacion"

            ''' <summary>
            ''' ValorDolares and ValorMonedaExtranjera come from separate Double columns. Nothing in
            ''' this class converts one into the other.
            ''' </summary>
            Public Const ValorDolares As String = "ValorDolares"

            Public Const ValorMonedaExtranjera As String = "ValorMonedaExtranjera"

            Public Const PaisFacturacion As String = "PaisFacturacion"

            Public Const EntidadFedFacturacion As String = "EntidadFedFacturacion"

            Public Const IndentFiscalProveedor As String = "IndentFiscalProveedor"

            Public Const ProveedorMercancia As String = "ProveedorMercancia"

            Public Const CalleProveedor As String = "CalleProveedor"

            Public Const NumInteriorProveedor As String = "NumInteriorProveedor"

            Public Const NumExteriorProveedor As String = "NumExteriorProveedor"

            Public Const CpProveedor As String = "CpProveedor"

            Public Const MunicipioProveedor As String = "MunicipioProveedor"

            ''' <summary>
            ''' These are Const values, so other assemblies compile the string into their own code.
            ''' After changing one, rebuild every caller.
            ''' </summary>
            Public Const FechaPagoReal As String = "FechaPagoReal"

#End Region

        End Class

    End Class
End Namespace
