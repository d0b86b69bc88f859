Namespace EntityObjects
    ''' <summary>
    ''' One document record: identifiers, both parties, dates, amounts, cancellation and policy
    ''' state, payroll fields, the XML text and five free observations; the class also holds
    ''' book-name constants and two enums.
    ''' </summary>
    Public Class CLS_gMaestraInfo

        ' Book names of the withholding reports.
        Public Const SAT_Retencion As String = "SAT_Retencion"
        ''' <summary>
        ''' Like SAT_Retencion, each text equals the constant's name.
        ''' </summary>
        Public Const SAT_RetencionCCOSTO As String = "SAT_RetencionCCOSTO"
        Public Const ClientBRATADOR As String = "ClientBRATADOR"
        Public Const ClientGruposITalvimex As String = "ClientGruposITalvimex"

        ' Satellite 0 is the customers' side and 1 the suppliers' side.
        Public Enum Satellite
            ''' <summary>
            ''' Only 2 has a name; 0 and 1, though described above, have no members, so Satellite
            ''' values 0 and 1 come out of ToString as "0" and "1", and a new Satellite variable
            ''' holds the unnamed 0.
            ''' </summary>
            eBratador = 2
        End Enum

        ''' <summary>
        ''' No explicit values, so PROVEEDOR is 0 and each next member one more, up to
        ''' COMPRA_AL_CREDITO at 4; inserting or reordering members changes the integers of the ones
        ''' after it.
        ''' </summary>
        Public Enum TipoComprobanteFenreVik
            PROVEEDOR
            ACREEDOR
            CLIENTE
            COMPRA_AL_CONTADO
            COMPRA_AL_CREDITO
        End Enum

#Region "Propiedades"

        Public Property ID As Integer = 0
        Public Property uuid As String = String.Empty
        Public Property Serie As String = String.Empty
        Public Property Folio As String = String.Empty
        Public Property Origen As String = String.Empty
        ''' <summary>
        ''' Text here, whereas CLS_OperacionInfo keeps TipoComprobante as an Integer.
        ''' </summary>
        Public Property TipoComprobante As String = String.Empty
        ''' <summary>
        ''' Both VersionCFDI and Version exist; only VersionCFDI has a FieldNames constant.
        ''' </summary>
        Public Property VersionCFDI As String = String.Empty
        Public Property Version As String = String.Empty
        Public Property RFCEmisor As String = String.Empty
        Public Property RazonSocialEmisor As String = String.Empty
        Public Property RFCReceptor As String = String.Empty
        Public Property RazonSocialReceptor As String = String.Empty
        ''' <summary>
        ''' The four dates hold Date.MinValue until assigned.
        ''' </summary>
        Public Property FechaFacturacion As Date
        Public Property FechaTimbrado As Date
        Public Property FechaPago As Date
        Public Property FechaCancelacion As Date
        ''' <summary>
        ''' Año is a number but Mes is text; the FieldNames constant keeps the ñ, so the column name
        ''' must use the same character.
        ''' </summary>
        Public Property Año As Integer = 0
        Public Property Mes As String = String.Empty
        Public Property Subtotal As Double = 0
        Public Property Descuento As Double = 0
        Public Property Iva As Double = 0
        Public Property ISHPorcentaje As Double = 0
        ''' <summary>
        ''' ISHImporte is stored, not computed from ISHPorcentaje and any amount here.
        ''' </summary>
        Public Property ISHImporte As Double = 0
        Public Property Total As Double = 0
        Public Property MontoPago As Double = 0
        Public Property Moneda As String = String.Empty
        ''' <summary>
        ''' Starts at 0, unlike CLS_OperacionInfo.Paridad at 1, so an amount multiplied by an unset
        ''' rate becomes 0: 500 × 0 = 0.
        ''' </summary>
        Public Property TipoDeCambio As Double = 0
        Public Property FormaDePago As String = String.Empty
        Public Property MetodoDePago As String = String.Empty
        Public Property LugarExpedicion As String = String.Empty
        ''' <summary>
        ''' Cancelado and CanceladoContabilizado are separate flags; nothing here keeps them
        ''' consistent, so either can be true alone.
        ''' </summary>
        Public Property Cancelado As Boolean
        Public Property CanceladoContabilizado As Boolean
        Public Property AcuseCancelado As String = String.Empty
        Public Property IsValid As Boolean
        Public Property Informacion As String = String.Empty
        Public Property XML As String = String.Empty
        Public Property IdPDF As Integer = 0
        Public Property AgrupacionId As Integer = 0
        Public Property Sucursal As Integer = 0
        Public Property ClaveNomina As String = String.Empty
        Public Property TipoNomina As String = String.Empty
        Public Property PeriodicidadPago As String = String.Empty
        ''' <summary>
        ''' PolizaGenerada and FechaGeneracionPoliza are set separately; the date stays
        ''' Date.MinValue unless a caller assigns it.
        ''' </summary>
        Public Property PolizaGenerada As Boolean
        Public Property FechaGeneracionPoliza As Date
        ''' <summary>
        ''' The five observation texts match the fields of CLS_gMaestraObservaciones_Info, which
        ''' carries them with only an Id and UUID.
        ''' </summary>
        Public Property Observaciones1 As String = String.Empty
        Public Property Observaciones2 As String = String.Empty
        Public Property Observaciones3 As String = String.Empty
        Public Property Observaciones4 As String = String.Empty
        Public Property Observaciones5 As String = String.Empty

