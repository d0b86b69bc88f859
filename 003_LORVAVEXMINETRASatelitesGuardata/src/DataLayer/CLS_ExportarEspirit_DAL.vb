' Checks an external database through a connection string the caller supplies, and copies
' classifier keys from DataRows into the system database. The two check functions run fixed
' queries from CConsultasEspirit on the given connection and turn any exception into False. The
' three import functions fill an insert template with row values passed through LiteralValue. They
' run it on the configured system connection and return 0 whatever the insert produces.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.ModEnums
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
Public Class CLS_ExportarEspirit_DAL

    ''' <summary>
    ''' Success means only that the test query ran without throwing; the returned table is never
    ''' inspected.
    ''' </summary>
    Public Function VerificaConexionEspirit(StringConexionEspirit As String) As Boolean
        Try


            Dim m_Data As DataTable = SqlHelper.ExecuteDatatable(String.Format(CConsultasEspirit.SELECT_TEST_CONEXION), StringConexionEspirit)

            Return True

        Catch ex As Exception

            Return False
        End Try


    End Function

    ''' <summary>
    ''' Returns True when the test query gives no table or no rows, or when it gives rows and the
    ''' test-table query also gives rows. Returns False when that second query gives nothing or no
    ''' rows, or when either query throws.
    ''' </summary>
    Public Function CompruebaBaseVaciaEspirit(StringConexionEspirit As String) As Boolean
        Try


            Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format(CConsultasEspirit.SELECT_TEST_CONEXION), StringConexionEspirit)


            If dt IsNot Nothing Then

                If dt.Rows.Count > 0 Then

                    Dim dt2 As DataTable = SqlHelper.ExecuteDatatable(String.Format(CConsultasEspirit.SELECT_TEST_TABLE), StringConexionEspirit)
                    If dt2 IsNot Nothing Then
                        If dt2.Rows.Count > 0 Then
                            Return True
                        End If
                    End If

                    Return False
                End If
            End If


            Return True

        Catch ex As Exception

            Return False
        End Try
    End Function


    ''' <summary>
    ''' ClaveTercero fills placeholder {0} and Codigo fills {1}. The insert result is discarded, so
    ''' the 0 returned says nothing about success.
    ''' </summary>
    Public Function ImportaClaveEmpresa(Row As DataRow) As Integer
        Dim m_SQL As String = CConsultasEspirit.INSERT_CLASIFICADOR_EMPRESA
        Dim m_Data = SqlHelper.ExecuteDatatable(String.Format(m_SQL, LiteralValue(Row("ClaveTercero")), LiteralValue(Row("Codigo"))), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Return 0
    End Function
    ''' <summary>
    ''' Four row values fill placeholders {0} to {3} in the order written. A missing column makes
    ''' the row indexer throw, and with no Try here the error reaches the caller.
    ''' </summary>
    Public Function ImportaClaveSucursal(Row As DataRow) As Integer
        Dim m_SQL As String = CConsultasEspirit.INSERT_CLASIFICADOR_SUCURSAL
        Dim m_Data = SqlHelper.ExecuteDatatable(String.Format(m_SQL, LiteralValue(Row("DescrpcionUdn")), LiteralValue(Row("ClaveUnidadNegocio")), LiteralValue(Row("ClaveTercero")), LiteralValue(Row("Codigo"))), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Return 0

    End Function

    ''' <summary>
    ''' Six values fill placeholders {0} to {5}, puesto and departamento descriptions first and
    ''' Codigo last. As with the other imports, the table the query returns is ignored.
    ''' </summary>
    Public Function ImportaClaveDeptoPuesto(Row As DataRow) As Integer
        Dim m_SQL As String = CConsultasEspirit.INSERT_CLASIFICADOR_DEPTOS_PUESTOS
        Dim m_Data = SqlHelper.ExecuteDatatable(String.Format(m_SQL, LiteralValue(Row("DescripcionPuesto")), LiteralValue(Row("DescripcionDepartamento")), LiteralValue(Row("ClaveDepartamento")), LiteralValue(Row("ClaveTercero")), LiteralValue(Row("ClaveUnidadNegocio")), LiteralValue(Row("Codigo"))), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Return 0

    End Function

    ''' <summary>
    ''' Strings have every single quote doubled so they can sit inside a quoted SQL literal, for
    ''' example O'Neil becomes O''Neil. Other types, DBNull included, pass through unchanged for
    ''' String.Format to render.
    ''' </summary>
    Private Shared Function LiteralValue(Value As Object) As Object
        If TypeOf Value Is String Then
            Return CStr(Value).Replace("'", "''")
        End If
        Return Value
    End Function


End Class
End Namespace
