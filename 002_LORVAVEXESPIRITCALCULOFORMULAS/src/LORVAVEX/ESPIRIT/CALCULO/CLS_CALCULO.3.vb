' Runs one calculation pass over a set of workers, using a formula class chosen per worker, and
' saves the resulting concepts. For each worker it calls EmpCalc, loads four per-worker
' collections (concepts, annual concepts, overtime, balances) and the worker's parameters for the
' period's fiscal year. It then creates the formula object named by the parameters' form key and
' calls one of two methods on it. It writes the concepts back and clears all four collections.
' After the loop, one backup call covers the whole payroll type, while a label and progress bar
' report progress throughout.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Namespace Global.LORVAVEX.ESPIRIT.CALCULO
Partial Public Class CLS_CALCULO

    'Calcula Todas las Nominas de Aguinaldo
    Public Shared Function CalculoAguinaldo(ByVal Trabajadores As CLS_COLLECTION_TRABAJADORES, ByVal Periodo As CLS_PERIODO, ByVal lProceso As Label, ByVal pBar As ProgressBar, ByVal CveEmpresa As String)
        ' One Try wraps the loop and the backup. An exception for any worker ends the run: workers
        ' already saved stay written, later workers are not processed, and the backup does not
        ' run.
        Try
            Dim mPeriodo As CLS_PERIODO = Periodo
            Dim mTrabajadores As CLS_COLLECTION_TRABAJADORES = Trabajadores
            Dim _Ok As Boolean
            Dim mConceptos As CLS_COLLECTION_CONCEPTOS
            Dim mTiemposExtra As CLS_TIEMPoEXTRA_COLLECTION
            Dim mConceptosAnual As CLS_COLLECTION_CONCEPTOS
            Dim mSaldos As CLS_SALDOS_COLLECTION
            Dim Trabajador As CLS_TRABAJADORc
            ' The bar is sized to one step per worker. PerformStep advances by the bar's Step, and
            ' values past Maximum are held at Maximum, so the extra step after the loop cannot
            ' overflow it.
            pBar.Value = 0
            pBar.Maximum = mTrabajadores.Count
            ' DoEvents lets the label and bar repaint while this long loop keeps the UI thread
            ' busy.
            Application.DoEvents()
            Dim o As Object
            For Each Trabajador In mTrabajadores
                lProceso.Text = "Realizando cálculo (" & Trabajador.Clave.Trim & ")"
                pBar.PerformStep()
                Application.DoEvents()
                ' Runs first for each worker, before the four loads, with company, payroll type,
                ' period and worker keys trimmed.
                CLS_TRABAJADORc.EmpCalc(CveEmpresa.Trim, Periodo.TipoNomina.ToString.Trim, Periodo.Clave.Trim, Trabajador.Clave.Trim, 1)
                ' These four lookups pass Trabajador.Clave as stored, not trimmed. They give the
                ' inputs handed to the formula object and are saved or cleared at the end of the
                ' iteration.
                mConceptos = CLS_CONCEPTO.GetTrabajadorConceptosToCalculo(Trabajador.Clave)
                mConceptosAnual = CLS_CONCEPTO.GetTrabajadorAnualesToCalculo(Trabajador.Clave)
                mTiemposExtra = CLS_TIEMPoEXTRA.GetTrabajadorTiempoExtraToCalculo(Trabajador.Clave)
                mSaldos = CLS_SALDOS.GetTrabajadorSaldosToCalculo(Trabajador.Clave)

                ' Fills the shared gPARAMS02 for this worker and fiscal year. The Select below
                ' reads ClaveFormulario from it, so this load must come before the Select.
                ' Different workers can therefore get different formula classes within one run.
                gPARAMS02.LoadParametrosByTrabajadorByEjercicio(Trabajador.Clave.Trim, mPeriodo.Ejercicio)

                ' The key is upper-cased and trimmed, so case and surrounding spaces do not
                ' matter. An unmatched key skips the employee, so no employee is calculated
                ' with another key's formula object.
                Select Case gPARAMS02.ClaveFormulario.ToUpper.Trim
                    ' Each matching case creates a fresh instance per worker. Keys and class names
                    ' do not always match, e.g. "ALLE" creates CLS_WELDETEC and "DELPHI" creates
                    ' CLS_NORBEREX, so search by key rather than class name.
                    Case "GFX"
                        Dim obj As New FORMULAS.CLS_FLAMENCO
                        o = obj
                    Case "BRAREMEX"
                        Dim obj As New FORMULAS.CLS_WELREVO
                        o = obj
                    Case "PAL"
                        Dim obj As New FORMULAS.CLS_OBBEREN
                        o = obj
                    Case "SYMENIX"
                        Dim obj As New FORMULAS.CLS_SYMENIX
                        o = obj
                    Case "LORVAVEX"
                        Dim obj As New FORMULAS.CLS_LORVAVEX
                        o = obj
                    Case "BRISAVAN"
                        Dim obj As New FORMULAS.CLS_BRISAVAN
                        o = obj
                    Case "HYATTRM"
                        Dim obj As New FORMULAS.CLS_HYATTrm
                        o = obj
                    Case "ALLE"
                        Dim obj As New FORMULAS.CLS_WELDETEC
                        o = obj
                    Case "ROYAL"
                        Dim obj As New FORMULAS.CLS_ROYAL
                        o = obj
                    Case "DALVOBEX"
                        Dim obj As New FORMULAS.CLS_DALVOBEX
                        o = obj
                    Case "VELNENEX"
                        Dim obj As New FORMULAS.CLS_VELNENEX
                        o = obj
                    Case "MELVIZO"
                        Dim obj As New FORMULAS.CLS_MELVIZO
                        o = obj
                    Case "LORVEZA"
                        Dim obj As New FORMULAS.CLS_LORVEZA
                        o = obj
                    Case "LORVADEX"
                        Dim obj As New FORMULAS.CLS_LORVADEX
                        o = obj
                    Case "GARDAZO"
                        Dim obj As New FORMULAS.CLS_GARDAZO
                        o = obj
                    Case "DELPHI"
                        Dim obj As New FORMULAS.CLS_NORBEREX
                        o = obj
                    Case "RALMEDOR"
                        Dim obj As New FORMULAS.CLS_RALMEDOR
                        o = obj
                    Case "PELDADOR"
                        Dim obj As New FORMULAS.CLS_PELDADOR
                        o = obj
                    Case "REEF"
                        Dim obj As New FORMULAS.CLS_REEF
                        o = obj
                    Case "SOLVER"
                        Dim obj As New FORMULAS.CLS_SOLVER
                        o = obj
                    Case "MELRIVAN"
                        Dim obj As New FORMULAS.CLS_MELRIVAN
                        o = obj
                    Case "WELNOMEX"
                        Dim obj As New FORMULAS.CLS_WELNOMEX
                        o = obj
                    Case "ZENRANOR"
                        Dim obj As New FORMULAS.CLS_ZENRANOR
                        o = obj
                    Case "RSA"
                        Dim obj As New FORMULAS.CLS_RSA
                        o = obj
                    Case "BAHIA"
                        Dim obj As New FORMULAS.CLS_BAHIA
                        o = obj
                    Case "IXBEFEN"
                        Dim obj As New FORMULAS.CLS_IXBEFEN
                        o = obj
                    Case "VALMEVEL"
                        Dim obj As New FORMULAS.CLS_VALMEVEL
                        o = obj
                    Case "WELMEDEX"
                        Dim obj As New FORMULAS.CLS_WELMEDEX
                        o = obj
                    Case "DRYCLEAN"
                        Dim obj As New FORMULAS.CLS_DRYCLEAN
                        o = obj
                    Case "VALRERO"
                        Dim obj As New FORMULAS.CLS_VALRERO
                        o = obj
                    Case "TORVAVEX"
                        Dim obj As New FORMULAS.CLS_TORVAVEX
                        o = obj
                    Case "JALDETRO"
                        Dim obj As New FORMULAS.CLS_JALDETRO
                        o = obj
                    Case "TELVEDEX"
                        Dim obj As New FORMULAS.CLS_TELVEDEX
                        o = obj
                    Case "GARDARIO"
                        Dim obj As New FORMULAS.CLS_GARDARIO
                        o = obj
                    Case "SYVILIA"
                        Dim obj As New FORMULAS.CLS_SYVILIA
                        o = obj
                    Case "FENDAZO"
                        Dim obj As New FORMULAS.CLS_FENDAZO
                        o = obj
                    Case "TELBEREN"
                        Dim obj As New FORMULAS.CLS_TELBEREN
                        o = obj
                    Case "JALSARA"
                        Dim obj As New FORMULAS.CLS_JALSARA
                        o = obj
                    Case "TALVIVEL"
                        Dim obj As New FORMULAS.CLS_TALVIVEL
                        o = obj
                    Case "LORVINOR"
                        Dim obj As New FORMULAS.CLS_LORVINOR
                        o = obj
                    Case "RESIDENCIAL"
                        Dim obj As New FORMULAS.CLS_RESIDENCIAL
                        o = obj
                    Case "ALDEVIA"
                        Dim obj As New FORMULAS.CLS_ALDEVIA
                        o = obj
                    Case "SELTERA"
                        Dim obj As New FORMULAS.CLS_SELTERA
                        o = obj
                    Case "IXRALIO"
                        Dim obj As New FORMULAS.CLS_IXRALIO
                        o = obj
                    Case "SOLRADOR"
                        Dim obj As New FORMULAS.CLS_SOLRADOR
                        o = obj

                    Case "ALMEVEL"
                        Dim obj As New FORMULAS.CLS_ALMEVEL
                        o = obj

                    Case "CRYSTAL"
                        Dim obj As New FORMULAS.CLS_CRYSTAL
                        o = obj
                    Case "CRYSTAL_CIS"
                        Dim obj As New FORMULAS.CLS_CRYSTAL_CIS
                        o = obj
                    Case "CALDENOR"
                        Dim obj As New FORMULAS.CLS_CALDENOR
                        o = obj
                    Case "RENBERO"
                        Dim obj As New FORMULAS.CLS_RENBERO
                        o = obj
                    Case "CRYSTAL_MOS"
                        Dim obj As New FORMULAS.CLS_CRYSTAL_MOS
                        o = obj
                    Case "CRYSTAL_NAR"
                        Dim obj As New FORMULAS.CLS_CRYSTAL_NAR
                        o = obj
                    Case "IXNOMEX"
                        Dim obj As New FORMULAS.CLS_IXNOMEX
                        o = obj
                    Case "GALMETOR"
                        Dim obj As New FORMULAS.CLS_GALMETOR
                        o = obj
                    Case "CRYSTAL_SELMERO"
                        Dim obj As New FORMULAS.CLS_CRYSTAL_SELMERO
                        o = obj
                    Case "CRYSTAL_SFO"
                        Dim obj As New FORMULAS.CLS_CRYSTAL_SFO
                        o = obj
                    Case "CRYSTAL_LANRANIA"
                        Dim obj As New FORMULAS.CLS_CRYSTAL_LANRANIA
                        o = obj
                    Case "CRYSTAL_VTA"
                        Dim obj As New FORMULAS.CLS_CRYSTAL_VTA
                        o = obj
                    Case "CRYSTAL_B2B"
                        Dim obj As New FORMULAS.CLS_CRYSTAL_B2B
                        o = obj
                    Case "DRATEREL"
                        Dim obj As New FORMULAS.CLS_DRATEREL
                        o = obj
                    Case "CRYSTAL_SHAM"
                        Dim obj As New FORMULAS.CLS_CRYSTAL_SHAM
                        o = obj
                    Case "CRYSTAL_BELVOTRA"
                        Dim obj As New FORMULAS.CLS_CRYSTAL_BELVOTRA
                        o = obj
                    Case "TORRELIX"
                        Dim obj As New FORMULAS.CLS_TORRELIX
                        o = obj
                    Case "CRYSTAL_SYMERIO"
                        Dim obj As New FORMULAS.CLS_CRYSTAL_SYMERIO
                        o = obj
                    Case "LORROREN"
                        Dim obj As New FORMULAS.CLS_LORROREN
                        o = obj

                    Case "ELLAVO"
                        Dim obj As New FORMULAS.CLS_ELLAVO
                        o = obj

                    Case "VALVOVIA"
                        Dim obj As New FORMULAS.CLS_VALVOVIA
                        o = obj

                    Case "VELNOTRO"
                        Dim obj As New FORMULAS.CLS_VELNOTRO
                        o = obj
                    ' "NOMINABASE" and "NOMINABASESQL" are separate keys with separate classes. A
                    ' prefix does not select the first one.
                    Case "NOMINABASE"
                        Dim obj As New FORMULAS.CLS_NOMINA_BASE
                        o = obj
                    Case "NOMINABASESQL"
                        Dim obj As New FORMULAS.CLS_NOMINA_BASE_SQL
                        o = obj
                    Case "ZENROZO"
                        Dim obj As New FORMULAS.CLS_ZENROZO
                        o = obj
                    Case "PRIRERA"
                        Dim obj As New FORMULAS.CLS_PRIRERA
                        o = obj
                    Case "BRIDANIA"
                        Dim obj As New FORMULAS.CLS_BRIDANIA
                        o = obj
                    Case "DISENO"
                        Dim obj As New FORMULAS.CLS_DISENO
                        o = obj
                    Case "DISENOS"
                        Dim obj As New FORMULAS.CLS_DISENOS
                        o = obj
                    Case "CYVEVIK"
                        Dim obj As New FORMULAS.CLS_CYVEVIK
                        o = obj
                    ' A skipped worker has already advanced the progress bar. Its loaded
                    ' collections are neither saved nor cleared here and are replaced by the next
                    ' worker's loads.
                    Case Else
                        Continue For
                End Select
                ' The worker's CalcularNomina flag chooses the path. When it is set, the full
                ' calculation receives all six inputs. Otherwise c_NO_CALCULADO_INCAPACITADO
                ' receives only the worker, period and concepts, so overtime, balances and annual
                ' concepts are ignored for that worker.
                If Trabajador.CalcularNomina Then
                    o.ProcesarCalculoAguinaldo(Trabajador, mPeriodo, mConceptos, mSaldos, mTiemposExtra, mConceptosAnual)
                Else
                    o.c_NO_CALCULADO_INCAPACITADO(Trabajador, mPeriodo, mConceptos)
                End If

                ' Saves the concepts for this company and payroll type whichever branch ran. It
                ' must come before Clear, or nothing would be written. Unlike the other three
                ' collections, mConceptos is not tested for Nothing, so a Nothing here raises an
                ' exception and ends the run.
                mConceptos.Update(CveEmpresa.Trim, mPeriodo.TipoNomina)
                mConceptos.Clear()
                ' The Nothing checks let the annual, overtime and balance loaders return no
                ' collection without failing. Clearing empties each collection before the next
                ' worker's loads replace it.
                If Not mConceptosAnual Is Nothing Then
                    mConceptosAnual.Clear()
                End If
                If Not mTiemposExtra Is Nothing Then
                    mTiemposExtra.Clear()
                End If
                If Not mSaldos Is Nothing Then
                    mSaldos.Clear()
                End If
            Next

            ' One more step after the loop, before the backup.
            lProceso.Text = "Respaldando calculo ..."
            pBar.PerformStep()
            Application.DoEvents()

            ' Runs once, after every worker, for the whole payroll type and company. It is reached
            ' only if the loop finished without an exception.
            _Ok = ExecutaRespaldoTablasNomina_(mPeriodo.TipoNomina, CveEmpresa.Trim)
            ' Empties the bar by setting Value and then Maximum to zero. The label announces the
            ' next stage, which is not run in this method.
            lProceso.Text = "Generando Reporte ...."
            pBar.Value = 0
            pBar.Maximum = 0
            Application.DoEvents()
        Catch ex As Exception
            ' The error is shown to the user with this method's name as prefix and is not
            ' rethrown. The caller receives no result value, so a failure is visible only through
            ' this message box.
            MessageBox.Show("CLS_CALCULO.CalculoAguinaldo : " & ex.Message)
        End Try
    End Function
End Class
End Namespace
