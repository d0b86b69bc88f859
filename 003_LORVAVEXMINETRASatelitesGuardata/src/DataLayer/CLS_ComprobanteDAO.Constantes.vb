Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
    ''' <summary>
    ''' Constantes, textos SQL y mensajes que usan las demás partes de CLS_ComprobanteDAO. Los textos SQL que sus
    ''' llamadas no muestran no están en el repositorio y quedan vacíos (el README los lista).
    ''' </summary>
    Partial Public Class CLS_ComprobanteDAO
        ''' <summary>Prefijo de los libros de comprobantes por periodo (prefijo + año + mes), los que escribe Insert.</summary>
        Public Const C_DOCUMENT_NAME_COMPROBANTE As String = m_BookNamePrefix & "_"

        ''' <summary>Columnas del libro de comprobantes (las mismas que escribe Insert).</summary>
        Public Const C_FIELD_VALUE_CERTIFICATE_SERIAL_NUMBER As String = "CertificateSerialNumber"
        ''' <summary>
        ''' Each value below is the column name text itself, so editing a value changes which column
        ''' any SQL built from it refers to, while the constant name stays the same.
        ''' </summary>
        Public Const C_FIELD_VALUE_CFD_XML As String = "CFDXML"
        Public Const C_FIELD_VALUE_CFDI_DIGITAL_SEAL As String = "DigitalSeal"
        Public Const C_FIELD_VALUE_FOLIO_APPROVAL_NUMBER As String = "FolioApprovalNumber"
        Public Const C_FIELD_VALUE_FOLIO_NUMBER As String = "FolioNumber"
        Public Const C_FIELD_VALUE_FOLIO_APPROVAL_YEAR As String = "FolioApprovalYear"
        Public Const C_FIELD_VALUE_FOLIO_SERIES As String = "FolioSeries"
        Public Const C_FIELD_VALUE_CFD_ORIGINAL_STRING As String = "OriginalString"
        Public Const C_FIELD_VALUE_CFDI_VERSION As String = "Version"
        Public Const C_FIELD_VALUE_EMAIL As String = "Email"
        Public Const C_FIELD_VALUE_INVOICE_DATE As String = "InvoiceDate"
        Public Const C_FIELD_VALUE_OPERATION_TYPE As String = "OperationType"
        Public Const C_FIELD_VALUE_SERIE_ID As String = "SerieId"
        Public Const C_FIELD_VALUE_OPERATION_BOOK_ID As String = "OperationBookId"
        Public Const C_FIELD_VALUE_OPERATION_ID As String = "OperationId"
        Public Const C_FIELD_VALUE_RECEPTOR_RFC As String = "ReceptorRfc"
        Public Const C_FIELD_VALUE_RECEPTOR_NAME As String = "ReceptorName"
        Public Const C_FIELD_VALUE_RECEPTOR_RESPONSE As String = "ReceptorResponse"
        Public Const C_FIELD_VALUE_SUBTOTAL As String = "SubTotal"
        Public Const C_FIELD_VALUE_DESCUENTO As String = "Descuento"
        Public Const C_FIELD_VALUE_TASA_IVA As String = "TasaIVA"
        Public Const C_FIELD_VALUE_IVA As String = "Iva"
        Public Const C_FIELD_VALUE_IVA_RETENIDO As String = "IvaRetenido"
        Public Const C_FIELD_VALUE_ISR_RETENIDO As String = "IsrRetenido"
        Public Const C_FIELD_VALUE_TOTAL As String = "Total"
        Public Const C_FIELD_VALUE_IS_CANCELLED As String = "IsCancelled"
        Public Const C_FIELD_VALUE_IS_SENT As String = "IsSent"
        Public Const C_FIELD_VALUE_NUMERO_CONTROL As String = "NumeroControl"
        Public Const C_FIELD_VALUE_NUMERO_ORDEN As String = "NumeroOrden"
        Public Const C_FIELD_VALUE_NUMERO_REMISION As String = "NumeroRemision"
        Public Const C_FIELD_VALUE_PEDIMENTO As String = "Pedimento"
        Public Const C_FIELD_VALUE_FECHA_PEDIMENTO As String = "FechaPedimento"
        Public Const C_FIELD_VALUE_ADUANA As String = "Aduana"
        Public Const C_FIELD_VALUE_IS_PAID As String = "IsPaid"
        Public Const C_FIELD_VALUE_IS_PROGRAMADO As String = "IsProgramado"
        Public Const C_FIELD_VALUE_UUID As String = "UUID"
        Public Const C_FIELD_VALUE_FECHA_TIMBRADO As String = "FechaTimbrado"
        Public Const C_FIELD_VALUE_EMISOR_CLAVE As String = "EmisorClave"
        Public Const C_FIELD_VALUE_EMISOR_RFC As String = "EmisorRFC"
        Public Const C_FIELD_VALUE_EMISOR_NAME As String = "EmisorName"
        Public Const C_FIELD_VALUE_MONEDA As String = "Moneda"
        Public Const C_FIELD_VALUE_PARIDAD As String = "Paridad"
        Public Const C_FIELD_VALUE_CLAVE_CLIENTE As String = "ClaveCliente"
        Public Const C_FIELD_VALUE_DEPARTAMENTO As String = "Departamento"
        Public Const C_FIELD_VALUE_IS_IN_GUARDATA As String = "IsInGuardata"
        Public Const C_FIELD_VALUE_IS_VALID As String = "IsValid"
        ''' <summary>
        ''' The text differs from IsCancelled above, so these two constants name two separate
        ''' columns.
        ''' </summary>
        Public Const C_FIELD_VALUE_IS_CANCELLED_IN_GUARDATA As String = "IsCancelledInGuardata"
        Public Const C_FIELD_VALUE_PSECFDI As String = "PSECFDI"
        Public Const C_FIELD_VALUE_TOTAL_EN_LETRAS As String = "TotalEnLetras"
        Public Const C_FIELD_VALUE_CERTIFICADO_SAT As String = "CertificadoSAT"
        Public Const C_FIELD_VALUE_TIMBRE_DIGITAL As String = "TimbreDigital"
        Public Const C_FIELD_VALUE_ESTATUS_RELACION As String = "EstatusRelacion"
        Public Const C_FIELD_VALUE_SUCURSAL As String = "Sucursal"
        Public Const C_FIELD_VALUE_LUGAR_EXPEDICION As String = "LugarExpedicion"
        Public Const C_FIELD_VALUE_ESTADO_PAGADO As String = "EstadoPagado"
        Public Const C_FIELD_VALUE_ESTATUS_CANCELACION As String = "EstatusCancelacion"
        Public Const C_FIELD_VALUE_PSECFDICAN As String = "PSECFDICAN"
        Public Const C_FIELD_VALUE_FOLIO_CANCELACION As String = "FolioCancelacion"
        Public Const C_FIELD_VALUE_ID_CLIENTE As String = "IDCliente"
        Public Const C_FIELD_VALUE_AGRUPACION_ID As String = "AgrupacionId"

        ''' <summary>Libro de los comprobantes recibidos (Guardata 3.0).</summary>
        Public Shared ReadOnly Property BookName1 As String
            Get
                ' Shared, so it is read through the class name without an instance. It returns
                ' CASE_OrdenCompraDAO.Guardata30_ComprobanteRecibido, so both names always give
                ' the same book text.
                Return CASE_OrdenCompraDAO.Guardata30_ComprobanteRecibido
            End Get
        End Property

        ''' <summary>Columna de la tabla de libros que da SQL_OBTENER_CATALOGO_LIBROS.</summary>
        Public Const CAT_LIBROS__NOMBRE_TABLE As String = "NOMBRE_TABLE"