#End Region

#Region "Constantes"

        ''' <summary>
        ''' Column names for the properties except Version; the entries from EstatusSAT onward name
        ''' columns that this class has no property for, so their values can be queried but not held
        ''' in an instance.
        ''' </summary>
        Public Class FieldNames
            Public Const ID As String = "ID"
            Public Const uuid As String = "uuid"
            Public Const Serie As String = "Serie"
            Public Const Folio As String = "Folio"
            Public Const Origen As String = "Origen"
            Public Const TipoComprobante As String = "TipoComprobante"
            Public Const VersionCFDI As String = "VersionCFDI"
            Public Const RFCEmisor As String = "RFCEmisor"
            Public Const RazonSocialEmisor As String = "RazonSocialEmisor"
            Public Const RFCReceptor As String = "RFCReceptor"
            Public Const RazonSocialReceptor As String = "RazonSocialReceptor"
            Public Const FechaFacturacion As String = "FechaFacturacion"
            Public Const FechaTimbrado As String = "FechaTimbrado"
            Public Const FechaPago As String = "FechaPago"
            Public Const FechaCancelacion As String = "FechaCancelacion"
            Public Const Año As String = "Año"
            Public Const Mes As String = "Mes"
            Public Const Subtotal As String = "Subtotal"
            Public Const Descuento As String = "Descuento"
            Public Const Iva As String = "Iva"
            Public Const ISHPorcentaje As String = "ISHPorcentaje"
            Public Const ISHImporte As String = "ISHImporte"
            Public Const Total As String = "Total"
            Public Const MontoPago As String = "MontoPago"
            Public Const Moneda As String = "Moneda"
            Public Const TipoDeCambio As String = "TipoDeCambio"
            Public Const FormaDePago As String = "FormaDePago"
            Public Const MetodoDePago As String = "MetodoDePago"
            Public Const LugarExpedicion As String = "LugarExpedicion"
            Public Const Cancelado As String = "Cancelado"
            Public Const CanceladoContabilizado As String = "CanceladoContabilizado"
            Public Const AcuseCancelado As String = "AcuseCancelado"
            Public Const IsValid As String = "IsValid"
            Public Const Informacion As String = "Informacion"
            Public Const XML As String = "XML"
            Public Const IdPDF As String = "IdPDF"
            Public Const AgrupacionId As String = "AgrupacionId"
            Public Const Sucursal As String = "Sucursal"
            Public Const ClaveNomina As String = "ClaveNomina"
            Public Const TipoNomina As String = "TipoNomina"
            Public Const PeriodicidadPago As String = "PeriodicidadPago"
            Public Const PolizaGenerada As String = "PolizaGenerada"
            Public Const FechaGeneracionPoliza As String = "FechaGeneracionPoliza"
            Public Const Observaciones1 As String = "Observaciones1"
            Public Const Observaciones2 As String = "Observaciones2"
            Public Const Observaciones3 As String = "Observaciones3"
            Public Const Observaciones4 As String = "Observaciones4"
            Public Const Observaciones5 As String = "Observaciones5"
            Public Const EstatusSAT As String = "EstatusSAT"
            Public Const FechaIniSAT As String = "FechaIniSAT"
            Public Const FechaUltSAT As String = "FechaUltSAT"
            Public Const FechaCambioEstatus As String = "FechaCambioEstatus"
            Public Const IdgEnvioCorreos As String = "IdgEnvioCorreos"
            Public Const numOrden As String = "numOrden"
        End Class

        ''' <summary>
        ''' Adds nothing: constants of FieldNames are reachable through the derived name too, so
        ''' fName.uuid and FieldNames.uuid are the same text.
        ''' </summary>
        Public Class fName
            Inherits FieldNames
        End Class

#End Region

    End Class
End Namespace
