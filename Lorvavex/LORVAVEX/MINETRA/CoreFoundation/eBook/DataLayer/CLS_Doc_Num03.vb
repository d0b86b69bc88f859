Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
    ''' <summary>Campo numérico de una plantilla, guardado en eBook_TemplateFields.</summary>
    Public Class CLS_Doc_Num03
        ''' <summary>
        ''' Template Id, written as TemplateId and used as the search filter.
        ''' </summary>
        Public Property Cve_Doc As Integer
        Public Property Plantilla As Integer
        Public Property Nombre As String = ""
        ''' <summary>
        ''' Stored as the field's Description.
        ''' </summary>
        Public Property Dato_Num As String = ""
        Public Property Documentacion As String = ""
        Public Property O_Num As String = ""
        ''' <summary>
        ''' Only its first character is stored, through CChar in Insert.
        ''' </summary>
        Public Property Tipo_Sec As String = "E"
        Public Property Coord_Y As Short
        Public Property Idx_Tab As Short
        Public Property CmpBase As String = ""
        ''' <summary>
        ''' Written as HelpId.
        ''' </summary>
        Public Property C_Num As Integer

        ''' <summary>Los campos de la plantilla Cve_Doc con el Nombre del ejemplo.</summary>
        Public Shared Function SimpleHelp_FindBy(ByVal Example As CLS_Doc_Num03) As CLS_Doc_Num03()
            ' Same search as the text fields: template plus exact name. Only these properties are
            ' filled back, and CShort throws for values outside the Short range.
            Return CLS_Template_Fields.Load("TemplateId = @TemplateId AND FieldName = @FieldName", New SqlParameter("@TemplateId", Example.Cve_Doc), New SqlParameter("@FieldName", Example.Nombre)).
                Select(Function(f) New CLS_Doc_Num03 With {.Cve_Doc = f.TemplateId, .Plantilla = f.TemplateId, .Nombre = f.FieldName, .Dato_Num = f.Description, .Documentacion = f.Documentation,
                                                .Tipo_Sec = f.SectionType, .Coord_Y = CShort(f.Coord_Y), .Idx_Tab = CShort(f.TabIndex)}).ToArray
        End Function

        ''' <summary>Guarda el campo en su plantilla y devuelve su Id.</summary>
        Public Function Insert() As Integer
            ' Length is fixed at 0 and Width is not set, unlike the text-field insert.
            Dim oField As New CLS_Template_Fields With {.TemplateId = Cve_Doc, .FieldName = Nombre, .FieldType = Tipo, .Description = Dato_Num, .Documentation = Documentacion,
                                                        .SectionType = CChar(Tipo_Sec), .Coord_Y = Coord_Y, .TabIndex = Idx_Tab, .HelpId = C_Num, .Length = 0}
            oField.Save()
            Return oField.Id
        End Function

        Private ReadOnly Property Tipo As String
            Get
                ' Constant: every field of this class is stored with FieldType "Numerico".
                Return "Numerico"
            End Get
        End Property
    End Class
End Namespace
