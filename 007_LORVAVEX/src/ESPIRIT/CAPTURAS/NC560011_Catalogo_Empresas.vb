' Captures a company record on a Windows form, saves it and writes an audit-log entry for the
' save. The accept button first runs ValidaCapturas, then copies every control into a new
' CLS_GENERAL, calls ActualizaEmpresas, builds the _descripcionBITA text and hands it to
' CreaBitacora. Once a save succeeds, btnLogo is revealed so NC440011 can be opened for the same
' company key. The rest are helpers: a duplicate-key check when the key box loses focus, control
' toggling for the schedule and automatic-key options, and a keystroke filter for the manifest
' commission box.
Imports CLASESNASA.EntityClasses
Imports DevExpress.Data.Filtering
Imports DevExpress.Utils.Filtering.Internal
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC560011
    Inherits System.Windows.Forms.Form

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' A fresh CLS_GENERAL replaces mEMPRESA on every click, even when validation then fails
        ' and nothing is saved.
        mEMPRESA = New CLS_GENERAL()
        If ValidaCapturas() Then
            Try
                With mEMPRESA
                    .CveEmpresa = txtCveEmpresa.Text.Trim()
                    .Descripcion = txtDescripcion.Text.Trim()
                    .Rfc = txtRfc.Text.Trim()
                    .Calle = txtCalle.Text.Trim()
                    .Colonia = txtColonia.Text.Trim()
                    .Poblacion = txtPoblacion.Text.Trim()
                    .Municipio = txtMunicipio.Text.Trim()
                    .Estado = txtEstado.Text.Trim()
                    .Cp = txtCp.Text.Trim()
                    .Telefono1 = txtTelefono1.Text.Trim()
                    .Telefono2 = txtTelefono2.Text.Trim()
                    .Telefono3 = txtTelefono3.Text.Trim()
                    .Representante = txtRepresentante.Text.Trim()
                    .Ocupacion = txtOcupacion.Text.Trim()
                    .RegFonacot = txtRegFonacot.Text.Trim()
                    .RegInfonavit = txtRegInfonavit.Text.Trim()
                    .RegSiem = txtRegSiem.Text.Trim()
                    .RegEstatal = txtRegEstatal.Text.Trim()
                    .Usuario = _usuario.Trim()
                    ' SelectedValue is an Object and is passed as is, so a combo with no selection
                    ' hands Nothing to the entity.
                    .CvePerfil = cmbPerfiles.SelectedValue
                    .CveBanco = cmbBanco.SelectedValue
                    .CveGrupo = cmbGrupos.SelectedValue
                    .CveBancoBanco = txtClaveBanco.Text.Trim()
                    .CveSucursal = txtClaveSucursal.Text.Trim()
                    .CveOficinaGestora = txtOficinaGestora.Text.Trim()
                    .CveProdVales = txtProdVales.Text.Trim()
                    .SucursalKit = txtSucursalKit.Text.Trim()
                    .NumContratoBanco = txtNumContrato.Text.Trim()
                    .NumClienteBanco = txtNumCliente.Text.Trim()
                    .NumCuentaBanco = txtCuentaCargo.Text.Trim()
                    .CveProdNomina = txtProdNomina.Text.Trim()
                    .DarPreferencia = IIf(chkPreferencia.Checked, "SI", "NO")
                    .CtaConcentradora = txtCtaConcentradora.Text.Trim()
                    .CtaIva = txtCtaIva.Text.Trim()
                    .Iva = CDbl(txtiva.Text.Trim())
                    .CveBancoFA = cmbBancoFA.SelectedValue
                    .ContratoFA = txtContratoFA.Text.Trim()
                    .SubContratoFA = txtsubcontratoFA.Text.Trim()
                    .NombreCorto = txtNombreCorto.Text.Trim()
                    .Prefijo = txtPrefijo.Text.Trim()
                    .ReplicaCat = cmbReplica.Text.Trim()

                    .AplicaCC = chkAplicarCC.Checked
                    .AplicaDiaSig = chkAplicaDiaSig.Checked
                    .AplicaFinSem = chkAplicaFinSem.Checked
                    .LunCC = chkLunCC.Checked
                    .MarCC = chkMarCC.Checked
                    .MieCC = chkMieCC.Checked
                    .JueCC = chkJueCC.Checked
                    .VieCC = chkVieCC.Checked
                    .SabCC = chkSabCC.Checked
                    .DomCC = chkDomCC.Checked
                    ' Times are stored in 24-hour form, for example a picker at 2:05 PM gives
                    ' "14:05". Only the time part of the picker value is kept.
                    .HoraInicio = dtpHoraInicio.Value.ToString("HH:mm")
                    .HoraFinal = dtpHoraFinal.Value.ToString("HH:mm")
                    .ClaveAutomatica = chkClaveAuto.Checked
                    .Actividad = txtActividad.Text.Trim
                    .OrigenRecurso = cmbOrigenRecursos.SelectedValue
                    .RegimenFiscal = cmbRegimenFiscal.SelectedValue
                    .Aplica_CRP = IIf(chkAplicaCRP.Checked, "SI", "NO")
                    .Aplica_PsFiscal = IIf(chkPrevisionFiscal.Checked, "SI", "NO")
                    .Aplica_Uma = IIf(chkAplicaUma.Checked, "SI", "NO")
                    .Segmento = IIf(chkSegmento.Checked, "SI", "NO")
                    .AplicaEmpleados = IIf(chkAplicaEmpleados.Checked, "SI", "NO")
                    .AplicaDevISR = IIf(chkAplicaDevISR.Checked, "SI", "NO")
                    .AplicaCobroSUBS = IIf(chkAplicaCobroSUBS.Checked, "SI", "NO")
                    .NumDigitos = Convert.ToInt32(NumDigitos.Value)
                    .RespetaAsig = IIf(chkRespetarCve.Checked, "SI", "NO")
                    .CerosIzq = IIf(chkRellenar.Checked, "SI", "NO")
                    .ComMan = CDbl(txtComMan.Text.Trim())
                    .BloqBaja = cmbBloqBaja.Text.Trim
                End With
                ' Everything after this line runs only if the save returned without throwing, so
                ' the audit log never records a failed save.
                mEMPRESA.ActualizaEmpresas()
                ' Operacion "A" is logged as ALTA. Any other value, after trimming, is logged as
                ' EDITAR.
                _descripcionBITA = "CATALOGO EMPRESAS, GRABAR Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
                ' The logged key comes from the form's CveEmpresa member, not from txtCveEmpresa.
                _descripcionBITA += ", Empresa: " & CveEmpresa.Trim
                _descripcionBITA += ", Descripcion: " & txtDescripcion.Text.Trim & ", RFC : " & txtRfc.Text.Trim
                _descripcionBITA += ", Representante : " & txtRepresentante.Text.Trim & ", Ocupacion : " & txtOcupacion.Text.Trim
                ' SelectedValue is converted to text before trimming. A combo with no selection
                ' is logged with an empty key.
                _descripcionBITA += ", Perfil : " & Convert.ToString(cmbPerfiles.SelectedValue).Trim & "-" & cmbPerfiles.Text.Trim
                _descripcionBITA += ", Banco : " & Convert.ToString(cmbBanco.SelectedValue).Trim & "-" & cmbBanco.Text.Trim
                _descripcionBITA += ", Grupo Empresa : " & Convert.ToString(cmbGrupos.SelectedValue).Trim & "-" & cmbGrupos.Text.Trim
                _descripcionBITA += ", Clave Banco : " & txtClaveBanco.Text.Trim & ", Sucursal : " & txtClaveSucursal.Text.Trim
                _descripcionBITA += ", Oficina Gestora : " & txtOficinaGestora.Text.Trim & ", Prod. Vales : " & txtProdVales.Text.Trim
                _descripcionBITA += ", Sucursal Kit : " & txtSucursalKit.Text.Trim & ", Num. Contrato : " & txtNumContrato.Text.Trim
                _descripcionBITA += ", Num. Cliente : " & txtNumCliente.Text.Trim & ", Cuenta Cargo : " & txtCuentaCargo.Text.Trim
                _descripcionBITA += ", Prod. Nomina : " & txtProdNomina.Text.Trim & ", Preferencia : " & IIf(chkPreferencia.Checked, "SI", "NO")
                _descripcionBITA += ", CtaConcentradora: " & txtCtaConcentradora.Text.Trim
                _descripcionBITA += ", Digitos: " & NumDigitos.Value.ToString()
                _descripcionBITA += ", Respetar Asignada: " & IIf(chkRespetarCve.Checked, "SI", "NO")
                _descripcionBITA += ", Ceros Izquierda: " & IIf(chkRellenar.Checked, "SI", "NO")
                _descripcionBITA += ", CtaIva: " & txtCtaIva.Text.Trim & ",   Iva: " & txtiva.Text.Trim
                _descripcionBITA += ", Banco FA : " & Convert.ToString(cmbBancoFA.SelectedValue).Trim & "-" & cmbBancoFA.Text.Trim
                _descripcionBITA += ", Contrato FA : " & txtContratoFA.Text.Trim
                _descripcionBITA += ", Sub-Contrato FA : " & txtsubcontratoFA.Text.Trim
                _descripcionBITA += ", Nombre Corto : " & txtNombreCorto.Text.Trim
                _descripcionBITA += ", Prefijo : " & txtPrefijo.Text.Trim
                _descripcionBITA += ", Replica Cat. : " & cmbReplica.Text.Trim

                _descripcionBITA += ", Aplicar Horario : " & IIf(chkAplicarCC.Checked, "SI", "NO")
                _descripcionBITA += ", Dia Sig. : " & IIf(chkAplicaDiaSig.Checked, "SI", "NO")

                _descripcionBITA += ", Fin Sem. : " & IIf(chkAplicaFinSem.Checked, "SI", "NO")
                _descripcionBITA += ", Lun : " & IIf(chkLunCC.Checked, "SI", "NO")

                _descripcionBITA += ", Mar : " & IIf(chkMarCC.Checked, "SI", "NO")
                _descripcionBITA += ", Mie : " & IIf(chkMieCC.Checked, "SI", "NO")

                _descripcionBITA += ", Jue : " & IIf(chkJueCC.Checked, "SI", "NO")
                _descripcionBITA += ", Vie : " & IIf(chkVieCC.Checked, "SI", "NO")

                _descripcionBITA += ", Sab : " & IIf(chkSabCC.Checked, "SI", "NO")
                _descripcionBITA += ", Dom : " & IIf(chkDomCC.Checked, "SI", "NO")

                _descripcionBITA += ", Hr. Ini : " & dtpHoraInicio.Value.ToShortTimeString
                _descripcionBITA += ", Hr. Fin : " & dtpHoraFinal.Value.ToShortTimeString
                _descripcionBITA += ", Clave Automatica : " & IIf(chkClaveAuto.Checked, "SI", "NO")
                _descripcionBITA += ", Actividad : " & txtActividad.Text.Trim()
                _descripcionBITA += ", Origen Recurso : " & cmbOrigenRecursos.Text.Trim
                _descripcionBITA += ", Regimen Fiscal : " & cmbRegimenFiscal.SelectedValue
                _descripcionBITA += ", Aplica CRP : " & IIf(chkAplicaCRP.Checked, "SI", "NO")
                _descripcionBITA += ", Prev. Fiscal : " & IIf(chkPrevisionFiscal.Checked, "SI", "NO")
                _descripcionBITA += ", Aplica UMA : " & IIf(chkAplicaUma.Checked, "SI", "NO")
                _descripcionBITA += ", Aplica Segmento : " & IIf(chkSegmento.Checked, "SI", "NO")
                _descripcionBITA += ", Aplica Empleados : " & IIf(chkAplicaEmpleados.Checked, "SI", "NO")
                _descripcionBITA += ", Aplica Dev. ISR : " & IIf(chkAplicaDevISR.Checked, "SI", "NO")
                _descripcionBITA += ", Aplica Cobro SUBS : " & IIf(chkAplicaCobroSUBS.Checked, "SI", "NO")
                _descripcionBITA += ", Comision Manifiesto : " & txtComMan.Text.Trim
                _descripcionBITA += ", Bloquea Baja : " & cmbBloqBaja.Text.Trim

                ' CreaBitacora catches its own errors, so a logging failure still reaches the
                ' success message and reveals btnLogo.
                CreaBitacora()
                MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' btnLogo becomes usable only after a successful save, so the follow-up form opens
                ' for a company that has been saved.
                btnLogo.Visible = True
            Catch ex As Exception
                ' Any conversion or save error is shown prefixed with the handler name, and
                ' btnLogo keeps its previous visibility.
                MessageBox.Show("btnAceptar_Click : " & ex.Message)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Warns about a key that already exists in the company catalog. It reloads the catalog into
    ''' dtEMPRESAS2 on every call and filters it on column cve153. It does not check Operacion, so
    ''' any key found in the catalog is rejected, whichever operation is in progress.
    ''' </summary>
    Private Sub ValidaExiste()
        Dim sCveClet As String
        sCveClet = txtCveEmpresa.Text.Trim
        dtEMPRESAS2 = CLS_GENERAL.GetCatEmpresas("")
        Dim fila() As DataRow
        ' Single quotes are doubled so the DataTable filter stays a valid string literal. For
        ' example, the key O'B becomes cve153='O''B'.
        fila = dtEMPRESAS2.Select("cve153='" & txtCveEmpresa.Text.Trim.Replace("'", "''") & "'")
        If fila.Length > 0 Then
            MessageBox.Show("Clave de empresa ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Clearing the key means ValidaCapturas will block a save until a different key is
            ' entered.
            txtCveEmpresa.Text = ""
            txtCveEmpresa.Focus()
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Checks the key, description and RFC in that order. It stops at the first blank field, shows
    ''' its message and moves focus there, so only one error is reported per click.
    ''' </summary>
    Private Function ValidaCapturas() As Boolean
        ValidaCapturas = True

        If txtCveEmpresa.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtCveEmpresa.Focus()
            Exit Function
        End If
        If txtDescripcion.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtDescripcion.Focus()
            Exit Function
        End If
        If txtRfc.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : RFC", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtRfc.Focus()
            Exit Function
        End If
        Return ValidaCapturas
    End Function
    ''' <summary>
    ''' Runs on every focus loss from the key box, so tabbing out with an existing key clears it at
    ''' once.
    ''' </summary>
    Private Sub txtCveEmpresa_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCveEmpresa.LostFocus
        ValidaExiste()
    End Sub
    ''' <summary>
    ''' Opens NC440011 modally in operation "E" with the current key and an empty branch key. The
    ''' form is disposed as soon as the dialog closes.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogo.Click
        'Se llama automaticamente a la forma y se edita la matriz y revisión.
        Dim Q As New NC440011
        Q.CveEmpresa = txtCveEmpresa.Text.Trim
        Q.CveSucursal = ""
        Q.Operacion = "E"
        Q.ShowDialog()
        Q.Dispose()
    End Sub
    ''' <summary>
    ''' Writes one audit row with date, time, login, executable path plus form name, description and
    ''' computer name.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim Bita As New CLS_PARAMETROS
            ' Mid keeps only the first 2000 characters. A 2300-character description loses its
            ' last 300, which are mostly the trailing flags.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            With Bita
                .Bita_Fecha = Now.Date
                ' The time is stored separately from the date as a 24-hour string with seconds,
                ' for example "14:05:09".
                .Bita_Hora = Format(Date.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = _descripcionBITA
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With
        Catch ex As Exception
            ' The error is only shown here. The company save that preceded this call stays in
            ' place.
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
    Private Sub chkAplicarCC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAplicarCC.CheckedChanged
        HabilitaABC()
    End Sub

    ''' <summary>
    ''' Enables or disables the time pickers, the next-day and weekend options, the seven weekday
    ''' boxes and their three labels, all following chkAplicarCC. Their checked values are left as
    ''' they are, so btnAceptar still saves them while they are disabled.
    ''' </summary>
    Private Sub HabilitaABC()
        dtpHoraInicio.Enabled = chkAplicarCC.Checked
        dtpHoraFinal.Enabled = chkAplicarCC.Checked

        chkAplicaDiaSig.Enabled = chkAplicarCC.Checked
        chkAplicaFinSem.Enabled = chkAplicarCC.Checked

        chkLunCC.Enabled = chkAplicarCC.Checked
        chkMarCC.Enabled = chkAplicarCC.Checked
        chkMieCC.Enabled = chkAplicarCC.Checked
        chkJueCC.Enabled = chkAplicarCC.Checked
        chkVieCC.Enabled = chkAplicarCC.Checked
        chkSabCC.Enabled = chkAplicarCC.Checked
        chkDomCC.Enabled = chkAplicarCC.Checked

        Label41.Enabled = chkAplicarCC.Checked
        Label42.Enabled = chkAplicarCC.Checked
        Label43.Enabled = chkAplicarCC.Checked
    End Sub

    ''' <summary>
    ''' Checking the automatic-key box enables and checks both dependent options. Unchecking it
    ''' disables them and clears them too, so they are saved as "NO".
    ''' </summary>
    Private Sub chkClaveAuto_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkClaveAuto.CheckedChanged
        chkRellenar.Enabled = chkClaveAuto.Checked
        chkRespetarCve.Enabled = chkClaveAuto.Checked

        chkRellenar.Checked = chkClaveAuto.Checked
        chkRespetarCve.Checked = chkClaveAuto.Checked
    End Sub

    ''' <summary>
    ''' Filters keystrokes in the commission box. A zero from SoloNumeros sets Handled so the
    ''' character never reaches the text.
    ''' </summary>
    Private Sub txtComMan_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtComMan.KeyPress
        Dim Key As Short

        ' Asc returns the character code, for example 53 for "5" and 8 for backspace.
        Key = Asc(e.KeyChar)

        Key = SoloNumeros(Key, DirectCast(sender, System.Windows.Forms.TextBox).Text)

        If Key = 0 Then
            e.Handled = True

        Else
            e.Handled = False
        End If

    End Sub

    ''' <summary>
    ''' Returns the code unchanged for backspace (8), a digit or a period, and 0 for anything else.
    ''' For example, "a" (97) is not found by InStr and gives 0, so it is rejected. The texto
    ''' argument plays no part in the result.
    ''' </summary>
    Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short

        If Keyascii = 8 Then

            Return Keyascii

        End If

        ' Only the single character is checked, not the whole text, so a second period is still
        ' accepted here. Such text is later rejected by CDbl on save.
        If InStr("1234567890.", Chr(Keyascii)) = 0 Then

            SoloNumeros = 0

        Else

            SoloNumeros = Keyascii

        End If

    End Function
End Class
End Namespace
