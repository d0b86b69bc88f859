' Holds schedule settings paired with the columns named in FieldName: a day count, a time, a start
' and end date, and an on-off flag.
Namespace EntityObjects
   Public Class CLS_MonitorWSAlenInfo

#Region "Constantes"

      Class FieldName
         Public Const Dias As String = "Dias"
         Public Const Hora As String = "Hora"
         Public Const FechaInicio As String = "FechaInicio"
         Public Const FechaFin As String = "FechaFin"
         Public Const Automatico As String = "Automatico"
      End Class

#End Region

#Region "Propiedades"

      Public Property Dias As Integer
      Public Property Hora As DateTime
      Public Property FechaInicio As DateTime
      Public Property FechaFin As DateTime
      ''' <summary>
      ''' Unset, this Boolean is False.
      ''' </summary>
      Public Property Automatico As Boolean

#End Region

   End Class
End Namespace
