Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
    ''' <summary>El menú del programa anfitrión en la base de Estuder (tabla tMenu): grupos y opciones, cada uno bajo su ParentId.</summary>
    Public Class CLS_MENU
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.EstuderConnectionString

        ''' <summary>Las entradas del programa del filtro (ProgramCode).</summary>
        Public Function FindBy(ByVal Filter As CLS_MenuInfo) As List(Of CLS_MenuInfo)
            Return SqlHelper.ExecuteDatatable("SELECT Id, ParentId, OptionName, Description, ProgramCode FROM tMenu WHERE ProgramCode = @ProgramCode", ConnectionString, New SqlParameter("@ProgramCode", Filter.ProgramCode)).Rows.Cast(Of DataRow).
                Select(Function(r) New CLS_MenuInfo With {.Id = CInt(r("Id")), .ParentId = CInt(r("ParentId")), .OptionName = r("OptionName").ToString, .Description = r("Description").ToString, .ProgramCode = r("ProgramCode").ToString}).ToList
        End Function

        Public Function CreateMenuItem(ByVal MenuConfig As CLS_MenuInfo, ByVal OptionConfig As CLS_MenuOptionInfo) As Integer
            With MenuConfig
                If OptionConfig Is Nothing Then Return CreateMenuItem(.ParentId, .OptionName, .Description, .ProgramCode)
                Return Insert(.ParentId, .OptionName, .Description, .ProgramCode, OptionConfig)
            End With
        End Function

        ''' <summary>Crea un grupo del menú (sin opción que abrir); devuelve su Id.</summary>
        Public Function CreateMenuItem(ByVal ParentId As Integer, ByVal Caption As String, ByVal Description As String, ByVal ProgramCode As String) As Integer
            Return Insert(ParentId, Caption, Description, ProgramCode, Nothing)
        End Function

        Public Function CreateMenuOption(ByVal ParentId As Integer, ByVal Caption As String, ByVal Description As String, ByVal OptionType As String, ByVal OptionId As Integer, ByVal Icon As Byte(), ByVal UrlDocumentation As String, ByVal ProgramCode As String) As Integer
            Return Insert(ParentId, Caption, Description, ProgramCode, New CLS_MenuOptionInfo With {.OptionType = OptionType, .OptionId = OptionId, .Icon = Icon, .UrlDocumentation = UrlDocumentation})
        End Function

        Public Function CreateMenuOption(ByVal ParentId As Integer, ByVal Caption As String, ByVal Description As String, ByVal OptionType As String, ByVal AssemblyPath As String, ByVal Parameters As String, ByVal Icon As Byte(), ByVal UrlDocumentation As String, ByVal ProgramCode As String) As Integer
            Return Insert(ParentId, Caption, Description, ProgramCode, New CLS_MenuOptionInfo With {.OptionType = OptionType, .AssemblyPath = AssemblyPath, .Parameters = Parameters, .Icon = Icon, .UrlDocumentation = UrlDocumentation})
        End Function

        Private Function Insert(ByVal ParentId As Integer, ByVal Caption As String, ByVal Description As String, ByVal ProgramCode As String, ByVal OptionConfig As CLS_MenuOptionInfo) As Integer
            Dim o As CLS_MenuOptionInfo = If(OptionConfig, New CLS_MenuOptionInfo)
            Return CInt(SqlHelper.ExecuteScalar("INSERT INTO tMenu (ParentId, OptionName, Description, ProgramCode, IsOption, OptionType, OptionId, AssemblyPath, Parameters, Icon, UrlDocumentation) " &
                                                "VALUES (@ParentId, @OptionName, @Description, @ProgramCode, @IsOption, @OptionType, @OptionId, @AssemblyPath, @Parameters, @Icon, @Url); SELECT CAST(SCOPE_IDENTITY() AS INT)", ConnectionString,
                                                New SqlParameter("@ParentId", ParentId), New SqlParameter("@OptionName", If(Caption, "")), New SqlParameter("@Description", If(Description, "")), New SqlParameter("@ProgramCode", If(ProgramCode, "")),
                                                New SqlParameter("@IsOption", OptionConfig IsNot Nothing), New SqlParameter("@OptionType", If(o.OptionType, "")), New SqlParameter("@OptionId", o.OptionId),
                                                New SqlParameter("@AssemblyPath", If(o.AssemblyPath, "")), New SqlParameter("@Parameters", If(o.Parameters, "")),
                                                New SqlParameter("@Icon", SqlDbType.VarBinary) With {.Value = If(o.Icon Is Nothing, DBNull.Value, CObj(o.Icon))}, New SqlParameter("@Url", If(o.UrlDocumentation, ""))))
        End Function
    End Class
End Namespace
