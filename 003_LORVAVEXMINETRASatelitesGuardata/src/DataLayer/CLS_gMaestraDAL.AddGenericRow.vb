' Builds a detached copy of one DataTable row and renumbers its ROWNUMBER column from one.
Imports System.Data.SqlClient
Imports MinetraData.MSSQL
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.eFacturas.Core
Imports Newtonsoft
Imports System.Web.Script.Serialization
Imports System.Transactions
Imports DevExpress.Utils
Imports DevExpress.Diagram.Core.Serialization
Imports System.ServiceModel.Channels
Imports NPOI.SS.Formula.Functions
Imports NPOI.SS.Formula.PTG
Imports Oracle.ManagedDataAccess.Client

Namespace DataLayer
Partial Public Class CLS_gMaestraDAL

    ''' <summary>
    ''' The parameter i in AddGenericRowG shadows this field, so that function never touches it.
    ''' </summary>
    Private i As Integer

    ''' <summary>
    ''' i must index an existing row, or dt.Rows(i) throws.
    ''' </summary>
    Function AddGenericRowG(dt As DataTable, i As Integer) As DataRow
        Dim dr = dt.NewRow()
        For Each Columna As DataColumn In dt.Columns
            dr(Columna.ColumnName) = dt.Rows(i)(Columna.ColumnName)
            If Columna.ColumnName = "ROWNUMBER" Then
                ' Overwrites the copied value with the position plus one, so i = 4 yields 5.
                dr(Columna.ColumnName) = i + 1
            End If
        Next
        ' The row has dt's schema but is not in dt.Rows until the caller adds it.
        Return dr
    End Function
End Class
End Namespace
