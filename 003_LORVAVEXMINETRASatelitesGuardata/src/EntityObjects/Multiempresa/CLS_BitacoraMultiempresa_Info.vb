' Holds one multi-company run record: run dates, an RFC, three counters and a list of detail rows,
' each a detailsInfo. The nested FieldName and FieldName.Details classes give a string name for
' each property, tied to it only by matching text.
Namespace EntityObjects.Multiempresa
Public Class CLS_BitacoraMultiempresa_Info
    Public Class FieldName
        ''' <summary>
        ''' The header Id and the detail Id both map to the same "NUM_DOC" name. Code that tells
        ''' them apart must use the class they belong to, not the string.
        ''' </summary>
        Public Const Id As String = "NUM_DOC"
        Public Const FechaEjecucion As String = "FechaEjecucion"
        Public Const FechaTerminacion As String = "FechaTerminacion"
        Public Const FechaInicio As String = "FechaInicio"
        Public Const FechaFin As String = "FechaFin"
        Public Const RFC As String = "RFC"
        Public Const NumBuscados As String = "NumBuscados"
        Public Const NumError As String = "NumError"
        Public Const NumImportados As String = "NumImportados"
        Public Class Details
            Public Const Id As String = "NUM_DOC"
            Public Const UUID As String = "UUID"
            Public Const FechaCreacion As String = "FechaCreacion"
            Public Const RealizadoPor As String = "RealizadoPor"
            Public Const Archivo As String = "Archivo"
            Public Const RFCEmpresa As String = "RFCEmpresa"
            Public Const Status As String = "Status"
            Public Const Mensaje As String = "Mensaje"
        End Class
    End Class

    Public Property Id As Integer
    Public Property FechaEjecucion As Date
    Public Property FechaTerminacion As Date
    Public Property FechaInicio As Date
    Public Property FechaFin As Date
    Public Property RFC As String
    Public Property NumBuscados As Integer
    Public Property NumError As Integer
    Public Property NumImportados As Integer
    ''' <summary>
    ''' details is a public field, not a property, and starts as Nothing. Callers must assign a list
    ''' before adding rows.
    ''' </summary>
    Public details As List(Of detailsInfo)
    Public Class detailsInfo
#Region "Atributos"
        ''' <summary>
        ''' Each trailing comment names the FieldName.Details constant that its property pairs with.
        ''' </summary>
        Public Property Id As Integer 'NUM_DOC
            Public Property UUID As String 'UUID
            Public Property FechaCreacion As Date 'FechaCreacion
            Public Property RealizadoPor As String 'RealizadoPor
            Public Property Archivo As String 'Archivo
            Public Property RFCEmpresa As String 'RFCEmpresa
            Public Property Status As String 'Status
        Public Property Mensaje As String 'Mensaje
#End Region

    End Class

End Class
End Namespace
