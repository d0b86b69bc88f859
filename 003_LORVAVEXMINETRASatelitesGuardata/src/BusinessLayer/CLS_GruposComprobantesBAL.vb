' Exposes the business layer for grouping stored receipts (comprobantes), mostly by forwarding
' each call to one shared data-access object whose connection string the ConnectionString property
' sets. Save routes an entity to update or insert depending on whether it already has an Id.
' ObtenerGrupoUUIDByUUID is the main flow. It resolves a project's connection strings, loads each
' UUID's master record, saves or updates the group header, clears the group's old entries and
' saves the new ones. It reports the outcome as a text message. GetTemplateFieldCollection and
' GetBookStructure describe the book's field layout, converting month numbers to month names and
' back through resource strings.
Imports System.Data
Imports System.Data.Common
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace BusinessLayer
Public Class CLS_GruposComprobantesBAL

#Region "Properties"
    ''' <summary>
    ''' Book-level constants. m_BookName and m_Version are fixed identifiers of this book; the
    ''' description is left empty.
    ''' </summary>
    Public Const m_BookDescription As String = ""

    Public Const m_Version As String = "4.1.6.9"

    Public Const m_BookName As String = "gGruposComprobantes"

    ''' <summary>
    ''' A single data-access instance shared by every member here, so a connection string set
    ''' through ConnectionString applies to every overload that has no explicit conn argument.
    ''' </summary>
    Public m_GruposComprobantesDAL As New CLS_GruposComprobantesDAL

