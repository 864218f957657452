' Installs or refreshes the application's database side and builds its ribbon menu.
' InsertProcessDefault first refreshes concept rules, then shows a wait form and creates each
' fixed catalog table and loads its records through SaveCatalogoFijo. It then runs embedded SQL
' resources that SplitGO cuts into batches, and drops and recreates stored procedures, recording
' the current stage in op_step so a failure names it. CreaMenuRibbon builds a tree of ribbon rows
' through CLS_RibbonConfiguration, where each InsertParent returns the id that its children use as
' ParentId. The subset and default-record helpers hand their work to their own business classes.
Imports GarreVel.BusinessLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.CoreBusiness.BusinessLayer
Imports System.IO
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.ADOImplementation
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports DevExpress.XtraSplashScreen
Imports LORVAVEX.MINETRA.CoreFoundation
Imports System.Windows.Forms

Namespace BusinessLayer
Partial Public Class CLS_CHKVeltaRixBAL
    Inherits CLS_AssemblyStructure

#Region "Install Methods"

    ''' <summary>
    ''' Runs the whole install in a fixed order. Any exception is turned into one exception whose
    ''' message carries the stage label held in op_step.
    ''' </summary>
    Private Sub InsertProcessDefault()
        ' Holds the label of the stage in progress. Only the Catch block reads it, to build the
        ' error message.
        Dim op_step As String = Nothing
        ' Declared outside the Try so the Catch block can dispose it.
        Dim waitParent As Form = Nothing

        Try
            ' These five refresh calls run before the wait form is shown. A failure here reaches
            ' the Catch with op_step still Nothing and no wait form open.
            Dim neoCondicionales As New CLS_CondicionalesAcum_M_Espirit_BAL
            neoCondicionales.UpdateCondicinalEspirit()

            Dim Reglas As New CLS_ReglasConceptos_Espirit_BAL
            Reglas.UpdateReglasConceptosEspirit()

            Dim neoVisorConcSAT As New ReglasConceptosVisor_BAL()
            neoVisorConcSAT.UpDateCatConceptVisorSAt(String.Empty)

            Dim neoConceptos As New CLS_dbCATEGORIASNOMINABAL
            neoConceptos.UpDateConceptosSAT()

            Dim neoPerDed As New CLS_RegimenDeduPerc_BAL
            neoPerDed.UpDateCatConceptVisorSAt()


            Dim controls As New Hashtable

            ' A new Form that is never shown serves only as the owner of the wait form.
            waitParent = New Form
            ' DevExpress arguments: fade in, fade out, and do not throw if a wait form is already
            ' open.
            SplashScreenManager.ShowForm(waitParent, GetType(WaitForm1), True, True, False)

            ' SetWaitFormDescription only changes the text on the open wait form. It does not
            ' affect what runs.
            SplashScreenManager.Default.SetWaitFormDescription("VeltaRix Tablas Fijas con Registros.")

            op_step = "CreaFoto"
            Dim neoTrabs = New CLS_ABCTrabajadoresBAL
            neoTrabs.CreaFoto()

            'dbCATRESPALDOS
            op_step = "dbCATRESPALDOS"
            ' Each catalog below follows the same pattern: set op_step, create the table structure
            ' through its business class, then load its records with SaveCatalogoFijo. For each
            ' table the structure call always comes before the load.
            Dim neoCatResp As New CLS_dbCATRESPALDOSBAL
            neoCatResp.CreaEstructura()
            ' This first group passes NO as the second argument. From dtENC_ESCOLARIDAD on, the
            ' catalogs pass SI, and what the flag changes is decided inside SaveCatalogoFijo.
            SaveCatalogoFijo("dbCATRESPALDOS", "NO")

            'dbFESTIVOS 
            op_step = "dbFESTIVOS"
            Dim neoFest As New CLS_dbFESTIVOSBAL
            neoFest.CreaEstructura()
            SaveCatalogoFijo("dbFESTIVOS", "NO")

            'dbINSTITUCIONES 
            op_step = "dbINSTITUCIONES"
            Dim neoInst As New CLS_dbINSTITUCIONESBAL
            neoInst.CreaEstructura()
            SaveCatalogoFijo("dbINSTITUCIONES", "NO")

            'dbPOLIZA_Path 
            op_step = "dbPOLIZA_Path"
            Dim neoPoliz As New CLS_dbPOLIZA_PATHBAL
            neoPoliz.CreaEstructura()
            SaveCatalogoFijo("dbPOLIZA_Path", "NO")

            'dbRECIBOS 
            op_step = "dbRECIBOS"
            Dim neoRecibos As New CLS_dbRECIBOSBAL
            neoRecibos.CreaEstructura()
            SaveCatalogoFijo("dbRECIBOS", "NO")

            'dbREFUNICA 
            op_step = "dbREFUNICA"
            Dim neoRef As New CLS_dbREFUNICABAL
            neoRef.CreaEstructura()
            SaveCatalogoFijo("dbREFUNICA", "NO")

            'dbRESPALDOS 
            op_step = "dbRESPALDOS"
            Dim neoResp As New CLS_dbRESPALDOSBAL
            neoResp.CreaEstructura()
            SaveCatalogoFijo("dbRESPALDOS", "NO")

            'dbTABLASISR 
            op_step = "dbTABLASISR"
            Dim neoTISR As New CLS_dbTABLASISRBAL
            neoTISR.CreaEstructura()
            SaveCatalogoFijo("dbTABLASISR", "NO")

            'dbTITULOSRE 
            op_step = "dbTITULOSRE"
            Dim neoTRE As New CLS_dbTITULOSREBAL
            neoTRE.CreaEstructura()
            SaveCatalogoFijo("dbTITULOSRE", "NO")

            'dtENTIDADES
            op_step = "dtENTIDADES"
            Dim neoEnt As New CLS_dtENTIDADESBAL
            neoEnt.CreaEstructura()
            SaveCatalogoFijo("dtENTIDADES", "NO")

            'dbCON_CONFIG
            op_step = "dbCON_CONFIG"
            Dim neoDBCConf As New CLS_dbCON_CONFIGBAL
            neoDBCConf.CreaEstructura()
            SaveCatalogoFijo("dbCON_CONFIG", "NO")

            'dbCAT_BANCOS
            op_step = "dbCAT_BANCOS"
            Dim neoBancos As New CLS_dbCAT_BANCOSBAL
            neoBancos.CreaEstructura()
            SaveCatalogoFijo("dbCAT_BANCOS", "NO")

            'dtENC_ESCOLARIDAD
            op_step = "dtENC_ESCOLARIDAD"
            Dim neoEscol As New CLS_dtENC_ESCOLARIDADBAL
            neoEscol.CreaEstructura()
            ' From here to dbTIPOSPAGO every catalog is loaded with the SI flag.
            SaveCatalogoFijo("dtENC_ESCOLARIDAD", "SI")

            'dbCAMPOS_MELRETIX
            op_step = "dbCAMPOS_MELRETIX"
            Dim neoCamposMelretix As New CLS_dbCAMPOS_DEMBAL
            neoCamposMelretix.CreaEstructura()
            SaveCatalogoFijo("dbCAMPOS_MELRETIX", "SI")

            'dbDEMCONFIG
            op_step = "dbDEMCONFIG"
            Dim neoMelretixConfig As New CLS_dbDEMCONFIGBAL
            neoMelretixConfig.CreaEstructura()
            SaveCatalogoFijo("dbDEMCONFIG", "SI")

            'dbDEMRENGLON
            op_step = "dbDEMRENGLON"
            Dim neoMelretixRenglon As New CLS_dbDEMRENGLONBAL
            neoMelretixRenglon.CreaEstructura()
            SaveCatalogoFijo("dbDEMRENGLON", "SI")

            'dbCAT_BANCOS_SAT
            op_step = "dbCAT_BANCOS_SAT"
            Dim neoBan As New CLS_dbCAT_BANCOS_SATBAL
            neoBan.CreaEstructura()
            SaveCatalogoFijo("dbCAT_BANCOS_SAT", "SI")

            'dbCODIGOSPOSTALES
            op_step = "dbCODIGOSPOSTALES"
            Dim neoCodPost As New CLS_dbCODIGOSPOSTALESBAL
            neoCodPost.CreaEstructura()
            SaveCatalogoFijo("dbCODIGOSPOSTALES", "SI")

            'dbMETODOPAGO
            op_step = "dbMETODOPAGO"
            Dim neoMetPago As New CLS_dbMETODOPAGOBAL
            neoMetPago.CreaEstructura()
            SaveCatalogoFijo("dbMETODOPAGO", "SI")

            'dbMODOOPERACION
            op_step = "dbMODOOPERACION"
            Dim neoMoOp As New CLS_dbMODOOPERACIONBAL
            neoMoOp.CreaEstructura()
            SaveCatalogoFijo("dbMODOOPERACION", "SI")

            'dbORIGENRECURSOS
            op_step = "dbORIGENRECURSOS"
            Dim neoOrRec As New CLS_dbORIGENRECURSOSBAL
            neoOrRec.CreaEstructura()
            SaveCatalogoFijo("dbORIGENRECURSOS", "SI")

            'dbPERCDEDUSAT
            op_step = "dbPERCDEDUSAT"
            Dim neoPD As New CLS_dbPERCDEDUSATBAL
            neoPD.CreaEstructura()
            SaveCatalogoFijo("dbPERCDEDUSAT", "SI")

            'dbREGIMENCONTRATA
            op_step = "dbREGIMENCONTRATA"
            Dim neoRegCont As New CLS_dbREGIMENCONTRATABAL
            neoRegCont.CreaEstructura()
            SaveCatalogoFijo("dbREGIMENCONTRATA", "SI")

            'dbREGIMENFISCALSAT
            op_step = "dbREGIMENFISCALSAT"
            Dim neoRegFiscSAT As New CLS_dbREGIMENFISCALSATBAL
            neoRegFiscSAT.CreaEstructura()
            SaveCatalogoFijo("dbREGIMENFISCALSAT", "SI")

            'dbSTPSOCUPACIONES
            op_step = "dbSTPSOcupaciones"
            Dim neoSTPSOcup As New CLS_dbSTPSOCUPACIONESBAL
            neoSTPSOcup.CreaEstructura()
            SaveCatalogoFijo("dbSTPSOcupaciones", "SI")

            'dbSTPSProbatorios
            op_step = "dbSTPSProbatorios"
            Dim neoSTPSPro As New CLS_dbSTPSOPROBATORIOSBAL
            neoSTPSPro.CreaEstructura()
            SaveCatalogoFijo("dbSTPSProbatorios", "SI")

            'dbSTPSTEMATICAS
            op_step = "dbSTPSTematicas"
            Dim neoSTPSTem As New CLS_dbSTPSTEMATICASBAL
            neoSTPSTem.CreaEstructura()
            SaveCatalogoFijo("dbSTPSTematicas", "SI")

            'dbTIPOSCONTRATOSSAT
            op_step = "dbTIPOSCONTRATOSSAT"
            Dim neoTC As New CLS_dbTIPOSCONTRATOSSATBAL
            neoTC.CreaEstructura()
            SaveCatalogoFijo("dbTIPOSCONTRATOSSAT", "SI")

            'dbTIPOSJORNADAS
            op_step = "dbTIPOSJORNADAS"
            Dim neoTJor As New CLS_dbTIPOSJORNADASBAL
            neoTJor.CreaEstructura()
            SaveCatalogoFijo("dbTIPOSJORNADAS", "SI")

            'dbUMA
            op_step = "dbUMA"
            Dim neoUMA As New CLS_dbUMABAL
            neoUMA.CreaEstructura()
            SaveCatalogoFijo("dbUMA", "SI")

            'dtCRITERIOSISR
            op_step = "dtCRITERIOSISR"
            Dim neoCISR As New CLS_dtCRITERIOSISRBAL
            neoCISR.CreaEstructura()
            SaveCatalogoFijo("dtCRITERIOSISR", "SI")

            'dtRAMAIMSS
            op_step = "dtRAMAIMSS"
            Dim neoRIMSS As New CLS_dtRAMAIMSSBAL
            neoRIMSS.CreaEstructura()
            SaveCatalogoFijo("dtRAMAIMSS", "SI")

            'dtSECUELAS
            op_step = "dtSECUELAS"
            Dim neoSEC As New CLS_dtSECUELASBAL
            neoSEC.CreaEstructura()
            SaveCatalogoFijo("dtSECUELAS", "SI")

            'dtTPoRIESGO
            op_step = "dtTPoRIESGO"
            Dim neoTPR As New CLS_dtTPORIESGOBAL
            neoTPR.CreaEstructura()
            SaveCatalogoFijo("dtTPoRIESGO", "SI")

            'dbTIPOSPAGO
            op_step = "dbTIPOSPAGO"
            Dim neoTPago As New CLS_dbTIPOPAGOBAL
            neoTPago.CreaEstructura()
            SaveCatalogoFijo("dbTIPOSPAGO", "SI")

            SplashScreenManager.Default.SetWaitFormDescription("VeltaRix Creacion de Tablas Fijas.")

            op_step = "tablas fijas"
            ' Each embedded resource script is cut into batches at lines starting with GO, because
            ' GO is a client batch separator and not SQL that ExecuteNonQuery accepts. Batches
            ' that are blank after trimming are skipped, which covers the empty piece left when a
            ' script ends with GO.
            Dim sqlScripts_13876 As New List(Of String)
            ' SplitGO fills and returns the same list it receives, so assigning the result back
            ' leaves sqlScripts_13876 as that same list.
            sqlScripts_13876 = SplitGO(My.Resources.sp_Create_Scrips_Tablas_Fijas_, sqlScripts_13876)
            For Each script In sqlScripts_13876
                If script.Trim() <> String.Empty Then
                    ' The batch is sent untrimmed; the trim is only for the blank test. Batches
                    ' run in resource order against the system connection.
                    SqlHelper.ExecuteNonQuery(script, CONFIG.SystemConnectionString)
                End If
            Next


            SplashScreenManager.Default.SetWaitFormDescription("NORBERIA Creacion de Campos Nuevos.")

            op_step = "campos nuevos en tablas fijas existentes"
            ' Runs after the fixed-table script. Its op_step label refers to new fields in
            ' existing fixed tables.
            ActualizaTablasCamposEspirit()

            SplashScreenManager.Default.SetWaitFormDescription("NORBERIA Migracion de XML.")

            op_step = "migracion de xml"
            Dim sqlScripts_18398 As New List(Of String)
            ' Same split-and-run loop for the XML migration resource, which runs after the
            ' new-fields step.
            sqlScripts_18398 = SplitGO(My.Resources.sps_MigraXML_AuditaNET_Espirit, sqlScripts_18398)
            For Each script In sqlScripts_18398
                If script.Trim() <> String.Empty Then
                    SqlHelper.ExecuteNonQuery(script, CONFIG.SystemConnectionString)
                End If
            Next

            SplashScreenManager.Default.SetWaitFormDescription("VeltaRix Registros Fijos.")

            op_step = "Registros Fijos, Actualizar : NO"

            ' These catalogs get no CreaEstructura call here. Only their records are saved, after
            ' the table and migration scripts above have run.
            SaveCatalogoFijo("dbENC20", "NO")
            SaveCatalogoFijo("dbENC63", "NO")
            SaveCatalogoFijo("dbDET63", "NO")
            SaveCatalogoFijo("dbENC64", "NO")
            SaveCatalogoFijo("dbDET64", "NO")
            SaveCatalogoFijo("dbENC199", "NO")
            SaveCatalogoFijo("dbENC200", "NO")
            SaveCatalogoFijo("dbPERFILES", "NO")
            SaveCatalogoFijo("dbPERFILES_USUARIO", "NO")
            SaveCatalogoFijo("dtDET_ESCOLARIDAD", "NO")

            op_step = "Registros Fijos, Actualizar : SI"

            ' Same record loading, with the SI flag.
            SaveCatalogoFijo("dbENC11", "SI")
            SaveCatalogoFijo("dbENC14", "SI")
            SaveCatalogoFijo("dbENC47", "SI")
            SaveCatalogoFijo("dbENC65", "SI")
            SaveCatalogoFijo("dbENC71", "SI")
            SaveCatalogoFijo("dbENC83", "SI")
            SaveCatalogoFijo("dbENC96", "SI")
            SaveCatalogoFijo("dbENC167", "SI")
            SaveCatalogoFijo("dbENC194", "SI")


            SplashScreenManager.Default.SetWaitFormDescription("VeltaRix BORRAR Store Procedures.")

            ' Both drop resources run before any of the five create resources, in the order 1 then
            ' 2.
            op_step = "BORRAR Store Procedures 1/2"
            Dim sqlScripts1 As New List(Of String)
            sqlScripts1 = SplitGO(My.Resources.sp_Drop_Store_Procedures1, sqlScripts1)
            For Each script In sqlScripts1
                If script.Trim() <> String.Empty Then
                    SqlHelper.ExecuteNonQuery(script, CONFIG.SystemConnectionString)
                End If
            Next

            op_step = "BORRAR Store Procedures 2/2"
            Dim sqlScripts1_ As New List(Of String)
            sqlScripts1_ = SplitGO(My.Resources.sp_Drop_Store_Procedures2, sqlScripts1_)
            For Each script In sqlScripts1_
                If script.Trim() <> String.Empty Then
                    SqlHelper.ExecuteNonQuery(script, CONFIG.SystemConnectionString)
                End If
            Next

            SplashScreenManager.Default.SetWaitFormDescription("VeltaRix CREA Store Procedures (1/5).")

            ' The five create resources run strictly in order 1 to 5. A failure stops the
            ' sequence, and op_step names the part that failed.
            op_step = "GarreVel... PARTE 1 / 5"
            Dim sqlScripts As New List(Of String)
            sqlScripts = SplitGO(My.Resources.sp_Create_Store_Procedures1, sqlScripts)
            For Each script In sqlScripts
                If script.Trim() <> String.Empty Then
                    SqlHelper.ExecuteNonQuery(script, CONFIG.SystemConnectionString)
                End If
            Next

            SplashScreenManager.Default.SetWaitFormDescription("VeltaRix CREA Store Procedures (2/5).")

            op_step = "GarreVel... PARTE 2 / 5"
            Dim sqlScripts2 As New List(Of String)
            sqlScripts2 = SplitGO(My.Resources.sp_Create_Store_Procedures2, sqlScripts2)
            For Each script In sqlScripts2
                If script.Trim() <> String.Empty Then
                    SqlHelper.ExecuteNonQuery(script, CONFIG.SystemConnectionString)
                End If
            Next

            SplashScreenManager.Default.SetWaitFormDescription("VeltaRix CREA Store Procedures (3/5).")

            op_step = "GarreVel... PARTE 3 / 5"


            Dim sqlScripts3 As New List(Of String)
            sqlScripts3 = SplitGO(My.Resources.sp_Create_Store_Procedures3, sqlScripts3)
            For Each script As String In sqlScripts3
                If script.Trim() <> String.Empty Then
                    SqlHelper.ExecuteNonQuery(script, CONFIG.SystemConnectionString)
                End If
            Next


            SplashScreenManager.Default.SetWaitFormDescription("VeltaRix CREA Store Procedures (4/5).")

            op_step = "GarreVel... PARTE 4 / 5"
            Dim sqlScripts4 As New List(Of String)
            sqlScripts4 = SplitGO(My.Resources.sp_Create_Store_Procedures4, sqlScripts4)
            For Each script In sqlScripts4
                If script.Trim() <> String.Empty Then
                    SqlHelper.ExecuteNonQuery(script, CONFIG.SystemConnectionString)
                End If
            Next

            SplashScreenManager.Default.SetWaitFormDescription("VeltaRix CREA Store Procedures (5/5).")

            op_step = "GarreVel... PARTE 5 / 5"

            Dim sqlScripts5 As New List(Of String)
            sqlScripts5 = SplitGO(My.Resources.sp_Create_Store_Procedures5, sqlScripts5)

            For Each script In sqlScripts5
                If script.Trim() <> String.Empty Then
                    SqlHelper.ExecuteNonQuery(script, CONFIG.SystemConnectionString)
                End If
            Next

            SplashScreenManager.Default.SetWaitFormDescription("VeltaRix Historicos DT.")

            'Integra Indices
            SplashScreenManager.Default.SetWaitFormDescription("VeltaRix Integra Indices.")

            op_step = "Integra Indices"

            'Integra Valores
            SplashScreenManager.Default.SetWaitFormDescription("VeltaRix Integra Valores.")

            op_step = "Integra Valores"

            SplashScreenManager.Default.SetWaitFormDescription("VeltaRix Creando Menu Estandar.")

            op_step = "Menu Estadar"


            op_step = "Menu Ribbon"

            ' Closes the wait form on success. It is reached only if every stage above finished.
            SplashScreenManager.CloseForm()

        Catch ex As Exception
            ' False keeps CloseForm from throwing when no wait form is open. That is the case when
            ' the failure came from the refresh calls before ShowForm.
            SplashScreenManager.CloseForm(False)
            ' waitParent is still Nothing if the failure happened before the wait form's owner was
            ' created.
            If waitParent IsNot Nothing Then waitParent.Dispose()
            ' Appends only the message, with no separator, to ERROR.txt relative to the current
            ' working directory.
            File.AppendAllText("ERROR.txt", ex.Message)
            ' Example: a failure while running part 3 gives
            ' "CLS_CHKEspiritBAL.InsertProcessDefault: -- GarreVel... PARTE 3 / 5 --" followed by
            ' the original message.
            Dim eOp As String = String.Format("CLS_CHKEspiritBAL.InsertProcessDefault: -- {0} -- {1}", op_step, ex.Message)
            Console.WriteLine(eOp)
            ' Callers get the stage and the message text but not the original exception type.
            Throw New System.Exception(eOp)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Splits a script at each line break followed by GO, appending the pieces to Scripts and
    ''' returning that same list. It recurses on the remainder, each level adds one piece, and the
    ''' text after the last separator is added whole. Example with A, CRLF, GO, CRLF, B: InStr gives
    ''' 2, Substring(0, 1) yields A, and Substring(5) leaves CRLF B, which is added as is.
    ''' </summary>
    Private Function SplitGO(ByVal oScript As String, ByVal Scripts As List(Of String)) As List(Of String)
        ' InStr is 1-based and returns 0 when there is no match, so a nonzero result means the
        ' separator occurs.
        If InStr(oScript, String.Format("{0}GO", vbNewLine)) <> 0 Then
            Dim index As Integer = InStr(oScript, String.Format("{0}GO", vbNewLine))

            If index > 0 Then
                ' index - 1 is the 0-based start of the line break, so the piece ends just before
                ' it; the piece is trimmed.
                Dim data As String = oScript.Substring(0, index - 1).Trim()

                Scripts.Add(data)
            End If

            ' index + 3 skips the two-character line break and the two letters of GO. The
            ' recursive result is ignored because the call adds to the same list, and any text
            ' after GO on that line starts the next piece.
            SplitGO(oScript.Substring(index + 3), Scripts)
        Else
            ' With no separator left, the text is added untrimmed and may be blank or start with a
            ' line break. Callers trim only to test for blanks.
            Scripts.Add(oScript)
        End If

        Return Scripts
    End Function

    ''' <summary>
    ''' Has the calculation-type class and then the calculation-concept class each fetch or create
    ''' its default subset.
    ''' </summary>
    Private Sub InsertaSubSetDefault()
        Dim concepto As New CLS_TipoCalculoBAL
        concepto.GetOrCreateDefaultSubset()

        Dim objConcepto As New CLS_ConceptosCalculoBAL
        objConcepto.GetOrCreateDefaultSubset()
    End Sub

    Private Sub InsertaRegistrosDefault()
        ' Llama al BusinessLayer de CLS_TipoCalculoBAL , este a su vez llama a un metodo
        ' que inserta los tipos de calculo default.
        Dim objConcepto As New CLS_TipoCalculoBAL
        objConcepto.InsertaRegistrosDefault()

    End Sub

    Private Sub VerifyEspiritMenu()
    End Sub


