' Runs the special-period payroll calculation for a collection of workers while reporting progress
' through a label and a progress bar on the UI thread. For each worker it calls EmpCalc, loads the
' worker's calculation concepts, annual concepts, overtime and balances, loads the worker's
' parameters into the shared gPARAMS02, and picks a formula class from the parameter's form key.
' The chosen object's ProcesarCalculoPeriodoEspecial works on those collections. The calculation
' concepts are then saved for the company and payroll type, and every collection is cleared before
' the next worker. After the loop the payroll tables are backed up, and any exception ends the
' whole run with a message box.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Namespace Global.LORVAVEX.ESPIRIT.CALCULO
Partial Public Class CLS_CALCULO

#Region "CONSTRUCTOR"


#End Region

#Region "PROCESOS DE NOMINA"


    ''' <summary>
    ''' Takes the workers, the period, the progress controls and the company key. The key is trimmed
    ''' before every use, so surrounding spaces in CveEmpresa do no harm.
    ''' </summary>
    Public Shared Function CalculoPeriodoEspecial(ByVal Trabajadores As CLS_COLLECTION_TRABAJADORES, ByVal Periodo As CLS_PERIODO, _
                               ByVal lProceso As System.Windows.Forms.Label, ByVal pBar As System.Windows.Forms.ProgressBar, _
                               ByVal CveEmpresa As String)
        ' One Try covers the whole loop. An exception for any worker stops processing of the
        ' remaining workers, skips the backup and only shows a message.
        Try

            lProceso.Text = "Inicia Calculo Periodo Especial ..."
            ' The loop runs on the UI thread, so DoEvents after each label or bar change is what
            ' lets the form repaint during a long run.
            Application.DoEvents()

            Dim EsRespaldable As Boolean
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Conceptos_AuxCalculo As CLS_COLLECTION_CONCEPTOS
            Dim TiempoxExtras As CLS_TIEMPoEXTRA_COLLECTION
            Dim Periodo_Aux As CLS_PERIODO
            Dim Saldos As CLS_SALDOS_COLLECTION
            Dim Trab As CLS_TRABAJADORc
            Dim Trabajadores_Aux As CLS_COLLECTION_TRABAJADORES

            ' These locals refer to the same period and worker collection that were passed in;
            ' nothing is copied here.
            Periodo_Aux = Periodo
            Trabajadores_Aux = Trabajadores
            pBar.Value = 0
            ' The bar's Maximum is set to the worker count, and the bar is stepped once per worker
            ' inside the loop.
            pBar.Maximum = Trabajadores_Aux.Count
            Application.DoEvents()

            lProceso.Text = "Ceros ..."
            Application.DoEvents()
            For Each Trab In Trabajadores_Aux

                lProceso.Text = "Realizando cálculo (" & Trab.Clave.Trim & ")"
                pBar.PerformStep()
                Application.DoEvents()

                ' This call runs before any data is loaded for the worker, using the trimmed
                ' company, payroll type, period and worker keys.
                CLS_TRABAJADORc.EmpCalc(CveEmpresa.Trim, Periodo.TipoNomina.ToString.Trim, Periodo.Clave.Trim, Trab.Clave.Trim, 1)

                'Obtener datos para formulas
                Conceptos_AuxCalculo = CLS_CONCEPTO.GetTrabajadorConceptosToCalculo(Trab.Clave)
                ' These three loads and the load of calculation concepts above feed the formula
                ' call. Nulls are checked later only for these three, not for the calculation
                ' concepts.
                Conceptos = CLS_CONCEPTO.GetTrabajadorAnualesToCalculo(Trab.Clave)
                TiempoxExtras = CLS_TIEMPoEXTRA.GetTrabajadorTiempoExtraToCalculo(Trab.Clave)
                Saldos = CLS_SALDOS.GetTrabajadorSaldosToCalculo(Trab.Clave)


                ' Late-bound Object, so the formula method is resolved at run time. If the key
                ' matches no Case, this stays Nothing and a worker to be calculated is skipped.
                Dim objFormula As Object = Nothing
                ' This must run before the Select Case, because ClaveFormulario is read from
                ' gPARAMS02 right after it is loaded for this worker and fiscal year. It is shared
                ' state, so each worker overwrites the previous worker's parameters.
                gPARAMS02.LoadParametrosByTrabajadorByEjercicio(Trab.Clave.Trim, Periodo_Aux.Ejercicio)

                ' The key is trimmed and upper-cased, so case and padding don't matter. Each Case
                ' is an exact match, so "CRYSTAL" and "CALDENOR" pick different classes.
                Select Case gPARAMS02.ClaveFormulario.ToUpper.Trim
                    Case "GFX" : objFormula = New CLS_FLAMENCO
                    Case "BRAREMEX" : objFormula = New CLS_WELREVO
                    Case "PAL" : objFormula = New CLS_OBBEREN
                    Case "SYMENIX" : objFormula = New CLS_SYMENIX
                    Case "LORVAVEX" : objFormula = New CLS_LORVAVEX
                    Case "BRISAVAN" : objFormula = New CLS_BRISAVAN
                    Case "HYATTRM" : objFormula = New CLS_HYATTrm
                    Case "ALLE" : objFormula = New CLS_WELDETEC
                    Case "ROYAL" : objFormula = New CLS_ROYAL
                    Case "DALVOBEX" : objFormula = New CLS_DALVOBEX
                    Case "VELNENEX" : objFormula = New CLS_VELNENEX
                    Case "MELVIZO" : objFormula = New CLS_MELVIZO
                    Case "LORVEZA" : objFormula = New CLS_LORVEZA
                    Case "LORVADEX" : objFormula = New CLS_LORVADEX
                    Case "GARDAZO" : objFormula = New CLS_GARDAZO
                    Case "DELPHI" : objFormula = New CLS_NORBEREX
                    Case "RALMEDOR" : objFormula = New CLS_RALMEDOR
                    Case "PELDADOR" : objFormula = New CLS_PELDADOR
                    Case "REEF" : objFormula = New CLS_REEF
                    Case "SOLVER" : objFormula = New CLS_SOLVER
                    Case "MELRIVAN" : objFormula = New CLS_MELRIVAN
                    Case "WELNOMEX" : objFormula = New CLS_WELNOMEX
                    Case "ZENRANOR" : objFormula = New CLS_ZENRANOR
                    Case "RSA" : objFormula = New CLS_RSA
                    Case "BAHIA" : objFormula = New CLS_BAHIA
                    Case "IXBEFEN" : objFormula = New CLS_IXBEFEN
                    Case "VALMEVEL" : objFormula = New CLS_VALMEVEL
                    Case "WELMEDEX" : objFormula = New CLS_WELMEDEX
                    Case "DRYCLEAN" : objFormula = New CLS_DRYCLEAN
                    Case "VALRERO" : objFormula = New CLS_VALRERO
                    Case "TORVAVEX" : objFormula = New CLS_TORVAVEX
                    Case "JALDETRO" : objFormula = New CLS_JALDETRO
                    Case "TELVEDEX" : objFormula = New CLS_TELVEDEX
                    Case "GARDARIO" : objFormula = New CLS_GARDARIO
                    Case "SYVILIA" : objFormula = New CLS_SYVILIA
                    Case "FENDAZO" : objFormula = New CLS_FENDAZO
                    Case "TELBEREN" : objFormula = New CLS_TELBEREN
                    Case "JALSARA" : objFormula = New CLS_JALSARA
                    Case "TALVIVEL" : objFormula = New CLS_TALVIVEL
                    Case "LORVINOR" : objFormula = New CLS_LORVINOR
                    Case "RESIDENCIAL" : objFormula = New CLS_RESIDENCIAL
                    Case "ALDEVIA" : objFormula = New CLS_ALDEVIA
                    Case "SELTERA" : objFormula = New CLS_SELTERA
                    Case "IXRALIO" : objFormula = New CLS_IXRALIO
                    Case "SOLRADOR" : objFormula = New CLS_SOLRADOR
                    Case "ALMEVEL" : objFormula = New CLS_ALMEVEL
                    Case "CRYSTAL" : objFormula = New CLS_CRYSTAL
                    Case "CRYSTAL_CIS" : objFormula = New CLS_CRYSTAL_CIS
                    Case "CALDENOR" : objFormula = New CLS_CALDENOR
                    Case "RENBERO" : objFormula = New CLS_RENBERO
                    Case "CRYSTAL_MOS" : objFormula = New CLS_CRYSTAL_MOS
                    Case "CRYSTAL_NAR" : objFormula = New CLS_CRYSTAL_NAR
                    Case "IXNOMEX" : objFormula = New CLS_IXNOMEX
                    Case "GALMETOR" : objFormula = New CLS_GALMETOR
                    Case "CRYSTAL_SELMERO" : objFormula = New CLS_CRYSTAL_SELMERO
                    Case "CRYSTAL_SFO" : objFormula = New CLS_CRYSTAL_SFO
                    Case "CRYSTAL_LANRANIA" : objFormula = New CLS_CRYSTAL_LANRANIA
                    Case "CRYSTAL_VTA" : objFormula = New CLS_CRYSTAL_VTA
                    Case "CRYSTAL_B2B" : objFormula = New CLS_CRYSTAL_B2B
                    Case "DRATEREL" : objFormula = New CLS_DRATEREL
                    Case "CRYSTAL_SHAM" : objFormula = New CLS_CRYSTAL_SHAM
                    Case "CRYSTAL_BELVOTRA" : objFormula = New CLS_CRYSTAL_BELVOTRA
                    Case "TORRELIX" : objFormula = New CLS_TORRELIX
                    Case "CRYSTAL_SYMERIO" : objFormula = New CLS_CRYSTAL_SYMERIO
                    Case "LORROREN" : objFormula = New CLS_LORROREN
                    Case "ELLAVO" : objFormula = New CLS_ELLAVO
                    Case "VALVOVIA" : objFormula = New CLS_VALVOVIA
                    Case "VELNOTRO" : objFormula = New CLS_VELNOTRO
                    Case "NOMINABASE" : objFormula = New CLS_NOMINA_BASE
                    Case "NOMINABASESQL" : objFormula = New CLS_NOMINA_BASE_SQL
                    Case "ZENROZO" : objFormula = New CLS_ZENROZO
                    Case "PRIRERA" : objFormula = New CLS_PRIRERA
                    Case "BRIDANIA" : objFormula = New CLS_BRIDANIA
                    Case "DISENO" : objFormula = New CLS_DISENO
                    Case "DISENOS" : objFormula = New CLS_DISENOS
                    Case "CYVEVIK" : objFormula = New CLS_CYVEVIK
                    ' Continue For skips the save and the clear steps below. A worker marked for
                    ' calculation with an unknown key therefore leaves nothing saved. A worker not
                    ' marked for calculation falls through, with objFormula still Nothing.
                    Case Else : If Trab.CalcularNomina Then Continue For

                End Select

                ' The call is guarded by CalcularNomina, so a worker not marked for calculation
                ' never reaches the late-bound call even when objFormula is Nothing. If the chosen
                ' class has no matching member, the run-time error is handled by the Catch below.
                If Trab.CalcularNomina Then _
                objFormula.ProcesarCalculoPeriodoEspecial(Trab, Periodo_Aux, Conceptos_AuxCalculo, Saldos, TiempoxExtras, Conceptos)

                ' The save happens for every worker that reaches this point, whether or not a
                ' formula ran, keyed by the trimmed company and the period's payroll type.
                Conceptos_AuxCalculo.Update(CveEmpresa.Trim, Periodo_Aux.TipoNomina)
                Conceptos_AuxCalculo.Clear()

                ' Clearing the collections after each worker keeps one worker's rows from carrying
                ' into the next. The null checks allow the loaders to return Nothing.
                If Not Conceptos Is Nothing Then Conceptos.Clear()
                If Not TiempoxExtras Is Nothing Then TiempoxExtras.Clear()
                If Not Saldos Is Nothing Then Saldos.Clear()

            Next
            lProceso.Text = "Respaldando calculo ..."
            ' This extra step marks the backup phase after all workers have been processed.
            pBar.PerformStep()
            Application.DoEvents()

            ' The backup takes the payroll type converted to text and the trimmed company key.
            EsRespaldable = CLS_CALCULO.ExecutaRespaldoTablasNomina_(CStr(Periodo_Aux.TipoNomina), CveEmpresa.Trim)

            lProceso.Text = "Generando Reporte ...."
            ' Resetting the bar leaves it empty for whatever runs next on the form.
            pBar.Value = 0
            pBar.Maximum = 0
            Application.DoEvents()


        Catch ex As Exception
            ' The message is prefixed with the class and method name so the source of the failure
            ' shows in the dialog.
            MessageBox.Show("CLS_CALCULO.CalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Function


#End Region

End Class
End Namespace
