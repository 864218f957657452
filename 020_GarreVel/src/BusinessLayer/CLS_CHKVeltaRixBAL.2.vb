' Sets up the application database and its ribbon menu. InsertProcessDefault runs one fixed
' sequence under a DevExpress wait form: it refreshes several concept and rule catalogs, then
' creates each catalog table's structure before seeding it with SaveCatalogoFijo. Next it runs
' embedded SQL resources, each cut into GO batches by SplitGO, to create tables, migrate XML, drop
' stored procedures and recreate them in five parts. The local oDbg names the current step, so any
' failure is rethrown with that step in its message. CreaMenuRibbon inserts ribbon groups into the
' ribbon configuration table when its ProgramCode check finds no rows.
Imports System.IO
Imports System.Linq
Imports System.Windows.Forms
Imports DevExpress.XtraSplashScreen
Imports GarreVel.BusinessLayer
Imports GarreVel.DataAccessLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.EVRERA.DataAccess
Imports LORVAVEX.EVRERA.GLOBAL
Imports CLS_DataTableBAL = GarreVel.BusinessLayer.CLS_DataTableBAL

Namespace BusinessLayer
    Partial Public Class CLS_CHKVeltaRixBAL
        Inherits CLS_AssemblyStructure

        ''' <summary>
        ''' The order matters: each table's structure is created before its rows are saved, tables
        ''' exist before the scripts that alter and fill them, and stored procedures are dropped
        ''' before being recreated. Any exception stops the whole sequence at that point.
        ''' </summary>
        Private Sub InsertProcessDefault()
            ' Holds the label of the step now running. The catch block puts it into the rethrown
            ' message. It stays Nothing during the catalog updates below, so their failures show
            ' an empty label.
            Dim oDbg As String = Nothing
            Try
                ' These catalog updates run before the wait form is shown, so no progress text is
                ' visible while they work.
                Dim Condicionales As New CLS_CondicionalesAcum_M_Espirit_BAL
                Condicionales.UpdateCondicinalEspirit()
                Dim Reglas As New CLS_ReglasConceptos_Espirit_BAL
                Reglas.UpdateReglasConceptosEspirit()
                Dim X2 As New ReglasConceptosVisor_BAL
                X2.UpDateCatConceptVisorSAt(String.Empty)
                Dim X3 As New CLS_dbCATEGORIASNOMINABAL
                X3.UpDateConceptosSAT()
                Dim ppt As New CLS_RegimenDeduPerc_BAL()
                ppt.UpDateCatConceptVisorSAt()
                Dim attTables As New Hashtable
                ' The wait form is owned by a new Form that is never shown. The last argument,
                ' False, stops ShowForm from throwing when a wait form is already open.
                SplashScreenManager.ShowForm(New Form, GetType(WaitForm1), True, True, False)
                ' SplashScreenManager.Default refers to the form opened on the line above. Every
                ' later SetWaitFormDescription call depends on ShowForm having run first.
                SplashScreenManager.Default.SetWaitFormDescription("VeltaRix Tablas Fijas con Registros.")

                oDbg = "CreaFoto"
                ' Runs before any catalog table is created or seeded.
                Call New BusinessLayer.CLS_ABCTrabajadoresBAL().CreaFoto()

                ' Each block below follows the same pattern: set oDbg, create the structure
                ' through the table's BAL, then call SaveCatalogoFijo with the same table name
                ' string. Setting oDbg first means a failure in either call reports that table.
                oDbg = "dbCATRESPALDOS"
                Call New CLS_dbCATRESPALDOSBAL().CreaEstructura()
                Call SaveCatalogoFijo("dbCATRESPALDOS", "NO")

                oDbg = "dbFESTIVOS"
                Call New CLS_dbFESTIVOSBAL().CreaEstructura()
                Call SaveCatalogoFijo("dbFESTIVOS", "NO")

                oDbg = "dbINSTITUCIONES"
                Call New CLS_dbINSTITUCIONESBAL().CreaEstructura()
                Call SaveCatalogoFijo("dbINSTITUCIONES", "NO")

                oDbg = "dbPOLIZA_Path"
                Call New CLS_dbPOLIZA_PATHBAL().CreaEstructura()
                Call SaveCatalogoFijo("dbPOLIZA_Path", "NO")

                oDbg = "dbRECIBOS"
                Call New CLS_dbRECIBOSBAL().CreaEstructura()
                Call SaveCatalogoFijo("dbRECIBOS", "NO")

                oDbg = "dbREFUNICA"
                Call New CLS_dbREFUNICABAL().CreaEstructura()
                Call SaveCatalogoFijo("dbREFUNICA", "NO")

                oDbg = "dbRESPALDOS"
                Call New CLS_dbRESPALDOSBAL().CreaEstructura()
                Call SaveCatalogoFijo("dbRESPALDOS", "NO")

                oDbg = "dbTABLASISR"
                Call New CLS_dbTABLASISRBAL().CreaEstructura()
                Call SaveCatalogoFijo("dbTABLASISR", "NO")

                oDbg = "dbTITULOSRE"
                Call New CLS_dbTITULOSREBAL().CreaEstructura()
                Call SaveCatalogoFijo("dbTITULOSRE", "NO")

                oDbg = "dtENTIDADES"
                Call New CLS_dtENTIDADESBAL().CreaEstructura()
                Call SaveCatalogoFijo("dtENTIDADES", "NO")

                oDbg = "dbCON_CONFIG"
                Call New CLS_dbCON_CONFIGBAL().CreaEstructura
                Call SaveCatalogoFijo("dbCON_CONFIG", "NO")

                oDbg = "dbCAT_BANCOS"
                Call New CLS_dbCAT_BANCOSBAL().CreaEstructura
                Call SaveCatalogoFijo("dbCAT_BANCOS", "NO")

                'Tablas Diferentes
                oDbg = "dtENC_ESCOLARIDAD"
                Call New CLS_dtENC_ESCOLARIDADBAL().CreaEstructura
                Call SaveCatalogoFijo("dtENC_ESCOLARIDAD", "SI")

                oDbg = "dbCAMPOS_MELRETIX"
                Call New CLS_dbCAMPOS_DEMBAL().CreaEstructura
                Call SaveCatalogoFijo("dbCAMPOS_MELRETIX", "SI")

                oDbg = "dbDEMCONFIG"
                Call New CLS_dbDEMCONFIGBAL().CreaEstructura
                Call SaveCatalogoFijo("dbDEMCONFIG", "SI")

                oDbg = "dbDEMRENGLON"
                Call New CLS_dbDEMRENGLONBAL().CreaEstructura
                Call SaveCatalogoFijo("dbDEMRENGLON", "SI")

                'Catalogos SAT
                oDbg = "dbCAT_BANCOS_SAT"
                Call New CLS_dbCAT_BANCOS_SATBAL().CreaEstructura
                Call SaveCatalogoFijo("dbCAT_BANCOS_SAT", "SI")

                oDbg = "dbCODIGOSPOSTALES"
                Call New CLS_dbCODIGOSPOSTALESBAL().CreaEstructura
                Call SaveCatalogoFijo("dbCODIGOSPOSTALES", "SI")

                oDbg = "dbMETODOPAGO"
                Call New CLS_dbMETODOPAGOBAL().CreaEstructura
                Call SaveCatalogoFijo("dbMETODOPAGO", "SI")

                oDbg = "dbMODOOPERACION"
                Call New CLS_dbMODOOPERACIONBAL().CreaEstructura
                Call SaveCatalogoFijo("dbMODOOPERACION", "SI")

                oDbg = "dbORIGENRECURSOS"
                Call New CLS_dbORIGENRECURSOSBAL().CreaEstructura
                Call SaveCatalogoFijo("dbORIGENRECURSOS", "SI")

                oDbg = "dbPERCDEDUSAT"
                Call New CLS_dbPERCDEDUSATBAL().CreaEstructura
                Call SaveCatalogoFijo("dbPERCDEDUSAT", "SI")

                oDbg = "dbREGIMENCONTRATA"
                Call New CLS_dbREGIMENCONTRATABAL().CreaEstructura
                Call SaveCatalogoFijo("dbREGIMENCONTRATA", "SI")

                oDbg = "dbREGIMENFISCALSAT"
                Call New CLS_dbREGIMENFISCALSATBAL().CreaEstructura
                Call SaveCatalogoFijo("dbREGIMENFISCALSAT", "SI")

                oDbg = "dbSTPSOcupaciones"
                Call New CLS_dbSTPSOCUPACIONESBAL().CreaEstructura
                Call SaveCatalogoFijo("dbSTPSOcupaciones", "SI")

                oDbg = "dbSTPSProbatorios"
                Call New CLS_dbSTPSOPROBATORIOSBAL().CreaEstructura
                Call SaveCatalogoFijo("dbSTPSProbatorios", "SI")

                oDbg = "dbSTPSTematicas"
                Call New CLS_dbSTPSTEMATICASBAL().CreaEstructura
                Call SaveCatalogoFijo("dbSTPSTematicas", "SI")

                oDbg = "dbTIPOSCONTRATOSSAT"
                Call New CLS_dbTIPOSCONTRATOSSATBAL().CreaEstructura
                Call SaveCatalogoFijo("dbTIPOSCONTRATOSSAT", "SI")

                oDbg = "dbTIPOSJORNADAS"
                Call New CLS_dbTIPOSJORNADASBAL().CreaEstructura
                Call SaveCatalogoFijo("dbTIPOSJORNADAS", "SI")

                oDbg = "dbUMA"
                Call New CLS_dbUMABAL().CreaEstructura
                Call SaveCatalogoFijo("dbUMA", "SI")

                oDbg = "dtCRITERIOSISR"
                Call New CLS_dtCRITERIOSISRBAL().CreaEstructura
                Call SaveCatalogoFijo("dtCRITERIOSISR", "SI")

                oDbg = "dtRAMAIMSS"
                Call New CLS_dtRAMAIMSSBAL().CreaEstructura
                Call SaveCatalogoFijo("dtRAMAIMSS", "SI")

                oDbg = "dtSECUELAS"
                Call New CLS_dtSECUELASBAL().CreaEstructura
                Call SaveCatalogoFijo("dtSECUELAS", "SI")

                oDbg = "dtTPoRIESGO"
                Call New CLS_dtTPORIESGOBAL().CreaEstructura
                Call SaveCatalogoFijo("dtTPoRIESGO", "SI")

                oDbg = "dbTIPOSPAGO"
                Call New CLS_dbTIPOPAGOBAL().CreaEstructura()
                Call SaveCatalogoFijo("dbTIPOSPAGO", "SI")

                'Create Tablas Fijas
                SplashScreenManager.Default.SetWaitFormDescription("VeltaRix Creacion de Tablas Fijas.")
                '
                ' OJO OJO OJO OJO OJO OJO OJO OJO OJO OJO OJO OJO OJO
                ' es necesario agregarlas tambien en el metodo : UpDataBaseVersion 
                ' OJO OJO OJO OJO OJO OJO OJO OJO OJO OJO OJO OJO OJO
                '
                oDbg = "tablas fijas"
                ' SplitGO appends to the list it is given and returns that same list, so the
                ' assignment keeps the same instance. Blank batches are skipped, such as the empty
                ' tail left when a script ends with CRLF followed by GO. Each batch runs as its
                ' own command on the system connection, and a failing batch aborts every later
                ' step.
                Dim Scripts_Tablas_Fijas As List(Of String) = New List(Of String)
                Scripts_Tablas_Fijas = SplitGO(My.Resources.sp_Create_Scrips_Tablas_Fijas_, Scripts_Tablas_Fijas)
                For Each sql As String In Scripts_Tablas_Fijas
                    If sql.Trim() <> String.Empty Then
                        SqlHelper.ExecuteNonQuery(sql, CONFIG.SystemConnectionString)
                    End If
                Next

                'Update Tablas Fijas
                SplashScreenManager.Default.SetWaitFormDescription("NORBERIA Creacion de Campos Nuevos.")
                oDbg = "campos nuevos en tablas fijas existentes"
                ' Runs after the fixed-table script and before the XML migration, so it works on
                ' tables that script has just created.
                ActualizaTablasCamposEspirit()


                'Migrar de XML a Tablas
                SplashScreenManager.Default.SetWaitFormDescription("NORBERIA Migracion de XML.")

                oDbg = "migracion de xml"
                Dim Scripts_MigraXML As List(Of String) = New List(Of String)
                ' Same split-and-execute loop as above, using the XML migration resource.
                Scripts_MigraXML = SplitGO(My.Resources.sps_MigraXML_AuditaNET_Espirit, Scripts_MigraXML)
                For Each sql As String In Scripts_MigraXML
                    If sql.Trim() <> String.Empty Then
                        SqlHelper.ExecuteNonQuery(sql, CONFIG.SystemConnectionString)
                    End If
                Next

                'Crear Registros Fijos
                SplashScreenManager.Default.SetWaitFormDescription("VeltaRix Registros Fijos.")
                oDbg = "Registros Fijos, Actualizar : NO"
                'Registros Fijos '<<<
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

                oDbg = "Registros Fijos, Actualizar : SI"
                'Registros Fijos >>>
                SaveCatalogoFijo("dbENC11", "SI")
                SaveCatalogoFijo("dbENC14", "SI")
                SaveCatalogoFijo("dbENC47", "SI")
                SaveCatalogoFijo("dbENC65", "SI")
                SaveCatalogoFijo("dbENC71", "SI")
                SaveCatalogoFijo("dbENC83", "SI")
                SaveCatalogoFijo("dbENC96", "SI")
                SaveCatalogoFijo("dbENC167", "SI")
                SaveCatalogoFijo("dbENC194", "SI")

                'Create Store Procedures
                SplashScreenManager.Default.SetWaitFormDescription("VeltaRix BORRAR Store Procedures.")
                oDbg = "BORRAR Store Procedures 1/2"

                ' Both drop scripts run before any create script, so the create scripts find no
                ' existing procedures of the names those drop scripts handle.
                Dim Scripts_Store_Procedures1 As List(Of String) = New List(Of String)
                Scripts_Store_Procedures1 = SplitGO(My.Resources.sp_Drop_Store_Procedures1, Scripts_Store_Procedures1)
                For Each sql As String In Scripts_Store_Procedures1
                    If sql.Trim() <> String.Empty Then
                        SqlHelper.ExecuteNonQuery(sql, CONFIG.SystemConnectionString)
                    End If
                Next

                oDbg = "BORRAR Store Procedures 2/2"
                Dim Scripts_Store_Procedures2 As List(Of String) = New List(Of String)
                Scripts_Store_Procedures2 = SplitGO(My.Resources.sp_Drop_Store_Procedures2, Scripts_Store_Procedures2)
                For Each sql As String In Scripts_Store_Procedures2
                    If sql.Trim() <> String.Empty Then
                        SqlHelper.ExecuteNonQuery(sql, CONFIG.SystemConnectionString)
                    End If
                Next

                ' The five create parts run in resource order 1 to 5, each updating the wait form
                ' text with its part number. A failure in part n leaves later parts unrun, and
                ' oDbg reports "PARTE n / 5".
                SplashScreenManager.Default.SetWaitFormDescription("VeltaRix CREA Store Procedures (1/5).")
                oDbg = "GarreVel... PARTE 1 / 5"
                Dim Scripts_Store_Procedures3 As List(Of String) = New List(Of String)
                Scripts_Store_Procedures3 = SplitGO(My.Resources.sp_Create_Store_Procedures1, Scripts_Store_Procedures3)
                For Each sql As String In Scripts_Store_Procedures3
                    If sql.Trim() <> String.Empty Then
                        SqlHelper.ExecuteNonQuery(sql, CONFIG.SystemConnectionString)
                    End If
                Next

                SplashScreenManager.Default.SetWaitFormDescription("VeltaRix CREA Store Procedures (2/5).")
                oDbg = "GarreVel... PARTE 2 / 5"
                Dim Scripts_Store_Procedures4 As List(Of String) = New List(Of String)
                Scripts_Store_Procedures4 = SplitGO(My.Resources.sp_Create_Store_Procedures2, Scripts_Store_Procedures4)
                For Each sql As String In Scripts_Store_Procedures4
                    If sql.Trim() <> String.Empty Then
                        SqlHelper.ExecuteNonQuery(sql, CONFIG.SystemConnectionString)
                    End If
                Next

                SplashScreenManager.Default.SetWaitFormDescription("VeltaRix CREA Store Procedures (3/5).")
                oDbg = "GarreVel... PARTE 3 / 5"
                Dim Scripts_Store_Procedures5 As List(Of String) = New List(Of String)
                Scripts_Store_Procedures5 = SplitGO(My.Resources.sp_Create_Store_Procedures3, Scripts_Store_Procedures5)
                For Each sql As String In Scripts_Store_Procedures5
                    If sql.Trim() <> String.Empty Then
                        SqlHelper.ExecuteNonQuery(sql, CONFIG.SystemConnectionString)
                    End If
                Next

                SplashScreenManager.Default.SetWaitFormDescription("VeltaRix CREA Store Procedures (4/5).")
                oDbg = "GarreVel... PARTE 4 / 5"
                Dim Scripts_Store_Procedures6 As List(Of String) = New List(Of String)
                Scripts_Store_Procedures6 = SplitGO(My.Resources.sp_Create_Store_Procedures4, Scripts_Store_Procedures6)
                For Each sql As String In Scripts_Store_Procedures6
                    If sql.Trim() <> String.Empty Then
                        SqlHelper.ExecuteNonQuery(sql, CONFIG.SystemConnectionString)
                    End If
                Next

                SplashScreenManager.Default.SetWaitFormDescription("VeltaRix CREA Store Procedures (5/5).")
                oDbg = "GarreVel... PARTE 5 / 5"
                Dim Scripts_Store_Procedures7 As List(Of String) = New List(Of String)
                Scripts_Store_Procedures7 = SplitGO(My.Resources.sp_Create_Store_Procedures5, Scripts_Store_Procedures7)
                For Each sql As String In Scripts_Store_Procedures7
                    If sql.Trim() <> String.Empty Then
                        SqlHelper.ExecuteNonQuery(sql, CONFIG.SystemConnectionString)
                    End If
                Next

                ' Only the wait form text and oDbg change from here to CloseForm. No database work
                ' runs between these lines, so the descriptions pass without delay.
                SplashScreenManager.Default.SetWaitFormDescription("VeltaRix Historicos DT.")

                SplashScreenManager.Default.SetWaitFormDescription("VeltaRix Integra Indices.")
                oDbg = "Integra Indices"

                SplashScreenManager.Default.SetWaitFormDescription("VeltaRix Integra Valores.")
                oDbg = "Integra Valores"

                ' Menu Estandar
                SplashScreenManager.Default.SetWaitFormDescription("VeltaRix Creando Menu Estandar.")
                oDbg = "Menu Estadar"

                oDbg = "Menu Ribbon"

                ' Closes the wait form only on success. The failure path closes it in the catch
                ' block.
                SplashScreenManager.CloseForm()
            Catch ex As Exception
                ' Uses a relative path, so ERROR.txt lands in the process's current directory. No
                ' newline is added, so messages from repeated failures run together.
                File.AppendAllText("ERROR.txt", ex.Message)
                ' False keeps CloseForm from throwing when no wait form is open, as when a catalog
                ' update fails before ShowForm has run.
                SplashScreenManager.CloseForm(False)
                ' For a failure while seeding dbUMA, the text reads
                ' "CLS_CHKEspiritBAL.InsertProcessDefault: -- dbUMA -- " followed by the original
                ' message. The prefix is fixed text, not this class's name.
                Dim ss As String = $"CLS_CHKEspiritBAL.InsertProcessDefault: -- {oDbg} -- {ex.Message}"
                Console.WriteLine(ss)
                ' The new exception carries only the combined text. The original exception is not
                ' attached as InnerException, so its type and stack trace are lost to callers.
                Throw New Exception(ss)
            End Try

        End Sub

        ''' <summary>
        ''' Splits a script into batches at every CRLF followed by "GO", recursing once per batch,
        ''' and appends each batch to Scripts, which is also the list returned. Scripts saved with
        ''' bare LF line endings never match and run as one batch. A line counts as a separator
        ''' only when its GO is followed by whitespace or ends the script.
        ''' </summary>
        Private Function SplitGO(ByVal oScript As String, ByVal Scripts As List(Of String)) As List(Of String)

            ' InStr returns a 1-based position, or 0 when there is no match, so pos = 0 below
            ' means no separator is left.
            Dim GO As String = $"{vbCrLf}GO"
            Dim pos As Integer = InStr(oScript, GO)
            ' The loop skips matches where GO is followed by a non-space character. For "X" &
            ' vbCrLf & "GOTO", the character at pos + 3 is "T", so the search moves on. The pos +
            ' 3 < Length test stops the loop when GO closes the script.
            Do While pos > 0 AndAlso pos + 3 < oScript.Length AndAlso Not Char.IsWhiteSpace(oScript(pos + 3))
                pos = InStr(pos + 1, oScript, GO)
            Loop
            If pos = 0 Then

                ' The rest of the script has no separator, so it is added untrimmed as the last
                ' batch. It can be empty or only whitespace.
                Scripts.Add(oScript)
            Else
                ' InStr is 1-based, so pos is one past the 0-based index of the CR. For "A" &
                ' vbCrLf & "GO B", pos is 2, the batch is Substring(0, 1) = "A", and the rest is
                ' Substring(5) = " B".
                If pos > 0 Then
                    Dim oScript2 As String = oScript.Substring(0, pos - 1)
                    ' Only batches found before a separator are trimmed. Callers trim just to test
                    ' for emptiness and execute the untrimmed text.
                    oScript2 = oScript2.Trim()
                    Scripts.Add(oScript2)
                End If
                ' Drops the batch, the CRLF and GO. When GO ends the script, pos + 3 equals Length
                ' and the rest is an empty string, which the recursive call adds as a blank batch.
                oScript = oScript.Substring(pos + 3)
                ' The list is passed by reference and the return value is ignored, so batches
                ' collect in order in the same list. The call depth equals the number of
                ' separators.
                SplitGO(oScript, Scripts)
            End If

            Return Scripts


        End Function


        ''' <summary>
        ''' Default subsets are requested for calculation types first and then for calculation
        ''' concepts.
        ''' </summary>
        Private Sub InsertaSubSetDefault()
            Dim TTICalculo As New CLS_TipoCalculoBAL()
            TTICalculo.GetOrCreateDefaultSubset()
            Dim CTICalculo As New CLS_ConceptosCalculoBAL()
            CTICalculo.GetOrCreateDefaultSubset()
        End Sub


        ''' <summary>
        ''' Delegates to CLS_TipoCalculoBAL.InsertaRegistrosDefault with a new instance.
        ''' </summary>
        Private Sub InsertaRegistrosDefault()
            Dim BAL As New CLS_TipoCalculoBAL

            BAL.InsertaRegistrosDefault()
        End Sub


        Private Sub VerifyEspiritMenu()


        End Sub


        ''' <summary>
        ''' Builds the ribbon groups only when the configuration table has no row with ProgramCode
        ''' 'Espirit'. The Recursos Humanos group writes and checks ProgramCode "VELTARIX", so that
        ''' group also skips itself when it already exists.
        ''' </summary>
        Private Sub CreaMenuRibbon()
            Dim ActualizaMenu As Boolean = False
            Dim rf As New CLS_RibbonConfiguration()
            Dim dt As DataTable = rf.GetSimpleTable()
            Dim rc() As DataRow = dt.Select("ProgramCode = 'Espirit'")
            ' IIf returns Object, which is converted to Boolean here. It is True exactly when no
            ' 'Espirit' row was found.
            ActualizaMenu = IIf(rc.Length > 0, False, True)
            If ActualizaMenu = True Then
                VerifyEspirit_RecursosHumanos_Ribbon()
                VerifyEspirit_Incidencias_Ribbon()
                VerifyEspirit_Nomina_Ribbon()
                VerifyEspirit_Finiquitos_Ribbon()
                VerifyEspirit_SeguroSocial_Ribbon()
                VerifyEspirit_Fiscales_Ribbon()
                VerifyEspirit_Utileria_Ribbon()
            End If
        End Sub

        ''' <summary>
        ''' Builds a three-level tree: a top group (ItemType 0, ParentId 0), two submenus under it
        ''' (ItemType 1), and leaf items (ItemType 2) that point to menu options by id. Each level
        ''' uses the id returned when its parent was inserted.
        ''' </summary>
        Private Sub VerifyEspirit_RecursosHumanos_Ribbon()
            Dim list As New List(Of String)()
            Dim objRibbonConfigurationBAL As New CLS_RibbonConfiguration()
            ' The table is loaded outside the Try, so a failure while loading propagates to the
            ' caller instead of showing the message box.
            Dim dataTableRibbonConfigurationItems As DataTable = objRibbonConfigurationBAL.GetSimpleTable()
            Try
                ' Builds this group only when no 'Recursos Humanos' row with ProgramCode 'VELTARIX'
                ' exists. The rows inserted below use ProgramCode "VELTARIX".
                Dim row() As DataRow = dataTableRibbonConfigurationItems.Select("Description = 'Recursos Humanos' and ProgramCode = 'VELTARIX'")
                If row.Length <= 0 Then
                    Dim id As Integer
                    Dim nuevoItem As New CLS_RibbonConfigurationInfo()

                    With nuevoItem
                        .Descripcion = "Recursos Humanos"
                        .ParentId = 0
                        .[Order] = 0
                        .ItemType = 0 'Menu, SubMenu, Item
                        .ProgramCode = "VELTARIX"
                    End With

                    ' The returned id becomes the ParentId of both submenus below.
                    id = objRibbonConfigurationBAL.InsertParent(nuevoItem)

                    'Add items menu in Administracion de Personal
                    nuevoItem = New CLS_RibbonConfigurationInfo()
                    Dim idParent As Integer

                    With nuevoItem
                        .Descripcion = "Administracion de Personal"
                        .ParentId = id
                        .[Order] = 0
                        .ItemType = 1 'Menu, SubMenu, Item
                        .ProgramCode = "VELTARIX"
                    End With

                    idParent = objRibbonConfigurationBAL.InsertParent(nuevoItem)

                    list.Clear()
                    list.Add("ABC de Trabajadores")
                    list.Add("Relación Empleados")

                    'Verificar si tiene otras opciones directo del menu
                    Dim menuOption As DataTable = objRibbonConfigurationBAL.GetOptionMenu()
                    For Each opt As String In list
                        nuevoItem = New CLS_RibbonConfigurationInfo()
                        ' GetValue(0) throws if no option is named exactly opt. That lands in the
                        ' catch with the top group, the submenu and any earlier leaves already
                        ' inserted, and nothing is rolled back.
                        Dim rowMenuOption As DataRow = CType(menuOption.[Select](String.Format("Opcion = '{0}'", opt)).GetValue(0), DataRow)
                        Dim menuId As Integer = CInt(rowMenuOption(0))
                        Dim icono As String = CStr(rowMenuOption(1))

                        With nuevoItem
                            ' The leaf's Descripcion is set from column 1 of the option row, not
                            ' to the option name in opt.
                            .Descripcion = icono
                            .ItemType = 2
                            .MenuOptionId = menuId
                            ' Every group and item here gets Order 0, so Order does not tell
                            ' siblings apart.
                            .[Order] = 0
                            .ParentId = idParent
                            .ProgramCode = "VELTARIX"
                        End With

                        objRibbonConfigurationBAL.InsertChild(nuevoItem)
                    Next

                    'Add items menu in Contratos
                    nuevoItem = New CLS_RibbonConfigurationInfo()

                    With nuevoItem
                        .Descripcion = "Contratos"
                        .ParentId = id
                        .[Order] = 0
                        .ItemType = 1 'Menu, SubMenu, Item
                        .ProgramCode = "VELTARIX"
                    End With

                    ' idParent is reused, so the leaves below attach to Contratos, not to
                    ' Administracion de Personal.
                    idParent = objRibbonConfigurationBAL.InsertParent(nuevoItem)

                    list.Clear()
                    list.Add("Tipos de Documentos")
                    list.Add("Documentos Varios")
                    list.Add("Contratos")
                    list.Add("Contratos Masivos")

                    'Verificar si tiene otras opciones directo del menu
                    menuOption = objRibbonConfigurationBAL.GetOptionMenu()
                    For Each opt As String In list
                        nuevoItem = New CLS_RibbonConfigurationInfo()
                        Dim rowMenuOption As DataRow = CType(menuOption.[Select](String.Format("Opcion = '{0}'", opt)).GetValue(0), DataRow)
                        Dim menuId As Integer = CInt(rowMenuOption(0))
                        Dim icono As String = CStr(rowMenuOption(1))

                        With nuevoItem
                            .Descripcion = icono
                            .ItemType = 2
                            .MenuOptionId = menuId
                            .[Order] = 0
                            .ParentId = idParent
                            .ProgramCode = "VELTARIX"
                        End With

                        objRibbonConfigurationBAL.InsertChild(nuevoItem)
                    Next
                End If
            Catch ex As Exception
                ' The error is shown as an Information box and then swallowed, so CreaMenuRibbon
                ' goes on to the next group.
                MessageBox.Show(ex.Message, "VerifyEspirit_RecursosHumanos_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Sub


    End Class
End Namespace
