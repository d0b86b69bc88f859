Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA.[GLOBAL]

Namespace BusinessLayer

    ''' <summary>
    ''' Clase para las acciones de permisos de Guardata.Core
    ''' </summary>
    Public Class CLS_PermissionBAL

        ''' <summary>
        ''' Se encarga de agregar los permisos del Módulo de Fáctura a la base de datos
        ''' </summary>
        ''' <returns>True|false</returns>
        Public Function VerifyFacturakPermissions() As Boolean
            ' Registers the "NCFDK" system in the shared catalogue when it is missing, then
            ' creates its permissions under the resulting id. The system has to exist first
            ' because every permission is keyed by that id.
            Try
                'Instacia el objeto que se encargará de avegiar a la clase donde están los permisos
                Dim zBalSystem As New CoreFoundation.ABCP.BusinessLayer.CLS_System
                Dim zID As Integer
                ' This code must stay identical to the one used in GetUserPermissionsOverFacturak,
                ' or the permissions written here will not be found when they are read back.
                Dim zSystem As CoreFoundation.ABCP.EntityObjects.CLS_SystemInfo = zBalSystem.GetEntityObject("NCFDK") 'Obtiene el objeto con los datos que tiene el sistema FACTURAK
                Dim zSystemInfo As CoreFoundation.ABCP.EntityObjects.CLS_SystemInfo = Nothing

                'Validamos que el sistema traido por FACTURAK exista
                zID = 0
                ' An entity with an Id of zero or less is treated the same as a missing one, so
                ' the system is registered again.
                If zSystem Is Nothing OrElse zSystem.Id <= 0 Then
                    'Si el sistema FACTURAK no está registrado, se crea
                    zSystemInfo = New CoreFoundation.ABCP.EntityObjects.CLS_SystemInfo
                    zSystemInfo.Code = "NCFDK"
                    zSystemInfo.Description = "Facturación Electrónica"
                    ' The id returned by Save is the only one used afterwards. If it is not
                    ' positive, no permissions are created.
                    zID = zBalSystem.Save(zSystemInfo)
                Else
                    'Si el sistema esta registrado, se le asigna su ID para asociarle los permisos
                    zID = zSystem.Id
                End If

                'Si el acceso del sistema es válido, se procede a crear los permisos para FacturaK
                If zID > 0 Then
                    ' This block runs on every call with a valid id, including when the system
                    ' already existed, so every CreateSystemPermission call is repeated on each
                    ' verification.
                    Dim zPermissions As New CoreFoundation.ABCP.BusinessLayer.CLS_Permission
                    ' The second argument is the permission number within the system. The gaps at
                    ' 5-9 and 19 keep three groups apart: 0-4, 10-18 and 20-23.
                    zPermissions.CreateSystemPermission(zID, 0, "Comprobante", True)
                    zPermissions.CreateSystemPermission(zID, 1, "Clientes", True)
                    zPermissions.CreateSystemPermission(zID, 2, "Productos", True)
                    zPermissions.CreateSystemPermission(zID, 3, "Servicios", True)

                    zPermissions.CreateSystemPermission(zID, 4, "Reportes", True)

                    zPermissions.CreateSystemPermission(zID, 10, "Facturar", True)
                    zPermissions.CreateSystemPermission(zID, 11, "Complemento de Pagos", True)
                    zPermissions.CreateSystemPermission(zID, 12, "Enviar Por Mail", True)
                    zPermissions.CreateSystemPermission(zID, 13, "Cancelar Facturas", True)
                    zPermissions.CreateSystemPermission(zID, 14, "Descargar XML", True)
                    zPermissions.CreateSystemPermission(zID, 15, "Descargar PDF", True)
                    zPermissions.CreateSystemPermission(zID, 16, "Agregar RFC", True)
                    zPermissions.CreateSystemPermission(zID, 17, "Eliminar RFC", True)
                    zPermissions.CreateSystemPermission(zID, 18, "Editar RFC", True)

                    ' Only the 20-23 group passes False as the last argument. Every other FacturaK
                    ' permission passes True.
                    zPermissions.CreateSystemPermission(zID, 20, "Modificación de Folios", False)
                    zPermissions.CreateSystemPermission(zID, 21, "Modificación de Productos", False)
                    zPermissions.CreateSystemPermission(zID, 22, "Modificación de Servicios", False)
                    zPermissions.CreateSystemPermission(zID, 23, "Modificación de Claves", False)
                End If
                Return zID > 0
            Catch ex As Exception
                ' Callers receive a plain Exception carrying this message, and the same text is
                ' also written to the console.
                Dim zMSG As String = String.Format("Error en la creación de permisos para FacturaK. {0}", ex.Message)
                Console.WriteLine(zMSG)
                Throw New Exception(zMSG, ex)
            End Try
        End Function

        ''' <summary>
        ''' Se encarga de obtener los permisos del Módulo de Fáctura de un Usuario
        ''' </summary>
        ''' <returns>Object Structure CLS_PERMISOS</returns>
        Public Function GetUserPermissionsOverFacturak() As CLS_PERMISOS
            Try
                ' This only reads the catalogue and never registers the system, so
                ' VerifyFacturakPermissions has to run first for a result to come back.
                Dim zSystem As CoreFoundation.ABCP.EntityObjects.CLS_SystemInfo = New CoreFoundation.ABCP.BusinessLayer.CLS_System().GetEntityObject("NCFDK")
                Dim _userPermissions As CLS_PERMISOS = Nothing
                If Not zSystem Is Nothing AndAlso zSystem.Id > 0 Then
                    ' Permissions are resolved for the global gUsuario, using its ID, Puesto and
                    ' GroupId.
                    _userPermissions = CLS_PERMISOS.GetAllPerms_(zSystem.Id, gUsuario.ID, gUsuario.Puesto, gUsuario.GroupId)

                End If
                ' Returns Nothing when the system is not registered, so callers must check for it
                ' before use.
                Return _userPermissions
            Catch ex As Exception
                Dim zMSG As String = String.Format("Error en lectura de permisos otorgados a FacturaK.. {0}", ex.Message)
                Console.WriteLine(zMSG)
                Throw New Exception(zMSG, ex)
            End Try
        End Function

        ''' <summary>
        ''' Se encarga de agregar los permisos del Módulo de ValidaNET a la base de datos
        ''' </summary>
        ''' <returns>True|false</returns>
        Public Function VerifyValidaNETPermissions() As Boolean
            ' Same flow as VerifyFacturakPermissions, but for system code "NEFV".
            Try
                Dim zID As Integer = 0
                Dim zBalSystem As New CoreFoundation.ABCP.BusinessLayer.CLS_System
                Dim zSystem As CoreFoundation.ABCP.EntityObjects.CLS_SystemInfo = zBalSystem.GetEntityObject("NEFV")

                If zSystem Is Nothing OrElse zSystem.Id <= 0 Then
                    ' The lookup variable is reused to hold the new entity that gets saved.
                    zSystem = New CoreFoundation.ABCP.EntityObjects.CLS_SystemInfo
                    zSystem.Code = "NEFV"
                    zSystem.Description = "Validación de Efectos Fiscales Vigentes"
                    zID = zBalSystem.Save(zSystem)

                Else
                    zID = zSystem.Id
                End If

                If zID > 0 Then
                    Dim zPermissions As New CoreFoundation.ABCP.BusinessLayer.CLS_Permission
                    ' All three ValidaNET permissions pass False as the last argument.
                    zPermissions.CreateSystemPermission(zID, 0, "Catálogo de Efectos Fiscales de los Comprobantes", False)
                    zPermissions.CreateSystemPermission(zID, 1, "Validar CFDI's desde el SAT", False)
                    zPermissions.CreateSystemPermission(zID, 2, "Reportes", False)
                End If
                Return zID > 0
            Catch ex As Exception
                Dim zMSG As String = String.Format("Error en la creación de permisos para ValidaNET {0}", ex.Message)
                Console.WriteLine(zMSG)
                Throw New Exception(zMSG, ex)
            End Try
        End Function

        ''' <summary>
        ''' Se encarga de obtener los permisos del Módulo de ValidaNET de un Usuario
        ''' </summary>
        ''' <returns>Object Structure CLS_PERMISOS</returns>
        Public Function GetUserPermissionsOverValidaNET() As CLS_PERMISOS
            Try
                ' This code must match the one registered in VerifyValidaNETPermissions.
                Dim zSystem As CoreFoundation.ABCP.EntityObjects.CLS_SystemInfo = New CoreFoundation.ABCP.BusinessLayer.CLS_System().GetEntityObject("NEFV")
                Dim _userPermissions As CLS_PERMISOS = Nothing
                ' Returns Nothing when "NEFV" is missing or its Id is not positive.
                If Not zSystem Is Nothing AndAlso zSystem.Id > 0 Then
                    _userPermissions = CLS_PERMISOS.GetAllPerms_(zSystem.Id, gUsuario.ID, gUsuario.Puesto, gUsuario.GroupId)

                End If
                Return _userPermissions
            Catch ex As Exception
                Dim zMSG As String = String.Format("Error en lectura del módulo de permisos otorgados a ValidaNET {0}", ex.Message)
                Console.WriteLine(zMSG)
                Throw New Exception(zMSG, ex)
            End Try
        End Function

        ''' <summary>
        ''' Método que se encarga de verificar la existencia de los permisos para el de Guardata
        ''' </summary>
        ''' <returns>True|false</returns>
        Public Function VerifyGuardataPermissions() As Boolean
            ' Same flow as the other Verify methods, but for system code "ENC".
            Try
                Dim zBalSystem As New CoreFoundation.ABCP.BusinessLayer.CLS_System
                Dim zSystem As CoreFoundation.ABCP.EntityObjects.CLS_SystemInfo = zBalSystem.GetEntityObject("ENC")
                Dim zID As Integer = 0

                If zSystem Is Nothing OrElse zSystem.Id <= 0 Then
                    zSystem = New CoreFoundation.ABCP.EntityObjects.CLS_SystemInfo
                    zSystem.Code = "ENC"
                    zSystem.Description = "Entrega de Nómina en Cuenta"
                    zID = zBalSystem.Save(zSystem)
                Else
                    zID = zSystem.Id
                End If

                If zID > 0 Then
                    Dim zPermissions As New CoreFoundation.ABCP.BusinessLayer.CLS_Permission
                    ' Permissions 0, 1 and 5 pass False, while 2-4 pass True.
                    zPermissions.CreateSystemPermission(zID, 0, "Reportes", False)
                    zPermissions.CreateSystemPermission(zID, 1, "Bitacora", False)

                    zPermissions.CreateSystemPermission(zID, 2, "Nóminas", True)
                    zPermissions.CreateSystemPermission(zID, 3, "Empleados", True)
                    zPermissions.CreateSystemPermission(zID, 4, "Recibos", True)

                    zPermissions.CreateSystemPermission(zID, 5, "Catálogo de Firmas", False)
                End If
                Return zID > 0
            Catch ex As Exception
                Dim zMSG As String = String.Format("Error en la creación de permisos para Entrega de Nómina en Cuenta. {0}", ex.Message)
                Console.WriteLine(zMSG)
                Throw New Exception(zMSG, ex)
            End Try
        End Function

        ''' <summary>
        ''' Se encarga de obtener los permisos de Guardata de un Usuario
        ''' </summary>
        ''' <returns>Object Structure CLS_PERMISOS</returns>
        Public Function GetUserPermissionsOverGuardata() As CLS_PERMISOS
            Try


                ' This code must match the one registered in VerifyGuardataPermissions, and it
                ' reads for the global gUsuario.
                Dim zSystem As CoreFoundation.ABCP.EntityObjects.CLS_SystemInfo = New CoreFoundation.ABCP.BusinessLayer.CLS_System().GetEntityObject("ENC")
                Dim _userPermissions As CLS_PERMISOS = Nothing
                If Not zSystem Is Nothing AndAlso zSystem.Id > 0 Then
                    _userPermissions = CLS_PERMISOS.GetAllPerms_(zSystem.Id, gUsuario.ID, gUsuario.Puesto, gUsuario.GroupId)

                End If
                ' Returns Nothing when "ENC" is not registered.
                Return _userPermissions
            Catch ex As Exception
                Dim zMSG As String = String.Format("Error en la lectura de permisos para Entrega de Nómina en Cuenta. {0}", ex.Message)
                Console.WriteLine(zMSG)
                Throw New Exception(zMSG, ex)
            End Try
        End Function

        ''' <summary>
        ''' Se encarga de agregar los permisos del Módulo de AuditaNet a la base de datos
        ''' </summary>
        ''' <returns>True|false</returns>
        Public Function VerifyAuditaNetPermissions() As Boolean
            ' These are declared outside the Try but only assigned inside it, and nothing after
            ' the Try uses them.
            Dim zSystem As CoreFoundation.ABCP.EntityObjects.CLS_SystemInfo
            Dim zBalSystem As CoreFoundation.ABCP.BusinessLayer.CLS_System

            Try
                zBalSystem = New CoreFoundation.ABCP.BusinessLayer.CLS_System
                ' This code must stay equal to the one read in GetUserPermissionsOverAuditaNet.
                zSystem = zBalSystem.GetEntityObject("AUDN")
                Dim zID As Integer = 0

                'Validamos que el sistema no exista contra la BD
                If zSystem Is Nothing OrElse zSystem.Id <= 0 Then
                    'Caso contrario, se crea el registro para después crear sus permisos asociados
                    zSystem = New CoreFoundation.ABCP.EntityObjects.CLS_SystemInfo
                    zSystem.Code = "AUDN"
                    zSystem.Description = "Sistema de Captura de Recibos de Pago"
                    zID = zBalSystem.Save(zSystem)
                Else
                    'Si el sistema ya existe solo se le asigna el ID para realizar la asignación de los permisos
                    zID = zSystem.Id
                End If

                ' Permissions are only created when the lookup or Save produced a positive id.
                If zID > 0 Then
                    Dim zPermissions As New CoreFoundation.ABCP.BusinessLayer.CLS_Permission
                    zPermissions.CreateSystemPermission(zID, 0, "Empleados", True)
                    zPermissions.CreateSystemPermission(zID, 1, "Recibos", True)
                    zPermissions.CreateSystemPermission(zID, 2, "Reportes", True)
                    zPermissions.CreateSystemPermission(zID, 3, "Catalogos", True)

                    ' Number 4 is the only AuditaNet permission that passes False.
                    zPermissions.CreateSystemPermission(zID, 4, "Configurar Productos", False)
                    zPermissions.CreateSystemPermission(zID, 5, "Configurar Textos", True)
                    zPermissions.CreateSystemPermission(zID, 6, "Talonarios de Recibos", True)
                End If
                Return zID > 0
            Catch ex As Exception
                Dim zMSG As String = String.Format("Error en la creación de permisos para AuditaNet {0}", ex.Message)
                Console.WriteLine(zMSG)
                Throw New Exception(zMSG, ex)
            End Try
        End Function

        ''' <summary>
        ''' Se encarga de obtener los permisos del Módulo de AuditaNet de un Usuario
        ''' </summary>
        ''' <returns>Object Structure CLS_PERMISOS</returns>
        Public Function GetUserPermissionsOverAuditaNet() As CLS_PERMISOS
            Try
                ' This only reads the catalogue, so VerifyAuditaNetPermissions has to have
                ' registered "AUDN" first.
                Dim zSystem As CoreFoundation.ABCP.EntityObjects.CLS_SystemInfo = New CoreFoundation.ABCP.BusinessLayer.CLS_System().GetEntityObject("AUDN")
                Dim _userPermissions As CLS_PERMISOS = Nothing
                If Not zSystem Is Nothing AndAlso zSystem.Id > 0 Then
                    _userPermissions = CLS_PERMISOS.GetAllPerms_(zSystem.Id, gUsuario.ID, gUsuario.Puesto, gUsuario.GroupId)

                End If
                ' Returns Nothing when "AUDN" is absent. Any error is rethrown as a plain
                ' Exception carrying the message below.
                Return _userPermissions
            Catch ex As Exception
                Dim zMSG As String = String.Format("Error en lectura de permisos otorgados a AuditaNet. {0}", ex.Message)
                Console.WriteLine(zMSG)
                Throw New Exception(zMSG, ex)
            End Try

        End Function

    End Class

End Namespace