#Region "Consultas por periodo"
        ''' <summary>
        ''' Holds only the keyword, with no spaces or line break, so code that joins SELECTs with it
        ''' must add the separators itself. CONST_SQL_UNION further down ends with a space instead.
        ''' </summary>
        Public Const SQL_UNION As String = "UNION"
        ''' <summary>
        ''' Placeholders: {0} is the column list, {1} the table name inside brackets, {2} and {4}
        ''' column names, {3} a value wrapped in quotes and {5} a value placed bare, so {5} must
        ''' already be valid numeric SQL. String.Format does no escaping, so a single quote in {3}
        ''' closes the literal unless it is doubled first, as the other part does with Replace.
        ''' </summary>
        Public Const SQL_COMPROBANTE_GET_BY_OPERATION As String = "SELECT {0} FROM [{1}] WHERE [{2}] = '{3}' AND [{4}] = {5}"
        ''' <summary>
        ''' A Const set to another Const gets the same text, so the by-date lookup builds exactly
        ''' the by-operation SQL and follows any edit to it.
        ''' </summary>
        Public Const SQL_COMPROBANTE_GET_BY_OPERATION_DATE As String = SQL_COMPROBANTE_GET_BY_OPERATION
        ''' <summary>
        ''' Same shape as the lookup above, but {5} is quoted too, so both compared values are
        ''' matched as text.
        ''' </summary>
        Public Const SQL_COMPROBANTE_GET_BY_SERIEFOLIO As String = "SELECT {0} FROM [{1}] WHERE [{2}] = '{3}' AND [{4}] = '{5}'"
        Public Const SQL_COMPROBANTE_GET_BY_BOOK_ID_NUM_DOC As String = ""
        Public Const SQL_SELECT_TABLE_NAMES As String = ""
        Public Const SQL_SELECT_TABLE_NAMES_DATE As String = ""
        Public Const SQL_SELECT_TABLE_ACTUAL_MES_PERIODO As String = ""
        ''' <summary>
        ''' This message has no placeholder and is used as is. The two after it each take one value
        ''' in {0}, which goes after their fixed text.
        ''' </summary>
        Public Const ERROR_INVALID_ARGUMENTS As String = "Argumentos inválidos"
        Public Const ERROR_GETCOMPROBANTE As String = "Error al obtener el comprobante. {0}"
        Public Const ERROR_GETCOMPROBANTE_BY_SERIEFOLIO As String = "Error al obtener el comprobante por serie y folio. {0}"
