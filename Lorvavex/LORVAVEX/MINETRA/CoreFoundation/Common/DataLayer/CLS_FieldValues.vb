Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer

Namespace LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
    ''' <summary>Campo de un registro de libro: nombre de columna, valor y tipo.</summary>
    Public Class CLS_FieldValues
        Public Property FieldName As String
        Public Property Value As Object
        Public Property FieldType As ModEnums.FieldType

        ''' <summary>
        ''' FieldType defaults to None, which no Case in GetSqlValue handles, so such a value goes
        ''' to SQL unchanged.
        ''' </summary>
        Public Sub New(ByVal FieldName As String, ByVal Value As Object, Optional ByVal FieldType As ModEnums.FieldType = ModEnums.FieldType.None)
            Me.FieldName = FieldName
            Me.Value = Value
            Me.FieldType = FieldType
        End Sub

        ''' <summary>El valor convertido según FieldType para un parámetro SQL; vacío (o fecha anterior a 1753) es DBNull.</summary>
        Public Function GetSqlValue() As Object
            If Value Is Nothing OrElse IsDBNull(Value) Then Return DBNull.Value
            Select Case FieldType
                Case ModEnums.FieldType.Texto
                    Return CStr(Value)
                Case ModEnums.FieldType.Fecha
                    ' 1753-01-01 is the lowest SQL Server datetime, so an unset Date (year 1)
                    ' becomes DBNull. The blank test runs first because CDate of blank text
                    ' throws.
                    If Value.ToString.Trim = "" OrElse CDate(Value) < New Date(1753, 1, 1) Then Return DBNull.Value
                    Return CDate(Value)
                Case ModEnums.FieldType.Logico
                    Return CBool(Value)
                Case ModEnums.FieldType.Numerico
                    ' Blank text becomes DBNull instead of failing in CDec.
                    If Value.ToString.Trim = "" Then Return DBNull.Value
                    ' Booleans are mapped before CDec because CDec(True) gives -1 in Visual Basic.
                    ' Here True is stored as 1 and False as 0.
                    If TypeOf Value Is Boolean Then Return If(CBool(Value), 1, 0)
                    Return CDec(Value)
            End Select
            Return Value
        End Function
    End Class
End Namespace
