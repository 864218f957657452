' Turns named embedded resources into DataTables by writing one to a temporary .xlsx in the
' working directory, reading it back through CLS_Excel, deleting it and returning its first table.
' The private routines run setup work against the book catalog: a permission check handed to
' CLS_PermissionBAL, a fixed batch of name-to-number ChangeBookId calls on CLS_MAESTRA, and a
' header table name restore for a single entry. The three routines with a Try block each catch any
' exception, write a prefixed message to the console and throw a new Exception that carries only
' that text, so callers never see the original exception object.
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.Framework.ConsoftData
Imports LORVAVEX.MINETRA.Foundation
Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace BusinessLayer
Partial Public Class CLS_CHKVeltaRixBAL
  Inherits LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_AssemblyStructure

#Region "DeploymentFiles"

  ''' <summary>
  ''' Archivo picks the resource and, trimmed, also names the temporary file, e.g. "dbUMA" writes
  ''' dbUMA_REG to dbUMA.xlsx in the current directory and returns that workbook's first table.
  ''' </summary>
  Public Function GetDataFijo(ByVal Archivo As String) As DataTable
    ' Only the file name uses the trimmed value; the Select below tests Archivo as passed, so "
    ' dbUMA" builds dbUMA.xlsx yet matches no Case.
    Dim FileName As String = Archivo.Trim() + ".xlsx"
    ' Environment.CurrentDirectory is the process working directory, so the path depends on it at
    ' call time and two calls with the same name use the same file.
    Dim FileToCopy As String = IO.Path.Combine(Environment.CurrentDirectory, FileName)
    Try
      ' There is no Case Else: a name not listed writes nothing, and the read below then works on
      ' whatever file already sits at that path, if any.
      Select Case Archivo
        Case "dbCAMPOS_MELRETIX"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbCAMPOS_MELRETIX_REG)
        Case "dbCAT_BANCOS"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbCAT_BANCOS_REG)
        Case "dbCAT_BANCOS_SAT"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbCAT_BANCOS_SAT_REG)
        Case "dbCATRESPALDOS"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbCATRESPALDOS_REG)
        Case "dbCODIGOSPOSTALES"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbCODIGOSPOSTALES_REG)
        Case "dbCON_CONFIG"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbCON_CONFIG_REG)
        Case "dbDEMCONFIG"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbDEMCONFIG_REG)
        Case "dbDEMRENGLON"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbDEMRENGLON_REG)
        Case "dbFESTIVOS"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbFESTIVOS_REG)
        Case "dbINSTITUCIONES"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbINSTITUCIONES_REG)
        Case "dbMETODOPAGO"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbMETODOPAGO_REG)
        Case "dbMODOOPERACION"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbMODOOPERACION_REG)
        Case "dbORIGENRECURSOS"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbORIGENRECURSOS_REG)
        Case "dbPERCDEDUSAT"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbPERCDEDUSAT_REG)
        Case "dbPOLIZA_Path"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbPOLIZA_PATH_REG)
        Case "dbRECIBOS"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbRECIBOS_REG)
        Case "dbREFUNICA"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbREFUNICA_REG)
        Case "dbREGIMENCONTRATA"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbREGIMENCONTRATA_REG)
        Case "dbREGIMENFISCALSAT"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbREGIMENFISCALSAT_REG)
        Case "dbRESPALDOS"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbRESPALDOS_REG)
        Case "dbSTPSOcupaciones"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbSTPSOcupaciones_REG)
        Case "dbSTPSProbatorios"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbSTPSPROBATORIOS_REG)
        Case "dbSTPSTematicas"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbSTPSTEMATICAS_REG)
        Case "dbTABLASISR"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbTABLASISR_REG)
        Case "dbTIPOSCONTRATOSSAT"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbTIPOSCONTRATOSSAT_REG)
        Case "dbTIPOSJORNADAS"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbTIPOSJORNADAS_REG)
        Case "dbTITULOSRE"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbTITULOSRE_REG)
        Case "dbUMA"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbUMA_REG)
        Case "dtCRITERIOSISR"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dtCRITERIOSISR_REG)
        Case "dtENC_ESCOLARIDAD"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dtENC_ESCOLARIDAD_REG)
        Case "dtDET_ESCOLARIDAD"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dtDET_ESCOLARIDAD_REG)
        Case "dtENTIDADES"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dtENTIDADES_REG)
        Case "dtRAMAIMSS"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dtRAMAIMSS_REG)
        Case "dtSECUELAS"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dtSECUELAS_REG)
        Case "dtTPoRIESGO"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dtTPORIESGO_REG)
        ' The ENC/DET names carry numbers that also appear as book ids in ChangeBookId, e.g. 63,
        ' 64 and 194.
        Case "dbENC11"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbENC11_REG)
        Case "dbENC14"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbENC14_REG)
        Case "dbENC20"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbENC20_REG)
        Case "dbENC47"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbENC47_REG)
        Case "dbENC49"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbENC49_REG)
        Case "dbENC63"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbENC63_REG)
        Case "dbDET63"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbDET63_REG)
        Case "dbENC64"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbENC64_REG)
        Case "dbDET64"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbDET64_REG)
        Case "dbENC65"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbENC65_REG)
        Case "dbENC67"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbENC67_REG)
        Case "dbENC69"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbENC69_REG)
        Case "dbENC71"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbENC71_REG)
        Case "dbENC83"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbENC83_REG)
        Case "dbENC96"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbENC96_REG)
        Case "dbENC167"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbENC167_REG)
        Case "dbENC194"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbENC194_REG)
        Case "dbDET194"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbDET194_REG)
        Case "dbENC199"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbENC199_REG)
        Case "dbENC200"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbENC200_REG)
        Case "dbPERFILES"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbPERFILES_REG)
        Case "dbPERFILES_USUARIO"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbPERFILES_USUARIO_REG)
        Case "dbTIPOSPAGO"
          CLS_FileAccess.WriteFile(FileToCopy, My.Resources.dbTIPOSPAGO_REG)
      End Select
      ' The read must come before the delete, since it needs the file on disk.
      Dim ds As DataSet = CLS_Excel.GetExcelDataXLSX(FileToCopy)
      ' The delete runs only when the read succeeds; if the read throws, control jumps to Catch
      ' and the file is left behind.
      If IO.File.Exists(FileToCopy) Then IO.File.Delete(FileToCopy)
      ' Any other tables in the DataSet are dropped; a DataSet with no tables makes this index
      ' throw, which lands in the Catch below.
      Return ds.Tables(0)
    Catch ex As Exception
      ' The message carries the full path built above rather than just Archivo, so the console
      ' shows where the file was written.
      Dim msg As String = String.Format("GetDataFijo : {0} - Archivo : {1}", ex.Message, FileToCopy)
      Console.WriteLine(msg)
      ' Only the text is passed on; the caught exception is not attached as an inner exception.
      Throw New Exception(msg)
    End Try
  End Function