#Region "Menu Espirit"

    ''' <summary>
    ''' Builds the ribbon menu once: if the ribbon table already has any row with ProgramCode
    ''' Espirit, nothing is added. Otherwise each area builder runs in turn, and each catches its
    ''' own errors, so one failing area does not stop the next.
    ''' </summary>
    Private Sub CreaMenuRibbon()
        Dim objRibbon As New CLS_RibbonConfiguration
        Dim rowRibbon As DataTable

        ' GetSimpleTable is read here for the overall check; each builder reads it again for its
        ' own check.
        rowRibbon = objRibbon.GetSimpleTable()

        If rowRibbon.Select("ProgramCode = 'Espirit'").Length > 0 Then
            Return
        End If

        VerifyEspirit_RecursosHumanos_Ribbon()
        VerifyEspirit_Incidencias_Ribbon()
        VerifyEspirit_Nomina_Ribbon()
        VerifyEspirit_Finiquitos_Ribbon()
        VerifyEspirit_SeguroSocial_Ribbon()
        VerifyEspirit_Fiscales_Ribbon()
        VerifyEspirit_Utileria_Ribbon()
    End Sub


#Region "Recursos Humanos"

    ''' <summary>
    ''' Adds a top-level item (ItemType 0, ParentId 0), folders under it (ItemType 1) and option
    ''' entries (ItemType 2) linked to menu options by MenuOptionId. InsertParent returns the new
    ''' row id, which becomes the ParentId of the next level.
    ''' </summary>
    Private Sub VerifyEspirit_RecursosHumanos_Ribbon()
        Dim idParent1 As Integer
        Dim idParent2 As Integer
        Dim arrOptionText As New List(Of String)

        Dim objRibbon As New CLS_RibbonConfiguration
        Dim objRibbonItem As CLS_RibbonConfigurationInfo
        Dim rowRibbon As DataTable

        ' Read outside the Try, so a failure here reaches the caller instead of showing a message
        ' box.
        rowRibbon = objRibbon.GetSimpleTable()

        Try
            '------------ RECURSOS HUMANOS
            If rowRibbon.Select("Description = 'Recursos Humanos' and ProgramCode = 'VELTARIX'").Length > 0 Then
                Return
            End If

            ' Reached only when this area's top-level item with ProgramCode VELTARIX is absent.
            objRibbonItem = New CLS_RibbonConfigurationInfo
            objRibbonItem.Descripcion = "Recursos Humanos"
            objRibbonItem.ParentId = 0
            objRibbonItem.Order = 0
            objRibbonItem.ItemType = 0
            objRibbonItem.ProgramCode = "VELTARIX"

            ' The id returned here is the parent for both folders below.
            idParent1 = objRibbon.InsertParent(objRibbonItem)

            '------------ FOLDER : ADMINISTRACION DE PERSONAL

            objRibbonItem = New CLS_RibbonConfigurationInfo
            objRibbonItem.Descripcion = "Administracion de Personal"
            objRibbonItem.ParentId = idParent1
            objRibbonItem.Order = 0
            objRibbonItem.ItemType = 1
            objRibbonItem.ProgramCode = "VELTARIX"

            ' idParent2 holds this folder's id until the Contratos folder replaces it.
            idParent2 = objRibbon.InsertParent(objRibbonItem)

            arrOptionText.Clear()
            arrOptionText.Add("ABC de Trabajadores")
            arrOptionText.Add("Relación Empleados")

            Dim rowCaptura As DataTable

            ' Menu options are looked up by their Opcion text. Column 0 of the matching row is
            ' read as the option id and column 1 as its description, so the ribbon shows the
            ' stored description rather than the search text.
            rowCaptura = objRibbon.GetOptionMenu()

            For Each OptionName As String In arrOptionText
                Dim idOption As Integer
                Dim OptionDesc As String

                objRibbonItem = New CLS_RibbonConfigurationInfo

                Dim rowOption As DataRow

                ' GetValue(0) on an empty Select result throws, so an unknown option name ends the
                ' method in the Catch. Items inserted before that point are not removed here.
                rowOption = rowCaptura.Select(String.Format("Opcion = '{0}'", OptionName)).GetValue(0)

                idOption = CInt(rowOption.Item(0))
                OptionDesc = CStr(rowOption.Item(1))

                objRibbonItem.Descripcion = OptionDesc
                objRibbonItem.ItemType = 2
                objRibbonItem.MenuOptionId = idOption
                objRibbonItem.Order = 0
                objRibbonItem.ParentId = idParent2
                objRibbonItem.ProgramCode = "VELTARIX"

                objRibbon.InsertChild(objRibbonItem)
            Next

            '-------------- FOLDER : CONTRATOS
            objRibbonItem = New CLS_RibbonConfigurationInfo
            objRibbonItem.Descripcion = "Contratos"
            objRibbonItem.ParentId = idParent1
            objRibbonItem.Order = 0
            objRibbonItem.ItemType = 1
            objRibbonItem.ProgramCode = "VELTARIX"

            ' idParent1 still points at Recursos Humanos, so Contratos becomes a sibling of
            ' Administracion de Personal.
            idParent2 = objRibbon.InsertParent(objRibbonItem)

            arrOptionText.Clear()
            arrOptionText.Add("Tipos de Documentos")
            arrOptionText.Add("Documentos Varios")
            arrOptionText.Add("Contratos")
            arrOptionText.Add("Contratos Masivos")

            ' The option table is read again before filling the second folder.
            rowCaptura = objRibbon.GetOptionMenu()

            For Each OptionName As String In arrOptionText
                Dim idOption As Integer
                Dim OptionDesc As String

                objRibbonItem = New CLS_RibbonConfigurationInfo

                Dim rowOption As DataRow

                rowOption = rowCaptura.Select(String.Format("Opcion = '{0}'", OptionName)).GetValue(0)

                idOption = CInt(rowOption.Item(0))
                OptionDesc = CStr(rowOption.Item(1))

                objRibbonItem.Descripcion = OptionDesc
                objRibbonItem.ItemType = 2
                objRibbonItem.MenuOptionId = idOption
                objRibbonItem.Order = 0
                objRibbonItem.ParentId = idParent2
                objRibbonItem.ProgramCode = "VELTARIX"

                objRibbon.InsertChild(objRibbonItem)
            Next

        Catch ex As Exception
            ' Errors are shown and not rethrown, so CreaMenuRibbon goes on with the next area.
            MessageBox.Show(ex.Message, "VerifyEspirit_RecursosHumanos_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

#End Region

#Region "Incidencias"

    ''' <summary>
    ''' Same tree shape as the Recursos Humanos builder, with one folder. It checks that every
    ''' option exists before inserting anything, so a missing option leaves no rows behind.
    ''' </summary>
    Private Sub VerifyEspirit_Incidencias_Ribbon()
        Dim idParent1 As Integer
        Dim idParent2 As Integer
        Dim arrOptionText As New List(Of String)

        Dim objRibbon As New CLS_RibbonConfiguration
        Dim objRibbonItem As CLS_RibbonConfigurationInfo
        Dim rowRibbon As DataTable

        rowRibbon = objRibbon.GetSimpleTable()

        Try
            '------------ INCIDENCIAS
            If rowRibbon.Select("Description = 'Incidencias' and ProgramCode = 'Espirit'").Length > 0 Then
                Return
            End If

            arrOptionText.Clear()
            arrOptionText.Add("Captura Ausentismos")
            arrOptionText.Add("Captura Incapacidade")
            arrOptionText.Add("Captura Vacaciones")
            arrOptionText.Add("Captura Hrs. Extra")
            arrOptionText.Add("Ausentismos por Fecha")
            arrOptionText.Add("Interface Reloj")
            arrOptionText.Add("Lista de Asistencia")

            Dim rowCaptura As DataTable

            rowCaptura = objRibbon.GetOptionMenu()

            For Each OptionName As String In arrOptionText
                ' Any option missing from the menu table throws here, before the first insert.
                If rowCaptura.Select(String.Format("Opcion = '{0}'", OptionName)).Length = 0 Then
                    Throw New Exception(String.Format("No existe la opcion '{0}'.", OptionName))
                End If
            Next

            objRibbonItem = New CLS_RibbonConfigurationInfo
            objRibbonItem.Descripcion = "Incidencias"
            objRibbonItem.ParentId = 0
            objRibbonItem.Order = 0
            objRibbonItem.ItemType = 0
            objRibbonItem.ProgramCode = "Espirit"

            ' The top-level item uses ProgramCode Espirit, the value CreaMenuRibbon tests for.
            idParent1 = objRibbon.InsertParent(objRibbonItem)

            '------------ FOLDER : PERSONAL

            objRibbonItem = New CLS_RibbonConfigurationInfo
            objRibbonItem.Descripcion = "Personal"
            objRibbonItem.ParentId = idParent1
            objRibbonItem.Order = 0
            objRibbonItem.ItemType = 1
            objRibbonItem.ProgramCode = "Espirit"

            idParent2 = objRibbon.InsertParent(objRibbonItem)

            For Each OptionName As String In arrOptionText
                Dim idOption As Integer
                Dim OptionDesc As String

                objRibbonItem = New CLS_RibbonConfigurationInfo

                Dim rowOption As DataRow

                ' This lookup cannot come back empty, since the loop above confirmed a match for
                ' each name in the same table.
                rowOption = rowCaptura.Select(String.Format("Opcion = '{0}'", OptionName)).GetValue(0)

                idOption = CInt(rowOption.Item(0))
                OptionDesc = CStr(rowOption.Item(1))

                objRibbonItem.Descripcion = OptionDesc
                objRibbonItem.ItemType = 2
                objRibbonItem.MenuOptionId = idOption
                objRibbonItem.Order = 0
                objRibbonItem.ParentId = idParent2
                objRibbonItem.ProgramCode = "Espirit"

                objRibbon.InsertChild(objRibbonItem)
            Next

        Catch ex As Exception
            ' Errors are shown and not rethrown, so CreaMenuRibbon goes on with the next area.
            MessageBox.Show(ex.Message, "VerifyEspirit_Incidencias_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

#End Region


#End Region


End Class
End Namespace