#End Region

#Region "Búsquedas en los libros de comprobantes"
        ''' <summary>Libros de comprobantes emitidos: prefijo_año_mes.</summary>
        Public Const CONST_NOMBRE_LIBRO_COMPROBANTE As String = "Comprobante"
        ''' <summary>
        ''' In a .NET custom format T is not a specifier and is copied literally. HH gives a 24-hour
        ''' hour and fff three digits of milliseconds, so every part has a fixed width.
        ''' </summary>
        Public Const CONST_FORMATO_FECHA_COMPLETA As String = "yyyy-MM-ddTHH:mm:ss.fff"
        Public Const CONST_PARAMETROS_INCORRECTOS As String = "Parámetros incorrectos"
        Public Const CONST_NO_EXISTE_LIBRO_COMPROBANTE_NOMBRE As String = "No existe el libro de comprobantes {0}"
        ''' <summary>
        ''' The trailing space lets the next SELECT be appended directly, which gives "UNION SELECT"
        ''' with no extra spacing.
        ''' </summary>
        Public Const CONST_SQL_UNION As String = "UNION "
        ''' <summary>Condición de FindBy; la búsqueda cierra la lista con 1 = 1.</summary>
        Public Const CONST_SQL_CONDICION_AND As String = "[{0}] = '{1}' AND "
        ''' <summary>
        ''' The text has no WHERE of its own, so {1} must begin with it. With {1} = "WHERE [Folio] =
        ''' '5' AND " the result ends in "AND 1 = 1". An empty {1} leaves a bare "1 = 1" right after
        ''' the table name.
        ''' </summary>
        Public Const CONST_SQL_BUSQUEDA As String = "SELECT * FROM [{0}] {1} 1 = 1"
        ''' <summary>Id y tabla (Name) de cada libro de comprobantes emitidos del catálogo.</summary>
        Public Const CONST_SQL_COMPROBANTES_EMITIDOS As String = "SELECT Id, HeaderTable AS Name FROM eBooks WHERE Name LIKE '{0}[_]%'"
        ''' <summary>
        ''' {0} is the table and {1} the receptor RFC, compared as quoted text. There is no ORDER
        ''' BY, so row order is left to the database.
        ''' </summary>
        Public Const CONST_SQL_COMPROBANTES_EMITIDOS_RFC As String = "SELECT * FROM [{0}] WHERE ReceptorRfc = '{1}'"
        ''' <summary>
        ''' BETWEEN includes both ends, so rows on {1} and on {2} are returned. The bounds are
        ''' quoted, so how they compare depends on the type of the InvoiceDate column.
        ''' </summary>
        Public Const CONST_SQL_COMPROBANTES_EMITIDOS_FECHA As String = "SELECT * FROM [{0}] WHERE InvoiceDate BETWEEN '{1}' AND '{2}'"
        ''' <summary>
        ''' Has no leading space, so it must be appended after a separator or it runs into the
        ''' preceding text.
        ''' </summary>
        Public Const CONST_ORDENAMIENTO As String = "ORDER BY InvoiceDate"
