' Runs the profit-sharing (PTU) calculation for every worker in a collection on the UI thread,
' updating a label and progress bar and pumping the message loop between steps. For each worker it
' calls EmpCalc and loads that worker's concepts, annual concepts, overtime classes and balances.
' It then loads the worker's yearly parameters, picks a formula class from their form key and
' calls it late-bound. Afterwards it persists and clears the collections. When all workers are
' done it runs one table backup for the payroll type. Exceptions are shown in a message box and
' are not rethrown.
Option Strict Off
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Windows.Forms
Namespace Global.LORVAVEX.ESPIRIT.CALCULO
Partial Public Class CLS_CALCULO

#Region "PTU"
    ''' <summary>
    ''' No return type is declared and no result is assigned, so callers always receive Nothing. All
    ''' the work happens through side effects on the database collections and the passed-in
    ''' controls.
    ''' </summary>
    Public Shared Function CalculoPTU(ByVal Trabajadores As CLS_COLLECTION_TRABAJADORES, ByVal Periodo As CLS_PERIODO, ByVal lProceso As Label, ByVal pBar As ProgressBar, ByVal CveEmpresa As String)
        ' One Try wraps the whole run, so an exception for any worker stops the remaining workers
        ' and skips the backup. Workers processed before the failure have already had Update
        ' called.
        Try
            lProceso.Text = "Inicia Calculo PTU ..."
            ' The loop runs on the UI thread, so DoEvents is what lets the label and progress bar
            ' repaint between the long-running steps.
            System.Windows.Forms.Application.DoEvents()
            Dim mPeriodo As CLS_PERIODO
            mPeriodo = Periodo
            Dim oTrabajadores As CLS_COLLECTION_TRABAJADORES
            oTrabajadores = Trabajadores
            ' Typed as Object so the formula classes need not share a base type. With Option
            ' Strict Off, the calls to ProcesarCalculoPTU and c_NO_CALCULADO_INCAPACITADO are
            ' bound at run time. A chosen class lacking either method throws
            ' MissingMemberException, which the outer Catch reports.
            Dim CalculoNomina As Object
            pBar.Value = 0
            ' Maximum equals the worker count. PerformStep is called once per worker and once more
            ' before the backup, and the bar clamps Value at Maximum.
            pBar.Maximum = oTrabajadores.Count
            System.Windows.Forms.Application.DoEvents()

            lProceso.Text = "Ceros ..."
            System.Windows.Forms.Application.DoEvents()
            For Each item As CLS_TRABAJADORc In oTrabajadores
                lProceso.Text = "Realizando cálculo (" & item.Clave.Trim & ")"
                pBar.PerformStep()
                System.Windows.Forms.Application.DoEvents()
                ' EmpCalc runs before the formula lookup, so it is called even for workers whose
                ' form key is later skipped by Case Else. A Nothing CveEmpresa or period key would
                ' throw here on Trim.
                CLS_TRABAJADORc.EmpCalc(CveEmpresa.Trim, Periodo.TipoNomina.ToString.Trim, Periodo.Clave.Trim, item.Clave.Trim, 1)

                Dim ColConceptos As CLS_COLLECTION_CONCEPTOS
                Dim ColConceptosAnuales As CLS_COLLECTION_CONCEPTOS
                Dim ColClases As CLS_TIEMPoEXTRA_COLLECTION
                Dim ColSaldos As CLS_SALDOS_COLLECTION
                ' All four collections are fetched before the formula is known. For a skipped
                ' worker they are loaded but never updated or cleared.
                ColConceptos = CLS_CONCEPTO.GetTrabajadorConceptosToCalculo(item.Clave)
                ColConceptosAnuales = CLS_CONCEPTO.GetTrabajadorAnualesToCalculo(item.Clave)
                ColClases = CLS_TIEMPoEXTRA.GetTrabajadorTiempoExtraToCalculo(item.Clave)
                ColSaldos = CLS_SALDOS.GetTrabajadorSaldosToCalculo(item.Clave)

                ' gPARAMS02 is shared state that is overwritten for each worker and exercise. The
                ' Select below must read ClaveFormulario right after this load, or it would see
                ' the previous worker's form.
                gPARAMS02.LoadParametrosByTrabajadorByEjercicio(item.Clave.Trim, mPeriodo.Ejercicio)
                ' Upper-casing and trimming make a key such as " crystal_cis " match
                ' "CRYSTAL_CIS". Keys do not always mirror class names: "GFX" builds CLS_FLAMENCO
                ' and "DELPHI" builds CLS_NORBEREX. A new formula class is only reachable once a
                ' Case is added here.
                Select Case (gPARAMS02.ClaveFormulario.ToUpper.Trim)
                    Case "GFX"
                        CalculoNomina = New FORMULAS.CLS_FLAMENCO
                    Case "BRAREMEX"
                        CalculoNomina = New FORMULAS.CLS_WELREVO
                    Case "PAL"
                        CalculoNomina = New FORMULAS.CLS_OBBEREN
                    Case "SYMENIX"
                        CalculoNomina = New FORMULAS.CLS_SYMENIX
                    Case "LORVAVEX"
                        CalculoNomina = New FORMULAS.CLS_LORVAVEX
                    Case "BRISAVAN"
                        CalculoNomina = New FORMULAS.CLS_BRISAVAN
                    Case "HYATTRM"
                        CalculoNomina = New FORMULAS.CLS_HYATTrm
                    Case "ALLE"
                        CalculoNomina = New FORMULAS.CLS_WELDETEC
                    Case "ROYAL"
                        CalculoNomina = New FORMULAS.CLS_ROYAL
                    Case "DALVOBEX"
                        CalculoNomina = New FORMULAS.CLS_DALVOBEX
                    Case "VELNENEX"
                        CalculoNomina = New FORMULAS.CLS_VELNENEX
                    Case "MELVIZO"
                        CalculoNomina = New FORMULAS.CLS_MELVIZO
                    Case "LORVEZA"
                        CalculoNomina = New FORMULAS.CLS_LORVEZA
                    Case "LORVADEX"
                        CalculoNomina = New FORMULAS.CLS_LORVADEX
                    Case "GARDAZO"
                        CalculoNomina = New FORMULAS.CLS_GARDAZO
                    Case "DELPHI"
                        CalculoNomina = New FORMULAS.CLS_NORBEREX
                    Case "RALMEDOR"
                        CalculoNomina = New FORMULAS.CLS_RALMEDOR
                    Case "PELDADOR"
                        CalculoNomina = New FORMULAS.CLS_PELDADOR
                    Case "REEF"
                        CalculoNomina = New FORMULAS.CLS_REEF
                    Case "SOLVER"
                        CalculoNomina = New FORMULAS.CLS_SOLVER
                    Case "MELRIVAN"
                        CalculoNomina = New FORMULAS.CLS_MELRIVAN
                    Case "WELNOMEX"
                        CalculoNomina = New FORMULAS.CLS_WELNOMEX
                    Case "ZENRANOR"
                        CalculoNomina = New FORMULAS.CLS_ZENRANOR
                    Case "RSA"
                        CalculoNomina = New FORMULAS.CLS_RSA
                    Case "BAHIA"
                        CalculoNomina = New FORMULAS.CLS_BAHIA
                    Case "IXBEFEN"
                        CalculoNomina = New FORMULAS.CLS_IXBEFEN
                    Case "VALMEVEL"
                        CalculoNomina = New FORMULAS.CLS_VALMEVEL
                    Case "WELMEDEX"
                        CalculoNomina = New FORMULAS.CLS_WELMEDEX
                    Case "DRYCLEAN"
                        CalculoNomina = New FORMULAS.CLS_DRYCLEAN
                    Case "VALRERO"
                        CalculoNomina = New FORMULAS.CLS_VALRERO
                    Case "TORVAVEX"
                        CalculoNomina = New FORMULAS.CLS_TORVAVEX
                    Case "JALDETRO"
                        CalculoNomina = New FORMULAS.CLS_JALDETRO
                    Case "TELVEDEX"
                        CalculoNomina = New FORMULAS.CLS_TELVEDEX
                    Case "GARDARIO"
                        CalculoNomina = New FORMULAS.CLS_GARDARIO
                    Case "SYVILIA"
                        CalculoNomina = New FORMULAS.CLS_SYVILIA
                    Case "FENDAZO"
                        CalculoNomina = New FORMULAS.CLS_FENDAZO
                    Case "TELBEREN"
                        CalculoNomina = New FORMULAS.CLS_TELBEREN
                    Case "JALSARA"
                        CalculoNomina = New FORMULAS.CLS_JALSARA
                    Case "TALVIVEL"
                        CalculoNomina = New FORMULAS.CLS_TALVIVEL
                    Case "LORVINOR"
                        CalculoNomina = New FORMULAS.CLS_LORVINOR
                    Case "RESIDENCIAL"
                        CalculoNomina = New FORMULAS.CLS_RESIDENCIAL
                    Case "ALDEVIA"
                        CalculoNomina = New FORMULAS.CLS_ALDEVIA
                    Case "SELTERA"
                        CalculoNomina = New FORMULAS.CLS_SELTERA
                    Case "IXRALIO"
                        CalculoNomina = New FORMULAS.CLS_IXRALIO
                    Case "SOLRADOR"
                        CalculoNomina = New FORMULAS.CLS_SOLRADOR
                    Case "ALMEVEL"
                        CalculoNomina = New FORMULAS.CLS_ALMEVEL
                    Case "CRYSTAL"
                        CalculoNomina = New FORMULAS.CLS_CRYSTAL
                    Case "CRYSTAL_CIS"
                        CalculoNomina = New FORMULAS.CLS_CRYSTAL_CIS
                    Case "CALDENOR"
                        CalculoNomina = New FORMULAS.CLS_CALDENOR
                    Case "RENBERO"
                        CalculoNomina = New FORMULAS.CLS_RENBERO
                    Case "CRYSTAL_MOS"
                        CalculoNomina = New FORMULAS.CLS_CRYSTAL_MOS
                    Case "CRYSTAL_NAR"
                        CalculoNomina = New FORMULAS.CLS_CRYSTAL_NAR
                    Case "IXNOMEX"
                        CalculoNomina = New FORMULAS.CLS_IXNOMEX
                    Case "GALMETOR"
                        CalculoNomina = New FORMULAS.CLS_GALMETOR
                    Case "CRYSTAL_SELMERO"
                        CalculoNomina = New FORMULAS.CLS_CRYSTAL_SELMERO
                    Case "CRYSTAL_SFO"
                        CalculoNomina = New FORMULAS.CLS_CRYSTAL_SFO
                    Case "CRYSTAL_LANRANIA"
                        CalculoNomina = New FORMULAS.CLS_CRYSTAL_LANRANIA
                    Case "CRYSTAL_VTA"
                        CalculoNomina = New FORMULAS.CLS_CRYSTAL_VTA
                    Case "CRYSTAL_B2B"
                        CalculoNomina = New FORMULAS.CLS_CRYSTAL_B2B
                    Case "DRATEREL"
                        CalculoNomina = New FORMULAS.CLS_DRATEREL
                    Case "CRYSTAL_SHAM"
                        CalculoNomina = New FORMULAS.CLS_CRYSTAL_SHAM
                    Case "CRYSTAL_BELVOTRA"
                        CalculoNomina = New FORMULAS.CLS_CRYSTAL_BELVOTRA
                    Case "TORRELIX"
                        CalculoNomina = New FORMULAS.CLS_TORRELIX
                    Case "CRYSTAL_SYMERIO"
                        CalculoNomina = New FORMULAS.CLS_CRYSTAL_SYMERIO
                    Case "LORROREN"
                        CalculoNomina = New FORMULAS.CLS_LORROREN
                    Case "ELLAVO"
                        CalculoNomina = New FORMULAS.CLS_ELLAVO
                    Case "VALVOVIA"
                        CalculoNomina = New FORMULAS.CLS_VALVOVIA
                    Case "VELNOTRO"
                        CalculoNomina = New FORMULAS.CLS_VELNOTRO
                    Case "NOMINABASE"
                        CalculoNomina = New FORMULAS.CLS_NOMINA_BASE
                    Case "NOMINABASESQL"
                        CalculoNomina = New FORMULAS.CLS_NOMINA_BASE_SQL
                    Case "ZENROZO"
                        CalculoNomina = New FORMULAS.CLS_ZENROZO
                    Case "PRIRERA"
                        CalculoNomina = New FORMULAS.CLS_PRIRERA
                    Case "BRIDANIA"
                        CalculoNomina = New FORMULAS.CLS_BRIDANIA
                    Case "DISENO"
                        CalculoNomina = New FORMULAS.CLS_DISENO
                    Case "DISENOS"
                        CalculoNomina = New FORMULAS.CLS_DISENOS
                    Case "CYVEVIK"
                        CalculoNomina = New FORMULAS.CLS_CYVEVIK
                    ' An unrecognised or empty form key skips the rest of this worker's iteration.
                    ' There is no calculation, no Update and no Clear, although the progress bar
                    ' has already advanced.
                    Case Else
                        Continue For
                End Select

                ' VB's Or evaluates both operands. The full PTU calculation runs when the worker
                ' is flagged for calculation or the period is a PTU period. For example,
                ' CalcularNomina False with IsPtu True still calls ProcesarCalculoPTU. Only when
                ' both are False does the worker go through c_NO_CALCULADO_INCAPACITADO, which
                ' receives just the concepts.
                If item.CalcularNomina Or mPeriodo.IsPtu Then
                    CalculoNomina.ProcesarCalculoPTU(item, mPeriodo, ColConceptos, ColSaldos, ColClases, ColConceptosAnuales)
                Else
                    CalculoNomina.c_NO_CALCULADO_INCAPACITADO(item, mPeriodo, ColConceptos)
                End If
                ' Update runs after either branch, so concept results are persisted for calculated
                ' and non-calculated workers alike. Unlike the three collections below,
                ' ColConceptos is not checked for Nothing first.
                ColConceptos.Update(CveEmpresa.Trim, mPeriodo.TipoNomina)
                ' Clearing releases this worker's data before the next iteration reloads fresh
                ' collections. The annual, overtime and balance collections are guarded because
                ' their loaders may return Nothing.
                ColConceptos.Clear()
                If Not ColConceptosAnuales Is Nothing Then ColConceptosAnuales.Clear()
                If Not ColClases Is Nothing Then ColClases.Clear()
                If Not ColSaldos Is Nothing Then ColSaldos.Clear()

            Next
            lProceso.Text = "Respaldando calculo ..."
            ' This extra step marks the move from per-worker calculation to the backup phase.
            pBar.PerformStep()
            System.Windows.Forms.Application.DoEvents()

            Dim RespaldoTablas As Boolean
            ' The backup runs once, after every worker, keyed by the period's payroll type and the
            ' trimmed company key.
            RespaldoTablas = ExecutaRespaldoTablasNomina_(mPeriodo.TipoNomina, CveEmpresa.Trim)
            lProceso.Text = "Generando Reporte ...."
            ' Value is reset before Maximum is set to 0, leaving the bar empty once the run ends.
            pBar.Value = 0
            pBar.Maximum = 0
            System.Windows.Forms.Application.DoEvents()

        Catch ex As Exception
            ' The message is prefixed with the class and method name. Because the exception is
            ' swallowed, the caller cannot tell a failed run from a successful one.
            MessageBox.Show("CLS_CALCULO.CalculoPTU : " & ex.Message)
        End Try
    End Function
#End Region

End Class
End Namespace
