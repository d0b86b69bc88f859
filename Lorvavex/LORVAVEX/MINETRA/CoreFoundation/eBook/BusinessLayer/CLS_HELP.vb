Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
    ''' <summary>Ayudas de selección guardadas en TAB_EST.</summary>
    Public Class CLS_HELP
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>Las ayudas con la descripción (título) dada, por Id.</summary>
        Public Function FindBy(ByVal TabEst As CLS_TabEstInfo) As List(Of CLS_TabEstInfo)
            ' A Nothing Description searches for rows whose Description is "". ORDER BY Id puts
            ' the lowest Id first, which GetOrCreate relies on.
            Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT Id, Description, Code, TableName, Field1, Field2, Header1, Header2 FROM TAB_EST WHERE Description = @Description ORDER BY Id", ConnectionString, New SqlParameter("@Description", If(TabEst.Description, "")))
            ' Id must not be NULL because CInt would throw, while NULL text columns become ""
            ' through ToString.
            Return (From dr As DataRow In dt.Rows Select New CLS_TabEstInfo With {.Id = CInt(dr("Id")), .Description = dr("Description").ToString, .Code = dr("Code").ToString, .TableName = dr("TableName").ToString,
                                                                                 .Field1 = dr("Field1").ToString, .Field2 = dr("Field2").ToString, .Header1 = dr("Header1").ToString, .Header2 = dr("Header2").ToString}).ToList
        End Function

        ''' <summary>Id de la primera ayuda con la descripción de TabEst; si no hay ninguna, guarda TabEst.</summary>
        Public Function GetOrCreate(ByVal TabEst As CLS_TabEstInfo) As Integer
            ' Matching uses only Description. The other fields of TabEst play no part in the
            ' search and are not written to an existing row.
            Dim Found As List(Of CLS_TabEstInfo) = FindBy(TabEst)
            ' With duplicates, the oldest row (lowest Id) wins.
            If Found.Count > 0 Then Return Found(0).Id
            Return Insert(TabEst)
        End Function

        ''' <summary>Guarda una ayuda nueva; devuelve su Id.</summary>
        Public Function Insert(ByVal TabEst As CLS_TabEstInfo) As Integer
            With TabEst
                ' Nothing texts are stored as "". SCOPE_IDENTITY returns the Id created by this
                ' INSERT.
                Return CInt(SqlHelper.ExecuteScalar("INSERT INTO TAB_EST (Description, Code, TableName, Field1, Field2, Header1, Header2) VALUES (@Description, @Code, @TableName, @Field1, @Field2, @Header1, @Header2); SELECT CAST(SCOPE_IDENTITY() AS INT)", ConnectionString,
                                                    New SqlParameter("@Description", If(.Description, "")), New SqlParameter("@Code", If(.Code, "")), New SqlParameter("@TableName", If(.TableName, "")),
                                                    New SqlParameter("@Field1", If(.Field1, "")), New SqlParameter("@Field2", If(.Field2, "")), New SqlParameter("@Header1", If(.Header1, "")), New SqlParameter("@Header2", If(.Header2, ""))))
            End With
        End Function
    End Class
End Namespace
