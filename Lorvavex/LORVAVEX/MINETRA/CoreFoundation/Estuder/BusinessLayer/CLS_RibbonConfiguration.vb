Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
    ''' <summary>La cinta del programa anfitrión en la base de Estuder (tabla tRibbonConfiguration), con las opciones del menú (tMenu) que muestra.</summary>
    Public Class CLS_RibbonConfiguration
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.EstuderConnectionString

        Public Function GetSimpleTable() As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT * FROM tRibbonConfiguration", ConnectionString)
        End Function

        ''' <summary>Las opciones del menú: Id primero, OptionName segundo.</summary>
        Public Function GetOptionMenu() As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT Id, OptionName FROM tMenu WHERE IsOption = 1", ConnectionString)
        End Function

        ''' <summary>Inserta la raíz o una página; devuelve su Id.</summary>
        Public Function InsertParent(ByVal Info As CLS_RibbonConfigurationInfo) As Integer
            Info.Id = CInt(SqlHelper.ExecuteScalar("INSERT INTO tRibbonConfiguration (ParentId, Descripcion, ItemType, [Order], ProgramCode, MenuOptionId) VALUES (@ParentId, @Descripcion, @ItemType, @Order, @ProgramCode, @MenuOptionId); SELECT CAST(SCOPE_IDENTITY() AS INT)",
                                                   ConnectionString, New SqlParameter("@ParentId", Info.ParentId), New SqlParameter("@Descripcion", Info.Descripcion), New SqlParameter("@ItemType", Info.ItemType),
                                                   New SqlParameter("@Order", Info.Order), New SqlParameter("@ProgramCode", Info.ProgramCode), New SqlParameter("@MenuOptionId", Info.MenuOptionId)))
            Return Info.Id
        End Function

        ''' <summary>Inserta una opción bajo su página.</summary>
        Public Function InsertChild(ByVal Info As CLS_RibbonConfigurationInfo) As Integer
            Return InsertParent(Info)
        End Function
    End Class
End Namespace
