Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
    ''' <summary>Variables de los programas (tabla eBook_ProjectVariables), por programa, sección y nombre.</summary>
    Public Class CLS_ProjectVariableBAL
        ''' <summary>
        ''' Defaults to the system connection, and both methods use it. Set it before calling to
        ''' work on another database.
        ''' </summary>
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>La variable guardada; Nothing si no existe.</summary>
        Public Function GetProjectVariable(ByVal ProgramName As String, ByVal SectionName As String, ByVal VariableName As String) As CLS_ProjectVariableInfo
            ' Only Id, ValueType and FechaValue come from the row. The program, section and
            ' variable names in the result are copied from the arguments.
            Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT Id, ValueType, FechaValue FROM eBook_ProjectVariables WHERE ProgramName = @Program AND SectionName = @Section AND VariableName = @Variable", ConnectionString,
                                                             New SqlParameter("@Program", ProgramName), New SqlParameter("@Section", SectionName), New SqlParameter("@Variable", VariableName))
            ' With several matching rows, row 0 is used, and without ORDER BY which row that is is
            ' not fixed.
            If dt.Rows.Count = 0 Then Return Nothing
            ' A NULL FechaValue becomes Nothing rather than reaching CDate.
            Return New CLS_ProjectVariableInfo With {.Id = CInt(dt.Rows(0)("Id")), .ProgramName = ProgramName, .SectionName = SectionName, .VariableName = VariableName,
                                                     .ValueType = dt.Rows(0)("ValueType").ToString, .FechaValue = If(IsDBNull(dt.Rows(0)("FechaValue")), Nothing, CDate(dt.Rows(0)("FechaValue")))}
        End Function

        ''' <summary>Inserta la variable si no tiene Id; si lo tiene, actualiza su tipo y valor.</summary>
        Public Sub Save(ByVal Info As CLS_ProjectVariableInfo)
            With Info
                ' Id 0 marks an unsaved variable. After the insert, Info keeps the new identity,
                ' so a second Save updates the row instead of inserting it again.
                If .Id = 0 Then
                    .Id = CInt(SqlHelper.ExecuteScalar("INSERT INTO eBook_ProjectVariables (ProgramName, SectionName, VariableName, ValueType, FechaValue) VALUES (@Program, @Section, @Variable, @Type, @Fecha); SELECT CAST(SCOPE_IDENTITY() AS INT)", ConnectionString,
                                                       New SqlParameter("@Program", .ProgramName), New SqlParameter("@Section", .SectionName), New SqlParameter("@Variable", .VariableName), New SqlParameter("@Type", .ValueType), New SqlParameter("@Fecha", .FechaValue)))
                Else
                    ' Only the type and the value change, so the program, section and variable
                    ' names of a saved row stay as first inserted.
                    SqlHelper.ExecuteNonQuery("UPDATE eBook_ProjectVariables SET ValueType = @Type, FechaValue = @Fecha WHERE Id = @Id", ConnectionString,
                                              New SqlParameter("@Type", .ValueType), New SqlParameter("@Fecha", .FechaValue), New SqlParameter("@Id", .Id))
                End If
            End With
        End Sub
    End Class
End Namespace
