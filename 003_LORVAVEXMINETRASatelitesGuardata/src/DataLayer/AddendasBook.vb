Namespace DataLayer
    ''' <summary>Columnas, filtros y SQL del libro eFact_Addendas que usa CLS_AddendaDAO ({0} del SQL es la tabla del libro).</summary>
    Public Class AddendasBook
        Public Class Tags
            Public Const PrimaryKey As String = "Id"
            Public Const Rfc As String = "Rfc"
            Public Const NombreComercial As String = "NombreComercial"
            Public Const TipoComprobante As String = "TipoComprobante"
            Public Const AddendaXmlFile As String = "AddendaXmlFile"
            Public Const AddendaType As String = "AddendaType"
            Public Const AddendaBookId As String = "AddendaBookId"
            Public Const AdddendaViewId As String = "AdddendaViewId"
            Public Const AddendaComplemento As String = "AddendaComplemento"
            Public Const IsAddendaGeneral As String = "IsAddendaGeneral"
        End Class

        Public Class Filters
            Public Const AddendaById As String = "[" & Tags.PrimaryKey & "] = {0}"
            Public Const AddendaByRfc As String = "[" & Tags.Rfc & "] = '{0}'"
            Public Const AddendaByNombreComercial As String = "[" & Tags.NombreComercial & "] = '{0}'"
            Public Const AddendaByXmlFile As String = "[" & Tags.AddendaXmlFile & "] = '{0}'"
            Public Const AddendByFieldFilter As String = "[{0}] = '{1}'"
        End Class

        ''' <summary>Filtro de DataTable.Select: la fila del tipo de comprobante.</summary>
        Public Const ActiveFilter As String = "{0} = '{1}'"

        Public Class Sql
            Public Const SelectAddendas As String = "SELECT * FROM [{0}]"
            ''' <summary>Las plantillas son las addendas generales.</summary>
            Public Const SelectAddendaTemplates As String = "SELECT * FROM [{0}] WHERE [" & Tags.IsAddendaGeneral & "] = 1"
            ''' <summary>Addendas del RFC; el tipo de comprobante elige entre ellas, la general del RFC también vale.</summary>
            Public Const SelectAddendaEspecifica As String = "SELECT * FROM [{0}] WHERE [{1}] = '{2}' ORDER BY CASE WHEN [{3}] = '{4}' THEN 0 ELSE 1 END"
            Public Const SelectAddendaByFilter As String = "SELECT * FROM [{0}] WHERE {1}"
            Public Const AlterTableLogoTipoCFDI As String = "ALTER TABLE [{0}] ALTER COLUMN [{1}] NVARCHAR(MAX) NULL"
        End Class
    End Class
End Namespace
