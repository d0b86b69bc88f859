' Holds the tax totals of one document along with lists of CLS_Retencion and CLS_Traslado items.
' Column names are given two ways that return the same strings: constants in Fields, and
' overridable properties in FieldNames that a derived class can change.
Namespace EntityObjects
    Public Class CLS_Impuestos

#Region "Propiedades"

        Public Property Id As Integer = 0
        ''' <summary>
        ''' Totals are kept as strings and start empty rather than Nothing, so callers can test or
        ''' join them without a null check.
        ''' </summary>
        Public Property TotalImpuestosRetenidos As String = String.Empty
        Public Property TotalImpuestosTrasladados As String = String.Empty
        ''' <summary>
        ''' Both lists start empty, so items can be added at once; the setters can still replace
        ''' them with Nothing.
        ''' </summary>
        Public Property Retenciones As List(Of CLS_Retencion) = New List(Of CLS_Retencion)
        Public Property Traslados As List(Of CLS_Traslado) = New List(Of CLS_Traslado)
        Public Property OperacionId As Integer = 0

#End Region

#Region "Constantes"

        Public Class Fields
            Public Const ID As String = "NUM_DOC"
            Public Const TotalImpuestosRetenidos As String = "TotalImpuestosRetenidos"
            Public Const TotalImpuestosTrasladados As String = "TotalImpuestosTrasladados"
            Public Const OperacionId As String = "OperacionId"
        End Class

        Public Class FieldNames
            ''' <summary>
            ''' These are instance members, so reading them needs a FieldNames object or a subclass,
            ''' unlike the shared constants in Fields.
            ''' </summary>
            Public Overridable ReadOnly Property ID As String
                Get
                    Return "NUM_DOC"
                End Get
            End Property
            Public Overridable ReadOnly Property TotalImpuestosRetenidos As String
                Get
                    Return "TotalImpuestosRetenidos"
                End Get
            End Property
            Public Overridable ReadOnly Property TotalImpuestosTrasladados As String
                Get
                    Return "TotalImpuestosTrasladados"
                End Get
            End Property
            Public Overridable ReadOnly Property OperacionId As String
                Get
                    Return "OperacionId"
                End Get
            End Property
        End Class

#End Region

    End Class
End Namespace
