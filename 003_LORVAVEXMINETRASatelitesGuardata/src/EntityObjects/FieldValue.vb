' Groups a field name, a string op and a Type as a value type, so it is copied whenever it is
' assigned.
Option Explicit On

Namespace EntityObjects
Public Structure FieldValue
    Public Property FieldName As String
    Public Property op As String
    Public Property FieldType As Type
End Structure
End Namespace
