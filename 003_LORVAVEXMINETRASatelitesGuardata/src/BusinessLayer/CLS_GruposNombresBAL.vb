Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace BusinessLayer
    ''' <summary>Nombres de los grupos de comprobantes (libro gGruposNombres) en la base de libros dada.</summary>
    Public Class CLS_GruposNombresBAL
        ''' <summary>El grupo con ese Id, o Nothing si no existe.</summary>
        Public Function GetEntityObjects(ByVal Id As Integer, ByVal conn As String) As CLS_GruposNombresInfo
            Try
                ' The Id is matched against NUM_DOC through a parameter.
                Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT NUM_DOC, Nombre, Descripcion, MesGrupo, AnioGrupo FROM gGruposNombres WHERE NUM_DOC = @Id", conn, New SqlParameter("@Id", Id))
                If dt.Rows.Count = 0 Then Return Nothing
                ' Only the first matching row is read.
                Dim dr As DataRow = dt.Rows(0)
                ' A DBNull MesGrupo or AnioGrupo becomes 0, and a DBNull Nombre or Descripcion
                ' becomes an empty string through ToString.
                Return New CLS_GruposNombresInfo With {.Id = CInt(dr("NUM_DOC")), .Nombre = dr("Nombre").ToString, .Descripcion = dr("Descripcion").ToString,
                                                       .MesGrupo = If(IsDBNull(dr("MesGrupo")), 0, CInt(dr("MesGrupo"))), .AnioGrupo = If(IsDBNull(dr("AnioGrupo")), 0, CInt(dr("AnioGrupo")))}
            Catch ex As Exception
                ' Callers get a plain Exception that carries only the original message.
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>Actualiza el grupo si tiene Id, si no lo inserta; devuelve su Id.</summary>
        Public Function Save(ByVal Info As CLS_GruposNombresInfo, ByVal conn As String) As Integer
            Try
                ' Each call builds new parameter objects, and a Nothing Nombre or Descripcion is
                ' sent as an empty string.
                Dim Parametros = Function() {New SqlParameter("@Id", Info.Id), New SqlParameter("@Nombre", If(Info.Nombre, "")), New SqlParameter("@Descripcion", If(Info.Descripcion, "")),
                                             New SqlParameter("@MesGrupo", Info.MesGrupo), New SqlParameter("@AnioGrupo", Info.AnioGrupo)}
                ' An Id above 0 selects the update, while 0 or a negative Id inserts a new row.
                If Info.Id > 0 Then
                    SqlHelper.ExecuteNonQuery("UPDATE gGruposNombres SET Nombre = @Nombre, Descripcion = @Descripcion, MesGrupo = @MesGrupo, AnioGrupo = @AnioGrupo WHERE NUM_DOC = @Id", conn, Parametros())
                    ' The Id is returned even when no row has that NUM_DOC, because rows affected
                    ' are not checked.
                    Return Info.Id
                End If
                ' SCOPE_IDENTITY returns the identity made by this insert, which CInt turns into
                ' the new Id.
                Return CInt(SqlHelper.ExecuteScalar("INSERT INTO gGruposNombres (Nombre, Descripcion, MesGrupo, AnioGrupo) VALUES (@Nombre, @Descripcion, @MesGrupo, @AnioGrupo); SELECT SCOPE_IDENTITY()", conn, Parametros()))
            Catch ex As Exception
                ' Callers get a plain Exception that carries only the original message.
                Throw New Exception(ex.Message)
            End Try
        End Function
    End Class
End Namespace
