' Runs payroll calculation either for workers listed in a DataTable or for the whole filtered set,
' then routes the collected workers to the routine matching the period's type. Both entry points
' call EmpCalc first and CreaResumenGeneralByPeriodo last, so each run ends by building the period
' summary. The individual path prepares each worker one by one, loading that worker's parameters
' into the shared gPARAMS02 before its totals and Sunday premium. The general path does the Sunday
' premiums, table setup and totals in bulk before loading workers.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Namespace Global.LORVAVEX.ESPIRIT.CALCULO
Partial Public Class CLS_CALCULO

    ''' <summary>
    ''' A private constructor keeps the class from being instantiated, so its members are reached
    ''' only through the class name.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>Calculo Nomina Trabajador SELECCIONADO</summary>
    Public Shared Function CalculoIndividual(ByVal dtTrabajadores As DataTable, ByVal Periodo As CLS_PERIODO, _
                         ByVal lProceso As Label, ByVal pBar As ProgressBar, _
                         ByVal Usuario As String, ByVal CveEmpresa As String) As Integer
        Try

            CLS_TRABAJADORc.EmpCalc(CveEmpresa.Trim, Periodo.TipoNomina.ToString.Trim, Periodo.Clave.Trim, "", 0)
            ' Runs before the loop with empty filters and "NO" as the changes-only flag, so table
            ' setup is not narrowed by company, branch or payroll filters here.
            SetTablasCalculoGeneral("", "", "", lProceso, Usuario.Trim, CveEmpresa.Trim, "NO")

            Dim trabajadores As New CLS_COLLECTION_TRABAJADORES

            pBar.Value = 0
            ' One progress step per input row, including rows whose worker is not found.
            pBar.Maximum = dtTrabajadores.Rows.Count
            ' DoEvents lets the label and progress bar repaint while the loop blocks the UI
            ' thread.
            Application.DoEvents()
            Dim clave_trabajador As String
            Dim trabajador As CLS_TRABAJADORc
            For Each dtRow As DataRow In dtTrabajadores.Rows

                clave_trabajador = CType(dtRow("CLAVE_TRABAJADOR"), String)

                ' Must come first in each pass: the PrimaDominicalAutomatica check below reads the
                ' parameters just loaded for this worker.
                gPARAMS02.LoadParametrosByTrabajador(clave_trabajador, CveEmpresa.Trim)

                InicializaTotalesNominaIndividual(clave_trabajador.Trim, CveEmpresa.Trim)

                ' With And (not AndAlso) both flags are always evaluated; the Sunday premium is
                ' computed only when the period is neither special kind.
                If Not Periodo.IsEspecial And Not Periodo.IsEspecial2 Then
                    If gPARAMS02.PrimaDominicalAutomatica Then
                        CalculoPrimasDominicalesIndividual_(clave_trabajador)
                    End If
                End If

                trabajador = CLS_TRABAJADORc.GetTrabajadorToCalculo(clave_trabajador, CveEmpresa.Trim)
                ' A worker that cannot be loaded is left out of the calculation without raising an
                ' error.
                If Not trabajador Is Nothing Then
                    trabajadores.Add(trabajador)
                End If

                pBar.PerformStep()
                Application.DoEvents()
            Next dtRow

            Dim Result As Integer

            ' Comparison is on the trimmed type string; if it matches none of the six values,
            ' Result stays 0.
            If Periodo.Tipo_Periodo.Trim = "NOMINA" Then
                Result = CalculoNomina(trabajadores, Periodo, lProceso, pBar, CveEmpresa.Trim)
            ElseIf Periodo.Tipo_Periodo.Trim = "AGUINALDO" Then
                Result = CalculoAguinaldo(trabajadores, Periodo, lProceso, pBar, CveEmpresa.Trim)
            ElseIf Periodo.Tipo_Periodo.Trim = "FONDO DE AHORRO" Then
                Result = CalculoFondoAhorro(trabajadores, Periodo, lProceso, pBar, CveEmpresa.Trim)
            ElseIf Periodo.Tipo_Periodo.Trim = "PTU" Then
                Result = CalculoPTU(trabajadores, Periodo, lProceso, pBar, CveEmpresa.Trim)
            ElseIf Periodo.Tipo_Periodo.Trim = "ESPECIAL" Then
                Result = CalculoPeriodoEspecial(trabajadores, Periodo, lProceso, pBar, CveEmpresa.Trim)
            ElseIf Periodo.Tipo_Periodo.Trim = "REMANENTE" Then
                Result = CalculoRemanente(trabajadores, Periodo, lProceso, pBar, CveEmpresa.Trim)
            End If


            CreaResumenGeneralByPeriodo(CveEmpresa.Trim, Periodo.TipoNomina.ToString.Trim)

            Return Result

        Catch e As Exception
            ' After the message the function ends without a Return, so the caller gets 0.
            MessageBox.Show("CLS_CALCULO.CalculoIndividual : " & e.Message)
        End Try
    End Function

    ''' <summary>Calculo General Nomina</summary>
    Public Shared Function CalculoGeneral(ByVal Periodo As CLS_PERIODO, ByVal FiltroEmpresa As String, _
             ByVal FiltroSucursal As String, ByVal FiltroNomina As String, _
             ByVal lblEstatus As Label, ByVal pbarCal As ProgressBar, _
             ByVal Usuario As String, ByVal CveEmpresa As String, _
             ByVal SoloCambios As String) As Integer

        Try

            ' Same start as the individual path, but here Sunday premiums for the whole payroll
            ' type are computed before the tables are set and the totals are initialized.
            CLS_TRABAJADORc.EmpCalc(CveEmpresa.Trim, Periodo.TipoNomina.ToString.Trim, Periodo.Clave.Trim, "", 0)

            If Not Periodo.IsEspecial And Not Periodo.IsEspecial2 Then
                CalculoPrimasDominicales3_(Periodo.TipoNomina.ToString.Trim, Usuario.Trim, CveEmpresa.Trim)
            End If


            ' The three filters and SoloCambios are passed both to table setup and to totals
            ' initialization, so both steps work on the same selection.
            SetTablasCalculoGeneral(FiltroEmpresa, FiltroSucursal, FiltroNomina, lblEstatus, Usuario.Trim, CveEmpresa.Trim, SoloCambios.Trim)

            InicializaTotalesNominaGeneral(FiltroEmpresa, FiltroSucursal, FiltroNomina, Periodo.TipoNomina.ToString.Trim, Usuario.Trim, CveEmpresa.Trim, SoloCambios.Trim)

            Dim trabajadores As CLS_COLLECTION_TRABAJADORES
            ' The label and progress bar are handed over so loading the workers can report its own
            ' progress.
            trabajadores = CLS_TRABAJADORc.GetTrabajadoresToCalculo(lblEstatus, pbarCal, CveEmpresa.Trim)


            Dim Result As Integer

            If Periodo.Tipo_Periodo.Trim = "NOMINA" Then
                Result = CalculoNomina(trabajadores, Periodo, lblEstatus, pbarCal, CveEmpresa.Trim)
            ElseIf Periodo.Tipo_Periodo.Trim = "AGUINALDO" Then
                Result = CalculoAguinaldo(trabajadores, Periodo, lblEstatus, pbarCal, CveEmpresa.Trim)
            ElseIf Periodo.Tipo_Periodo.Trim = "FONDO DE AHORRO" Then
                Result = CalculoFondoAhorro(trabajadores, Periodo, lblEstatus, pbarCal, CveEmpresa.Trim)
            ElseIf Periodo.Tipo_Periodo.Trim = "PTU" Then
                Result = CalculoPTU(trabajadores, Periodo, lblEstatus, pbarCal, CveEmpresa.Trim)
            ElseIf Periodo.Tipo_Periodo.Trim = "ESPECIAL" Then
                Result = CalculoPeriodoEspecial(trabajadores, Periodo, lblEstatus, pbarCal, CveEmpresa.Trim)
            ElseIf Periodo.Tipo_Periodo.Trim = "REMANENTE" Then
                Result = CalculoRemanente(trabajadores, Periodo, lblEstatus, pbarCal, CveEmpresa.Trim)
            End If

            CreaResumenGeneralByPeriodo(CveEmpresa.Trim, Periodo.TipoNomina.ToString.Trim)

            Return Result

        Catch e As Exception
            ' As in the individual path, an exception shows a message and the function returns 0.
            MessageBox.Show("CLS_CALCULO.CalculoGeneral : " & e.Message)
        End Try
    End Function

End Class
End Namespace
