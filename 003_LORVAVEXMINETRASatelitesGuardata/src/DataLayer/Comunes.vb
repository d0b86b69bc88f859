Namespace DataLayer
    ''' <summary>
    ''' Nombres y fragmentos SQL que comparten los scripts de los reportes 80/20. Los textos que sus llamadas no muestran
    ''' no están en el repositorio y quedan vacíos (el README los lista).
    ''' </summary>
    Public Class Comunes
        Public Class eBook_Values
            ''' <summary>
            ''' Maestra is bound to CLS_gMaestraDAL.m_BookName, so both always hold the same book
            ''' name.
            ''' </summary>
            Public Const Maestra As String = DataLayer.CLS_gMaestraDAL.m_BookName
            Public Const Cadena As String = ""
        End Class

        Public Class eBook_Column
            ''' <summary>
            ''' Anio is the same constant as CLS_gMaestraInfo.FieldNames.Año, so scripts using it
            ''' name the field that entity uses for the year.
            ''' </summary>
            Public Const Anio As String = EntityObjects.CLS_gMaestraInfo.FieldNames.Año
            Public Const Anio_Descripcion As String = ""
        End Class

        ''' <summary>
        ''' Every member is a Const, so its value is copied into calling code at compile time; a
        ''' changed value reaches another assembly only after that assembly is rebuilt.
        ''' </summary>
        Public Class Common_SQL_Statements
            Public Const And_A01_TipoComprobante_IN As String = ""
            Public Const And_Efectuado_StyleDateOneParameter As String = ""
            Public Const And_Efectuado_StyleDateThreeParameters As String = ""
            Public Const And_EXISTE_A01_EN_GO As String = ""
            Public Const And_FECHA_FACTURACION As String = ""
            Public Const And_ORIGEN_TIPO_COMPROBANTE_CANCELADO As String = ""
            Public Const And_Tipo_Comprobante_I As String = ""
            Public Const Create_Lista_Comprobante As String = ""
            Public Const Drop_Lista_Comprobante As String = ""
            Public Const From_GtresJoinGuno_On As String = ""
            Public Const From_iDescargasCfd As String = ""
            Public Const From_Vendidos As String = ""
            Public Const Group_CfdiColumn_idgMaestra As String = ""
            Public Const Insert_Into_Into_Vendidos As String = ""
            Public Const InsertInto_Lista_Comprobante As String = ""
            Public Const SegunPagos_Sum_Importe_Cantidades As String = ""
            ''' <summary>
            ''' Bracketed because Select is a reserved word in Visual Basic; the text carries no
            ''' surrounding spaces, so callers add their own separators when joining fragments.
            ''' </summary>
            Public Const [Select] As String = "SELECT"
            Public Const Select_AS_IDGMAESTRA As String = ""
            Public Const Select_FROM As String = ""
            Public Const Select_NO_IDENTIFICACION_AS_CODIGO As String = ""
            Public Const Select_RFC_EMISOR As String = ""
            Public Const Select_RFC_EMISOR_AS As String = ""
            Public Const Select_RFC_EMISOR_AS_CLIENTEPROVEEDOR As String = ""
            Public Const Select_Total_Env As String = ""
            Public Const Select_Total_Rec As String = ""
            ''' <summary>
            ''' Like [Select], this keyword has no leading or trailing space, so concatenating it
            ''' needs separators on both sides.
            ''' </summary>
            Public Const Union_All As String = "UNION ALL"
            Public Const Union_Select_Not_RFC_NO_IDENT As String = ""
            Public Const Where_NO_IDENTIFICACION_AND_RFC_EMISOR_BetweenString As String = ""
            Public Const Where_RFC_IN As String = ""
            Public Const Where_RFC_RECEPTOR As String = ""
            Public Const Where_Rfc_Receptor_NOT_IN_A01_o01 As String = ""
            Public Const Where_SEMI_OBSOLETO_ZERO As String = ""
            Public Const With_GROUCFDI_GTRES_MONTRENDRATE As String = ""
        End Class
    End Class
End Namespace
