' Holds one row read from a view as a flat record with one property per column. The nested
' FieldNames class gives the column name for each property, so code that fills or reads the record
' pairs each constant with the property of the same name. Dates, amounts and flags are typed, the
' other columns are strings, and Vistas gives numbered choices that go with the record.
Namespace EntityObjects

    Public Class CLS_ImportTHFromView_Info

#Region "Enums"

        ''' <summary>
        ''' Members start at 1, so a Vistas left at its default value of 0 matches none of them; any
        ''' stored or compared number depends on these values staying as set.
        ''' </summary>
        Enum Vistas
            Emitidos = 1
            Recibidos = 2
            Recibos = 3
        End Enum

#End Region

#Region "Constants"

        Class FieldNames
            ''' <summary>
            ''' Every constant matches its own name except this one: the Id property reads the
            ''' Num_Doc column.
            ''' </summary>
            Public Const Id As String = "Num_Doc"
            Public Const VERSION As String = "VERSION"
            Public Const TIPO_COMPROBANTE As String = "TIPO_COMPROBANTE"
            Public Const FACTURA As String = "FACTURA"
            Public Const SERIE As String = "SERIE"
            Public Const UUID As String = "UUID"
            Public Const ORIGEN As String = "ORIGEN"
            Public Const FECHA_TIMBRADO As String = "FECHA_TIMBRADO"
            Public Const NOMBRE_EMISOR As String = "NOMBRE_EMISOR"
            Public Const NOMBRE_RECEPTOR As String = "NOMBRE_RECEPTOR"
            Public Const RFC_EMISOR As String = "RFC_EMISOR"
            Public Const RFC_RECEPTOR As String = "RFC_RECEPTOR"
            Public Const FECHA_FACTURACION As String = "FECHA_FACTURACION"
            Public Const FORMA_PAGO As String = "FORMA_PAGO"
            Public Const METODO_PAGO As String = "METODO_PAGO"
            Public Const MONEDA As String = "MONEDA"
            Public Const TIPO_CAMBIO As String = "TIPO_CAMBIO"
            Public Const SUBTOTAL As String = "SUBTOTAL"
            Public Const IVA As String = "IVA"
            Public Const TOTAL As String = "TOTAL"
            Public Const CANCELADO As String = "CANCELADO"
            Public Const CLAVE_NOMINA As String = "CLAVE_NOMINA"
            Public Const TIPO_NOMINA As String = "TIPO_NOMINA"
            Public Const PERIODICIDAD_PAGO As String = "PERIODICIDAD_PAGO"
            Public Const PERIODICIDAD_NOMINA As String = "PERIODICIDAD_NOMINA"
            Public Const USO_CFDI As String = "USO_CFDI"
            Public Const XML_CADENA As String = "XML_CADENA"
            Public Const XML_VALUE As String = "XML_VALUE"
            Public Const APLICADO As String = "APLICADO"
        End Class

#End Region

#Region "Propiedades"

        Public Property Id As Integer
        Public Property VERSION As String
        Public Property TIPO_COMPROBANTE As String
        Public Property FACTURA As String
        Public Property SERIE As String
        Public Property UUID As String
        Public Property ORIGEN As String
        ''' <summary>
        ''' The dates are non-nullable DateTime, so a missing value cannot be held here and an unset
        ''' property stays at DateTime.MinValue.
        ''' </summary>
        Public Property FECHA_TIMBRADO As DateTime
        Public Property NOMBRE_EMISOR As String
        Public Property NOMBRE_RECEPTOR As String
        Public Property RFC_EMISOR As String
        Public Property RFC_RECEPTOR As String
        Public Property FECHA_FACTURACION As DateTime
        Public Property FORMA_PAGO As String
        Public Property METODO_PAGO As String
        Public Property MONEDA As String
        ''' <summary>
        ''' Amounts here are Double, unlike the Decimal tax amounts in CLS_ImpuestoInfo, and unset
        ''' ones read as 0.
        ''' </summary>
        Public Property TIPO_CAMBIO As Double
        Public Property SUBTOTAL As Double
        Public Property IVA As Double
        Public Property TOTAL As Double
        ''' <summary>
        ''' Held as an Integer rather than a Boolean, and 0 when unset.
        ''' </summary>
        Public Property CANCELADO As Integer
        Public Property CLAVE_NOMINA As String
        Public Property TIPO_NOMINA As String
        Public Property PERIODICIDAD_PAGO As String
        Public Property PERIODICIDAD_NOMINA As String
        Public Property USO_CFDI As String
        Public Property XML_CADENA As String
        Public Property XML_VALUE As String
        Public Property APLICADO As Double
#End Region

    End Class

End Namespace
