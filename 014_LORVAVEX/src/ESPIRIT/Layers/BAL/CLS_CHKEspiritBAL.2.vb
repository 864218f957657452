' Prepares the ESPIRIT database by running a fixed sequence of steps in order. It builds catalog
' structures, runs SQL batches stored as resources, saves fixed records, drops and recreates
' stored procedures, runs integration procedures and rebuilds the menus, all behind a DevExpress
' wait form. SplitGO cuts each resource script into separate batches at lines that begin with GO,
' and every non-blank batch runs in turn against CONFIG.SystemConnectionString.
' InsertProcessDefault keeps a step label in a local variable so that any failure is rethrown with
' the name of the step that was running. The two smaller methods create default subsets and
' default records through the calculation business objects.
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Data
Imports System.Collections.Generic
Imports System.Xml
Imports System.Xml.Serialization
Imports DevExpress.XtraEditors
Imports LORVAVEX.Zalbeno.DataAccessLayer
Imports LORVAVEX.EFacturas.BusinessLayer

Namespace ESPIRIT.Layers.BAL
Partial Public Class CLS_CHKEspiritBAL
    Inherits LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_AssemblyStructure

    ''' <summary>
    ''' Runs every preparation step in one pass; steps are not skipped or retried, so the first
    ''' exception stops the rest. Before each step, msg is set to that step's label, and the catch
    ''' block puts it into the error text. Progress is shown by changing the wait form's description
    ''' between stages.
    ''' </summary>
    Private Sub InsertProcessDefault()
        ' Holds the label of the step now running. It stays Nothing until the first assignment, so
        ' a failure while the wait form is being shown formats as an empty label.
        Dim msg As String
        Try
            ' tbl receives the results of the three integration procedures near the end, and each
            ' call overwrites it; ht is never filled, so those procedures are called with no
            ' parameters.
            Dim tbl As DataTable
            Dim ht As New Hashtable

            ' The wait form is shown here and must be closed on both exit paths: CloseForm at the
            ' end of the Try on success, and CloseForm(False) in the catch on failure.
            DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(New System.Windows.Forms.Form, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, True, False)
            DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT Tablas Fijas con Registros.")

            msg = "CreaFoto"
            ' CreaFoto on the workers business object runs before any catalog is created.
            Dim abcTrabajadoresBAL As New GarreVel.BusinessLayer.CLS_ABCTrabajadoresBAL
            abcTrabajadoresBAL.CreaFoto()

            msg = "dbCATRESPALDOS"
            ' Each catalog below follows the same two calls: its business object's CreaEstructura,
            ' then SaveCatalogoFijo with the catalog name and a "NO" or "SI" flag. Because msg
            ' names the catalog first, an error in either call reports which catalog failed.
            Dim dbCATRESPALDOSBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbCATRESPALDOSBAL
            dbCATRESPALDOSBAL.CreaEstructura()
            SaveCatalogoFijo("dbCATRESPALDOS", "NO")

            msg = "dbFESTIVOS"
            Dim dbFESTIVOSBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbFESTIVOSBAL
            dbFESTIVOSBAL.CreaEstructura()
            SaveCatalogoFijo("dbFESTIVOS", "NO")

            msg = "dbINSTITUCIONES"
            Dim dbINSTITUCIONESBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbINSTITUCIONESBAL
            dbINSTITUCIONESBAL.CreaEstructura()
            SaveCatalogoFijo("dbINSTITUCIONES", "NO")

            msg = "dbPOLIZA_Path"
            Dim dbPOLIZA_PathBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbPOLIZA_PATHBAL
            dbPOLIZA_PathBAL.CreaEstructura()
            SaveCatalogoFijo("dbPOLIZA_Path", "NO")

            msg = "dbRECIBOS"
            Dim dbRECIBOSBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbRECIBOSBAL
            dbRECIBOSBAL.CreaEstructura()
            SaveCatalogoFijo("dbRECIBOS", "NO")

            msg = "dbREFUNICA"
            Dim dbREFUNICABAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbREFUNICABAL
            dbREFUNICABAL.CreaEstructura()
            SaveCatalogoFijo("dbREFUNICA", "NO")

            msg = "dbRESPALDOS"
            Dim dbRESPALDOSBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbRESPALDOSBAL
            dbRESPALDOSBAL.CreaEstructura()
            SaveCatalogoFijo("dbRESPALDOS", "NO")

            msg = "dbTABLASISR"
            Dim dbTABLASISRBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbTABLASISRBAL
            dbTABLASISRBAL.CreaEstructura()
            SaveCatalogoFijo("dbTABLASISR", "NO")

            msg = "dbTITULOSRE"
            Dim dbTITULOSREBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbTITULOSREBAL
            dbTITULOSREBAL.CreaEstructura()
            SaveCatalogoFijo("dbTITULOSRE", "NO")

            msg = "dtENTIDADES"
            Dim dtENTIDADESBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dtENTIDADESBAL
            dtENTIDADESBAL.CreaEstructura()
            SaveCatalogoFijo("dtENTIDADES", "NO")

            ' 2016-05-07
            msg = "dbCON_CONFIG"
            Dim dbCON_CONFIGBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbCON_CONFIGBAL
            dbCON_CONFIGBAL.CreaEstructura()
            SaveCatalogoFijo("dbCON_CONFIG", "NO")

            ' 2016-05-12
            msg = "dbCAT_BANCOS"
            Dim dbCAT_BANCOSBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbCAT_BANCOSBAL
            dbCAT_BANCOSBAL.CreaEstructura()
            SaveCatalogoFijo("dbCAT_BANCOS", "NO")

            ' 2022-10-26
            msg = "dtENC_ESCOLARIDAD"
            Dim dtENC_ESCOLARIDADBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dtENC_ESCOLARIDADBAL
            dtENC_ESCOLARIDADBAL.CreaEstructura()
            ' Starting with this catalog, every later catalog in this first group is saved with
            ' "SI" instead of "NO".
            SaveCatalogoFijo("dtENC_ESCOLARIDAD", "SI")

            ' 14 de Abril del 2023
            msg = "dbCAMPOS_MELRETIX"
            ' The structure comes from CLS_dbCAMPOS_DEMBAL, but the label and the saved catalog
            ' name are "dbCAMPOS_MELRETIX", so an error here shows that name and not the class
            ' name.
            Dim dbCAMPOS_DEMnBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbCAMPOS_DEMBAL
            dbCAMPOS_DEMnBAL.CreaEstructura()
            SaveCatalogoFijo("dbCAMPOS_MELRETIX", "SI")

            ' MELRETIXMarzo2023
            msg = "dbDEMCONFIG"
            Dim dbDEMCONFIGBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbDEMCONFIGBAL
            dbDEMCONFIGBAL.CreaEstructura()
            SaveCatalogoFijo("dbDEMCONFIG", "SI")

            ' MELRETIXMarzo2023
            msg = "dbDEMRENGLON"
            Dim dbDEMRENGLONBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbDEMRENGLONBAL
            dbDEMRENGLONBAL.CreaEstructura()
            SaveCatalogoFijo("dbDEMRENGLON", "SI")



            msg = "dbCAT_BANCOS_SAT"
            Dim dbCAT_BANCOS_SATBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbCAT_BANCOS_SATBAL
            dbCAT_BANCOS_SATBAL.CreaEstructura()
            SaveCatalogoFijo("dbCAT_BANCOS_SAT", "SI")

            msg = "dbCATEGORIASNOMINA"
            Dim dbCATEGORIASNOMINABAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbCATEGORIASNOMINABAL
            dbCATEGORIASNOMINABAL.CreaEstructura()
            SaveCatalogoFijo("dbCATEGORIASNOMINA", "SI")

            msg = "dbCODIGOSPOSTALES"
            Dim dbCODIGOSPOSTALESBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbCODIGOSPOSTALESBAL
            dbCODIGOSPOSTALESBAL.CreaEstructura()
            SaveCatalogoFijo("dbCODIGOSPOSTALES", "SI")

            msg = "dbMETODOPAGO"
            Dim dbMETODOPAGOBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbMETODOPAGOBAL
            dbMETODOPAGOBAL.CreaEstructura()
            SaveCatalogoFijo("dbMETODOPAGO", "SI")

            msg = "dbMODOOPERACION"
            Dim dbMODOOPERACIONBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbMODOOPERACIONBAL
            dbMODOOPERACIONBAL.CreaEstructura()
            SaveCatalogoFijo("dbMODOOPERACION", "SI")

            msg = "dbORIGENRECURSOS"
            Dim dbORIGENRECURSOSBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbORIGENRECURSOSBAL
            dbORIGENRECURSOSBAL.CreaEstructura()
            SaveCatalogoFijo("dbORIGENRECURSOS", "SI")

            msg = "dbPERCDEDUSAT"
            Dim dbPERCDEDUSATBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbPERCDEDUSATBAL
            dbPERCDEDUSATBAL.CreaEstructura()
            SaveCatalogoFijo("dbPERCDEDUSAT", "SI")

            msg = "dbREGIMENCONTRATA"
            Dim dbREGIMENCONTRATABALBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbREGIMENCONTRATABAL
            dbREGIMENCONTRATABALBAL.CreaEstructura()
            SaveCatalogoFijo("dbREGIMENCONTRATA", "SI")

            msg = "dbREGIMENFISCALSAT"
            Dim dbREGIMENFISCALSATBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbREGIMENFISCALSATBAL
            dbREGIMENFISCALSATBAL.CreaEstructura()
            SaveCatalogoFijo("dbREGIMENFISCALSAT", "SI")

            msg = "dbSTPSOcupaciones"
            Dim dbSTPSOCUPACIONESBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbSTPSOCUPACIONESBAL
            dbSTPSOCUPACIONESBAL.CreaEstructura()
            SaveCatalogoFijo("dbSTPSOcupaciones", "SI")

            msg = "dbSTPSProbatorios"
            Dim dbSTPSOPROBATORIOSBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbSTPSOPROBATORIOSBAL
            dbSTPSOPROBATORIOSBAL.CreaEstructura()
            SaveCatalogoFijo("dbSTPSProbatorios", "SI")

            msg = "dbSTPSTematicas"
            Dim dbSTPSTEMATICASBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbSTPSTEMATICASBAL
            dbSTPSTEMATICASBAL.CreaEstructura()
            SaveCatalogoFijo("dbSTPSTematicas", "SI")

            msg = "dbTIPOSCONTRATOSSAT"
            Dim dbTIPOSCONTRATOSSATBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbTIPOSCONTRATOSSATBAL
            dbTIPOSCONTRATOSSATBAL.CreaEstructura()
            SaveCatalogoFijo("dbTIPOSCONTRATOSSAT", "SI")

            msg = "dbTIPOSJORNADAS"
            Dim dbTIPOSJORNADASBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbTIPOSJORNADASBAL
            dbTIPOSJORNADASBAL.CreaEstructura()
            SaveCatalogoFijo("dbTIPOSJORNADAS", "SI")

            msg = "dbUMA"
            Dim dbUMABAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbUMABAL
            dbUMABAL.CreaEstructura()
            SaveCatalogoFijo("dbUMA", "SI")

            ' Enero / Marzo 2021
            msg = "dtCRITERIOSISR"
            Dim dtCRITERIOSISRBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dtCRITERIOSISRBAL
            dtCRITERIOSISRBAL.CreaEstructura()
            SaveCatalogoFijo("dtCRITERIOSISR", "SI")

            ' Enero / Marzo 2021
            msg = "dtRAMAIMSS"
            Dim dtRAMAIMSSBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dtRAMAIMSSBAL
            dtRAMAIMSSBAL.CreaEstructura()
            SaveCatalogoFijo("dtRAMAIMSS", "SI")

            ' Enero / Marzo 2021
            msg = "dtSECUELAS"
            Dim dtSECUELASBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dtSECUELASBAL
            dtSECUELASBAL.CreaEstructura()
            SaveCatalogoFijo("dtSECUELAS", "SI")

            ' Enero / Marzo 2021
            msg = "dtTPoRIESGO"
            Dim dtTPORIESGOBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dtTPORIESGOBAL
            dtTPORIESGOBAL.CreaEstructura()
            SaveCatalogoFijo("dtTPoRIESGO", "SI")

            ' Diciembre 2022
            msg = "dbTIPOSPAGO"
            Dim dbTIPOPAGOBAL As New LORVAVEX.Zalbeno.BusinessLayer.CLS_dbTIPOPAGOBAL
            dbTIPOPAGOBAL.CreaEstructura()
            SaveCatalogoFijo("dbTIPOSPAGO", "SI")


            DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT Creacion de Tablas Fijas.")
            msg = "tablas fijas"
            ' SplitGO fills the list it is given and returns the same list, so the assignment
            ' keeps one list. Each piece then runs as its own ExecuteNonQuery call, in the order
            ' it appears in the resource.
            Dim Scripts As New List(Of String)
            Scripts = SplitGO(My.Resources.sp_Create_Scrips_Tablas_Fijas_, Scripts)
            For Each script As String In Scripts
                ' A trailing piece can be only whitespace. For example, "X" + CRLF + "GO" + CRLF
                ' splits into "X" and a CRLF-only remainder, and this check skips the remainder so
                ' it is not sent to the server.
                If script.Trim = String.Empty Then Continue For
                SqlHelper.ExecuteNonQuery(script, CONFIG.SystemConnectionString)
            Next

            DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT Creacion de Campos Nuevos.")
            msg = "campos nuevos en tablas fijas existentes"
            ' Runs after the fixed-tables script and before the XML migration batches, so those
            ' batches see the fields this step adds.
            ActualizaTablasCamposEspirit()

            DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT Migracion de XML.")

            msg = "migracion de xml"
            Dim ScriptsXML As New List(Of String)
            ' The XML migration resource is split and run the same way as the fixed-tables script:
            ' one batch per piece, with blank pieces skipped.
            ScriptsXML = SplitGO(My.Resources.sps_MigraXML_AuditaNET_Espirit, ScriptsXML)
            For Each script As String In ScriptsXML
                If script.Trim = String.Empty Then Continue For
                SqlHelper.ExecuteNonQuery(script, CONFIG.SystemConnectionString)
            Next


            DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT Registros Fijos.")
            ' =======================================================================
            msg = "Registros Fijos, Actualizar : NO"
            ' The fixed records are saved only after the table scripts, the new fields and the XML
            ' migration have all run. This group passes "NO", and the group starting at the next
            ' label passes "SI"; the labels call the flag "Actualizar".
            SaveCatalogoFijo("dbENC20", "NO")
            SaveCatalogoFijo("dbENC49", "NO")
            SaveCatalogoFijo("dbENC63", "NO")
            SaveCatalogoFijo("dbDET63", "NO")
            SaveCatalogoFijo("dbENC64", "NO")
            SaveCatalogoFijo("dbDET64", "NO")
            SaveCatalogoFijo("dbENC199", "NO")
            SaveCatalogoFijo("dbENC200", "NO")
            SaveCatalogoFijo("dbPERFILES", "NO")
            SaveCatalogoFijo("dbPERFILES_USUARIO", "NO")
            ' 20220927
            SaveCatalogoFijo("dtDET_ESCOLARIDAD", "NO")

            msg = "Registros Fijos, Actualizar : SI"
            SaveCatalogoFijo("dbENC11", "SI")
            SaveCatalogoFijo("dbENC14", "SI")
            SaveCatalogoFijo("dbENC47", "SI")
            SaveCatalogoFijo("dbENC65", "SI")
            SaveCatalogoFijo("dbENC71", "SI")
            SaveCatalogoFijo("dbENC83", "SI")
            SaveCatalogoFijo("dbENC96", "SI")
            SaveCatalogoFijo("dbENC167", "SI")
            SaveCatalogoFijo("dbENC194", "SI")
            SaveCatalogoFijo("dbDET194", "SI")
            ' =======================================================================

            DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT BORRAR Store Procedures.")
            msg = "BORRAR Store Procedures 1/2"
            Dim ScriptsDrop1 As New List(Of String)
            ' The three drop resources run before any of the five creation resources, and the
            ' first two run in their numbered order.
            ScriptsDrop1 = SplitGO(My.Resources.sp_Drop_Store_Procedures1, ScriptsDrop1)
            For Each script As String In ScriptsDrop1
                If script.Trim = String.Empty Then Continue For
                SqlHelper.ExecuteNonQuery(script, CONFIG.SystemConnectionString)
            Next

            msg = "BORRAR Store Procedures 2/2"
            Dim ScriptsDrop2 As New List(Of String)
            ScriptsDrop2 = SplitGO(My.Resources.sp_Drop_Store_Procedures2, ScriptsDrop2)
            For Each script As String In ScriptsDrop2
                If script.Trim = String.Empty Then Continue For
                SqlHelper.ExecuteNonQuery(script, CONFIG.SystemConnectionString)
            Next

            msg = "BORRAR Store Procedures Inactivos"
            Dim ScriptsDropVarios As New List(Of String)
            ' A third drop resource, labelled as inactive procedures, runs after both numbered
            ' drop parts and still before any creation part.
            ScriptsDropVarios = SplitGO(My.Resources.Drop_Varios, ScriptsDropVarios)
            For Each script As String In ScriptsDropVarios
                If script.Trim = String.Empty Then Continue For
                SqlHelper.ExecuteNonQuery(script, CONFIG.SystemConnectionString)
            Next

            DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT CREA Store Procedures (1/5).")
            msg = "ESPIRIT... PARTE 1 / 5"
            Dim ScriptSP1 As New List(Of String)
            ' Creation is split over five resources that run strictly from 1 to 5. The wait form
            ' and msg show the part number, so a failure names the part that broke.
            ScriptSP1 = SplitGO(My.Resources.sp_Create_Store_Procedures1, ScriptSP1)
            For Each script As String In ScriptSP1
                If script.Trim = String.Empty Then Continue For
                SqlHelper.ExecuteNonQuery(script, CONFIG.SystemConnectionString)
            Next

            DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT CREA Store Procedures (2/5).")
            msg = "ESPIRIT... PARTE 2 / 5"
            Dim ScriptSP2 As New List(Of String)
            ScriptSP2 = SplitGO(My.Resources.sp_Create_Store_Procedures2, ScriptSP2)
            For Each script As String In ScriptSP2
                If script.Trim = String.Empty Then Continue For
                SqlHelper.ExecuteNonQuery(script, CONFIG.SystemConnectionString)
            Next

            DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT CREA Store Procedures (3/5).")
            msg = "ESPIRIT... PARTE 3 / 5"
            Dim ScriptSP3 As New List(Of String)
            ScriptSP3 = SplitGO(My.Resources.sp_Create_Store_Procedures3, ScriptSP3)
            For Each script As String In ScriptSP3
                If script.Trim = String.Empty Then Continue For
                SqlHelper.ExecuteNonQuery(script, CONFIG.SystemConnectionString)
            Next

            DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT CREA Store Procedures (4/5).")
            msg = "ESPIRIT... PARTE 4 / 5"
            Dim ScriptSP4 As New List(Of String)
            ScriptSP4 = SplitGO(My.Resources.sp_Create_Store_Procedures4, ScriptSP4)
            For Each script As String In ScriptSP4
                If script.Trim = String.Empty Then Continue For
                SqlHelper.ExecuteNonQuery(script, CONFIG.SystemConnectionString)
            Next

            DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT CREA Store Procedures (5/5).")
            msg = "ESPIRIT... PARTE 5 / 5"
            Dim ScriptSP5 As New List(Of String)
            ScriptSP5 = SplitGO(My.Resources.sp_Create_Store_Procedures5, ScriptSP5)
            For Each script As String In ScriptSP5
                If script.Trim = String.Empty Then Continue For
                SqlHelper.ExecuteNonQuery(script, CONFIG.SystemConnectionString)
            Next

            DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT Historicos DT.")
            msg = "Historicos DT"
            ' These three procedures are called by name only after all five creation parts have
            ' run. Each call overwrites tbl, and nothing reads the returned tables.
            tbl = SqlHelper.GetTableFromStoredProcedure("sp_IntegraCamposHistoricos_", ht, CONFIG.SystemConnectionString)

            DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT Integra Indices.")
            msg = "Integra Indices"
            ' Same call pattern as the previous step: the same empty hashtable and the same
            ' connection string.
            tbl = SqlHelper.GetTableFromStoredProcedure("sp_GeneraIndicesEspirit_", ht, CONFIG.SystemConnectionString)

            DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT Integra Valores.")
            msg = "Integra Valores"
            ' The last integration procedure in this sequence; after it, the steps move to the
            ' menus.
            tbl = SqlHelper.GetTableFromStoredProcedure("sp_IntegraValoresCamposNuevosEspirit_", ht, CONFIG.SystemConnectionString)

            ' 2017-10-25 Vuelve a llamar despues de crear los SP que los utilizan
            DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT Creando Menu Estandar.")
            msg = "Menu Estadar"
            VerifyEspiritMenu()

            ' Creando el Menu RIBBON
            msg = "Menu Ribbon"
            ' The ribbon menu is created after VerifyEspiritMenu, so it follows the standard menu
            ' check.
            CreaMenuRibbon()

            ' Reached only when every step succeeds; the catch block closes the form on its own
            ' path.
            DevExpress.XtraSplashScreen.SplashScreenManager.CloseForm()

        Catch ex As Exception
            ' Builds text such as "CLS_CHKEspiritBAL.InsertProcessDefault: -- dbUMA -- <exception
            ' message>" from the step label and the message of the caught exception.
            Dim strMsgError = String.Format("CLS_CHKEspiritBAL.InsertProcessDefault: -- {0} -- {1}", msg, ex.Message)
            Console.WriteLine(strMsgError)
            ' Passing False closes the wait form without raising a second error if the form is
            ' already closed, so the catch can run no matter which step failed.
            DevExpress.XtraSplashScreen.SplashScreenManager.CloseForm(False)
            ' Only the formatted text reaches the caller; the new exception is created without the
            ' caught one attached as its inner exception.
            Throw New Exception(strMsgError)
        End Try
    End Sub

    ' 20221012
    Private Function SplitGO(ByVal oScript As String, ByVal Scripts As List(Of String)) As List(Of String)
        ' Splits oScript at each CRLF followed by "GO" and appends the pieces to Scripts,
        ' recursing on the text after each separator. It returns the same list it was given. Text
        ' that uses LF-only line breaks contains no CRLF, so it is not split at all.
        Dim cadena As String = "GO"
        Dim separador As String = vbCrLf
        ' InStr is 1-based and returns 0 when the separator is missing. For "A"+CRLF+"GO"+CRLF+"B"
        ' it returns 2, the position of the CR.
        Dim posicion As Integer = InStr(oScript, separador & cadena)
        If (posicion <> 0) Then
            If (posicion > 0) Then
                ' Substring takes posicion - 1 characters, so it keeps everything before the CR
                ' and drops the separator; in the example the piece is "A". The recursion then
                ' restarts at 0-based index posicion + 3, just past "GO", giving CRLF+"B".
                Dim palabraAntesSeparador As String = oScript.Substring(0, posicion - 1).Trim()
                Scripts.Add(palabraAntesSeparador)
            End If
            ' Sigo con el resto de Scripts
            SplitGO(oScript.Substring(posicion + 3), Scripts)
        Else
            ' The last piece, the one with no separator after it, is added untrimmed, so it can
            ' keep a leading CRLF or be only whitespace; this is why the callers test Trim before
            ' running a piece.
            Scripts.Add(oScript)
            Return Scripts
        End If
        ' The recursive calls add to the same list instance, so returning the list given as a
        ' parameter returns every piece collected by the deeper calls.
        Return Scripts
    End Function

    ''' <summary>
    ''' Crear SubSet Default de Tipos/Conceptos de Calculo
    ''' </summary>
    Private Sub InsertaSubSetDefault()

        ' Crear SubSet Default para Tipos de Calculo
        Dim bal_Tipo As New GarreVel.BusinessLayer.CLS_TipoCalculoBAL
        ' Asks the calculation-type business object for its default subset, and then the
        ' calculation-concept business object for its own, in that order.
        bal_Tipo.GetOrCreateDefaultSubset()

        ' Crear SubSet Default para Conceptos de Calculo
        Dim bal_Concepto As New GarreVel.BusinessLayer.CLS_ConceptosCalculoBAL
        bal_Concepto.GetOrCreateDefaultSubset()

    End Sub

    ''' <summary>
    ''' Inserta los registros default de Tipos de Calculo
    ''' </summary>
    ''' <remarks>
    ''' 20220204
    ''' </remarks>
    Private Sub InsertaRegistrosDefault()

        ' Passes the work on to CLS_TipoCalculoBAL.InsertaRegistrosDefault on a new instance; this
        ' method adds no logic of its own.
        Dim bal_Tipo As New GarreVel.BusinessLayer.CLS_TipoCalculoBAL
        bal_Tipo.InsertaRegistrosDefault()

    End Sub


End Class
End Namespace
