' Holds one tax entry tied to a document detail line, with each property paired to the column
' named in FieldName. Rate, base and amount are Decimal, so their values stay exact.
Namespace EntityObjects
   Public Class CLS_ImpuestoProducto_Info

#Region "Constantes"

      Class FieldName
         ''' <summary>
         ''' Id maps to the Num_Doc column, not to a column named Id, as in the other record
         ''' classes.
         ''' </summary>
         Public Const Id As String = "Num_Doc"
         Public Const IdDetalle As String = "IdDetalle"
         Public Const Tipo As String = "Tipo"
         Public Const Impuesto As String = "Impuesto"
         Public Const TipoFactor As String = "TipoFactor"
         Public Const TasaOCuota As String = "TasaOCuota"
         Public Const Base As String = "Base"
         Public Const Importe As String = "Importe"
      End Class

#End Region

#Region "Propiedades"

      Public Property Id As Integer
      Public Property IdDetalle As Integer
      Public Property Tipo As String
      Public Property Impuesto As String
      Public Property TipoFactor As String
      Public Property TasaOCuota As Decimal
      Public Property Base As Decimal
      Public Property Importe As Decimal

#End Region

   End Class
End Namespace
