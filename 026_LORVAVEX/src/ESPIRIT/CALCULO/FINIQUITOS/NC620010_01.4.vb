' Handles printing and loading of a settlement ("finiquito") on this form. The main print button
' saves the settlement first, writes an audit description built from the on-screen fields, and
' opens the report. The report layout and its parameters are chosen from the configured form key,
' and every layout is looked up by mFINIQUITO.Id. LoadFiniquito fills mFINIQUITO and mTRABAJADOR
' from a stored record and copies its values into the controls that printing and logging later
' read. CalculaPercepcionesMes_ fills the monthly earnings and tax labels from accumulated totals
' for the worker's pay period.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT
Imports MinetraPresentation.v5.Core
Namespace ESPIRIT.CALCULO.FINIQUITOS
Partial Public Class NC620010_01

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Order matters here: the settlement is saved, then logged, then printed. This way the report,
    ''' which is keyed only by mFINIQUITO.Id, is built after the save has run.
    ''' </summary>
    Private Sub btnImprimir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImprimir1.Click
        'PARA NO ENTRA EN LOOP EN CASO DE APLICAR RECISIONES.
        _mostrarmensaje = False
        'PRIMERO QUE NADA GRABAMOS EL FINIQUITO
        grabar_finiquito()

        ' The audit text is rebuilt from scratch on each click, because the first assignment
        ' replaces any earlier value. Most values are read from the screen controls rather than
        ' from mFINIQUITO, so the log records what the user sees.
        _descripcion = "FINIQUITOS Operacion : IMPRIMIR"
        _descripcion += ", Empresa: " + lblClaveCompania.Text.Trim
        _descripcion &= ", ID : " & mFINIQUITO.Id
        _descripcion += ", Trabajador : " + txtClaveTrabajador.Text.Trim
        _descripcion += ", Sucursal : " + lblClaveSucursal.Text.Trim
        _descripcion += ", Departamento : " + lblClaveDepto.Text.Trim
        _descripcion += ", Puesto : " + lblClavePuesto.Text.Trim

        _descripcion += ", Tipo Factor : " + lblClaveIntegracion.Text.Trim
        _descripcion += ", Factor : " + lblFactor.Text.Trim
        _descripcion += ", Sueldo Diario : " + lblSueldoDiario.Text.Trim
        ' The Tag holds the integrated salary, already formatted by LoadFiniquito as text such as
        ' "1,234.50", so the log shows that formatted value.
        _descripcion &= ", Sueldo Integrado : " & lblSueldoDiario.Tag
        _descripcion += ", Fecha Ingreso : " + dtpFechaIngreso.Value.ToShortDateString()
        _descripcion += ", Fecha Baja : " + dtpFechaBaja.Value.ToShortDateString()
        _descripcion += ", Clave Finiquito : " + txtClaveFiniquito.Text.Trim
        _descripcion += ", Causa Finiquito : " + txtClaveCausa.Text.Trim
        ' This shows "SI" when the box is checked and "NO" otherwise.
        _descripcion &= ", Concidera Nomina : " & IIf(chkConsideraNomina.Checked = True, "SI", "NO")
        _descripcion += ", Fecha Aplicacion : " + dtpFiniquito.Value.ToShortDateString()
        _descripcion += ", Conceptos : " + cmbCategoria.Text.Trim
        _descripcion += ", Con. Fijos : " + cmbConcFijos.Text.Trim
        ' CreaBitacora is called only after _descripcion is complete.
        CreaBitacora()

        ' The report is shown in a modal viewer, so the code below runs only after the viewer is
        ' closed.
        ImprimirReporte_()

        ' Only for this one form key, a receipts dialog opens after the report, built from
        ' _ID_FINIQUITO. The form stays disabled while the dialog is open and is re-enabled when
        ' the dialog returns.
        If gPARAMS02.ClaveFormulario.ToUpper.Trim = "HYATTRM" Then
            Dim pantalla As New RecibosFiniquitos(_ID_FINIQUITO)
            Me.Enabled = False
            pantalla.ShowDialog()
            Me.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' The second print button only shows the report again. It does not save the settlement and
    ''' does not write an audit entry.
    ''' </summary>
    Private Sub btnImprimir2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImprimir2.Click
        ImprimirReporte_()
    End Sub
   
    ''' <summary>
    ''' Picks the layout by the configured form key, compared in upper case and trimmed, so "brisavan "
    ''' matches BRISAVAN. The first matching branch wins. Any key not listed gets the default layout.
    ''' </summary>
    Private Sub ImprimirReporte_()
        ' Any failure while building the report, logging on or showing the viewer ends up in the
        ' Catch below, which shows a message prefixed with the method name.
        Try
            Dim rpt As CrystalDecisions.CrystalReports.Engine.ReportDocument
            If gPARAMS02.ClaveFormulario.ToUpper.Trim = "BRISAVAN" Then
                rpt = New LORVAVEX.NC620012_R
                ' Every layout gets the settlement Id in @ID_FINIQUITO. The report finds its data
                ' through that parameter.
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
            ElseIf gPARAMS02.ClaveFormulario.ToUpper.Trim = "HYATTRM" Then
                rpt = New LORVAVEX.NC620013_R_HYATTRM
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)

                ' Val reads the leading number of the label, so "25%" gives 25 and "abc" gives 0.
                ' A blank label skips Val and sends 0 explicitly.
                If lblPorcentajePrima.Text.Trim <> "" Then
                    rpt.SetParameterValue("@PrimaVacacional", Val(lblPorcentajePrima.Text.Trim))
                Else
                    rpt.SetParameterValue("@PrimaVacacional", 0)
                End If

            ElseIf gPARAMS02.ClaveFormulario.ToUpper.Trim = "LORVEZA" Then
                rpt = New LORVAVEX.NC620016_R
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
                ' The overload with a third argument sets the same parameter inside the named
                ' subreport. The subreport therefore receives the same Id as the main report.
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id, "FONDOAHORROFINIQUITO(1).RPT")
            ElseIf gPARAMS02.ClaveFormulario.ToUpper.Trim = "PAL" Then

                rpt = New LORVAVEX.NC620010_R_OBBEREN
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
                ' This layout takes the worker key from the loaded record, while the ZENRANOR
                ' group below takes it from the text box.
                rpt.SetParameterValue("@CLAVE_TRABAJADOR", mFINIQUITO.ClaveTrabajador.Trim)
                ' For this layout the Id is set on the main report and on one named subreport, and
                ' the worker key is set on the main report.
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id, "FONDOAHORROFINIQUITO(1).RPT")
            ElseIf gPARAMS02.ClaveFormulario.ToUpper.Trim = "LORVADEX" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "GFX" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "BRAREMEX" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "ALLE" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "ROYAL" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "VELNENEX" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "MELVIZO" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "DELPHI" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "GARDAZO" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "IXBEFEN" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "PELDADOR" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "SOLBENO" Then
                rpt = New LORVAVEX.NC620017_R
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
                ' Each key in this list is compared separately against the upper-cased, trimmed
                ' value, so any one match selects this layout.
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id, "FONDOAHORROFINIQUITO(1).RPT")
            ElseIf gPARAMS02.ClaveFormulario.ToUpper.Trim = "REEF" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "SELTERA" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "GARREZO" Then
                rpt = New LORVAVEX.NC620019_R
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
            ElseIf gPARAMS02.ClaveFormulario.ToUpper.Trim = "ZENRANOR" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "RSA" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "RESIDENCIAL" Then
                rpt = New LORVAVEX.NC62A024_R
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
                ' Here the worker key comes from the text box, trimmed. LoadFiniquito fills that
                ' box from the loaded record.
                rpt.SetParameterValue("@CLAVE_TRABAJADOR", txtClaveTrabajador.Text.Trim)
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id, "FONDOAHORROFINIQUITO(1).RPT")
                ' This layout has two subreports, and each one receives the Id under its own name.
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id, "detallefiniquito2")

            ElseIf gPARAMS02.ClaveFormulario.ToUpper.Trim = "VALRERO" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "TORVAVEX" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "TELVEDEX" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "JALDETRO" Then
                rpt = New LORVAVEX.NC620026_R
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id, "FONDOAHORROFINIQUITO(1).RPT")
            ElseIf gPARAMS02.ClaveFormulario.ToUpper.Trim = "FENDAZO" Then
                rpt = New LORVAVEX.NC620027_R
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id, "FONDOAHORROFINIQUITO(1).RPT")

            ElseIf gPARAMS02.ClaveFormulario.ToUpper.Trim = "IXRALIO" Then
                rpt = New LORVAVEX.NC620028_R
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id, "FONDOAHORROFINIQUITO(1).RPT")
            ElseIf gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_CIS" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CALDENOR" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "RENBERO" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_MOS" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_NAR" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "IXNOMEX" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "GALMETOR" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_SELMERO" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_SFO" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_LANRANIA" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_B2B" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "DRATEREL" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "TORRELIX" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_SHAM" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_BELVOTRA" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_VTA" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_SYMERIO" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "LORROREN" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "TORMEVIO" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_TORTANOR" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CALDENOR_CV" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "RENBERO_CV" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_VTA_CV" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "IXNOMEX_CV" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_SYTEFEN" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "TORMEVIO" Then
                rpt = New LORVAVEX.NC620030_R
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id, "FONDOAHORROFINIQUITO(1).RPT")
            ElseIf gPARAMS02.ClaveFormulario.ToUpper.Trim = "VALVOVIA" Then
                rpt = New LORVAVEX.NC620031_R
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
                ' This layout passes the Id to a different named subreport than the other
                ' branches.
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id, "GIN_DERECHOSAUTOR.RPT")
            ElseIf gPARAMS02.ClaveFormulario.ToUpper.Trim = "VELNOTRO" Then
                rpt = New LORVAVEX.NC620032_R
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id, "FONDOAHORROFINIQUITO(1).RPT")
            ElseIf gPARAMS02.ClaveFormulario.ToUpper.Trim = "DISENO" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "DISENOS" Then
                rpt = New LORVAVEX.NC620033_R
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id, "FONDOAHORROFINIQUITO(1).RPT")
            Else
                ' This is the fallback for any key not matched above, including an empty key. It
                ' uses the default layout with its subreport.
                rpt = New LORVAVEX.NC620010_R
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
                rpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id, "FONDOAHORROFINIQUITO(1).RPT")
            End If
            Dim _Reportes As New CR_VISOR
            ' Logon runs before the viewer is given the report, so the report can connect to its
            ' data when the viewer renders it.
            _Reportes.ReporteLogon(rpt)
            _Reportes.crvVisor.ReportSource = rpt
            _Reportes.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("ImprimirReporte_ : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The month shown comes from the accumulated totals for the pay period that contains Fecha.
    ''' The year is taken from that period's start date and the month from its MesAcumula. For
    ''' example, a period whose start date falls in year Y and whose MesAcumula is 1 is read as year
    ''' Y, month 1.
    ''' </summary>
    Private Sub CalculaPercepcionesMes_(ByVal Fecha As Date)
        Dim _Clave As String, _Compania As String, _tipoNomina As String
        Dim _anio As Integer, _mes As Integer
        Dim drs As DataRow(), dtAcumulados As DataTable = Nothing
        Try
            Dim _PGR1 As Double = 0
            ' Both labels are reset to 0.00 first. They keep that value if a lookup below finds
            ' nothing.
            If (txtClaveTrabajador.Text.Trim <> String.Empty) Then
                lblPercepcion.Text = "0.00"
                lblISPT.Text = "0.00"
                _Clave = txtClaveTrabajador.Text.Trim
                ' The worker's payroll type and company come from the in-memory worker table. If
                ' no row matches, drs(0) throws and the Catch shows the message, while the labels
                ' stay at 0.00.
                drs = dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & _Clave & "'")
                _tipoNomina = drs(0)("tipo_nomina")
                _Compania = drs(0)("CLAVE_COMPANIA")
                Dim CLS_PeriodoInicio As CLS_PERIODO = CLS_PERIODO.GetPeriodoByTipoNominaByCveEmpresa(_tipoNomina.Trim, _Compania.Trim)
                Dim CLS_PeriodoFinal As CLS_PERIODO = CLS_PERIODO.GetPeriodoByFechaEmpresa(_tipoNomina.Trim, Fecha, _Compania.Trim)
                ' If either period lookup returns Nothing, nothing more is read and the labels
                ' stay at 0.00.
                If (CLS_PeriodoInicio IsNot Nothing) AndAlso (CLS_PeriodoFinal IsNot Nothing) Then
                    _anio = Year(CLS_PeriodoFinal.FechaInicial)
                    _mes = CLS_PeriodoFinal.MesAcumula 'OBTENEMOS EL MES CON EL QUE SE ALMACENAN ACUMULADOS
                    ' mTRABAJADOR.Clave is set before the query, because GetAcumuladosByMes is
                    ' called on that object.
                    mTRABAJADOR.Clave = _Clave
                    dtAcumulados = mTRABAJADOR.GetAcumuladosByMes(_anio, _mes)
                    If (dtAcumulados IsNot Nothing) AndAlso (dtAcumulados.Rows.Count > 0) Then
                        _PGR1 = 0
                        ' Concept PGR1 fills the earnings label. A missing concept leaves the
                        ' value at 0, which shows as "0.00". A total of 12345.6 shows as
                        ' "12,345.60".
                        drs = dtAcumulados.Select("CLAVE_CONCEPTO='PGR1'")
                        If drs.Length > 0 Then _PGR1 = drs(0)("acumulado")
                        lblPercepcion.Text = Format(_PGR1, "#,###,##0.00")
                        ' The value is reset to 0 before the second lookup so the earnings amount
                        ' does not carry over when concept 51 is absent.
                        _PGR1 = 0
                        drs = dtAcumulados.Select("CLAVE_CONCEPTO='51'")
                        If drs.Length > 0 Then _PGR1 = drs(0)("acumulado")
                        lblISPT.Text = Format(_PGR1, "#,###,##0.00")
                    End If
                End If
            Else
                ' With no worker key, both labels show 0.00 and no lookup is made.
                _PGR1 = 0
                lblPercepcion.Text = Format(_PGR1, "#,###,##0.00")
                lblISPT.Text = Format(_PGR1, "#,###,##0.00")
            End If
        Catch ex As Exception
            MessageBox.Show("CalculaPercepcionesMes_ : " & ex.Message)
        Finally
            ' The Finally block disposes the totals table on both the normal path and the error
            ' path. It checks for Nothing because the table is not loaded on the early-exit paths.
            If dtAcumulados IsNot Nothing Then
                dtAcumulados.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' A new CLS_FINIQUITO replaces mFINIQUITO before loading, so every later print and log uses
    ''' this record's Id. Its fields are then copied into mTRABAJADOR and into the form controls.
    ''' </summary>
    Private Sub LoadFiniquito(ByVal IdFiniquito As Integer)
        Try
            mFINIQUITO = New CLS_FINIQUITO
            mFINIQUITO.LoadFiniquito(IdFiniquito)
            Dim drs() As DataRow
            With mFINIQUITO
                'Cargamos el trabajador
                mTRABAJADOR.Clave = .ClaveTrabajador
                ' The worker object takes its salaries from the stored settlement, not from
                ' current worker data, so calculations use the values saved with the record.
                mTRABAJADOR.SueldoDiario = .SalarioDiario
                mTRABAJADOR.SueldoIntegrado = .SalarioIntegrado
                _Modo = .modo
                txtClaveTrabajador.Text = .ClaveTrabajador
                lblNombreTrabajador.Text = .Nombre
                lblRFC.Text = .RFC
                lblClaveCompania.Text = .ClaveCompania
                lblClaveSucursal.Text = .ClaveSucursal
                lblClaveDepto.Text = .ClaveDepartamento
                lblClavePuesto.Text = .ClavePuesto

                lblClaveIntegracion.Text = .TipoFactor
                ' The factor keeps four decimals, so 1.0452 shows as "1.0452". The salaries use a
                ' thousands separator and two decimals.
                lblFactor.Text = Format(.FactorIntegracion, "#0.0000")
                dtpFechaIngreso.Value = .FechaIngreso
                lblSueldoDiario.Text = Format(.SalarioDiario, "#,###,##0.00")
                ' The Tag keeps the formatted integrated salary. The print button writes it into
                ' the audit text.
                lblSueldoDiario.Tag = Format(.SalarioIntegrado, "#,###,##0.00")

                ' The stored monthly earnings and tax are shown as saved rather than recalculated
                ' with CalculaPercepcionesMes_.
                lblPercepcion.Text = Format(.PercepcionesMes, "#,###,##0.00")
                lblISPT.Text = Format(.ISPT, "#,###,##0.00")
                dtpFechaBaja.Value = .FechaBaja
                'Datos de liquidacion

                txtCheque.Text = .Cheque.ToString
                dtpFechaPago.Value = .Fecha_Pago
                lblFolioUUID.Text = .FolioUUID.Trim
                ' An unset stamping date (the default Date) shows blank. This check compares the
                ' date value itself with Date.MinValue.
                lblFecTimbrado.Text = IIf(.Fecha_Timbrado = Date.MinValue, "", .Fecha_Timbrado.ToShortDateString)
                ' FindStringExact returns -1 when no item matches. Setting SelectedIndex to -1
                ' leaves the combo with no selection.
                cmbCategoria.SelectedIndex = cmbCategoria.FindStringExact(.Categoria.Trim.ToUpper)
                ' The stored values are used directly as list positions, so they must fall within
                ' the item count of these combos.
                cmbConcFijos.SelectedIndex = .Confijos
                cmbCatPago.SelectedIndex = .Cat_Pago
                cmbEstadoCalculo.SelectedIndex = cmbEstadoCalculo.FindStringExact(.Estado_Calculo.Trim)

                txtClaveFiniquito.Text = Trim(.ClaveFiniquito)
                txtClaveCausa.Text = .ClaveCausa
                chkConsideraNomina.Checked = .ConsideraNomina
                ' Only the exact text "SI" checks the box. Any other value, including "si", leaves
                ' it unchecked.
                chkHistVig.Checked = IIf(.Historial_Vig = "SI", True, False)
                dtpFiniquito.Value = .FechaAplicacion
                ' A record marked "NO" shows the warning label and disables printing and closing.
                ' Any other value enables both buttons.
                If .Calculado = "NO" Then
                    Label26.Visible = True
                    btnImprimir1.Enabled = False
                    btnCerrarFiniquito.Enabled = False
                Else
                    Label26.Visible = False
                    btnImprimir1.Enabled = True
                    btnCerrarFiniquito.Enabled = True
                End If

                'PARA EL PAGO DE SUBSIDIO
                chkAplicaSubs.Checked = .AplicaPagoSubs
            End With

            'Cargamos el tipo de Finiquito
            drs = dtLIQUIDACIONES.Select("CLAVE_FINIQUITO='" & txtClaveFiniquito.Text & "'")
            ' The settlement type key is checked against the catalogue table. When it is found,
            ' its description is shown. When it is not, the key box is cleared.
            If drs.Length > 0 Then
                txtClaveFiniquito.Text = Trim(drs(0)("CLAVE_FINIQUITO"))
                lblNombreFiniquito.Text = Trim(drs(0)("descripcion"))
            Else
                txtClaveFiniquito.Text = ""
            End If

            ' These follow-up steps run only after every control has been filled from the record.
            CalculaAnioMesDia_()
            GetDescripcionesDatos_()
            ShowFiniquitoCalculado()
            LoadPicture_(txtClaveTrabajador.Text.Trim)
            ' The worker key is locked once a stored settlement is loaded.
            txtClaveTrabajador.Enabled = False

        Catch ex As Exception
            ' A failure at any step shows this message. Controls already filled before the failure
            ' keep their new values.
            MessageBox.Show("LoadFiniquito : " & ex.Message)
        End Try
    End Sub
    
End Class
End Namespace