#End Region

  ''' <summary>
  ''' Runs the two permission checks in this order on one fresh CLS_PermissionBAL; with no Try here,
  ''' any exception reaches the caller unwrapped.
  ''' </summary>
  Private Sub VerifyEspiritPermissions()
    Dim CHKSPermissions As New CLS_PermissionBAL()
    CHKSPermissions.VerifyEspiritPermissions()
    CHKSPermissions.VerifyEstuderPermissions()
  End Sub

  ''' <summary>
  ''' Applies a fixed table of catalog names to numeric book ids through a single CLS_MAESTRA
  ''' instance, one call at a time; the first call that throws skips every call after it.
  ''' </summary>
  Private Sub ChangeBookId()

    Try
      Dim MaestraDAL As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA

      '   MAESTROS  
      MaestraDAL.ChangeBookId("Meses", 47)
      ' Each pair is passed as written, spaces and capitals included, e.g. "centro de costos" with
      ' 1.
      MaestraDAL.ChangeBookId("centro de costos", 1)
      MaestraDAL.ChangeBookId("departamentos", 2)
      MaestraDAL.ChangeBookId("tipos de integracion", 4)
      MaestraDAL.ChangeBookId("puestos", 5)
      MaestraDAL.ChangeBookId("sucursal", 7)
      MaestraDAL.ChangeBookId("tipos de bajas", 10)
      MaestraDAL.ChangeBookId("historial de minimos", 11)
      MaestraDAL.ChangeBookId("cuotas imss", 14)
      MaestraDAL.ChangeBookId("Escolaridad", 20)
      MaestraDAL.ChangeBookId("Tipo de Documento", 23)
      ' CATALOGOS DE LA OPCION DE NOMINA 
      MaestraDAL.ChangeBookId("parametros", 45)
      MaestraDAL.ChangeBookId("tipo de nomina", 46)
      MaestraDAL.ChangeBookId("Conceptos", 49)
      ' The same ids, 63 and 64, name the dbENC63/dbDET63 and dbENC64/dbDET64 resources in
      ' GetDataFijo.
      MaestraDAL.ChangeBookId("Tablas Art. 113 y 115", 63)
      MaestraDAL.ChangeBookId("Tabla Art. 114", 64)
      MaestraDAL.ChangeBookId("Conceptos Excentos", 65)
      MaestraDAL.ChangeBookId("Imss e Infonavit", 70)
      MaestraDAL.ChangeBookId("Tipo de Pago", 71)
      MaestraDAL.ChangeBookId("Datos de Nomina", 73)
      MaestraDAL.ChangeBookId("Datos de Rec Humanos", 76)
      MaestraDAL.ChangeBookId("ABC de Trabajadores", 77)
      MaestraDAL.ChangeBookId("Datos Extras", 78)
      MaestraDAL.ChangeBookId("Tipo de Movimiento", 83)
      MaestraDAL.ChangeBookId("Clasificacion Baja", 84)
      MaestraDAL.ChangeBookId("Mov Afiliatorios", 89)
      MaestraDAL.ChangeBookId("Tipo de Incapacidad", 96)
      MaestraDAL.ChangeBookId("Ausentismo Trabajador", 97)
      MaestraDAL.ChangeBookId("Datos de Empresas", 102)
      MaestraDAL.ChangeBookId("Causas de Cambio de Puesto", 105)
      MaestraDAL.ChangeBookId("Hist Trab Sucursales", 121)
      MaestraDAL.ChangeBookId("Hist Trab Puestos", 122)
      MaestraDAL.ChangeBookId("Hist Trab Depto", 123)
      MaestraDAL.ChangeBookId("registros patronales", 128)
      MaestraDAL.ChangeBookId("Tipo de Ausentismo", 129)
      ' 194 likewise matches dbENC194 and dbDET194 in GetDataFijo.
      MaestraDAL.ChangeBookId("Entidad Federativa", 194)
      MaestraDAL.ChangeBookId("Horas Extra", 196)
      MaestraDAL.ChangeBookId("Tipos de Finiquitos", 199)
      ' This name holds an accented letter, so the text passed differs from a plain "separacion".
      MaestraDAL.ChangeBookId("Causas de separación", 200)
    Catch ex As Exception
      ' The prefix names this routine so the console line shows which step failed.
      Dim msg As String = String.Format("ChangeBookId: {0}", ex.Message)
      Console.WriteLine(msg)
      Throw New Exception(msg)
    End Try
  End Sub

  ''' <summary>
  ''' Despite its name this calls RestoreBookHeaderTableName, and only for the "Meses"/47 pair that
  ''' ChangeBookId also sets first.
  ''' </summary>
  Private Sub ChangeBookHeaderTableName()
    'RESTORE 

    Try
      Dim MaestraDAL As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
      ' This single call is the whole restore; adding catalogs means adding calls here in the same
      ' name and number form.
      MaestraDAL.RestoreBookHeaderTableName("Meses", 47)

    Catch ex As Exception
      ' Same handling as ChangeBookId, with this routine's name as prefix.
      Dim msg As String = String.Format("ChangeBookHeaderTableName: {0}", ex.Message)
      Console.WriteLine(msg)
      Throw New Exception(msg)
    End Try
  End Sub


End Class
End Namespace