#End Region
    ''' <summary>
    ''' Passes straight through to the data-access object; this class keeps no connection string of
    ''' its own.
    ''' </summary>
    Public Property ConnectionString As String
        Get
            Return m_GruposComprobantesDAL.ConnectionString
        End Get
        Set(value As String)
            m_GruposComprobantesDAL.ConnectionString = value
        End Set
    End Property

    Public Function ExistInGroup(ByVal UUID As String, GroupNameId As Integer) As Boolean

        Return m_GruposComprobantesDAL.ExistInGroup(UUID, GroupNameId)
    End Function

    Public Function GetDistinctGroup() As List(Of Integer)
        Return m_GruposComprobantesDAL.GetDistinctGroup
    End Function

    Public Function GetEntityObjects() As List(Of CLS_GruposComprobantesInfo)
        Return m_GruposComprobantesDAL.GetEntityObjects()
    End Function

    ''' <summary>
    ''' The argument is converted with CInt and used as a position in the full list, not matched
    ''' against any field. For example, "2" returns the third loaded entity, a non-numeric string
    ''' throws on conversion, and a value beyond the list count throws an out-of-range error.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Nombre As String) As CLS_GruposComprobantesInfo
        Return m_GruposComprobantesDAL.GetEntityObjects()(CInt(Nombre))
    End Function

    Public Function GetEntityObjectsByMonthYear(ByVal Anio As Integer, ByVal Mes As String) As List(Of CLS_GruposComprobantesInfo)
        Return m_GruposComprobantesDAL.GetEntityObjectsByMonthYear(Anio, Mes)
    End Function


    ''' <summary>
    ''' Id decides the operation: Id greater than zero updates and returns that same Id, while zero
    ''' or negative inserts and returns whatever Insert returns. A Nothing argument skips both and
    ''' falls through to return 0. Any failure is rethrown as a plain Exception carrying only the
    ''' original message.
    ''' </summary>
    Public Function Save(ByVal GruposComprobantesInfo As CLS_GruposComprobantesInfo) As Integer
        Try
            If GruposComprobantesInfo IsNot Nothing Then
                If GruposComprobantesInfo.Id > 0 Then
                    m_GruposComprobantesDAL.Update(GruposComprobantesInfo)
                    Return GruposComprobantesInfo.Id

                Else
                    Return m_GruposComprobantesDAL.Insert(GruposComprobantesInfo)
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Same update-or-insert rule as the overload above, but the connection string travels with the
    ''' call instead of coming from the shared ConnectionString. ObtenerGrupoUUIDByUUID relies on
    ''' this to write into the project's own database.
    ''' </summary>
    Public Function Save(ByVal GruposComprobantesInfo As CLS_GruposComprobantesInfo, conn As String) As Integer
        Try
            If GruposComprobantesInfo IsNot Nothing Then
                If GruposComprobantesInfo.Id > 0 Then
                    m_GruposComprobantesDAL.Update(GruposComprobantesInfo, conn)
                    Return GruposComprobantesInfo.Id

                Else
                    Return m_GruposComprobantesDAL.Insert(GruposComprobantesInfo, conn)
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Failures are rewrapped as a plain Exception that keeps only the message; the two overloads
    ''' below pass exceptions through unchanged.
    ''' </summary>
    Public Function Delete(ByVal Id As Integer) As Integer
        Try
            Return m_GruposComprobantesDAL.Delete(Id)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    Public Function Delete(ByVal gMaestraId As Integer, ByVal GroupNameId As Integer) As Integer
        Return m_GruposComprobantesDAL.Delete(gMaestraId, GroupNameId)
    End Function
    ''' <summary>
    ''' ObtenerGrupoUUIDByUUID calls this with a group id to clear that group's existing entries
    ''' before saving the new list, using the connection string passed in.
    ''' </summary>
    Public Function Delete(ByVal GroupNameId As Integer, conn As String) As Integer
        Return m_GruposComprobantesDAL.Delete(GroupNameId, conn)
    End Function

    Public Function GetGruposInfoDt(ByVal Mes As String, ByVal Año As Integer) As DataTable
        Return m_GruposComprobantesDAL.GetGruposInfoDt(Mes, Año)
    End Function

    Public Overridable Function GetGruposInfoBySatellite(ByVal Mes As String, ByVal Año As Integer, Satellite As Integer) As DataTable
        Return m_GruposComprobantesDAL.GetGruposInfoBySatellite(Mes, Año, Satellite)
    End Function

    Public Function GetEntityObjectByGroupId(GroupId As Integer) As List(Of CLS_GruposComprobantesInfo)
        Return m_GruposComprobantesDAL.GetEntityObjectByGroupId(GroupId)
    End Function

    ''' <summary>
    ''' Returns a message string, not an id. On success it is the group id followed by a success
    ''' resource text. The result is empty when any entry failed to save. Otherwise it is one of
    ''' several resource messages for a missing project, an empty UUID list or UUIDs with no master
    ''' record. Every database read and write uses the project's CONN_STRING_BOOK.
    ''' </summary>
    Public Function ObtenerGrupoUUIDByUUID(ByVal IdGrupo As Integer, NombreGrupo As String, DescripcionGrupo As String, UUIDs As List(Of String), IdGuardataProject As Integer) As String
        Dim Result As String = String.Empty
        Dim ConfigGroup As PROCNASA.BusinessLayer.CLS_Config99
        ' A project id of zero or less returns the "project does not exist" message at once,
        ' before any lookup.
        If IdGuardataProject > 0 Then
            'Obtener el proyecto
            Dim GuardataProject As New CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo
            Dim ProjectBal As New CoreFoundation.CHK_NET.BusinessLayer.CLS_Project()
            Dim ListProjects As List(Of CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo) = ProjectBal.DeserializeProjects()
            Dim isFound As Boolean = False
            If ListProjects IsNot Nothing Then
                For Each Project In ListProjects
                    ' Ids are compared as text, so the first project whose Id renders the same as
                    ' the requested number wins and ends the search.
                    If Project.Id.ToString() = IdGuardataProject.ToString() Then
                        ConfigGroup = ProjectBal.GetConnectionStringsObject(Project)
                        isFound = True
                        Exit For
                    End If
                Next
            End If
            ' When the locally deserialized project list lacks the id, the license service proxy
            ' is activated first and then asked for the project. isFound is then set without
            ' checking what GetProject returned.
            If Not isFound Then
                Dim LicServiceProx As New CoreFoundation.Chk_Net.BusinessLayer.CLS_LicenseServiceProxy
                LicServiceProx.LicenseServiceActive()
                GuardataProject = LicServiceProx.GetProject(IdGuardataProject)
                ConfigGroup = ProjectBal.GetConnectionStringsObject(GuardataProject)
                isFound = True
            End If
            If isFound Then
                'Obtener el grupo
                'crear objetos para el grupo de comprobantes
                Dim ResUpdate As Integer = 0
                Dim InfoGroup As CLS_GruposNombresInfo
                Dim GruposComprobantesInfo As CLS_GruposComprobantesInfo
                Dim gMaestraInfo As Core.EntityObjects.CLS_gMaestraInfo
                Dim mBalgMaestra As Core.BusinessLayer.CLS_gMaestraBAL
                Dim UUIDgrupo As String
                Dim ListaGrupoComprobantes As New List(Of CLS_GruposComprobantesInfo)
                Dim mBalGrupoCom As New CLS_GruposComprobantesBAL
                Dim IsValid As Boolean = True

                ' An empty UUID list returns the "group without receipts" message and saves
                ' nothing.
                If UUIDs.Count > 0 Then
                    'asignar a cada objeto su uuid correspondiente
                    For Each Comprobante In UUIDs
                        UUIDgrupo = Comprobante
                        GruposComprobantesInfo = New CLS_GruposComprobantesInfo
                        gMaestraInfo = New Core.EntityObjects.CLS_gMaestraInfo
                        mBalgMaestra = New Core.BusinessLayer.CLS_gMaestraBAL
                        mBalgMaestra.ConnectionString = ConfigGroup.CONN_STRING_BOOK
                        Dim MessageGmaestra As String = String.Format(Core.Resources.Resources.m_GrupoUuidByUUID, UUIDgrupo)
                        gMaestraInfo = mBalgMaestra.GetEntityObjectsByUUID(UUIDgrupo)
                        If gMaestraInfo IsNot Nothing Then
                            GruposComprobantesInfo.gMaestraId = gMaestraInfo.ID
                            GruposComprobantesInfo.Año = gMaestraInfo.FechaTimbrado.Year
                            ' Month is converted to its name here and, for a new group, back to a
                            ' number at GetNumeroMes below. Both steps depend on the two resource
                            ' tables staying consistent.
                            GruposComprobantesInfo.Mes = GetNombreMes(gMaestraInfo.FechaTimbrado.Month.ToString())
                            GruposComprobantesInfo.Monto = gMaestraInfo.Total
                            GruposComprobantesInfo.RFC = gMaestraInfo.RFCReceptor
                            GruposComprobantesInfo.UUID = gMaestraInfo.uuid
                            ListaGrupoComprobantes.Add(GruposComprobantesInfo)
                        Else
                            IsValid = False
                            ' Misses accumulate as resource text followed by the UUID. For
                            ' example, two unknown UUIDs produce two such fragments joined
                            ' together with no separator added by this code.
                            Result = Result & Core.Resources.Resources.m_GrupoNoEncontrado & UUIDgrupo

                        End If


                    Next
                    ' All or nothing: a single unknown UUID returns the accumulated miss messages
                    ' before any group or entry is written.
                    If IsValid Then
                        Dim contadorGrupos As Integer = 0
                        Dim IdRes As Integer = 0
                        InfoGroup = New CLS_GruposNombresInfo()
                        Dim GrupoNBal As New CLS_GruposNombresBAL
                        InfoGroup.Id = IdGrupo
                        ' An existing group is reloaded so that only its name and description
                        ' change; its stored year and month stay. A new group instead takes year
                        ' and month from the first entry in the list, regardless of the dates of
                        ' the others.
                        If IdGrupo > 0 Then
                            InfoGroup = GrupoNBal.GetEntityObjects(IdGrupo, ConfigGroup.CONN_STRING_BOOK)
                            InfoGroup.Nombre = NombreGrupo
                            InfoGroup.Descripcion = DescripcionGrupo
                        Else
                            InfoGroup.Nombre = NombreGrupo
                            InfoGroup.Descripcion = DescripcionGrupo
                            InfoGroup.AnioGrupo = ListaGrupoComprobantes.Item(0).Año
                            InfoGroup.MesGrupo = GetNumeroMes(ListaGrupoComprobantes.Item(0).Mes.ToString())
                        End If
                        'Guardar grupo
                        IdRes = GrupoNBal.Save(InfoGroup, ConfigGroup.CONN_STRING_BOOK)


                        ' Entries are only touched if the header save returned a positive id. Old
                        ' entries for the group are deleted first, so saving the same group twice
                        ' replaces its contents instead of duplicating them.
                        If IdRes > 0 Then
                            If IdGrupo > 0 Then
                                mBalGrupoCom.Delete(IdGrupo, ConfigGroup.CONN_STRING_BOOK)
                            Else
                                mBalGrupoCom.Delete(IdRes, ConfigGroup.CONN_STRING_BOOK)
                            End If

                            ' Each new entry has Id zero, so Save inserts it under the group id:
                            ' IdGrupo for an existing group, or IdRes for one just created.
                            For Each CompMes As CLS_GruposComprobantesInfo In ListaGrupoComprobantes
                                'guardar grupoinfo
                                If IdGrupo > 0 Then
                                    CompMes.GruposNombreId = IdGrupo
                                Else
                                    CompMes.GruposNombreId = IdRes
                                End If

                                ResUpdate = mBalGrupoCom.Save(CompMes, ConfigGroup.CONN_STRING_BOOK)


                                ' A positive return from Save counts as one stored entry.
                                If ResUpdate > 0 Then contadorGrupos = contadorGrupos + 1

                            Next
                        End If
                        ' Success text is produced only when every entry was stored. For example,
                        ' with three UUIDs of which two inserts return an id, 2 is not 3 and
                        ' Result stays empty. If the header save failed, the count stays 0 and the
                        ' result is likewise empty.
                        If contadorGrupos = ListaGrupoComprobantes.Count Then

                            If IdGrupo > 0 Then
                                Result = IdGrupo & Core.Resources.Resources.m_ExitosoGrupoGuardado
                            Else
                                Result = IdRes & Core.Resources.Resources.m_ExitosoGrupoGuardado
                            End If
                        End If
                    Else
                        Return Result
                    End If
                Else
                    Return Core.Resources.Resources.m_GrupoSinComprobantes
                End If
            Else
                Return Core.Resources.Resources.m_ProyectoNoEncontrado & IdGuardataProject.ToString & Core.Resources.Resources.m_ProyectoNoEncontradoSufijo
            End If
        Else
            Return Core.Resources.Resources.m_ProyectoNExistente
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Compares the unpadded month number text, such as "3" from Month.ToString(), against twelve
    ''' resource strings in order and returns the matching month-name resource. Input that matches
    ''' none returns an empty string.
    ''' </summary>
    Public Function GetNombreMes(ByVal mes As String) As String
        Dim MesNombre As String = String.Empty
        If mes = Core.Resources.Resources.m_GNumeroMesEnero Then
            MesNombre = Core.Resources.Resources.m_MesEnero
        ElseIf mes = Core.Resources.Resources.m_GNumeroMesFebrero Then
            MesNombre = Core.Resources.Resources.m_MesFebrero
        ElseIf mes = Core.Resources.Resources.m_GNumeroMesMarzo Then
            MesNombre = Core.Resources.Resources.m_MesMarzo
        ElseIf mes = Core.Resources.Resources.m_GNumeroMesAbril Then
            MesNombre = Core.Resources.Resources.m_MesAbril
        ElseIf mes = Core.Resources.Resources.m_GNumeroMesMayo Then
            MesNombre = Core.Resources.Resources.m_MesMayo
        ElseIf mes = Core.Resources.Resources.m_GNumeroMesJunio Then
            MesNombre = Core.Resources.Resources.m_MesJunio
        ElseIf mes = Core.Resources.Resources.m_GNumeroMesJulio Then
            MesNombre = Core.Resources.Resources.m_MesJulio
        ElseIf mes = Core.Resources.Resources.m_GNumeroMesAgosto Then
            MesNombre = Core.Resources.Resources.m_MesAgosto
        ElseIf mes = Core.Resources.Resources.m_GNumeroMesSeptiembre Then
            MesNombre = Core.Resources.Resources.m_MesSeptiembre
        ElseIf mes = Core.Resources.Resources.m_GNumeroMesOctubre Then
            MesNombre = Core.Resources.Resources.m_MesOctubre
        ElseIf mes = Core.Resources.Resources.m_GNumeroMesNoviembre Then
            MesNombre = Core.Resources.Resources.m_MesNoviembre
        ElseIf mes = Core.Resources.Resources.m_GNumeroMesDiciembre Then
            MesNombre = Core.Resources.Resources.m_MesDiciembre
        End If
        Return MesNombre
    End Function

    ''' <summary>
    ''' Inverse of GetNombreMes: matches a month-name resource and returns 1 to 12. Unmatched text
    ''' leaves the Integer at its default, so the method returns 0.
    ''' </summary>
    Public Function GetNumeroMes(ByVal mes As String) As Integer
        Dim MesNumero As Integer

        If mes = Core.Resources.Resources.m_MesEnero Then
            MesNumero = 1
        ElseIf mes = Core.Resources.Resources.m_MesFebrero Then
            MesNumero = 2
        ElseIf mes = Core.Resources.Resources.m_MesMarzo Then
            MesNumero = 3
        ElseIf mes = Core.Resources.Resources.m_MesAbril Then
            MesNumero = 4
        ElseIf mes = Core.Resources.Resources.m_MesMayo Then
            MesNumero = 5
        ElseIf mes = Core.Resources.Resources.m_MesJunio Then
            MesNumero = 6
        ElseIf mes = Core.Resources.Resources.m_MesJulio Then
            MesNumero = 7
        ElseIf mes = Core.Resources.Resources.m_MesAgosto Then
            MesNumero = 8
        ElseIf mes = Core.Resources.Resources.m_MesSeptiembre Then
            MesNumero = 9
        ElseIf mes = Core.Resources.Resources.m_MesOctubre Then
            MesNumero = 10
        ElseIf mes = Core.Resources.Resources.m_MesNoviembre Then
            MesNumero = 11
        ElseIf mes = Core.Resources.Resources.m_NombreMesDiciembre Then
            MesNumero = 12
        End If


        Return MesNumero
    End Function
    ''' <summary>
    ''' Builds the seven field definitions of the book template. Each field gets a fresh object
    ''' before it is configured and added, so no two entries share an instance. The first two fields
    ''' are visible, the third is visible, and the last four have Hide set and act as reference
    ''' columns. Overridable, so a derived class can supply a different layout to GetBookStructure.
    ''' </summary>
    Public Overridable Function GetTemplateFieldCollection() As CoreFoundation.eBook.BusinessLayer.CLS_Template_Field_Collection
        Try


            Dim Collection As New CoreFoundation.eBook.BusinessLayer.CLS_Template_Field_Collection
            Dim Field As New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields

            ' Group-name id field: numeric, mandatory, placed at the top of the form with tab
            ' index 3.
            Field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            With Field
                .Coord_X = 5
                .Coord_Y = 25
                .Description = Core.Resources.Resources.m_GruposNombreID
                .FieldName = Core.Resources.Resources.m_GruposNombreID
                .FieldType = Core.Resources.Resources.ConstFieldTypeNumber
                .Hide = False
                .Length = 100
                .Letter = String.Empty
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = 3
                .isMandatory = True
                .Width = 150
            End With
            Collection.Add(Field)
            Field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields

            ' File-name text field. It and every field after it share position (5, 45) and tab
            ' index 4, so they are distinguished only by name and Hide flag.
            With Field
                .Coord_X = 5
                .Coord_Y = 45
                .Description = Core.Resources.Resources.m_gMaestraFileName
                .FieldName = Core.Resources.Resources.m_gMaestraFileName
                .FieldType = Core.Resources.Resources.ConstFieldTypeText
                .Hide = False
                .Length = 50
                .Letter = String.Empty
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = 4
                .Width = 250

                .isMandatory = False
                .MultiLine = True
            End With
            Collection.Add(Field)

            ' Record UUID field, typed as number with length 100 and left visible.
            Field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            With Field
                .Coord_X = 5
                .Coord_Y = 45
                .Description = Core.Resources.Resources.m_Guardatarecorduuid
                .FieldName = Core.Resources.Resources.m_Guardatarecorduuid
                .FieldType = Core.Resources.Resources.ConstFieldTypeNumber
                .Hide = False
                .Length = 100
                .Letter = String.Empty
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = 4
                .Width = 250
                .isMandatory = False
                .MultiLine = True
            End With
            Collection.Add(Field)
            ' Hidden reference to the master record id, stored as text.
            Field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            With Field
                .Coord_X = 5
                .Coord_Y = 45
                .Description = Core.Resources.Resources.m_GMaestraIDReference
                .FieldName = Core.Resources.Resources.m_GMaestraIDReference
                .FieldType = Core.Resources.Resources.ConstFieldTypeText
                .Hide = True
                .Length = 50
                .Letter = String.Empty
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = 4
                .Width = 250
                .isMandatory = False
                .MultiLine = True
            End With
            Collection.Add(Field)

            ' Hidden numeric group id with length 10, the shortest of the fields here.
            Field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            With Field
                .Coord_X = 5
                .Coord_Y = 45
                .Description = Core.Resources.Resources.M_GeBookGroupID
                .FieldName = Core.Resources.Resources.M_GeBookGroupID
                .FieldType = Core.Resources.Resources.ConstFieldTypeNumber
                .Hide = True
                .Length = 10
                .Letter = String.Empty
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = 4
                .Width = 250
                .isMandatory = False
                .MultiLine = True
            End With
            Collection.Add(Field)

            ' Hidden reference to the master file name, stored as text.
            Field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            With Field
                .Coord_X = 5
                .Coord_Y = 45
                .Description = Core.Resources.Resources.m_GMaestraFileNameReference
                .FieldName = Core.Resources.Resources.m_GMaestraFileNameReference
                .FieldType = Core.Resources.Resources.ConstFieldTypeText
                .Hide = True
                .Length = 50
                .Letter = String.Empty
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = 4
                .Width = 250
                .isMandatory = False
                .MultiLine = True
            End With
            Collection.Add(Field)
            ' Hidden numeric group-names id field, last in the collection.
            Field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            With Field
                .Coord_X = 5
                .Coord_Y = 45
                .Description = Core.Resources.Resources.gGruposNombresID25Field
                .FieldName = Core.Resources.Resources.gGruposNombresID25Field
                .FieldType = Core.Resources.Resources.ConstFieldTypeNumber
                .Hide = True
                .Length = 50
                .Letter = String.Empty
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = 4
                .Width = 250
                .isMandatory = False
                .MultiLine = True
            End With
            Collection.Add(Field)

            Return Collection
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Assembles the book descriptor from book info, a template whose fields come from the
    ''' overridable GetTemplateFieldCollection, and the given assembly name. Marking the book
    ''' IsForModule sets it as module-level.
    ''' </summary>
    Public Overridable Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Dim [Structure] As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure = Nothing

        Try

            Dim BookInfo As New CoreFoundation.eBook.EntityObjects.CLS_BookInfo

            With BookInfo
                .Description = Core.Resources.Resources.m_GruposComprobante
                .IsForModule = True
                .Name = Core.Resources.Resources.m_gGruposComprobante

            End With

            Dim TemplateInfo As New CoreFoundation.eBook.BusinessLayer.CLS_Template

            With TemplateInfo
                .Description = Core.Resources.Resources.m_gGruposComprobante
                .Fields = GetTemplateFieldCollection()
                .Version = Core.Resources.Resources.m_VersionTemplate
            End With


            [Structure] = New CoreFoundation.eBook.BusinessLayer.CLS_BookStructure(AssemblyName, BookInfo, Core.Resources.Resources.m_GruposComprobante, TemplateInfo)
            Return [Structure]

        Catch ex As Exception
            ' Unlike the other handlers in this class, this wraps the failure in a formatted
            ' message and keeps the original exception as the inner exception.
            Throw New Exception(String.Format(Core.Resources.Resources.ExceptionStrucure, ex.Message), ex)
        End Try

    End Function

End Class
End Namespace
