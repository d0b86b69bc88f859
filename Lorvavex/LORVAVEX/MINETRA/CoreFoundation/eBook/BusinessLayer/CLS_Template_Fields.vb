Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
    ''' <summary>Campo de la plantilla de un libro: dónde y cómo se captura.</summary>
    Public Class CLS_Template_Fields
        ''' <summary>Columnas de eBook_TemplateFields, cada una con la propiedad del mismo nombre.</summary>
        Private Const Columns As String = "TemplateId, FieldName, FieldType, Description, Documentation, Letter, DefaultValue, SectionType, Coord_X, Coord_Y, Width, Length, TabIndex, BaseField, isMandatory, Read_Only, Hide, MultiLine, ActualizaChecka, HelpId"

        ''' <summary>0 mientras el campo no está guardado.</summary>
        Public Property Id As Integer
        Public Property TemplateId As Integer
        ''' <summary>Ayuda de selección (TAB_EST) del campo; 0 sin ayuda.</summary>
        Public Property HelpId As Integer
        Public Property FieldName As String = ""
        Public Property FieldType As String = ""
        Public Property Description As String = ""
        Public Property Documentation As String = ""
        Public Property Letter As String = ""
        Public Property DefaultValue As String = ""
        Public Property SectionType As Char = "E"c
        Public Property Coord_X As Integer
        Public Property Coord_Y As Integer
        Public Property Width As Integer
        Public Property Length As Integer
        Public Property TabIndex As Integer
        Public Property BaseField As Integer
        Public Property isMandatory As Boolean
        Public Property Read_Only As Boolean
        Public Property Hide As Boolean
        Public Property MultiLine As Boolean
        Public Property ActualizaChecka As Boolean

        ''' <summary>Los campos guardados de la plantilla TemplateId con el nombre y la sección del campo dado.</summary>
        Public Shared Function FindBy(ByVal Field As CLS_Template_Fields) As CLS_Template_Field_Collection
            Return Load("TemplateId = @TemplateId AND FieldName = @FieldName AND SectionType = @SectionType", New SqlParameter("@TemplateId", Field.TemplateId),
                        New SqlParameter("@FieldName", If(Field.FieldName, "")), New SqlParameter("@SectionType", Field.SectionType.ToString))
        End Function

        ''' <summary>Guarda el campo: lo actualiza si ya tiene Id, si no lo inserta y toma el Id nuevo.</summary>
        Public Sub Save()
            Dim lColumns As String() = Columns.Split(","c).Select(Function(c) c.Trim).ToArray
            Dim lParameters As List(Of SqlParameter) = lColumns.Select(Function(c) New SqlParameter("@" & c, Valor(CallByName(Me, c, CallType.Get)))).ToList
            lParameters.Add(New SqlParameter("@Id", Id))
            If Id > 0 Then
                SqlHelper.ExecuteNonQuery("UPDATE eBook_TemplateFields SET " & String.Join(", ", lColumns.Select(Function(c) c & " = @" & c)) & " WHERE Id = @Id", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, lParameters.ToArray)
            Else
                Id = CInt(SqlHelper.ExecuteScalar("INSERT INTO eBook_TemplateFields (" & Columns & ") VALUES (@" & String.Join(", @", lColumns) & "); SELECT CAST(SCOPE_IDENTITY() AS INT)", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, lParameters.ToArray))
            End If
        End Sub

        ''' <summary>Los campos guardados que cumplen la condición, en el orden en que se guardaron.</summary>
        Friend Shared Function Load(ByVal Where As String, ByVal ParamArray Parameters() As SqlParameter) As CLS_Template_Field_Collection
            Dim oFields As New CLS_Template_Field_Collection
            For Each dr As DataRow In SqlHelper.ExecuteDatatable("SELECT Id, " & Columns & " FROM eBook_TemplateFields WHERE " & Where & " ORDER BY Id", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, Parameters).Rows
                Dim oField As New CLS_Template_Fields
                For Each oColumn As DataColumn In dr.Table.Columns
                    If Not IsDBNull(dr(oColumn)) Then CallByName(oField, oColumn.ColumnName, CallType.Let, dr(oColumn))
                Next
                oFields.Add(oField)
            Next
            Return oFields
        End Function

        Private Shared Function Valor(ByVal Value As Object) As Object
            Return If(TypeOf Value Is Char, Value.ToString, If(Value, DBNull.Value))
        End Function
    End Class
End Namespace
