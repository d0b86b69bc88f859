Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
    ''' <summary>Tablero del catálogo eBook_Dashboards: su diseño XML.</summary>
    Public Class CLS_DashboardInfo
        Public Property Id As Integer
        Public Property Name As String = ""
        Public Property Description As String = ""
        Public Property XMLName As String = ""
        Public Property XMLContent As String = ""
        Public Property DashboardType As eDashboardType
        ''' <summary>Save guarda el tablero solo con la marca puesta; uno nuevo la lleva.</summary>
        Public Property UpdateByChk As Boolean = True

        Public Enum eDashboardType
            CHART
        End Enum
    End Class
End Namespace
