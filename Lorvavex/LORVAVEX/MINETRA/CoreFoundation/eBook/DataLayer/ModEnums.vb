Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
    Public Module ModEnums
        ''' <summary>
        ''' Tipo de un valor de campo de libro; los nombres son sinónimos de seis clases:
        ''' texto (0), fecha (1), lógico (2), numérico (3), valor tal cual (4) y llave (5, no se escribe).
        ''' </summary>
        Public Enum FieldType
            ''' <summary>
            ''' Many names share each value. Enum.ToString for a shared value returns one of them
            ''' without a defined choice, so code should compare values, not names.
            ''' </summary>
            Texto = 0
            Text = 0
            TypeString = 0
            TypeText = 0
            free_text = 0
            eString = 0
            ftString = 0
            [String] = 0
            FieldString = 0
            FldString = 0
            TextFT = 0
            AlfaNumerico = 0
            VarChar = 0
            NVar = 0
            FIELDCHARPUNTODBF = 0
            Cuentas = 0
            ''' <summary>
            ''' Every date synonym is 1.
            ''' </summary>
            Fecha = 1
            [Date] = 1
            DTime = 1
            xDate = 1
            eDate = 1
            ftDate = 1
            FieldDateTime = 1
            TypeDate = 1
            ''' <summary>
            ''' Logical values are 2.
            ''' </summary>
            Logico = 2
            [Boolean] = 2
            SINO = 2
            ''' <summary>
            ''' Every numeric synonym is 3, including Moneda and FieldId.
            ''' </summary>
            Numerico = 3
            Numeric = 3
            Numero = 3
            Int = 3
            Entero = 3
            NumericoEntero = 3
            Number = 3
            NumberFT = 3
            TypeNumeric = 3
            Moneda = 3
            FieldNumeric = 3
            ftNumeric = 3
            fldNumber = 3
            FIELDNUM = 3
            FIELDREAL = 3
            DOUBLE_NUMBER = 3
            [Decimal] = 3
            [Integer] = 3
            FldInteger = 3
            FT_INTEGER = 3
            eNumeric = 3
            FieldId = 3
            ''' <summary>
            ''' Value 4.
            ''' </summary>
            None = 4
            LookUp = 4
            ''' <summary>
            ''' Key and Clave are both 5. InsertStatement and UpdateinBook skip any field with this
            ''' type.
            ''' </summary>
            Key = 5
            Clave = 5
        End Enum

        ''' <summary>
        ''' CLS_MAESTRA finds the book whose Name equals the member name.
        ''' </summary>
        Public Enum DocumentType
            invoice
        End Enum
    End Module
End Namespace
