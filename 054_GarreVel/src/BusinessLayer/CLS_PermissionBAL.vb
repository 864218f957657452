' Makes sure a system record exists for a fixed code and then registers a fixed list of numbered
' permissions under that record's Id. Both methods take the same path. CLS_System looks the record
' up by code. If none is found, a new CLS_SystemInfo is saved. Then
' CLS_Permission.CreateSystemPermission is called once for each permission code. The Boolean
' result tells whether a positive system Id was obtained. Each method builds its own helper
' objects, so no state is shared between them and they can be called in either order.
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects

Namespace BusinessLayer
    ''' <summary>
    ''' Makes sure the ESPIRIT and ESTUDER system records exist and registers their permission
    ''' codes.
    ''' </summary>
    Public Class CLS_PermissionBAL
        '13 de Octubre de 2011
        Public Function VerifyEspiritPermissions() As Boolean
            ' The lookup and the save are inside the Try, so a failure in either one reaches the
            ' caller with this method's name in the message.
            Try
                Dim BSystem As New CLS_System
                Dim ESystem As CLS_SystemInfo
                ' The lookup is keyed on the code string. The same literal is written to Code on a
                ' new record, so a later call finds the record this call saved.
                ESystem = BSystem.GetEntityObject("ESPIRIT")
                Dim SystemId As Integer = 0
                ' A Nothing result and a record whose Id is zero or negative are both treated as
                ' missing, so a new record is built and saved.
                If ESystem Is Nothing OrElse ESystem.Id <= 0 Then
                    'Doesn't exist
                    ESystem = New CLS_SystemInfo
                    ESystem.Code = "ESPIRIT"
                    ESystem.Description = "NOMINA ESPIRIT"
                    ' The Integer returned by Save is taken as the Id. Both the permission step
                    ' and the return value depend on it being positive.
                    SystemId = BSystem.Save(ESystem)
                Else
                    ' When the record already exists, its Id is reused and nothing is saved.
                    SystemId = ESystem.Id
                End If

                ' If Save gave no positive Id, no permissions are registered and no error is
                ' raised.
                If SystemId > 0 Then
                    '-----------------------'
                    'Permissions for the SHR'
                    '-----------------------'
                    Dim permissions_bal As New CLS_Permission
                    ' Codes are grouped: 0-9 are modules, 20s are configuration, 30s are payroll
                    ' processes and 40s are reports.
                    permissions_bal.CreateSystemPermission(SystemId, 0, "Permiso General", True)
                    ' Every call passes the same SystemId and True. Only the numeric code and the
                    ' description change from call to call.
                    permissions_bal.CreateSystemPermission(SystemId, 1, "Configuración", True)
                    permissions_bal.CreateSystemPermission(SystemId, 2, "Control Presencia", True)
                    permissions_bal.CreateSystemPermission(SystemId, 3, "Administración de Personal", True)
                    permissions_bal.CreateSystemPermission(SystemId, 4, "Capacitación", True)
                    permissions_bal.CreateSystemPermission(SystemId, 5, "Recursos Humanos", True)
                    permissions_bal.CreateSystemPermission(SystemId, 6, "Nomina", True)
                    permissions_bal.CreateSystemPermission(SystemId, 7, "Contabilidad", True)
                    permissions_bal.CreateSystemPermission(SystemId, 8, "Seguro Social", True)
                    permissions_bal.CreateSystemPermission(SystemId, 9, "Utilerías", True)

                    ' Codes 10 to 19 are not used in this list.
                    permissions_bal.CreateSystemPermission(SystemId, 20, "Configuración Avanzada", True)
                    permissions_bal.CreateSystemPermission(SystemId, 21, "Configuración de Catálogos", True)

                    permissions_bal.CreateSystemPermission(SystemId, 30, "Procesos de Nomina", True)
                    permissions_bal.CreateSystemPermission(SystemId, 31, "Captura Conceptos de Nomina", True)
                    permissions_bal.CreateSystemPermission(SystemId, 32, "Importación de Datos", True)

                    permissions_bal.CreateSystemPermission(SystemId, 40, "Reportes de Configuración", True)
                    permissions_bal.CreateSystemPermission(SystemId, 41, "Reportes Control Presencia", True)
                    permissions_bal.CreateSystemPermission(SystemId, 42, "Reportes ABC de Trabajadores", True)
                    permissions_bal.CreateSystemPermission(SystemId, 43, "Reportes de Capacitación", True)
                    permissions_bal.CreateSystemPermission(SystemId, 44, "Reportes de Recursos Humanos", True)
                    permissions_bal.CreateSystemPermission(SystemId, 45, "Reportes de Nomina", True)
                    permissions_bal.CreateSystemPermission(SystemId, 46, "Reportes de Contabilidad", True)
                    permissions_bal.CreateSystemPermission(SystemId, 47, "Reportes de Seguro Social", True)
                End If
                ' For example, an existing record with Id 7 returns True after the full list is
                ' registered, while a Save that returns 0 returns False with no permissions made.
                Return SystemId > 0
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_PermisionBAL.VerifyEspiritPermissions: {0}", ex.Message)
                ' The message is written to the console before the throw, so it is recorded even
                ' if the caller swallows the exception.
                Console.WriteLine(msg)
                ' Only the message survives; the original exception is not attached.
                Throw New Exception(msg)
            End Try
        End Function
        ''' <summary>
        ''' Same steps as VerifyEspiritPermissions for the ESTUDER system.
        ''' </summary>
        Public Function VerifyEstuderPermissions() As Boolean
            Try
                Dim BSystem As New CLS_System
                Dim ESystem As CLS_SystemInfo
                ' Same lookup as in VerifyEspiritPermissions, keyed on "ESTUDER". That literal is
                ' also the description of a newly built record.
                ESystem = BSystem.GetEntityObject("ESTUDER")
                Dim SystemId As Integer = 0
                If ESystem Is Nothing OrElse ESystem.Id <= 0 Then
                    'Doesn't exist
                    ESystem = New CLS_SystemInfo
                    ESystem.Code = "ESTUDER"
                    ESystem.Description = "ESTUDER"
                    ' If Save returns zero or less, the method returns False without registering
                    ' anything.
                    SystemId = BSystem.Save(ESystem)
                Else
                    SystemId = ESystem.Id
                End If

                If SystemId > 0 Then
                    '-----------------------'
                    'Permissions for the SHR'
                    '-----------------------'
                    Dim permissions_bal As New CLS_Permission
                    ' These codes reuse numbers from the ESPIRIT list with other descriptions.
                    ' Each one is registered together with this SystemId.
                    permissions_bal.CreateSystemPermission(SystemId, 0, "Permiso General", True)

                    ' Codes 1 to 6 cover operations on worker records. Codes 10 and 20 stand
                    ' outside that run.
                    permissions_bal.CreateSystemPermission(SystemId, 1, "ABC de Trabajadores", True)
                    permissions_bal.CreateSystemPermission(SystemId, 2, "Alta de Trabajadores", True)
                    permissions_bal.CreateSystemPermission(SystemId, 3, "Baja de Trabajadores", True)
                    permissions_bal.CreateSystemPermission(SystemId, 4, "Reingreso de Trabajadores", True)
                    permissions_bal.CreateSystemPermission(SystemId, 5, "Modificación de Trabajadores", True)
                    permissions_bal.CreateSystemPermission(SystemId, 6, "Corrección de Movimientos", True)
                    permissions_bal.CreateSystemPermission(SystemId, 10, "Para Ejecutar Reporte Uno", True)
                    permissions_bal.CreateSystemPermission(SystemId, 20, "Permisos Jefes Departamentales", True)
                End If
                ' Same rule as the ESPIRIT method: True only when a positive Id was found or
                ' saved.
                Return SystemId > 0
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_PermisionBAL.VerifyEstuderPermissions: {0}", ex.Message)
                Console.WriteLine(msg)
                ' As in the ESPIRIT method, the new exception carries only the prefixed message,
                ' not the original exception.
                Throw New Exception(msg)
            End Try
        End Function
    End Class
End Namespace
