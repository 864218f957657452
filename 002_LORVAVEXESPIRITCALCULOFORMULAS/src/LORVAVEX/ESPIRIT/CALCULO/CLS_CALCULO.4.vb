' Runs the savings-fund calculation for each employee in a payroll period and shows progress on a
' label and progress bar. For each employee it first calls EmpCalc, then loads that employee's
' concepts, annual concepts, overtime and balances, and reloads gPARAMS02 for the period's fiscal
' year. The formula key from gPARAMS02 picks which FORMULAS class runs the calculation, and the
' concept collection is saved through Update afterwards. Once every employee is done,
' ExecutaRespaldoTablasNomina_ runs a single time for the whole payroll type.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Namespace Global.LORVAVEX.ESPIRIT.CALCULO
Partial Public Class CLS_CALCULO

    ''' <summary>
    ''' Trabajadores gives both the loop order and the progress bar range. CveEmpresa is trimmed at
    ''' each use, so padded company keys are fine. The label and progress bar must be live controls
    ''' on the UI thread, because they are updated and DoEvents is pumped while the method runs.
    ''' </summary>
    Public Shared Function CalculoFondoAhorro(ByVal Trabajadores As CLS_COLLECTION_TRABAJADORES, _
                                             ByVal Periodo As CLS_PERIODO, _
                                           ByVal lProceso As System.Windows.Forms.Label, _
                                           ByVal pBar As System.Windows.Forms.ProgressBar, _
                                           ByVal CveEmpresa As String)
        ' An exception from any employee ends the whole run at that point. Employees already saved
        ' through Update stay saved, and the backup at the end does not run.
        Try
            ' This is declared once, outside the loop, so it still holds the previous employee's
            ' formula instance. The method is late bound on Object, so every selectable class must
            ' expose ProcesarCalculoFondoAhorro with this six-argument shape at run time.
            Dim objBaseClass As Object
            Dim result As Boolean
            Dim periodoActual As CLS_PERIODO = Periodo
            Dim collTrabajador As CLS_COLLECTION_TRABAJADORES = Trabajadores


            Dim collConceptosTrabajador As CLS_COLLECTION_CONCEPTOS
            Dim collConceptosAnuales As CLS_COLLECTION_CONCEPTOS
            Dim collTiempoExtra As CLS_TIEMPoEXTRA_COLLECTION
            Dim collSaldos As CLS_SALDOS_COLLECTION

            ' Maximum is one step per employee. With 3 employees and a step of 1, the bar reaches
            ' 3 by the last employee.
            pBar.Value = 0
            pBar.Maximum = collTrabajador.Count
            System.Windows.Forms.Application.DoEvents()

            ' The loop steps the bar before the work for an employee starts. The bar therefore
            ' shows employees begun, not employees finished.
            For Each trabajador As CLS_TRABAJADORc In collTrabajador

                lProceso.Text = "Realizando cálculo (" & trabajador.Clave.Trim & ")"
                pBar.PerformStep()
                System.Windows.Forms.Application.DoEvents()

                ' EmpCalc runs for every employee, even one whose CalcularNomina is False, and
                ' before any of the per-employee collections are read.
                CLS_TRABAJADORc.EmpCalc(CveEmpresa.Trim, Periodo.TipoNomina.ToString.Trim, Periodo.Clave.Trim, trabajador.Clave.Trim, 1)

                ' These four loads use the untrimmed Clave, while the label, EmpCalc and the
                ' parameter load all use Clave.Trim.
                collConceptosTrabajador = CLS_CONCEPTO.GetTrabajadorConceptosToCalculo(trabajador.Clave)
                collConceptosAnuales = CLS_CONCEPTO.GetTrabajadorAnualesToCalculo(trabajador.Clave)
                collTiempoExtra = CLS_TIEMPoEXTRA.GetTrabajadorTiempoExtraToCalculo(trabajador.Clave)
                collSaldos = CLS_SALDOS.GetTrabajadorSaldosToCalculo(trabajador.Clave)

                ' The parameters must be loaded before the Select. ClaveFormulario is read from
                ' them, so each employee can get a different formula class depending on their
                ' parameters for this fiscal year.
                gPARAMS02.LoadParametrosByTrabajadorByEjercicio(trabajador.Clave.Trim, periodoActual.Ejercicio)

                ' The key is upper-cased and trimmed. Every Case label must therefore be upper
                ' case, with no spaces at either end. A key with no Case skips an employee to be
                ' calculated, and the run goes on with the next one.
                Select Case gPARAMS02.ClaveFormulario.ToUpper.Trim
                    Case "GFX" : objBaseClass = New FORMULAS.CLS_FLAMENCO
                    Case "BRAREMEX" : objBaseClass = New FORMULAS.CLS_WELREVO
                    Case "PAL" : objBaseClass = New FORMULAS.CLS_OBBEREN
                    Case "SYMENIX" : objBaseClass = New FORMULAS.CLS_SYMENIX
                    Case "LORVAVEX" : objBaseClass = New FORMULAS.CLS_LORVAVEX
                    Case "BRISAVAN" : objBaseClass = New FORMULAS.CLS_BRISAVAN
                    Case "HYATTRM" : objBaseClass = New FORMULAS.CLS_HYATTrm
                    Case "ALLE" : objBaseClass = New FORMULAS.CLS_WELDETEC
                    Case "ROYAL" : objBaseClass = New FORMULAS.CLS_ROYAL
                    Case "DALVOBEX" : objBaseClass = New FORMULAS.CLS_DALVOBEX
                    Case "VELNENEX" : objBaseClass = New FORMULAS.CLS_VELNENEX
                    Case "MELVIZO" : objBaseClass = New FORMULAS.CLS_MELVIZO
                    Case "LORVEZA" : objBaseClass = New FORMULAS.CLS_LORVEZA
                    Case "LORVADEX" : objBaseClass = New FORMULAS.CLS_LORVADEX
                    Case "GARDAZO" : objBaseClass = New FORMULAS.CLS_GARDAZO
                    Case "DELPHI" : objBaseClass = New FORMULAS.CLS_NORBEREX
                    Case "RALMEDOR" : objBaseClass = New FORMULAS.CLS_RALMEDOR
                    Case "PELDADOR" : objBaseClass = New FORMULAS.CLS_PELDADOR
                    Case "REEF" : objBaseClass = New FORMULAS.CLS_REEF
                    Case "SOLVER" : objBaseClass = New FORMULAS.CLS_SOLVER
                    Case "MELRIVAN" : objBaseClass = New FORMULAS.CLS_MELRIVAN
                    Case "WELNOMEX" : objBaseClass = New FORMULAS.CLS_WELNOMEX
                    Case "ZENRANOR" : objBaseClass = New FORMULAS.CLS_ZENRANOR
                    Case "RSA" : objBaseClass = New FORMULAS.CLS_RSA
                    Case "BAHIA" : objBaseClass = New FORMULAS.CLS_BAHIA
                    Case "IXBEFEN" : objBaseClass = New FORMULAS.CLS_IXBEFEN
                    Case "VALMEVEL" : objBaseClass = New FORMULAS.CLS_VALMEVEL
                    Case "WELMEDEX" : objBaseClass = New FORMULAS.CLS_WELMEDEX
                    Case "DRYCLEAN" : objBaseClass = New FORMULAS.CLS_DRYCLEAN
                    Case "VALRERO" : objBaseClass = New FORMULAS.CLS_VALRERO
                    Case "TORVAVEX" : objBaseClass = New FORMULAS.CLS_TORVAVEX
                    Case "JALDETRO" : objBaseClass = New FORMULAS.CLS_JALDETRO
                    Case "TELVEDEX" : objBaseClass = New FORMULAS.CLS_TELVEDEX
                    Case "GARDARIO" : objBaseClass = New FORMULAS.CLS_GARDARIO
                    Case "SYVILIA" : objBaseClass = New FORMULAS.CLS_SYVILIA
                    Case "FENDAZO" : objBaseClass = New FORMULAS.CLS_FENDAZO
                    Case "TELBEREN" : objBaseClass = New FORMULAS.CLS_TELBEREN
                    Case "JALSARA" : objBaseClass = New FORMULAS.CLS_JALSARA
                    Case "TALVIVEL" : objBaseClass = New FORMULAS.CLS_TALVIVEL
                    Case "LORVINOR" : objBaseClass = New FORMULAS.CLS_LORVINOR
                    Case "RESIDENCIAL" : objBaseClass = New FORMULAS.CLS_RESIDENCIAL
                    Case "ALDEVIA" : objBaseClass = New FORMULAS.CLS_ALDEVIA
                    Case "SELTERA" : objBaseClass = New FORMULAS.CLS_SELTERA
                    Case "IXRALIO" : objBaseClass = New FORMULAS.CLS_IXRALIO
                    Case "SOLRADOR" : objBaseClass = New FORMULAS.CLS_SOLRADOR
                    Case "ALMEVEL" : objBaseClass = New FORMULAS.CLS_ALMEVEL
                    Case "CRYSTAL" : objBaseClass = New FORMULAS.CLS_CRYSTAL
                    Case "CRYSTAL_CIS" : objBaseClass = New FORMULAS.CLS_CRYSTAL_CIS
                    Case "CALDENOR" : objBaseClass = New FORMULAS.CLS_CALDENOR
                    Case "RENBERO" : objBaseClass = New FORMULAS.CLS_RENBERO
                    Case "CRYSTAL_MOS" : objBaseClass = New FORMULAS.CLS_CRYSTAL_MOS
                    Case "CRYSTAL_NAR" : objBaseClass = New FORMULAS.CLS_CRYSTAL_NAR
                    Case "IXNOMEX" : objBaseClass = New FORMULAS.CLS_IXNOMEX
                    Case "GALMETOR" : objBaseClass = New FORMULAS.CLS_GALMETOR
                    Case "CRYSTAL_SELMERO" : objBaseClass = New FORMULAS.CLS_CRYSTAL_SELMERO
                    Case "CRYSTAL_SFO" : objBaseClass = New FORMULAS.CLS_CRYSTAL_SFO
                    Case "CRYSTAL_LANRANIA" : objBaseClass = New FORMULAS.CLS_CRYSTAL_LANRANIA
                    Case "CRYSTAL_VTA" : objBaseClass = New FORMULAS.CLS_CRYSTAL_VTA
                    Case "CRYSTAL_B2B" : objBaseClass = New FORMULAS.CLS_CRYSTAL_B2B
                    Case "DRATEREL" : objBaseClass = New FORMULAS.CLS_DRATEREL
                    Case "CRYSTAL_SHAM" : objBaseClass = New FORMULAS.CLS_CRYSTAL_SHAM
                    Case "CRYSTAL_BELVOTRA" : objBaseClass = New FORMULAS.CLS_CRYSTAL_BELVOTRA
                    Case "TORRELIX" : objBaseClass = New FORMULAS.CLS_TORRELIX
                    Case "CRYSTAL_SYMERIO" : objBaseClass = New FORMULAS.CLS_CRYSTAL_SYMERIO
                    Case "LORROREN" : objBaseClass = New FORMULAS.CLS_LORROREN
                    Case "ELLAVO" : objBaseClass = New FORMULAS.CLS_ELLAVO
                    Case "VALVOVIA" : objBaseClass = New FORMULAS.CLS_VALVOVIA
                    Case "VELNOTRO" : objBaseClass = New FORMULAS.CLS_VELNOTRO
                    Case "NOMINABASE" : objBaseClass = New FORMULAS.CLS_NOMINA_BASE
                    Case "NOMINABASESQL" : objBaseClass = New FORMULAS.CLS_NOMINA_BASE_SQL
                    Case "ZENROZO" : objBaseClass = New FORMULAS.CLS_ZENROZO
                    Case "PRIRERA" : objBaseClass = New FORMULAS.CLS_PRIRERA
                    Case "BRIDANIA" : objBaseClass = New FORMULAS.CLS_BRIDANIA
                    Case "DISENO" : objBaseClass = New FORMULAS.CLS_DISENO
                    Case "DISENOS" : objBaseClass = New FORMULAS.CLS_DISENOS
                    Case "CYVEVIK" : objBaseClass = New FORMULAS.CLS_CYVEVIK
                    ' When the key has no match and the employee is to be calculated, Continue For
                    ' skips the calculation and also the Update and Clear below, so nothing is
                    ' saved for that employee. When the key has no match and CalcularNomina is
                    ' False, execution falls through to the Update.
                    Case Else : If trabajador.CalcularNomina Then Continue For

                End Select

                ' Only employees flagged CalcularNomina reach the formula. Everyone else still
                ' passes through the save and clear steps below.
                If trabajador.CalcularNomina Then
                    ' The formula class receives the collections loaded above and works on them in
                    ' place. Update then writes out whatever the formula left in
                    ' collConceptosTrabajador.
                    objBaseClass.ProcesarCalculoFondoAhorro(trabajador, periodoActual, collConceptosTrabajador, collSaldos, collTiempoExtra, collConceptosAnuales)
                End If

                ' This assumes GetTrabajadorConceptosToCalculo never returns Nothing, since only
                ' the other three collections are null-checked. The save uses the trimmed company
                ' key and the period's payroll type.
                collConceptosTrabajador.Update(CveEmpresa.Trim, periodoActual.TipoNomina)
                ' The collections are emptied after the save. The variables are reassigned for the
                ' next employee anyway.
                collConceptosTrabajador.Clear()
                If collConceptosAnuales IsNot Nothing Then collConceptosAnuales.Clear()
                If collTiempoExtra IsNot Nothing Then collTiempoExtra.Clear()
                If collSaldos IsNot Nothing Then collSaldos.Clear()
            Next

            ' This extra step comes after the last employee. With 3 employees the bar is already
            ' at Maximum 3, so this step leaves it at 3.
            lProceso.Text = "Respaldando calculo ..."
            pBar.PerformStep()
            System.Windows.Forms.Application.DoEvents()

            ' The backup runs once per payroll type and company after all employees are processed.
            ' It does not run per employee or per period key.
            result = CLS_CALCULO.ExecutaRespaldoTablasNomina_(periodoActual.TipoNomina, CveEmpresa.Trim)

            lProceso.Text = "Generando Reporte ...."
            ' Value is set to 0 first, and then Maximum is dropped to 0, which leaves the bar
            ' empty for the report stage.
            pBar.Value = 0
            pBar.Maximum = 0
            System.Windows.Forms.Application.DoEvents()


        Catch ex As Exception
            ' The method name is put before the exception text so the message box shows where the
            ' run stopped.
            MessageBox.Show("CLS_CALCULO.CalculoFondoAhorro : " & ex.Message)
        End Try
    End Function
End Class
End Namespace
