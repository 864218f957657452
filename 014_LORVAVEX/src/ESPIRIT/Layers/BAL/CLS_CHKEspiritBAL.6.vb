' Supplies fixed catalog data and startup maintenance steps for the ESPIRIT business layer.
' GetDataFijo takes a catalog name, writes the matching workbook held in the application resources
' to a temporary .xlsx file, reads that file back as a DataTable and deletes it. The private
' helpers run two permission checks and reassign or restore book ids through the CONSOFT maestra
' data layer. Each Try block turns failures into a plain Exception whose message names the method,
' and also prints that message to the console. The methods keep no state of their own between
' calls.
Namespace ESPIRIT.Layers.BAL
Partial Public Class CLS_CHKEspiritBAL
    Inherits CONSOFT.CoreFoundation.eBook.BusinessLayer.CLS_AssemblyStructure

    ''' <summary>
    ''' Returns the first table of the workbook stored in the resources under the given name, going
    ''' resource, then temporary file, then DataSet, then DataTable. A Nothing Archivo fails at the
    ''' Trim on the next line, which is outside the Try, so that NullReferenceException reaches the
    ''' caller without the GetDataFijo message.
    ''' </summary>
    Public Function GetDataFijo(ByVal Archivo As String) As DataTable
        ' Only surrounding spaces are removed. For example, "dtSECUELAS" becomes
        ' "dtSECUELAS.xlsx".
        Dim nombreArchivo As String = Archivo.Trim() & ".xlsx"
        ' The file is placed in the process's current working directory at the moment of the call,
        ' not beside the executable, so that directory must be writable. Two calls with the same
        ' name at once would share this one path.
        Dim rutaCompleta As String = IO.Path.Combine(Environment.CurrentDirectory, nombreArchivo)

        ' Everything from the resource write to the return is wrapped, so any failure there comes
        ' back with rutaCompleta in the message.
        Try
            ' Cases compare the trimmed Archivo, the same as the file name above, so " dbUMA"
            ' gives the path dbUMA.xlsx and matches the dbUMA case. A name that matches no case
            ' writes nothing, and the read below then works on whatever file already sits at that
            ' path, if any.
            Select Case Archivo.Trim()
                ' Labels are matched with the project's Option Compare setting, so a caller must
                ' use the label's exact spelling. Some labels differ in case from their resource
                ' names, as "dbPOLIZA_Path" uses dbPOLIZA_PATH_REG and "dtTPoRIESGO" uses
                ' dtTPORIESGO_REG. To add a catalog, add both a resource and a Case whose label
                ' matches what callers pass.
                Case "dbCAMPOS_MELRETIX"
                    ' Each branch hands the resource content and the full path to
                    ' CLS_FileAccess.WriteFile. The branches differ only in the label and the
                    ' resource used.
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbCAMPOS_MELRETIX_REG)
                Case "dbCAT_BANCOS"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbCAT_BANCOS_REG)
                Case "dbCAT_BANCOS_SAT"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbCAT_BANCOS_SAT_REG)
                Case "dbCATEGORIASNOMINA"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbCATEGORIASNOMINA_REG)
                Case "dbCATRESPALDOS"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbCATRESPALDOS_REG)
                Case "dbCODIGOSPOSTALES"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbCODIGOSPOSTALES_REG)
                Case "dbCON_CONFIG"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbCON_CONFIG_REG)
                Case "dbDEMCONFIG"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbDEMCONFIG_REG)
                Case "dbDEMRENGLON"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbDEMRENGLON_REG)
                Case "dbFESTIVOS"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbFESTIVOS_REG)
                Case "dbINSTITUCIONES"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbINSTITUCIONES_REG)
                Case "dbMETODOPAGO"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbMETODOPAGO_REG)
                Case "dbMODOOPERACION"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbMODOOPERACION_REG)
                Case "dbORIGENRECURSOS"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbORIGENRECURSOS_REG)
                Case "dbPERCDEDUSAT"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbPERCDEDUSAT_REG)
                Case "dbPOLIZA_Path"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbPOLIZA_PATH_REG)
                Case "dbRECIBOS"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbRECIBOS_REG)
                Case "dbREFUNICA"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbREFUNICA_REG)
                Case "dbREGIMENCONTRATA"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbREGIMENCONTRATA_REG)
                Case "dbREGIMENFISCALSAT"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbREGIMENFISCALSAT_REG)
                Case "dbRESPALDOS"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbRESPALDOS_REG)
                Case "dbSTPSOcupaciones"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbSTPSOcupaciones_REG)
                Case "dbSTPSProbatorios"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbSTPSPROBATORIOS_REG)
                Case "dbSTPSTematicas"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbSTPSTEMATICAS_REG)
                Case "dbTABLASISR"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbTABLASISR_REG)
                Case "dbTIPOSCONTRATOSSAT"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbTIPOSCONTRATOSSAT_REG)
                Case "dbTIPOSJORNADAS"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbTIPOSJORNADAS_REG)
                Case "dbTITULOSRE"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbTITULOSRE_REG)
                Case "dbUMA"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbUMA_REG)
                Case "dtCRITERIOSISR"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dtCRITERIOSISR_REG)
                Case "dtENC_ESCOLARIDAD"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dtENC_ESCOLARIDAD_REG)
                Case "dtDET_ESCOLARIDAD"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dtDET_ESCOLARIDAD_REG)
                Case "dtENTIDADES"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dtENTIDADES_REG)
                Case "dtRAMAIMSS"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dtRAMAIMSS_REG)
                Case "dtSECUELAS"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dtSECUELAS_REG)
                Case "dtTPoRIESGO"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dtTPORIESGO_REG)
                Case "dbENC11"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbENC11_REG)
                Case "dbENC14"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbENC14_REG)
                Case "dbENC20"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbENC20_REG)
                Case "dbENC47"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbENC47_REG)
                Case "dbENC49"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbENC49_REG)
                Case "dbENC63"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbENC63_REG)
                Case "dbDET63"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbDET63_REG)
                Case "dbENC64"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbENC64_REG)
                Case "dbDET64"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbDET64_REG)
                Case "dbENC65"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbENC65_REG)
                Case "dbENC67"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbENC67_REG)
                Case "dbENC69"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbENC69_REG)
                Case "dbENC71"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbENC71_REG)
                Case "dbENC83"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbENC83_REG)
                Case "dbENC96"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbENC96_REG)
                Case "dbENC167"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbENC167_REG)
                Case "dbENC194"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbENC194_REG)
                Case "dbDET194"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbDET194_REG)
                Case "dbENC199"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbENC199_REG)
                Case "dbENC200"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbENC200_REG)
                Case "dbPERFILES"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbPERFILES_REG)
                Case "dbPERFILES_USUARIO"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbPERFILES_USUARIO_REG)
                Case "dbTIPOSPAGO"
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(rutaCompleta, My.Resources.dbTIPOSPAGO_REG)
            End Select

            ' The workbook is read after the resource has been written. A name that matches no
            ' Case reaches this line having written nothing.
            Dim dtResult As DataSet = PROCNASA.BusinessLayer.CLS_Excel.GetExcelDataXLSX(rutaCompleta)
            ' The delete runs only when the read returns. If the read throws, control jumps to the
            ' Catch and the file stays at rutaCompleta until a later call for the same name gets
            ' this far.
            If IO.File.Exists(rutaCompleta) Then
                IO.File.Delete(rutaCompleta)
            End If

            ' Only the first table is returned and any others in the DataSet are dropped. A
            ' DataSet with no tables makes this index fail, and the Catch below rewraps that
            ' failure.
            Return dtResult.Tables(0)
        Catch ex As Exception
            ' The new Exception keeps only the message text. The original exception type, its
            ' inner exception and its stack trace are lost, so callers can only catch Exception
            ' and read "GetDataFijo : <message> - Archivo : <path>".
            Dim sMessage As String = String.Format("GetDataFijo : {0} - Archivo : {1}", ex.Message, rutaCompleta)
            Console.WriteLine(sMessage)
            Throw New Exception(sMessage)
        End Try
    End Function

    ''' <summary>
    ''' Runs the ESPIRIT check and then the Estuder check on one new CLS_PermissionBAL. There is no
    ''' Try here, so an exception from either check reaches the caller unchanged, and a failure in
    ''' the first check skips the second.
    ''' </summary>
    Private Sub VerifyEspiritPermissions()
        Dim permissionBal As New GarreVel.BusinessLayer.CLS_PermissionBAL()
        permissionBal.VerifyEspiritPermissions()
        permissionBal.VerifyEstuderPermissions()
    End Sub

    ''' <summary>
    ''' Sends each book name and id pair to CLS_MAESTRA.ChangeBookId in the fixed order below. A
    ''' failure stops the sequence at that pair. Pairs already sent stay applied, since nothing here
    ''' undoes them.
    ''' </summary>
    Private Sub ChangeBookId()
        Try
            Dim maestraDal As New CONSOFT.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA()
            ' The names are passed exactly as written, including mixed case and the accent in
            ' "Causas de separación". Any edit to a name changes what the data layer is asked to
            ' match.
            maestraDal.ChangeBookId("Meses", 47)
            maestraDal.ChangeBookId("centro de costos", 1)
            maestraDal.ChangeBookId("departamentos", 2)
            maestraDal.ChangeBookId("tipos de integracion", 4)
            maestraDal.ChangeBookId("puestos", 5)
            maestraDal.ChangeBookId("sucursal", 7)
            maestraDal.ChangeBookId("tipos de bajas", 10)
            maestraDal.ChangeBookId("historial de minimos", 11)
            maestraDal.ChangeBookId("cuotas imss", 14)
            maestraDal.ChangeBookId("Escolaridad", 20)
            maestraDal.ChangeBookId("Tipo de Documento", 23)
            maestraDal.ChangeBookId("parametros", 45)
            maestraDal.ChangeBookId("tipo de nomina", 46)
            maestraDal.ChangeBookId("Conceptos", 49)
            maestraDal.ChangeBookId("Tablas Art. 113 y 115", 63)
            maestraDal.ChangeBookId("Tabla Art. 114", 64)
            maestraDal.ChangeBookId("Conceptos Excentos", 65)
            maestraDal.ChangeBookId("Imss e Infonavit", 70)
            maestraDal.ChangeBookId("Tipo de Pago", 71)
            maestraDal.ChangeBookId("Datos de Nomina", 73)
            maestraDal.ChangeBookId("Datos de Rec Humanos", 76)
            maestraDal.ChangeBookId("ABC de Trabajadores", 77)
            maestraDal.ChangeBookId("Datos Extras", 78)
            maestraDal.ChangeBookId("Tipo de Movimiento", 83)
            maestraDal.ChangeBookId("Clasificacion Baja", 84)
            maestraDal.ChangeBookId("Mov Afiliatorios", 89)
            maestraDal.ChangeBookId("Tipo de Incapacidad", 96)
            maestraDal.ChangeBookId("Ausentismo Trabajador", 97)
            maestraDal.ChangeBookId("Datos de Empresas", 102)
            maestraDal.ChangeBookId("Causas de Cambio de Puesto", 105)
            maestraDal.ChangeBookId("Hist Trab Sucursales", 121)
            maestraDal.ChangeBookId("Hist Trab Puestos", 122)
            maestraDal.ChangeBookId("Hist Trab Depto", 123)
            maestraDal.ChangeBookId("registros patronales", 128)
            maestraDal.ChangeBookId("Tipo de Ausentismo", 129)
            maestraDal.ChangeBookId("Entidad Federativa", 194)
            maestraDal.ChangeBookId("Horas Extra", 196)
            maestraDal.ChangeBookId("Tipos de Finiquitos", 199)
            ' This is the last pair, so the whole list has run once control passes it without an
            ' exception.
            maestraDal.ChangeBookId("Causas de separación", 200)
        Catch ex As Exception
            ' As in GetDataFijo, only the message text survives, with "ChangeBookId:" in front of
            ' it. The console line shows the same text before it is thrown.
            Dim sMessage As String = String.Format("ChangeBookId: {0}", ex.Message)
            Console.WriteLine(sMessage)
            Throw New Exception(sMessage)
        End Try
    End Sub

    ''' <summary>
    ''' Restores the header table name for the "Meses" book only, with id 47, which is the first
    ''' pair that ChangeBookId sends. Other books get no restore here.
    ''' </summary>
    Private Sub ChangeBookHeaderTableName()
        Try
            Dim maestraDal As New CONSOFT.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA()
            maestraDal.RestoreBookHeaderTableName("Meses", 47)
        Catch ex As Exception
            ' Uses the same wrap-and-print pattern as the other methods, so the caller sees only a
            ' plain Exception whose message starts with "ChangeBookHeaderTableName:".
            Dim sMessage As String = String.Format("ChangeBookHeaderTableName: {0}", ex.Message)
            Console.WriteLine(sMessage)
            Throw New Exception(sMessage)
        End Try
    End Sub

End Class
End Namespace
