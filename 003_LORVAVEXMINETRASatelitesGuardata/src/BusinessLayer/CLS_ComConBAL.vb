Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports DL = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

Namespace BusinessLayer
''' <summary>
''' Empresas del usuario (RFC y conexión) del libro gComCon; CLS_IoXMLBAL las usa para saber si un
''' comprobante es emitido o recibido.
''' </summary>
Public Class CLS_ComConBAL

    Public Const m_BookName As String = "gComCon"

    Public Property ConnectionString As String = CONFIG.SystemConnectionString

    ''' <summary>Todas las empresas del libro; Nothing si el libro no existe.</summary>
    Public Function GetEntityObjects() As List(Of CLS_CompConInfo)
        Try
            Dim iEntityDal As New DL.CLS_MAESTRA
            iEntityDal.ConnectionString = ConnectionString
            Dim HeaderTableName As String = iEntityDal.GetHeaderTableName(m_BookName)
            If String.IsNullOrEmpty(HeaderTableName) Then Return Nothing
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM dbo.[{0}]", HeaderTableName), ConnectionString)
            Dim iNewList As New List(Of CLS_CompConInfo)
            For Each row As DataRow In dt.Rows
                iNewList.Add(New CLS_CompConInfo With {.RFC = row(CLS_CompConInfo.Fields.RFC).ToString, .Conn = row(CLS_CompConInfo.Fields.Conn).ToString})
            Next
            Return iNewList
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

End Class
End Namespace
