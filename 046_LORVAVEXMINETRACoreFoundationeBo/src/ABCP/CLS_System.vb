Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer

Namespace Global.LORVAVEX.MINETRA.CoreFoundation.ABCP.BusinessLayer

    ''' <summary>
    ''' Sistemas del control de acceso (dbTABSIST, base de usuarios): cada módulo registra el suyo
    ''' por su clave (CVESIST, p.ej. "ESPIRIT") y cuelga de su Id sus permisos (dbPERMISOS.CVESIST).
    ''' </summary>
    Public Class CLS_System

        ''' <summary>El sistema por su clave; Nothing si no existe.</summary>
        Public Function GetEntityObject(ByVal Code As String) As CLS_SystemInfo
            Dim dt As DataTable = CLS_Conexion.Tabla("SELECT ID, CVESIST, DESSIST FROM dbTABSIST WHERE CVESIST = @CVESIST", CLS_Conexion.Pass, "@CVESIST", If(Code, "").Trim)
            If dt.Rows.Count = 0 Then Return Nothing
            Dim dr As DataRow = dt.Rows(0)
            Return New CLS_SystemInfo With {.Id = CInt(dr("ID")), .Code = CStr(dr("CVESIST")).Trim, .Description = If(IsDBNull(dr("DESSIST")), "", CStr(dr("DESSIST")).Trim)}
        End Function

        ''' <summary>Guarda el sistema (nuevo si su clave no existe). Regresa su Id.</summary>
        Public Function Save(ByVal Info As CLS_SystemInfo) As Integer
            Dim Previo As CLS_SystemInfo = GetEntityObject(Info.Code)
            If Previo IsNot Nothing Then
                CLS_Conexion.Ejecutar("UPDATE dbTABSIST SET DESSIST = @DESSIST WHERE ID = @ID", CLS_Conexion.Pass, "@DESSIST", If(Info.Description, ""), "@ID", Previo.Id)
                Info.Id = Previo.Id
            Else
                Info.Id = CInt(CLS_Conexion.Escalar("INSERT INTO dbTABSIST (CVESIST, DESSIST) VALUES (@CVESIST, @DESSIST); SELECT CAST(SCOPE_IDENTITY() AS int)",
                                                    CLS_Conexion.Pass, "@CVESIST", If(Info.Code, "").Trim, "@DESSIST", If(Info.Description, "")))
            End If
            Return Info.Id
        End Function

    End Class

End Namespace
