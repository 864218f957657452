' Handles part of the worker capture form: postal-code lookup, seniority factor, turn validation,
' bank-account duplicate checks, document-image printing, and the company-driven rules that allow
' or block capture. Choosing a company in cmbEmpresa runs TomaPropiedadesEmpresa, which loads the
' company settings into mCATALOGOS and, when they apply, ValidaParametrosCaptura checks weekday
' and time window and may lock the form through desabilitaCapturas. The flag lContinua is shared
' by many handlers: code that changes controls programmatically sets it False so the change and
' LostFocus handlers skip their validation, then sets it back to True.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CAPTURAS.ETL
Imports MINETRAPRESENTACION

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC100010
    Inherits System.Windows.Forms.Form

    Public Property ModoOperacion() As String
#Region "EVENTOS DE CAJAS DE TEXTO"
    ''' <summary>
    ''' Looks up the trimmed postal code and fills state and municipality from the first returned
    ''' row only; an empty code, a Nothing table or zero rows leave both fields as they were.
    ''' </summary>
    Private Sub TomaCodigoPostal()
        Dim tr As DataTable
        If txtCP.Text.Trim <> String.Empty Then
            tr = mTRABAJADOR.GetCodigosPostales(txtCP.Text.Trim)
            If tr IsNot Nothing Then
                If tr.Rows.Count > 0 Then
                    ' The state combo is set through SelectedValue, so the "abreviacion" column
                    ' must match the combo's value member.
                    cmbEstado.SelectedValue = tr.Rows(0).Item("abreviacion")
                    txtMunicipio.Text = tr.Rows(0).Item("desmun").trim
                End If
            End If
        End If
    End Sub
    Private Sub txtCP_LostFocus(sender As Object, e As System.EventArgs) Handles txtCP.LostFocus
        TomaCodigoPostal()
    End Sub
    Private Sub cmbCambioPuesto_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbCambioPuesto.SelectedIndexChanged
        If cmbCambioPuesto.Visible Then
            Dim sCambioPuesto As String
            sCambioPuesto = cmbCambioPuesto.SelectedValue
            ' Only the "AA" choice reveals the seniority date and its label; this handler never
            ' hides them again.
            If sCambioPuesto.Trim = "AA" Then
                mskFechaAntiguedad.Visible = True
                lblFecAntiguedad.Visible = True
            End If
        End If
    End Sub
    Private Sub mskFechaAntiguedad_LostFocus(sender As Object, e As System.EventArgs) Handles mskFechaAntiguedad.LostFocus
        ' Masked text that is blank or not a date is skipped, since CDate would raise an exception
        ' on it. DateDiff counts whole days up to now, so a future date gives a negative
        ' count.
        If Not IsDate(mskFechaAntiguedad.Text.Trim) Then Exit Sub
        Dim antiguedad As Double = DateDiff(DateInterval.Day, CDate(mskFechaAntiguedad.Text.Trim), Now)
        Dim ANT_FACTOR As Double
        ' The \ operator does integer division that truncates toward zero, and one year is added.
        ' Example: 800 days gives 800\365 = 2, plus 1 = 3; a date 10 days ahead gives -10\365 = 0,
        ' plus 1 = 1; a date 800 days ahead gives -2 + 1 = -1.
        ANT_FACTOR = antiguedad \ 365 + 1
        ' Negative factors, which only come from dates more than a year in the future, are shown
        ' as 0.
        ANT_FACTOR = IIf(ANT_FACTOR >= 0, ANT_FACTOR, 0)
        lblAntFactor.Text = ANT_FACTOR.ToString

    End Sub
    Private Sub cmbCalcularNomina_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbCalcularNomina.SelectedIndexChanged
        ' lContinua is False while the form is filled programmatically, so the delete prompt
        ' appears only on a user change, in modify mode, when the first item is chosen.
        If lContinua Then
            If ModoOperacion = "M" Then
                If cmbCalcularNomina.SelectedIndex = 0 Then
                    If MessageBox.Show("Desea Borrar al Empleado del Periodo Actual ?", "ABC-Trabajadores", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        ' Removes the worker from the current period's payroll kardex, keyed by
                        ' company, payroll type and worker key.
                        Dim TR As DataTable = CLS_TRABAJADOR.BorraTrabajadorKardexNomina(txtCompania.Text.Trim, cmbTipoNomina.SelectedValue, txtClaveTrabajador.Text.Trim)
                    End If
                End If
            End If
        End If
    End Sub
#End Region
#Region "COMBO BOXS"
    Private Sub cmbEmpresa_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' TomaPropiedadesEmpresa runs before ClaveNuevaAlta so that the company settings, which
        ' may disable capture, are in place before a new key is proposed.
        If lContinua Then
            TomaPropiedadesEmpresa()
            ClaveNuevaAlta()
        End If
    End Sub

#End Region
#Region "METODOS Y FUNCIONES"
    ''' <summary>
    ''' In add mode only, asks for the next worker key for the selected company and puts it in the
    ''' key field; other modes leave the field untouched.
    ''' </summary>
    Private Sub ClaveNuevaAlta()
        Dim compa As String
        If _modo_operacion = "A" Then
            compa = cmbEmpresa.SelectedValue
            txtClaveTrabajador.Text = IIf(_modo_operacion = "A", CLS_TRABAJADOR.GetNextClaveTrabajadorByEmpresa(compa.Trim), "")
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all 18 print buttons; the clicked button picks the document caption and
    ''' the image column name passed to the report, and every listed button has a branch, so msg and
    ''' msgCampo are always set before use.
    ''' </summary>
    Private Sub btnImp1_Click(sender As Object, e As System.EventArgs) Handles btnImp1.Click _
                                       , btnImp18.Click, btnImp17.Click, btnImp16.Click, btnImp15.Click, btnImp14.Click, btnImp13.Click, btnImp12.Click, btnImp11.Click, btnImp10.Click, btnImp9.Click, btnImp8.Click, btnImp7.Click, btnImp6.Click, btnImp5.Click, btnImp4.Click, btnImp3.Click, btnImp2.Click
        Dim msg As String
        Dim msgCampo As String
        Dim RPT As RPT_IMAGEN_DOCUMENTOS
        Dim rvVisor As CR_VISOR


        If sender Is btnImp1 Then
            msg = "ACTA DE NACIMIENTO"
            msgCampo = "img_acta"
        ElseIf sender Is btnImp2 Then
            msg = "COMPROBANTE DE DOMICILIO"
            msgCampo = "img_comprobante_dom"
        ElseIf sender Is btnImp3 Then
            msg = "CREDENCIAL DE ELECTOR"
            msgCampo = "img_cred_elector"
        ElseIf sender Is btnImp4 Then
            msg = "CONSTANCIA DE ESTUDIOS"
            msgCampo = "img_cons_estudios"
        ElseIf sender Is btnImp5 Then
            msg = "HOJA DE IMSS"
            msgCampo = "img_imss"
        ElseIf sender Is btnImp6 Then
            msg = "CEDULA C.U.R.P."
            msgCampo = "img_curp"
        ElseIf sender Is btnImp7 Then
            msg = "CEDULA R.F.C."
            msgCampo = "img_rfc"
        ElseIf sender Is btnImp8 Then
            msg = "FOTOS"
            msgCampo = "img_fotos"
        ElseIf sender Is btnImp9 Then
            msg = "HOJA RETENSION INFONAVIT"
            msgCampo = "img_retencion"
        ElseIf sender Is btnImp10 Then
            msg = "CONSTANCIAS LABORALES"
            msgCampo = "img_laborales"
        ElseIf sender Is btnImp11 Then
            msg = "INDUCCION AL PUESTO"
            msgCampo = "img_induccion"
        ElseIf sender Is btnImp12 Then
            msg = "POLIZA DE SEGURO DE VIDA"
            msgCampo = "img_poliza"
        ElseIf sender Is btnImp13 Then
            msg = "TARJETA DE SALUD"
            msgCampo = "img_tarjeta_salud"
        ElseIf sender Is btnImp14 Then
            msg = "ORDEN DE LA CROC"
            msgCampo = "img_croc"
        ElseIf sender Is btnImp15 Then
            msg = "ANTECEDENTES NO PENALES"
            msgCampo = "img_antecedentes"
        ElseIf sender Is btnImp16 Then
            msg = "CARTILLA MILITAR"
            msgCampo = "img_cartilla"
        ElseIf sender Is btnImp17 Then
            msg = "LICENCIA DE MANEJO"
            msgCampo = "img_licencia_manejo"
        ElseIf sender Is btnImp18 Then
            msg = "PRUEBA DE NO GRAVIDEZ"
            msgCampo = "img_nogravidez"
        End If
        ' The report receives the worker key, the column to show and the caption as parameters;
        ' logon is applied to the report before parameters and source are set.
        Cursor.Current = Cursors.WaitCursor
        RPT = New RPT_IMAGEN_DOCUMENTOS
        rvVisor = New CR_VISOR
        rvVisor.ReporteLogon(RPT)
        RPT.SetParameterValue("@CLAVE_TRABAJADOR", txtClaveTrabajador.Text.Trim)
        RPT.SetParameterValue("@CAMPO", msgCampo.Trim)
        RPT.SetParameterValue("@DESCRIPCION", msg.Trim)
        rvVisor.crvVisor.ReportSource = RPT
        ' The viewer is modal, so the viewer and the report are disposed only after the user
        ' closes it.
        rvVisor.ShowDialog()
        rvVisor.Dispose()
        RPT.Close()
        RPT.Dispose()
    End Sub
    Private Sub txtTurnoActual_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTurnoActual.DoubleClick
        ' lContinua is cleared while the turn help runs, so filling txtTurnoActual from the help
        ' does not trigger the LostFocus check; it is restored afterward.
        lContinua = False
        ayudaTurnosActual()
        lContinua = True
    End Sub

    Private Sub txtTurnoActual_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTurnoActual.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaTurnosActual()
            lContinua = True
        End If
    End Sub
    Private Sub txtTurnoActual_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTurnoActual.LostFocus
        Dim FI As DataRow()
        Try
            If lContinua Then
                If txtTurnoActual.Text.Trim <> String.Empty Then
                    ' Single quotes are doubled so the typed key cannot break the DataTable.Select
                    ' filter string; the key must match a CLAVE_HORARIO row in dtTURNOS.
                    FI = dtTURNOS.Select("CLAVE_HORARIO='" & txtTurnoActual.Text.Trim.Replace("'", "''") & "'")
                    If FI.Length > 0 Then
                        'OK
                    Else
                        MessageBox.Show("Clave de Turno no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ' An unknown key is cleared and focus is sent back, so the user cannot
                        ' leave the field holding an invalid turn.
                        txtTurnoActual.Text = ""
                        txtTurnoActual.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtTurnoActual_LostFocus : " & ex.Message)
        End Try
    End Sub
    Private Sub TomaPropiedadesEmpresa()
        Try
            Dim Empresa As String
            ' The company code shown in txtCompania is copied from the combo and the field is
            ' locked, so it can only change through the combo.
            Empresa = cmbEmpresa.SelectedValue
            txtCompania.Enabled = False
            txtCompania.Text = Empresa.Trim
            CompaniaLostFocus()
            ' CC_APLICA and RESPETA_CVETRAB are read from mCATALOGOS right after this call, so it
            ' must run before those checks.
            mCATALOGOS.GetPropiedadesCatalogoCompanias(Empresa.Trim)
            If mCATALOGOS.CC_APLICA Then
                ValidaParametrosCaptura()
            End If
            txtClaveTrabajador.Enabled = True
            ' When the company keeps its own worker keys, the key field is locked; otherwise it
            ' stays editable.
            txtClaveTrabajador.Enabled = Not mCATALOGOS.RESPETA_CVETRAB
        Catch ex As Exception
            MessageBox.Show("TomaPropiedadesEmpresa : " & ex.Message)
        End Try
    End Sub
    Private Sub ValidaParametrosCaptura()
        Dim sDia As String
        Dim sNombreDia As String = Date.Today.ToString("dddd")
        Dim fAhora As Date
        Dim fHoraIni As Date
        Dim fHoraFin As Date
        Dim fAplicar As Date
        Try
            fAhora = Now
            ' Start and end times are built by taking the stored setting from character 11 on,
            ' appending it to today's date string and parsing with CDate, so both bounds fall on
            ' today.
            fHoraIni = CDate(CStr(Now.Date) & Mid(mCATALOGOS.CC_HORAINI.Trim, 11, 20))
            fHoraFin = CDate(CStr(Now.Date) & Mid(mCATALOGOS.CC_HORAFIN.Trim, 11, 20))
            ' The current-culture day name is cut to its first three letters and upper-cased, then
            ' matched against Spanish and English forms; in any other culture no branch matches
            ' and _ProcedeDia keeps its earlier value.
            sDia = Date.Today.ToString("ddddd")
            sDia = Mid(sDia, 1, 3).ToUpper
            If sDia = "LUN" Or sDia = "MON" Then
                sNombreDia = "LUNES"
                _ProcedeDia = mCATALOGOS.CC_LUN
            End If
            If sDia = "MAR" Or sDia = "TUE" Then
                sNombreDia = "MARTES"
                _ProcedeDia = mCATALOGOS.CC_MAR
            End If
            If sDia = "MIÉ" Or sDia = "WED" Then
                sNombreDia = "MIERCOLES"
                _ProcedeDia = mCATALOGOS.CC_MIE
            End If
            If sDia = "JUE" Or sDia = "THU" Then
                sNombreDia = "JUEVES"
                _ProcedeDia = mCATALOGOS.CC_JUE
            End If
            If sDia = "VIE" Or sDia = "FRI" Then
                sNombreDia = "VIERNES"
                _ProcedeDia = mCATALOGOS.CC_VIE
            End If
            If sDia = "SÁB" Or sDia = "SAT" Then
                sNombreDia = "SABADO"
                _ProcedeDia = mCATALOGOS.CC_SAB
            End If
            If sDia = "DOM" Or sDia = "SUN" Then
                sNombreDia = "DOMINGO"
                _ProcedeDia = mCATALOGOS.CC_DOM
            End If
            ' A day not enabled for the company locks the form and stops all further checks.
            If Not _ProcedeDia Then
                desabilitaCapturas()
                MessageBox.Show("No se permiten capturas en dia " & sNombreDia.Trim.ToUpper, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' Without next-day application, capture is allowed only between the start and end
            ' times, both bounds included.
            If Not mCATALOGOS.CC_APLICADIASIG Then
                _ProcedeHora = IIf(fAhora >= fHoraIni And fAhora <= fHoraFin, True, False)
                If Not _ProcedeHora Then
                    desabilitaCapturas()
                    MessageBox.Show("Capturas fuera de Horario", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If
            Dim lBuscar As Boolean
            Dim lFestivo As Boolean
            ' With next-day application, capture before the start time is refused; at exactly the
            ' start time it is also refused, because the test is strictly greater.
            If mCATALOGOS.CC_APLICADIASIG Then
                If Not (fAhora > fHoraIni) Then
                    desabilitaCapturas()
                    MessageBox.Show("Capturas Antes de las " & Mid(mCATALOGOS.CC_HORAINI.Trim, 11, 20) & " no Proceden.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                If fAhora >= fHoraIni And fAhora <= fHoraFin Then fAplicar = fAhora
                ' At or after the end time the capture is applied to the next day. Unless weekends
                ' are allowed, the loop keeps adding days while the date is Saturday, Sunday or a
                ' holiday. Example: Friday after the end time gives Saturday, then Sunday, then
                ' Monday, and Tuesday if Monday is a holiday.
                If Not (fAhora < fHoraFin) Then
                    fAplicar = fAhora.AddDays(1)
                    If Not mCATALOGOS.CC_APLICAFINSEM Then
                        lBuscar = True
                        While lBuscar
                            lFestivo = mCATALOGOS.GetEsFestivoByFecha(fAplicar.Date)
                            sDia = fAplicar.Date.ToString("ddddd")
                            sDia = Mid(sDia, 1, 3).ToUpper
                            If sDia = "SÁB" Or sDia = "SAT" Or sDia = "DOM" Or sDia = "SUN" Or lFestivo Then
                                fAplicar = fAplicar.AddDays(1)
                            Else
                                lBuscar = False
                            End If
                        End While
                    End If
                End If
                ' The chosen date goes into the date field for the current mode: add, rehire ("R")
                ' or modify.
                _cc_fecha_aplicar = fAplicar
                If _modo_operacion = "A" Then mskFechaAlta.Text = _cc_fecha_aplicar.ToShortDateString
                If _modo_operacion = "R" Then mskFechaIngreso.Text = _cc_fecha_aplicar.ToShortDateString
                If _modo_operacion = "M" Then mskFechaModificacion.Text = _cc_fecha_aplicar.ToShortDateString
            End If
        Catch ex As Exception
            MessageBox.Show("ValidaParametrosCaptura : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Locks the editable fields plus the key field and the save, history and HR inventory buttons;
    ''' nothing here re-enables them.
    ''' </summary>
    Private Sub desabilitaCapturas()
        DeshabilitaCampos()
        txtClaveTrabajador.Enabled = False
        btnGrabar.Enabled = False
        btnHistorial.Enabled = False
        btnInventarioRh.Enabled = False
      
    End Sub
    Private Sub ValidaRegistroGrabado()
        If _modo_operacion.Trim = "A" Then
            If Not _RegistroGuardado Then
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks a turn key against dtTURNOS and shows an error when it is missing; the check is
    ''' skipped, returning True, when lContinua is False or txtTurno is empty.
    ''' </summary>
    Private Function ValidaTurno(ByVal valor As String) As Boolean
        Dim FI As DataRow()
        Dim lGood As Boolean = True
        Try
            If lContinua Then
                If txtTurno.Text.Trim <> String.Empty Then
                    FI = dtTURNOS.Select("CLAVE_HORARIO='" & valor.Trim.Replace("'", "''") & "'")
                    If FI.Length > 0 Then
                        lGood = True
                    Else
                        MessageBox.Show("Clave de Turno no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        lGood = False
                    End If
                End If
            End If
            Return lGood
        Catch ex As Exception
            MessageBox.Show("ValidaTurno : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' The integrated daily salary is recalculated only on user changes, not while the form is
    ''' being filled.
    ''' </summary>
    Private Sub chkResAnt_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkResAnt.CheckedChanged
        If lContinua Then
            CalculaSalarioDiarioIntegrado()
        End If
    End Sub
    Private Sub txtCuentaBanco_LostFocus(sender As Object, e As System.EventArgs) Handles txtCuentaBanco.LostFocus
        If txtCuentaBanco.Text.Trim <> String.Empty Then
            ' The type code ("CTA", "CLA", "TAR") tells ValidaCuentas_ which number kind to check;
            ' True means the number already exists, so the message is shown and focus goes back to
            ' the field.
            If mTRABAJADOR.ValidaCuentas_(txtClaveTrabajador.Text.Trim, txtCuentaBanco.Text.Trim, "CTA") Then
                MessageBox.Show("El numero de Cuenta Banco ya existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtCuentaBanco.Focus()
            End If
        End If
    End Sub
    Private Sub txtCLABE_LostFocus(sender As Object, e As System.EventArgs) Handles txtCLABE.LostFocus
        If txtCLABE.Text.Trim <> String.Empty Then
            ' Same duplicate check as the bank account, applied to the CLABE number.
            If mTRABAJADOR.ValidaCuentas_(txtClaveTrabajador.Text.Trim, txtCLABE.Text.Trim, "CLA") Then
                MessageBox.Show("El numero de CLABE ya existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtCLABE.Focus()
            End If
        End If
    End Sub
    Private Sub txtNumTarjeta_LostFocus(sender As Object, e As System.EventArgs) Handles txtNumTarjeta.LostFocus
        If txtNumTarjeta.Text.Trim <> String.Empty Then
            ' Same duplicate check, applied to the card number.
            If mTRABAJADOR.ValidaCuentas_(txtClaveTrabajador.Text.Trim, txtNumTarjeta.Text.Trim, "TAR") Then
                MessageBox.Show("El numero de Tarjeta ya existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtNumTarjeta.Focus()
            End If
        End If
    End Sub

End Class
End Namespace
