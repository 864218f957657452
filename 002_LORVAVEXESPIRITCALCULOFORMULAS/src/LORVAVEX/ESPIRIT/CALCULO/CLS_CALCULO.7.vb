' Runs the payroll calculation for a collection of employees in one period and company, handling
' one employee at a time while updating a Windows Forms label and progress bar. For each employee
' it prepares the employee's data and yearly parameters, picks a formula object from the parameter
' key, and loads the employee's concepts, annual items, overtime and balances. It then hands them
' to that object's ProcesarCalculoNomina. After the loop it updates the period's calculated state
' and backs up the payroll tables. Employees share state through globals such as gPARAMS02,
' g_PERIODO_ACTUAL and the environment set by MOD_GLOBAL, so the steps inside the loop must keep
' the order shown.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports CONSOFT.EXE
Imports LORVAVEX.ESPIRIT.FORMULAS

Namespace Global.LORVAVEX.ESPIRIT.CALCULO
Partial Public Class CLS_CALCULO


    ''' <summary>
    ''' The function is Shared and has no return type, so it returns Object, and no path assigns a
    ''' result: callers get Nothing whether it finishes or fails. Failures are shown in message
    ''' boxes instead of being raised to the caller.
    ''' </summary>
    Public Shared Function CalculoRemanente(Trabajadores As CLS_COLLECTION_TRABAJADORES, Periodo As CLS_PERIODO, lProceso As Label, pBar As ProgressBar, CveEmpresa As String)

        Try

            Dim concepto As CLS_CONCEPTO
            Dim conceptosFijos As CLS_COLLECTION_CONCEPTOS
            Dim conceptosCalculo As CLS_COLLECTION_CONCEPTOS
            Dim tiempoExtraTrabajador As CLS_TIEMPoEXTRA_COLLECTION
            Dim periodoActual As CLS_PERIODO
            Dim SaldosTrabajador As CLS_SALDOS_COLLECTION
            ' The variable is typed Object so that ProcesarCalculoNomina is bound at run time.
            ' Every class chosen below must expose that method with parameters that accept the six
            ' arguments passed. Otherwise the call raises a MissingMemberException, which the
            ' outer Catch reports, and the run ends there.
            Dim FormulaDeCalculo As Object
            Dim Trabajador As CLS_TRABAJADORc
            ' errTrabajador is set only by the progress-bar setup below. errCalculo receives the
            ' result of ExecutaRespaldoTablasNomina_ after the loop.
            Dim errTrabajador As Boolean
            Dim errCalculo As Boolean
            Dim Trabajadores_ As CLS_COLLECTION_TRABAJADORES

            periodoActual = Periodo

            Trabajadores_ = Trabajadores

            Try

                errTrabajador = False

                pBar.Value = 0
                ' Reading Count is the step that fails when the collection is Nothing; the inner
                ' Catch then reports that there are no employees, and everything else is skipped.
                ' An empty collection that does exist passes this step, runs no loop iterations,
                ' and still reaches the state update and backup after the loop.
                pBar.Maximum = Trabajadores_.Count

                ' DoEvents lets the form repaint the bar and label, because this loop runs on the
                ' thread that owns those controls and would otherwise hold the window still until
                ' it ends.
                Application.DoEvents()

            Catch ex As Exception

                errTrabajador = True
                MessageBox.Show("No existen trabajadores a calcular")

            End Try

            If Not errTrabajador Then

                ' Each iteration finishes one employee completely (prepare, choose formula, load,
                ' calculate, update, clear) before the next one starts, because the globals filled
                ' inside the loop are overwritten for every employee.
                For Each Trabajador In Trabajadores_

                    lProceso.Text = "Realizando cálculo (" & Trabajador.Clave.Trim & ")"

                    ' The bar advances before the employee is calculated, and by the bar's Step
                    ' rather than by one. With Step 1 and three employees, the bar reaches 3,
                    ' equal to Maximum, once the last employee starts. Employees skipped below
                    ' still count toward the bar.
                    pBar.PerformStep()
                    Application.DoEvents()

                    'CALCULOS ANTES DE INICIAR EL CICLO DE CALCULOS
                    CLS_TRABAJADORc.EmpCalc(CveEmpresa.Trim, Periodo.TipoNomina.ToString.Trim, Periodo.Clave.Trim, Trabajador.Clave.Trim, 1)

                    'Carga Kardex Vigente
                    Trabajador.LoadKardexBasicoRema()

                    'Carga Parámetros por trabajador por ejercicio
                    'Parámetros
                    gPARAMS02.LoadParametrosByTrabajadorByEjercicio(Trabajador.Clave.Trim, periodoActual.Ejercicio)

                    ' The key comes from each employee's own parameters, so different employees in
                    ' one run can use different formula classes. Matching ignores case and
                    ' surrounding spaces. FormulaDeCalculo is cleared for each employee, so a key
                    ' with no Case leaves it as Nothing, and that employee is skipped. A new
                    ' formula class needs its own Case here, because keys and class names do not
                    ' always match.
                    FormulaDeCalculo = Nothing
                    ' gPARAMS02 was filled for this employee and fiscal year just above, so the
                    ' key read here belongs to this employee. If the parameter load ran after this
                    ' Select, the previous employee's formula class would be picked. A key of
                    ' Nothing makes ToUpper throw, which sends control to the outer Catch and ends
                    ' the run.
                    Select Case gPARAMS02.ClaveFormulario.ToUpper.Trim

                        Case "GFX"
                            FormulaDeCalculo = New FORMULAS.CLS_FLAMENCO

                            'Agrega condiciones de acuerdo a empresa
                        Case "BRAREMEX"
                            FormulaDeCalculo = New FORMULAS.CLS_WELREVO

                        Case "PAL"
                            FormulaDeCalculo = New FORMULAS.CLS_OBBEREN

                        Case "SYMENIX"
                            FormulaDeCalculo = New FORMULAS.CLS_SYMENIX

                        Case "LORVAVEX"
                            FormulaDeCalculo = New FORMULAS.CLS_LORVAVEX

                        Case "BRISAVAN"
                            FormulaDeCalculo = New FORMULAS.CLS_BRISAVAN

                        Case "HYATTRM"
                            FormulaDeCalculo = New FORMULAS.CLS_HYATTrm

                        Case "ALLE"
                            FormulaDeCalculo = New FORMULAS.CLS_WELDETEC

                        Case "ROYAL"
                            FormulaDeCalculo = New FORMULAS.CLS_ROYAL

                        Case "DALVOBEX"
                            FormulaDeCalculo = New FORMULAS.CLS_DALVOBEX

                        Case "VELNENEX"
                            FormulaDeCalculo = New FORMULAS.CLS_VELNENEX

                        Case "MELVIZO"
                            FormulaDeCalculo = New FORMULAS.CLS_MELVIZO

                        Case "LORVEZA"
                            FormulaDeCalculo = New FORMULAS.CLS_LORVEZA

                        Case "LORVADEX"
                            FormulaDeCalculo = New FORMULAS.CLS_LORVADEX

                        Case "GARDAZO"
                            FormulaDeCalculo = New FORMULAS.CLS_GARDAZO

                        Case "DELPHI"
                            FormulaDeCalculo = New FORMULAS.CLS_NORBEREX

                        Case "RALMEDOR"
                            FormulaDeCalculo = New FORMULAS.CLS_RALMEDOR

                        Case "PELDADOR"
                            FormulaDeCalculo = New FORMULAS.CLS_PELDADOR

                        Case "REEF"
                            FormulaDeCalculo = New FORMULAS.CLS_REEF

                        Case "SOLVER"
                            FormulaDeCalculo = New FORMULAS.CLS_SOLVER

                        Case "MELRIVAN"
                            FormulaDeCalculo = New FORMULAS.CLS_MELRIVAN

                        Case "WELNOMEX"
                            FormulaDeCalculo = New FORMULAS.CLS_WELNOMEX

                        Case "ZENRANOR"
                            FormulaDeCalculo = New FORMULAS.CLS_ZENRANOR

                        Case "RSA"
                            FormulaDeCalculo = New FORMULAS.CLS_RSA

                        Case "BAHIA"
                            FormulaDeCalculo = New FORMULAS.CLS_BAHIA

                        Case "IXBEFEN"
                            FormulaDeCalculo = New FORMULAS.CLS_IXBEFEN

                        Case "VALMEVEL"
                            FormulaDeCalculo = New FORMULAS.CLS_VALMEVEL

                        Case "WELMEDEX"
                            FormulaDeCalculo = New FORMULAS.CLS_WELMEDEX

                        Case "DRYCLEAN"
                            FormulaDeCalculo = New FORMULAS.CLS_DRYCLEAN

                        Case "VALRERO"
                            FormulaDeCalculo = New FORMULAS.CLS_VALRERO

                        Case "TORVAVEX"
                            FormulaDeCalculo = New FORMULAS.CLS_TORVAVEX

                        Case "JALDETRO"
                            FormulaDeCalculo = New FORMULAS.CLS_JALDETRO

                        Case "TELVEDEX"
                            FormulaDeCalculo = New FORMULAS.CLS_TELVEDEX

                        Case "GARDARIO"
                            FormulaDeCalculo = New FORMULAS.CLS_GARDARIO

                        Case "SYVILIA"
                            FormulaDeCalculo = New FORMULAS.CLS_SYVILIA

                        Case "FENDAZO"
                            FormulaDeCalculo = New FORMULAS.CLS_FENDAZO

                        Case "TELBEREN"
                            FormulaDeCalculo = New FORMULAS.CLS_TELBEREN

                        Case "JALSARA"
                            FormulaDeCalculo = New FORMULAS.CLS_JALSARA

                        Case "TALVIVEL"
                            FormulaDeCalculo = New FORMULAS.CLS_TALVIVEL

                        Case "LORVINOR"
                            FormulaDeCalculo = New FORMULAS.CLS_LORVINOR

                        Case "RESIDENCIAL"
                            FormulaDeCalculo = New FORMULAS.CLS_RESIDENCIAL

                        Case "ALDEVIA"
                            FormulaDeCalculo = New FORMULAS.CLS_ALDEVIA

                        Case "SELTERA"
                            FormulaDeCalculo = New FORMULAS.CLS_SELTERA

                        Case "IXRALIO"
                            FormulaDeCalculo = New FORMULAS.CLS_IXRALIO

                        Case "SOLRADOR"
                            FormulaDeCalculo = New FORMULAS.CLS_SOLRADOR

                        Case "ALMEVEL"
                            FormulaDeCalculo = New FORMULAS.CLS_ALMEVEL

                            'Crystal
                        Case "CRYSTAL"
                            FormulaDeCalculo = New FORMULAS.CLS_CRYSTAL

                        Case "CRYSTAL_CIS"
                            FormulaDeCalculo = New FORMULAS.CLS_CRYSTAL_CIS

                        Case "CALDENOR"
                            FormulaDeCalculo = New FORMULAS.CLS_CALDENOR

                        Case "RENBERO"
                            FormulaDeCalculo = New FORMULAS.CLS_RENBERO

                        Case "CRYSTAL_MOS"
                            FormulaDeCalculo = New FORMULAS.CLS_CRYSTAL_MOS

                        Case "CRYSTAL_NAR"
                            FormulaDeCalculo = New FORMULAS.CLS_CRYSTAL_NAR

                        Case "IXNOMEX"
                            FormulaDeCalculo = New FORMULAS.CLS_IXNOMEX

                        Case "GALMETOR"
                            FormulaDeCalculo = New FORMULAS.CLS_GALMETOR

                        Case "CRYSTAL_SELMERO"
                            FormulaDeCalculo = New FORMULAS.CLS_CRYSTAL_SELMERO

                        Case "CRYSTAL_SFO"
                            FormulaDeCalculo = New FORMULAS.CLS_CRYSTAL_SFO

                        Case "CRYSTAL_LANRANIA"
                            FormulaDeCalculo = New FORMULAS.CLS_CRYSTAL_LANRANIA

                        Case "CRYSTAL_VTA"
                            FormulaDeCalculo = New FORMULAS.CLS_CRYSTAL_VTA

                        Case "CRYSTAL_B2B"
                            FormulaDeCalculo = New FORMULAS.CLS_CRYSTAL_B2B

                        Case "DRATEREL"
                            FormulaDeCalculo = New FORMULAS.CLS_DRATEREL

                        Case "CRYSTAL_SHAM"
                            FormulaDeCalculo = New FORMULAS.CLS_CRYSTAL_SHAM

                        Case "CRYSTAL_BELVOTRA"
                            FormulaDeCalculo = New FORMULAS.CLS_CRYSTAL_BELVOTRA

                        Case "TORRELIX"
                            FormulaDeCalculo = New FORMULAS.CLS_TORRELIX

                        Case "CRYSTAL_SYMERIO"
                            FormulaDeCalculo = New FORMULAS.CLS_CRYSTAL_SYMERIO

                        Case "LORROREN"
                            FormulaDeCalculo = New FORMULAS.CLS_LORROREN

                        Case "ELLAVO"
                            FormulaDeCalculo = New FORMULAS.CLS_ELLAVO

                        Case "VALVOVIA"
                            FormulaDeCalculo = New FORMULAS.CLS_VALVOVIA

                        Case "VELNOTRO"
                            FormulaDeCalculo = New FORMULAS.CLS_VELNOTRO

                        Case "NOMINABASE"
                            FormulaDeCalculo = New FORMULAS.CLS_NOMINA_BASE

                        Case "NOMINABASESQL"
                            FormulaDeCalculo = New FORMULAS.CLS_NOMINA_BASE_SQL

                        Case "ZENROZO"
                            FormulaDeCalculo = New FORMULAS.CLS_ZENROZO

                        Case "PRIRERA"
                            FormulaDeCalculo = New FORMULAS.CLS_PRIRERA

                        Case "BRIDANIA"
                            FormulaDeCalculo = New FORMULAS.CLS_BRIDANIA

                        Case "DISENO"
                            FormulaDeCalculo = New FORMULAS.CLS_DISENO

                        Case "DISENOS"
                            FormulaDeCalculo = New FORMULAS.CLS_DISENOS

                            'CYVEVIK
                        Case "CYVEVIK"
                            FormulaDeCalculo = New FORMULAS.CLS_CYVEVIK

                    End Select
                    ' A skipped employee has already been through EmpCalc, the kardex load and the
                    ' parameter load. It gets no environment variables, no concept collections and
                    ' no call to a formula.
                    If FormulaDeCalculo Is Nothing Then Continue For


                    ' The environment is set from the period on every iteration, after the formula
                    ' is chosen and before the collections are loaded and the formula runs.
                    Call MOD_GLOBAL.SetVariablesDeEntorno(periodoActual)

                    'DETERMINA OBJETOS DE CALCULO

                    conceptosCalculo = CLS_CONCEPTO.GetTrabajadorConceptosToCalculo(Trabajador.Clave)

                    'ANUALES
                    conceptosFijos = CLS_CONCEPTO.GetTrabajadorAnualesToCalculo(Trabajador.Clave)
                    tiempoExtraTrabajador = CLS_TIEMPoEXTRA.GetTrabajadorTiempoExtraToCalculo(Trabajador.Clave)
                    SaldosTrabajador = CLS_SALDOS.GetTrabajadorSaldosToCalculo(Trabajador.Clave)


                    'CALCULO DE CONCEPTOS DEL TRABAJADOR
                    'conceptos del sistema, periodicos y detalle de conceptos a ajustar

                    FormulaDeCalculo.ProcesarCalculoNomina(Trabajador, periodoActual, conceptosCalculo, SaldosTrabajador, tiempoExtraTrabajador, conceptosFijos)

                    'Limpia Colecciones
                    conceptosCalculo.Update(CveEmpresa.Trim, periodoActual.TipoNomina)
                    ' Update receives the company and payroll type, and runs before Clear, so it
                    ' sees the collection the formula has just worked on. Clearing afterwards
                    ' empties the collection before the next employee's collections are fetched.
                    conceptosCalculo.Clear()

                    ' Each of these three results is checked for Nothing before Clear, so an
                    ' employee without that collection does not raise an error here.
                    If Not conceptosFijos Is Nothing Then
                        conceptosFijos.Clear()
                    End If

                    If Not tiempoExtraTrabajador Is Nothing Then
                        tiempoExtraTrabajador.Clear()
                    End If

                    If Not SaldosTrabajador Is Nothing Then
                        SaldosTrabajador.Clear()
                    End If

                Next

                concepto = New CLS_CONCEPTO
                ' This runs once, after all employees have been processed. It takes the period
                ' from the global g_PERIODO_ACTUAL rather than from the Periodo argument, so the
                ' state is updated for whichever period that global holds.
                concepto.ActualizaEstadoCalculado("", g_PERIODO_ACTUAL.Trim, "G", CveEmpresa.Trim)

                lProceso.Text = "Respaldando calculo ..."
                pBar.PerformStep() : Application.DoEvents()
                ' This is reached only when no exception escaped the loop. An error on any
                ' employee jumps to the outer Catch, so neither the state update nor this backup
                ' runs after a partial calculation.
                errCalculo = ExecutaRespaldoTablasNomina_(periodoActual.TipoNomina, CveEmpresa.Trim)


                lProceso.Text = "Generando Reporte ...."
                ' Value is reset to 0 before Maximum drops to 0, so Value never sits above the new
                ' range while Maximum changes.
                pBar.Value = 0
                pBar.Maximum = 0

                Application.DoEvents()

            End If

        Catch ex As Exception
            ' Any failure after the setup ends here, including one raised inside a formula class.
            ' Employees after the failing one are not processed, and the message shows the method
            ' name followed by the exception text.
            MessageBox.Show("CLS_CALCULO.CalculoRemanente : " & ex.Message)
        End Try

    End Function


End Class
End Namespace
