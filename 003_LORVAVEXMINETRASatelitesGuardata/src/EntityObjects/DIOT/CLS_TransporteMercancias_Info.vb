' Holds one transport-of-goods record as plain properties, with the nested FieldNames constants
' giving a string name for each property. The constants and properties are tied only by matching
' text, so renaming one side means changing the other by hand.
Namespace EntityObjects.DIOT
Public Class CLS_TransporteMercancias_Info
    Public Class FieldNames
        ''' <summary>
        ''' Id is the one constant that differs from its property name: it maps to "Num_Doc". Every
        ''' other constant repeats its property's name exactly.
        ''' </summary>
        Public Const Id As String = "Num_Doc"
        Public Const Clave As String = "Clave"
        Public Const PatenteAduana As String = "PatenteAduana"
        Public Const NumeroPedimento As String = "NumeroPedimento"
        Public Const SeccionAduanera As String = "SeccionAduanera"
        Public Const RFCTransportista As String = "RFCTransportista"
        Public Const CURPTransportista As String = "CURPTransportista"
        Public Const NombreTransportista As String = "NombreTransportista"
        Public Const ClavePaísTransporte As String = "ClavePaísTransporte"
        Public Const IdentificadorTransporte As String = "IdentificadorTransporte"
        Public Const FechaPagoReal As String = "FechaPagoReal"
    End Class
    Public Property Id As Integer
    Public Property Clave As String
    Public Property PatenteAduana As String
    Public Property NumeroPedimento As String
    Public Property SeccionAduanera As String
    Public Property RFCTransportista As String
    Public Property CURPTransportista As String
    Public Property NombreTransportista As String
    Public Property ClavePaísTransporte As String
    Public Property IdentificadorTransporte As String
    Public Property FechaPagoReal As DateTime
End Class
End Namespace
