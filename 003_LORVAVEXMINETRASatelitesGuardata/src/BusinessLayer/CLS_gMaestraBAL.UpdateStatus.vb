' Maintains records through thin wrappers that forward their arguments to fp, and prepares two
' named database functions by running script text built in code. VerifyDefaultFunctions asks
' ExisteEspecificacion whether each name already exists in the Oracle data dictionary. It then
' sends a script that defines the result and the name as variables, references a specification
' file and then a body file, and runs it through SqlHelper.
Imports System.Text
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess

Namespace BusinessLayer
    Partial Public Class CLS_gMaestraBAL

#Region "Metodos Sobrecargados"

#Region "UpdateStatus"


        ''' <summary>
        ''' Both arguments go to fp unchanged.
        ''' </summary>
        Public Function UpdateStatus(gMaestraId As Integer, estatus As Boolean)
            fp.UpdateStatus(gMaestraId, estatus)
        End Function


#End Region

#Region "UpdateStatus from UUIDS"

        ''' <summary>
        ''' The whole UUIDs string goes to fp as one argument and is not split or checked here.
        ''' </summary>
        Public Function UpdateStatus_UUIDs(UUIDs As String)
            fp.UpdateStatus_UUIDs(UUIDs)
        End Function

#End Region


#Region "UpdateStatusAndFhaCancel"

        Public Function UpdateStatusAndFhaCancel(gMaestraId As Integer, estatus As Boolean, FechaCancelacion As DateTime)
            fp.UpdateStatusAndFhaCancel(gMaestraId, estatus, FechaCancelacion)
        End Function

#End Region

#End Region


#Region "DatabaseFunctionUpdate"

        ''' <summary>
        ''' The two blocks run one after the other, each with its own script; if the first execution
        ''' throws, the second is never attempted.
        ''' </summary>
        Public Overridable Sub VerifyDefaultFunctions()
            Dim sb As New StringBuilder()
            Dim fn_name As String
            Dim fn_exist As String

            'lorvavex_resdb.fn_Split_XML
            fn_name = "lorvavex_resdb.fn_Split_XML"
            ' The existence check becomes the text SI or NO, which the DEFINE line passes along
            ' with the name.
            If (ExisteEspecificacion(fn_name)) Then
                fn_exist = "SI"
            Else
                fn_exist = "NO"
            End If
            sb.AppendLine($"DEFINE existe={fn_exist}; DEFINE esp={fn_name};")
            sb.AppendLine("@E:\Respaldos SGE\especificaciones\especificacion_FS03_Split_XML.sql")
            ' The variables are cleared after the specification file and before the body file.
            sb.AppendLine("UNDEFINE existe;")
            sb.AppendLine("UNDEFINE esp;")
            sb.AppendLine("@E:\Respaldos SGE\cuerpos\cuerpo_FS03_Split_XML.sql")
            sb.AppendLine("")
            SqlHelper.ExecuteNonQuery(sb.ToString(), ConnectionString)

            ' A fresh builder keeps the first script's lines out of the second execution.
            Dim sb1 As New StringBuilder()
            'lorvavex_resdb.fn_fraccion01_get_xml_data
            fn_name = "lorvavex_resdb.fn_fraccion01_get_xml_data"
            If (ExisteEspecificacion(fn_name)) Then
                fn_exist = "SI"
            Else
                fn_exist = "NO"
            End If
            sb1.AppendLine($"DEFINE existe={fn_exist}; DEFINE esp={fn_name};")
            sb1.AppendLine("@E:\Respaldos SGE\especificaciones\especificacion_FS03_fraccion01_get_xml_data.sql")
            sb1.AppendLine("UNDEFINE existe;")
            sb1.AppendLine("UNDEFINE esp;")
            sb1.AppendLine("@E:\Respaldos SGE\cuerpos\cuerpo_FS03_fraccion01_get_xml_data.sql")
            sb1.AppendLine("")
            SqlHelper.ExecuteNonQuery(sb1.ToString(), ConnectionString)
        End Sub

        Private Function ExisteEspecificacion(espname As String) As Boolean
            Try
                Dim sb As New StringBuilder()
                ' Doubling apostrophes keeps the name as one literal, and lower() on both sides
                ' makes the match case-insensitive.
                sb.AppendLine("select count(1) AS existe from all_source where lower(name) = lower('" & Replace(espname, "'", "''") & "')")
                sb.AppendLine("and type in ('FUNCTION','PROCEDURE','PACKAGE')")
                sb.AppendLine("")
                ' Only the first source line of each object is counted, and only when it contains
                ' one of the three keywords.
                sb.AppendLine("and line=1")
                sb.AppendLine("and (text like '%PACKAGE%' or text like '%FUNCTION%' or text like '%PROCEDURE%')")
                sb.AppendLine("")
                ' Any nonzero count converts to True and zero to False.
                Dim existe As Boolean = CBool(SqlHelper.ExecuteScalar(sb.ToString(), ConnectionString))

                Return existe
            Catch ex As Exception
                ' Callers receive a plain Exception carrying only the original message.
                Throw New Exception(ex.Message)
            End Try
        End Function
#End Region

    End Class
End Namespace