#End Region

        ''' <summary>Libro del periodo con el estado SAT de cada comprobante: Parametros = tabla del libro, tabla de cancelados, año, mes.</summary>
        Private Function GetSatStatusSQL(ByVal Parametros() As String) As String
            ' The LEFT JOIN keeps every book row of the period, and CanceladoSAT is 1 only when a
            ' row with the same UUID exists in the cancellation table. Two cancellation rows with
            ' one UUID repeat the book row. CInt turns the year and month back into numbers and
            ' throws on non-numeric text. GetComprobantesTableEx passes Anio.ToString and
            ' Mes.ToString, so Mes 7 gives MESACUMULADO = 7, without the padding used in table
            ' names.
            Return String.Format("SELECT BOOK.*, CASE WHEN CAN.UUID IS NULL THEN 0 ELSE 1 END AS CanceladoSAT FROM [{0}] BOOK LEFT JOIN [{1}] CAN ON CAN.UUID = BOOK.UUID " &
                                 "WHERE BOOK.ANIOACUMULADO = {2} AND BOOK.MESACUMULADO = {3}", Parametros(0), Parametros(1), CInt(Parametros(2)), CInt(Parametros(3)))
        End Function

#Region "Consultas de apoyo"
        Public Class CASE_AcuseCancelado_Select
            Public Const Case1 As String = ""
            Public Const FromTable As String = ""
            Public Const CASE_AcuseCancelado_Inner As String = ""
            Public Const Sat_AcuseCancelacion As String = ""
            Public Const sat_codigo As String = ""
            Public Const Case2 As String = ""
            Public Const Case3 As String = ""
        End Class

        Public Class CASE_ApprovalDAO
            ''' <summary>
            ''' Plain messages with no SQL. CASE1 takes the book name in {0}.
            ''' </summary>
            Public Const CASE_UUIDAndBook As String = "Se requiere el UUID y el libro del comprobante"
            Public Const CASE1 As String = "No existe el libro {0}"
            ''' <summary>
            ''' {0} is the columns, {1} the table, {2} the column to match and {3} its value as
            ''' quoted text. The UUID constant below holds one column name for {2}.
            ''' </summary>
            Public Const Case2 As String = "SELECT {0} FROM [{1}] WHERE [{2}] = '{3}'"
            Public Const UUID As String = "UUID"
            Public Const Mensaje As String = "Error al obtener el comprobante. {0}"
        End Class

        Public Class CASE_OrdenCompraDAO
            ''' <summary>
            ''' BookName1 returns this value and CASE_BookActual embeds it at compile time, so
            ''' editing it changes all three.
            ''' </summary>
            Public Const Guardata30_ComprobanteRecibido As String = "Guardata30_ComprobanteRecibido"
            ''' <summary>Libro del mes: libro + año (Case2) + mes (Case1 para 1 a 9).</summary>
            Public Const StringComprobante As String = "{0}{1}{2}"
            ''' <summary>
            ''' Case2 is a numeric format string, so formatting the year with it gives four digits,
            ''' and Case1 puts a 0 before the month. Month 3 gives "03", so StringComprobante yields
            ''' the book, then the year, then "03". Month 12 through Case1 would give "012".
            ''' </summary>
            Public Const Case1 As String = "0{0}"
            Public Const Case2 As String = "0000"
            ''' <summary>
            ''' Both lookups compare the value as quoted text, NUM_DOC here and NumeroOrden in the
            ''' next. {0} is the table.
            ''' </summary>
            Public Const CASE_OC As String = "SELECT * FROM [{0}] WHERE NUM_DOC = '{1}'"
            Public Const sqlComprobanteRecibido As String = "SELECT * FROM [{0}] WHERE NumeroOrden = '{1}'"
            Public Const message As String = "Error al obtener el comprobante de la orden de compra. {0}"
        End Class

        Public Class CASE_folio_USO
            ''' <summary>Tabla del libro de comprobantes recibidos del año {0} y mes {1}.</summary>
            Public Const CASE_BookActual As String = "SELECT HeaderTable AS Book_ID FROM eBooks WHERE Name = '" & CASE_OrdenCompraDAO.Guardata30_ComprobanteRecibido & "{0}{1}'"
            Public Const strBook_ID As String = "Book_ID"
            ''' <summary>
            ''' {0} is the table, {1} the column name and {2} the value compared as quoted text. A
            ''' single quote in {2} must be doubled before formatting.
            ''' </summary>
            Public Const strStringUUID As String = "SELECT * FROM [{0}] WHERE [{1}] = '{2}'"
            Public Const strFolioNumber As String = "FolioNumber"
            Public Const SelectFolioSerie As String = ""
        End Class

        Public Class CASE_AyudaPagosCancelados
            ''' <summary>
            ''' The column name text for UUID lookups, the same value as CASE_ApprovalDAO.UUID.
            ''' </summary>
            Public Const UUID As String = "UUID"
            Public Const Case1 As String = ""
            Public Const Case2 As String = ""
            Public Const Case3 As String = ""
            Public Const Case4 As String = ""
            Public Const Case5 As String = ""
            Public Const Case6 As String = ""
            Public Const Case7 As String = ""
            Public Const Case8 As String = ""
            Public Const Case9 As String = ""
            Public Const Case10 As String = ""
            Public Const Case11 As String = ""
            Public Const Case12 As String = ""
            Public Const Case13 As String = ""
            Public Const Case14 As String = ""
            Public Const Case15 As String = ""
            Public Const Case16 As String = ""
            Public Const Case17 As String = ""
            Public Const Case18 As String = ""
            Public Const Case19 As String = ""
            Public Const Case20 As String = ""
            Public Const Case21 As String = ""
            Public Const Case22 As String = ""
            Public Const Case23 As String = ""
            Public Const Case24 As String = ""
            Public Const Case25 As String = ""
            Public Const Case26 As String = ""
            Public Const Case27 As String = ""
            Public Const Case28 As String = ""
            Public Const Case29 As String = ""
            Public Const Case30 As String = ""
            Public Const Case31 As String = ""
            Public Const Case32 As String = ""
            Public Const Case33 As String = ""
            Public Const Case34 As String = ""
            Public Const Case35 As String = ""
            Public Const Case36 As String = ""
            Public Const Case37 As String = ""
            Public Const Case38 As String = ""
            Public Const Case39 As String = ""
            Public Const Case40 As String = ""
            Public Const Case41 As String = ""
            Public Const Case42 As String = ""
            Public Const Case43 As String = ""
            Public Const Case44 As String = ""
            Public Const Case45 As String = ""
            Public Const Case46 As String = ""
            Public Const Case47 As String = ""
        End Class
#End Region
    End Class
End Namespace
