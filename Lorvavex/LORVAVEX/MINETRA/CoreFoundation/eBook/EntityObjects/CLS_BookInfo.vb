Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
    ''' <summary>Libro (cuaderno) del catálogo eBooks.</summary>
    Public Class CLS_BookInfo
        Public Property Id As Integer
        Public Property Name As String = ""
        Public Property HeaderTable As String = ""
        Public Property DetailTable As String = ""
        Public Property PrimaryKey As String = ""
        Public Property LinkColumn As String = ""
        Public Property Description As String = ""
        ''' <summary>El libro lleva detalle (renglones) además del encabezado.</summary>
        Public Property IsForModule As Boolean
        Public Property ActualFolio As Integer
        Public Property InitialFolio As Integer
        Public Property LastUser As String = ""
        Public Property Status As eStatus
        ''' <summary>Libro interno del sistema (no del usuario).</summary>
        Public Property IsInternalBook As Boolean
        ''' <summary>Plantilla del libro (eBook_Templates); 0 si no tiene.</summary>
        Public Property TemplateId As Integer

        Public Enum eStatus
            Open
            Completo
            Temporal
        End Enum

        ''' <summary>Tabla de encabezado del libro.</summary>
        Public ReadOnly Property HeaderTableName As String
            Get
                Return HeaderTable
            End Get
        End Property

        Public Property isMonthlyBook As Boolean
        ''' <summary>Módulo al que pertenece el libro.</summary>
        Public Property ModuleName As String = ""
    End Class
End Namespace
