Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer

Namespace Global.LORVAVEX.MINETRA.CoreFoundation.ABCP.BusinessLayer

    ''' <summary>
    ''' Permisos que ofrece cada sistema (dbPERMISOS: PERMISO, DESPERMIT, CVESIST = dbTABSIST.ID).
    ''' Los que tiene cada usuario están en dbTABPERMIT.
    ''' </summary>
    Public Class CLS_Permission

        ''' <summary>
        ''' Da de alta el permiso número Permission del sistema con su leyenda; si ya existe, con
        ''' UpdateDescription cambia su leyenda. Regresa su Id.
        ''' </summary>
        Public Function CreateSystemPermission(ByVal SystemId As Integer, ByVal Permission As Integer, ByVal Description As String,
                                               Optional ByVal UpdateDescription As Boolean = True) As Integer
            Dim Previo As Object = CLS_Conexion.Escalar("SELECT ID FROM dbPERMISOS WHERE CVESIST = @CVESIST AND PERMISO = @PERMISO", CLS_Conexion.Pass,
                                                        "@CVESIST", SystemId, "@PERMISO", Permission)
            If Previo IsNot Nothing AndAlso Not IsDBNull(Previo) Then
                If UpdateDescription Then
                    CLS_Conexion.Ejecutar("UPDATE dbPERMISOS SET DESPERMIT = @DESPERMIT WHERE ID = @ID", CLS_Conexion.Pass, "@DESPERMIT", If(Description, ""), "@ID", CInt(Previo))
                End If
                Return CInt(Previo)
            End If
            Return CInt(CLS_Conexion.Escalar("INSERT INTO dbPERMISOS (PERMISO, DESPERMIT, CVESIST) VALUES (@PERMISO, @DESPERMIT, @CVESIST); SELECT CAST(SCOPE_IDENTITY() AS int)",
                                             CLS_Conexion.Pass, "@PERMISO", Permission, "@DESPERMIT", If(Description, ""), "@CVESIST", SystemId))
        End Function

    End Class

End Namespace
