' Makes sure the two systems coded ESPIRIT and ESTUDE exist in the system catalogue held by
' CLS_System, and registers their numbered permissions. Each Verify method looks its system up by
' code. If the lookup returns nothing or a non-positive Id, it creates and saves the system. It
' then calls CreateSystemPermission once per permission with the resulting Id. The two methods
' share no state, and each returns True when a positive system Id was obtained.
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.BusinessLayer

Namespace BusinessLayer
    Public Class CLS_PermissionBAL

        ''' <summary>
        ''' Holds no state, and each call builds its own helper objects.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Verifica los permisos del sistema
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function VerifyEspiritPermissions() As Boolean
            Try
                Dim l_ABCPBAL_System As New LORVAVEX.MINETRA.CoreFoundation.ABCP.BusinessLayer.CLS_System
                ' The lookup is by code. A missing system may come back as Nothing or as an object
                ' with Id zero or less, and the check below treats both cases alike.
                Dim l_CLS_SystemInfo As LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects.CLS_SystemInfo = l_ABCPBAL_System.GetEntityObject("ESPIRIT")
                ' Zero means no system Id yet, and it stays zero only if Save returns zero.
                Dim l_CLS_SystemId As Integer = 0

                'Si el objeto del sistema es nulo lo crea
                If l_CLS_SystemInfo Is Nothing OrElse l_CLS_SystemInfo.Id <= 0 Then
                    l_CLS_SystemInfo = New LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects.CLS_SystemInfo
                    With l_CLS_SystemInfo
                        .Code = "ESPIRIT"
                        .Description = "NOMINA ESPIRIT"
                    End With
                    ' Save's return value is taken as the new system Id. If it is not positive, no
                    ' permissions are created and the method returns False.
                    l_CLS_SystemId = l_ABCPBAL_System.Save(l_CLS_SystemInfo)
                Else
                    l_CLS_SystemId = l_CLS_SystemInfo.Id
                End If
                '' Si el ID del sistema es mayor que cero crea los permisos
                If l_CLS_SystemId > 0 Then
                    'Objeto que maneja los permisos
                    Dim l_ABCP_Per As New CLS_Permission
                    ' Permission numbers are grouped: 0 to 9 for general areas, 20 and 21 for
                    ' configuration, 30 to 32 for payroll processes and 40 to 47 for reports, 23
                    ' entries in total. Each call passes the system Id, a number, a caption and
                    ' True.
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 0, "Permiso General", True)
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 1, "Configuración", True)
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 2, "Control Presencia", True)
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 3, "Administración de Personal", True)
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 4, "Capacitación", True)
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 5, "Recursos Humanos", True)
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 6, "Nomina", True)
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 7, "Contabilidad", True)
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 8, "Seguro Social", True)
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 9, "Utilerías", True)
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 20, "Configuración Avanzada", True)
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 21, "Configuración de Catálogos", True)

                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 30, "Procesos de Nomina", True)
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 31, "Captura Conceptos de Nomina", True)
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 32, "Importación de Datos", True)

                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 40, "Reportes de Configuración", True)
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 41, "Reportes Control Presencia", True)
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 42, "Reportes ABC de Trabajadores", True)
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 43, "Reportes de Capacitación", True)
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 44, "Reportes de Recursos Humanos", True)
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 45, "Reportes de Nomina", True)
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 46, "Reportes de Contabilidad", True)
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 47, "Reportes de Seguro Social", True)
                End If
                ' True only when the system already existed with a positive Id or was saved with
                ' one.
                Return l_CLS_SystemId > 0

            Catch ex As Exception
                Dim s As String = String.Format("CLS_PermisionBAL.VerifyEspiritPermissions: {0}", ex.Message)
                Console.WriteLine(s)
                ' Writes the prefixed message to the console and rethrows it as a new exception
                ' with that message.
                Throw New Exception(s)
            End Try
        End Function

        ''' <summary>
        ''' Verifica los permisos del sistema
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function VerifyEstuderPermissions() As Boolean
            Try
                Dim l_ABCPBAL_System As New LORVAVEX.MINETRA.CoreFoundation.ABCP.BusinessLayer.CLS_System
                ' Follows the same flow as the ESPIRIT check, under code ESTUDE with description
                ' ESTUDER.
                Dim l_CLS_SystemInfo As LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects.CLS_SystemInfo = l_ABCPBAL_System.GetEntityObject("ESTUDE")
                Dim l_CLS_SystemId As Integer = 0

                'Si el objeto del sistema es nulo lo crea
                If l_CLS_SystemInfo Is Nothing OrElse l_CLS_SystemInfo.Id <= 0 Then
                    l_CLS_SystemInfo = New LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects.CLS_SystemInfo
                    With l_CLS_SystemInfo
                        .Code = "ESTUDE"
                        .Description = "ESTUDER"
                    End With
                    ' As above, a non-positive Id from Save skips every permission call and leads
                    ' to False.
                    l_CLS_SystemId = l_ABCPBAL_System.Save(l_CLS_SystemInfo)
                Else
                    l_CLS_SystemId = l_CLS_SystemInfo.Id
                End If
                '' Si el ID del sistema es mayor que cero crea los permisos
                If l_CLS_SystemId > 0 Then
                    'Objeto que maneja los permisos
                    Dim l_ABCP_Per As New CLS_Permission
                    ' Numbers 0 to 6 cover worker maintenance, and 10 and 20 follow for a specific
                    ' report and for department heads, nine entries in all.
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 0, "Permiso General", True)
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 1, "ABC de Trabajadores", True)
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 2, "Alta de Trabajadores", True)
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 3, "Baja de Trabajadores", True)
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 4, "Reingreso de Trabajadores", True)
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 5, "Modificación de Trabajadores", True)
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 6, "Corrección de Movimientos", True)

                    '------------- SE CREAN LOS PERMISOS PARA REPORTES ESPECIFICOS ------------- 
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 10, "Para Ejecutar Reporte Uno", True)

                    '------------- SE CREAN LOS PERMISOS PARA JEFES DEPARTAMENTALES ------------- 
                    l_ABCP_Per.CreateSystemPermission(l_CLS_SystemId, 20, "Permisos Jefes Departamentales", True)

                End If
                ' True only when a positive system Id was found or created.
                Return l_CLS_SystemId > 0

            Catch ex As Exception
                Dim s As String = String.Format("CLS_PermisionBAL.VerifyEstuderPermissions: {0}", ex.Message)
                Console.WriteLine(s)
                ' Failures are logged to the console and rethrown with the method name in the
                ' message.
                Throw New Exception(s)
            End Try
        End Function

    End Class
End Namespace
