' Runs the payroll calculation for a set of employees from a WinForms screen, showing progress in
' a label and a progress bar supplied by the caller. For each employee it runs a preliminary
' EmpCalc step and loads the basic kardex. It then loads per-exercise parameters into the shared
' gPARAMS02 object and picks a formula class from that object's ClaveFormulario. Next it loads the
' employee's concepts, annual items, overtime and balances, passes them all to the formula's
' ProcesarCalculoNomina and saves the concepts. After the loop it marks calculated employees for
' the global current period and runs the payroll table backup, reporting any error by message box
' instead of throwing.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports Consoft.App
Imports Consoft.Logic.Utility

Namespace Global.LORVAVEX.ESPIRIT.CALCULO
Partial Public Class CLS_CALCULO


    ''' <summary>
    ''' Runs synchronously on the calling thread and writes lProceso and pBar directly, so it must
    ''' be called from the UI thread that owns those controls.
    ''' </summary>
    Public Shared Function CalculoNomina(ByVal Trabajadores As CLS_COLLECTION_TRABAJADORES, ByVal Periodo As CLS_PERIODO, ByVal lProceso As System.Windows.Forms.Label, ByVal pBar As System.Windows.Forms.ProgressBar, ByVal CveEmpresa As String)
        Try
            ' Periodo and Tempo_periodo are both used below: EmpCalc reads Periodo, while the
            ' parameter load, environment setup, formula call, save and backup read Tempo_periodo.
            Dim Tempo_periodo As CLS_PERIODO = Periodo
            Dim Tempo_trabajadores As CLS_COLLECTION_TRABAJADORES = Trabajadores
            Dim ErrTrab As Boolean

            ' This inner Try guards only the progress-bar setup. Any failure here, such as reading
            ' Count on a Nothing collection, is reported as having no employees to calculate, and
            ' ErrTrab then skips all remaining work.
            Try
                ErrTrab = False
                pBar.Value = 0
                ' With zero employees Maximum becomes 0 and the loop body never runs, yet the
                ' status update and backup after the loop still execute.
                pBar.Maximum = Tempo_trabajadores.Count
                ' DoEvents lets the form repaint the label and bar, since the whole calculation
                ' otherwise blocks the UI thread until it ends.
                System.Windows.Forms.Application.DoEvents()

            Catch ex As Exception
                ErrTrab = True
                MessageBox.Show("No existen trabajadores a calcular")
            End Try

            If Not ErrTrab Then
                For Each Trabajador As CLS_TRABAJADORc In Tempo_trabajadores
                    lProceso.Text = "Realizando cálculo (" & Trabajador.Clave.Trim & ")"
                    ' The bar advances before the employee's work, by its Step value, which this
                    ' method never sets. It therefore also moves for employees that Continue For
                    ' later skips.
                    pBar.PerformStep()
                    System.Windows.Forms.Application.DoEvents()
                    ' Runs before any data is loaded for the employee. Every key is trimmed, the
                    ' payroll type is passed as the text of Periodo.TipoNomina, and the last
                    ' argument is the literal 1.
                    CLS_TRABAJADORc.EmpCalc(CveEmpresa.Trim, Periodo.TipoNomina.ToString.Trim, Periodo.Clave.Trim, Trabajador.Clave.Trim, 1)

                    'Cargar kardex básico
                    Trabajador.LoadKardexBasico()


                    'Cargar Parámetros bono ejecutivo
                    gPARAMS02.LoadParametrosByTrabajadorByEjercicio(Trabajador.Clave.Trim, Tempo_periodo.Ejercicio)


                    ' oCalcula_ is typed Object, so the ProcesarCalculoNomina call further down is
                    ' late bound. A chosen class without a matching method fails only at run time.
                    ' gPARAMS02 is shared state, so ClaveFormulario reflects the
                    ' LoadParametrosByTrabajadorByEjercicio call just made, and that load must
                    ' stay before this lookup.
                    Dim oCalcula_ As Object = Nothing
                    lProceso.Text = "Realizando cálculo (" & Trabajador.Clave.Trim & ") cargando formulario " & gPARAMS02.ClaveFormulario.ToUpper.Trim
                    System.Windows.Forms.Application.DoEvents()

                    ' The key is upper-cased and trimmed, so "gfx " selects the same class as
                    ' "GFX". A key with no Case leaves oCalcula_ as Nothing. That employee is then
                    ' skipped and the run goes on with the next one.
                    Select Case gPARAMS02.ClaveFormulario.ToUpper.Trim
                        ' Keys do not always match the class they build: GFX builds CLS_FLAMENCO,
                        ' ALLE builds CLS_WELDETEC and DELPHI builds CLS_NORBEREX. Adding or
                        ' renaming a formula therefore means editing this table. Each Case literal
                        ' must be written in upper case, because the key is upper-cased before
                        ' comparison and a lowercase literal could never match.
                        Case "GFX"
                            oCalcula_ = New FORMULAS.CLS_FLAMENCO
                        Case "BRAREMEX"
                            oCalcula_ = New FORMULAS.CLS_WELREVO
                        Case "PAL"
                            oCalcula_ = New FORMULAS.CLS_OBBEREN
                        Case "SYMENIX"
                            oCalcula_ = New FORMULAS.CLS_SYMENIX
                        Case "LORVAVEX"
                            oCalcula_ = New FORMULAS.CLS_LORVAVEX
                        Case "BRISAVAN"
                            oCalcula_ = New FORMULAS.CLS_BRISAVAN
                        Case "HYATTRM"
                            oCalcula_ = New FORMULAS.CLS_HYATTrm
                        Case "ALLE"
                            oCalcula_ = New FORMULAS.CLS_WELDETEC
                        Case "ROYAL"
                            oCalcula_ = New FORMULAS.CLS_ROYAL
                        Case "DALVOBEX"
                            oCalcula_ = New FORMULAS.CLS_DALVOBEX
                        Case "VELNENEX"
                            oCalcula_ = New FORMULAS.CLS_VELNENEX
                        Case "MELVIZO"
                            oCalcula_ = New FORMULAS.CLS_MELVIZO
                        Case "LORVEZA"
                            oCalcula_ = New FORMULAS.CLS_LORVEZA
                        Case "LORVADEX"
                            oCalcula_ = New FORMULAS.CLS_LORVADEX
                        Case "GARDAZO"
                            oCalcula_ = New FORMULAS.CLS_GARDAZO
                        Case "DELPHI"
                            oCalcula_ = New FORMULAS.CLS_NORBEREX
                        Case "RALMEDOR"
                            oCalcula_ = New FORMULAS.CLS_RALMEDOR
                        Case "PELDADOR"
                            oCalcula_ = New FORMULAS.CLS_PELDADOR
                        Case "REEF"
                            oCalcula_ = New FORMULAS.CLS_REEF
                        Case "SOLVER"
                            oCalcula_ = New FORMULAS.CLS_SOLVER
                        Case "MELRIVAN"
                            oCalcula_ = New FORMULAS.CLS_MELRIVAN
                        Case "WELNOMEX"
                            oCalcula_ = New FORMULAS.CLS_WELNOMEX
                        Case "ZENRANOR"
                            oCalcula_ = New FORMULAS.CLS_ZENRANOR
                        Case "RSA"
                            oCalcula_ = New FORMULAS.CLS_RSA
                        Case "BAHIA"
                            oCalcula_ = New FORMULAS.CLS_BAHIA
                        Case "IXBEFEN"
                            oCalcula_ = New FORMULAS.CLS_IXBEFEN
                        Case "VALMEVEL"
                            oCalcula_ = New FORMULAS.CLS_VALMEVEL
                        Case "WELMEDEX"
                            oCalcula_ = New FORMULAS.CLS_WELMEDEX
                        Case "DRYCLEAN"
                            oCalcula_ = New FORMULAS.CLS_DRYCLEAN
                        Case "VALRERO"
                            oCalcula_ = New FORMULAS.CLS_VALRERO
                        Case "TORVAVEX"
                            oCalcula_ = New FORMULAS.CLS_TORVAVEX
                        Case "JALDETRO"
                            oCalcula_ = New FORMULAS.CLS_JALDETRO
                        Case "TELVEDEX"
                            oCalcula_ = New FORMULAS.CLS_TELVEDEX
                        Case "GARDARIO"
                            oCalcula_ = New FORMULAS.CLS_GARDARIO
                        Case "SYVILIA"
                            oCalcula_ = New FORMULAS.CLS_SYVILIA
                        Case "FENDAZO"
                            oCalcula_ = New FORMULAS.CLS_FENDAZO
                        Case "TELBEREN"
                            oCalcula_ = New FORMULAS.CLS_TELBEREN
                        Case "JALSARA"
                            oCalcula_ = New FORMULAS.CLS_JALSARA
                        Case "TALVIVEL"
                            oCalcula_ = New FORMULAS.CLS_TALVIVEL
                        Case "LORVINOR"
                            oCalcula_ = New FORMULAS.CLS_LORVINOR
                        Case "RESIDENCIAL"
                            oCalcula_ = New FORMULAS.CLS_RESIDENCIAL
                        Case "ALDEVIA"
                            oCalcula_ = New FORMULAS.CLS_ALDEVIA
                        Case "SELTERA"
                            oCalcula_ = New FORMULAS.CLS_SELTERA
                        Case "IXRALIO"
                            oCalcula_ = New FORMULAS.CLS_IXRALIO
                        Case "SOLRADOR"
                            oCalcula_ = New FORMULAS.CLS_SOLRADOR
                        Case "ALMEVEL"
                            oCalcula_ = New FORMULAS.CLS_ALMEVEL
                        Case "CRYSTAL"
                            oCalcula_ = New FORMULAS.CLS_CRYSTAL
                        Case "CRYSTAL_CIS"
                            oCalcula_ = New FORMULAS.CLS_CRYSTAL_CIS
                        Case "CALDENOR"
                            oCalcula_ = New FORMULAS.CLS_CALDENOR
                        Case "RENBERO"
                            oCalcula_ = New FORMULAS.CLS_RENBERO
                        Case "CRYSTAL_MOS"
                            oCalcula_ = New FORMULAS.CLS_CRYSTAL_MOS
                        Case "CRYSTAL_NAR"
                            oCalcula_ = New FORMULAS.CLS_CRYSTAL_NAR
                        Case "IXNOMEX"
                            oCalcula_ = New FORMULAS.CLS_IXNOMEX
                        Case "GALMETOR"
                            oCalcula_ = New FORMULAS.CLS_GALMETOR
                        Case "CRYSTAL_SELMERO"
                            oCalcula_ = New FORMULAS.CLS_CRYSTAL_SELMERO
                        Case "CRYSTAL_SFO"
                            oCalcula_ = New FORMULAS.CLS_CRYSTAL_SFO
                        Case "CRYSTAL_LANRANIA"
                            oCalcula_ = New FORMULAS.CLS_CRYSTAL_LANRANIA
                        Case "CRYSTAL_VTA"
                            oCalcula_ = New FORMULAS.CLS_CRYSTAL_VTA
                        Case "CRYSTAL_B2B"
                            oCalcula_ = New FORMULAS.CLS_CRYSTAL_B2B
                        Case "DRATEREL"
                            oCalcula_ = New FORMULAS.CLS_DRATEREL
                        Case "CRYSTAL_SHAM"
                            oCalcula_ = New FORMULAS.CLS_CRYSTAL_SHAM
                        Case "CRYSTAL_BELVOTRA"
                            oCalcula_ = New FORMULAS.CLS_CRYSTAL_BELVOTRA
                        Case "TORRELIX"
                            oCalcula_ = New FORMULAS.CLS_TORRELIX
                        Case "CRYSTAL_SYMERIO"
                            oCalcula_ = New FORMULAS.CLS_CRYSTAL_SYMERIO
                        Case "LORROREN"
                            oCalcula_ = New FORMULAS.CLS_LORROREN
                        Case "ELLAVO"
                            oCalcula_ = New FORMULAS.CLS_ELLAVO
                        Case "VALVOVIA"
                            oCalcula_ = New FORMULAS.CLS_VALVOVIA
                        Case "VELNOTRO"
                            oCalcula_ = New FORMULAS.CLS_VELNOTRO
                        Case "NOMINABASE"
                            oCalcula_ = New FORMULAS.CLS_NOMINA_BASE
                        Case "NOMINABASESQL"
                            oCalcula_ = New FORMULAS.CLS_NOMINA_BASE_SQL
                        Case "ZENROZO"
                            oCalcula_ = New FORMULAS.CLS_ZENROZO
                        Case "PRIRERA"
                            oCalcula_ = New FORMULAS.CLS_PRIRERA
                        Case "BRIDANIA"
                            oCalcula_ = New FORMULAS.CLS_BRIDANIA
                        Case "DISENO"
                            oCalcula_ = New FORMULAS.CLS_DISENO
                        Case "DISENOS"
                            oCalcula_ = New FORMULAS.CLS_DISENOS
                        Case "CYVEVIK"
                            oCalcula_ = New FORMULAS.CLS_CYVEVIK
                    End Select
                    If oCalcula_ Is Nothing Then Continue For

                    ' Resets the label to the plain employee message once a formula object exists.
                    ' SetVariablesDeEntorno is then called again for every employee with the same
                    ' period.
                    lProceso.Text = "Realizando cálculo (" & Trabajador.Clave.Trim & ")"
                    System.Windows.Forms.Application.DoEvents()
                    'Carga Variables globales
                    MOD_GLOBAL.SetVariablesDeEntorno(Tempo_periodo)


                    ' These four loads run after the environment variables are set and use the
                    ' untrimmed Trabajador.Clave, unlike the trimmed keys passed to EmpCalc and
                    ' the parameter load. All four collections go to the formula object in a
                    ' single call.
                    Dim Tempo_conceptos As CLS_COLLECTION_CONCEPTOS = CLS_CONCEPTO.GetTrabajadorConceptosToCalculo(Trabajador.Clave)
                    Dim Tempo_anuales As CLS_COLLECTION_CONCEPTOS = CLS_CONCEPTO.GetTrabajadorAnualesToCalculo(Trabajador.Clave)
                    Dim Tempo_horas_extras As CLS_TIEMPoEXTRA_COLLECTION = CLS_TIEMPoEXTRA.GetTrabajadorTiempoExtraToCalculo(Trabajador.Clave)
                    Dim Tempo_saldos As CLS_SALDOS_COLLECTION = CLS_SALDOS.GetTrabajadorSaldosToCalculo(Trabajador.Clave)

                    ' Any exception raised here or in the loads leaves the loop for the outer
                    ' Catch. The remaining employees are then not processed, and the status update
                    ' and backup after the loop are not run either.
                    oCalcula_.ProcesarCalculoNomina(Trabajador, Tempo_periodo, Tempo_conceptos, Tempo_saldos, Tempo_horas_extras, Tempo_anuales)

                    '' Grabar conceptos calculados y tiempo extra
                    Tempo_conceptos.Update(CveEmpresa.Trim, CStr(Tempo_periodo.TipoNomina))

                    'Limpiar memoria
                    Tempo_conceptos.Clear()
                    ' Tempo_conceptos is cleared right after Update has saved it and without a
                    ' Nothing check. The other three collections are cleared only when their
                    ' loaders returned an object.
                    If Not Tempo_anuales Is Nothing Then Tempo_anuales.Clear()
                    If Not Tempo_horas_extras Is Nothing Then Tempo_horas_extras.Clear()
                    If Not Tempo_saldos Is Nothing Then Tempo_saldos.Clear()

                Next
                ''Actualiza estado de Trabajadores calculados
                Dim ConceptoClass As New CLS_CONCEPTO
                ' Runs once, after every employee has been processed. It uses the global
                ' g_PERIODO_ACTUAL rather than the Periodo argument, so both must refer to the
                ' same period for the status to match the run just calculated.
                ConceptoClass.ActualizaEstadoCalculado("", g_PERIODO_ACTUAL.Trim, "G", CveEmpresa.Trim)

                ''Respaldos
                lProceso.Text = "Respaldando calculo ..."
                ' An extra step after the loop. A WinForms ProgressBar keeps Value within Maximum
                ' on PerformStep, so this step cannot push the bar past its range even when the
                ' loop already filled it.
                pBar.PerformStep()
                System.Windows.Forms.Application.DoEvents()

                ' The backup is keyed only by payroll type and trimmed company, with no employee
                ' or period key passed.
                Dim iRespaldo As Boolean = ExecutaRespaldoTablasNomina_(CStr(Tempo_periodo.TipoNomina), CveEmpresa.Trim)

                lProceso.Text = "Generando Reporte ...."
                ' Value is set to 0 before Maximum drops to 0, so the bar ends empty with a zero
                ' range.
                pBar.Value = 0
                pBar.Maximum = 0
                System.Windows.Forms.Application.DoEvents()

            End If

        Catch ex As Exception
            ' Catches anything from the loop, the status update or the backup and prefixes the
            ' message with the class and method name. Nothing is rethrown, so the call itself
            ' gives the caller no sign that the run stopped part way.
            MessageBox.Show("CLS_CALCULO.CalculoNomina : " & ex.Message)
        End Try
    End Function


End Class
End Namespace
