' Saves one concept catalog record from this form, validating required fields and writing an audit
' entry after each save. On accept, btnAceptar_Click checks required fields, turns combo and
' checkbox states into stored codes in form-level fields, copies every control into mCONCEPTO,
' inserts it, and then builds the _descripcionBITA text that CreaBitacora writes. Reglamento is
' shared by the save path and ValidaReglamento, which map it to and from the ISPT combo in
' opposite directions. Changing the type resets that combo and rebinds the SAT reference list, but
' only while lcontinua is True. Key-press and lost-focus handlers filter the cap limits and check
' key and description as the user types.
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.CAPTURAS.CLS_CONCEPTO
Imports LORVAVEX.ZALBENO.CAPTURAS.CLS_PARAMETROS
Namespace ESPIRIT.CAPTURAS
Partial Public Class NC510011
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Nothing is saved unless ValidaCapturas returns True. Any exception from the insert or the
    ''' audit text lands in the catch, which shows the message and leaves the form and its values as
    ''' they were.
    ''' </summary>
    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        If ValidaCapturas() Then
            ' The stored type and frequency codes are the first character of the displayed text,
            ' so item texts must begin with their code letter.
            Tipo_pdc = Mid(Me.cmbTipo.Text, 1, 1)
            ' "si" or " Si " also give "V", because the text is upper-cased and trimmed; any other
            ' text, including empty, gives "B".
            Vigente = IIf(Me.cmbVigente.Text.ToUpper.Trim = "SI", "V", "B")
            Frecuencia = Mid(Me.cmbFrecuencia.Text, 1, 1)
            AplicaPoliza = IIf(Me.chkAplicaPoliza.Checked = True, "SI", "NO")
            ' Indexes 0 to 3 map to 80, 86, 79 and 0, the reverse of ValidaReglamento, so both
            ' maps must change together. With no selection (index -1), Reglamento keeps whatever
            ' value it already held.
            If Me.cmbCalculoISPT.SelectedIndex = 0 Then
                Reglamento = 80
            ElseIf Me.cmbCalculoISPT.SelectedIndex = 1 Then
                Reglamento = 86
            ElseIf Me.cmbCalculoISPT.SelectedIndex = 2 Then
                Reglamento = 79
            ElseIf Me.cmbCalculoISPT.SelectedIndex = 3 Then
                Reglamento = 0
            End If
            Finiquitos = Me.cmbFiniquitos.Text.ToUpper.Trim
            Variabilidad = Me.cmbVariabilidad.Text.ToUpper.Trim
            Saldos = Me.cmbAplicaSaldos.Text.ToUpper.Trim
            ' Only index 0 stores "SI"; every other index, including no selection, stores "NO".
            Resta = IIf(Me.cmbOperacion.SelectedIndex = 0, "SI", "NO")
            Impresion = Me.cmbImpresion.Text.ToUpper.Trim
            Totaliza = Me.cmbTotaliza.Text.ToUpper.Trim

            ' Blank limits are written back as "0" into the boxes themselves, so the CDbl calls
            ' below and the audit text both see "0". Text that the key filter lets through but
            ' that is not a number, such as "1.2.3", still makes CDbl throw and ends in the catch.
            txtTopeCap1.Text = IIf(txtTopeCap1.Text.Trim = String.Empty, "0", txtTopeCap1.Text.Trim)
            txtTopeCap2.Text = IIf(txtTopeCap2.Text.Trim = String.Empty, "0", txtTopeCap2.Text.Trim)
            txtTopeCap3.Text = IIf(txtTopeCap3.Text.Trim = String.Empty, "0", txtTopeCap3.Text.Trim)
            Try
                With mCONCEPTO
                    .Clave = Me.txtClave.Text.Trim
                    .Descripcion = Me.txtDescripcion.Text.Trim
                    ' Val reads only the leading number, so "12a" stores 12 and "abc" stores 0.
                    .Orden = Val(Me.txtOrden.Text)
                    .TipoConcepto = Tipo_pdc
                    .Estado = Vigente
                    .Frecuencia = Frecuencia
                    .Reglamento = Reglamento
                    .Finiquitos = Finiquitos
                    .Variabilidad = Variabilidad
                    .texto_cap1 = txtCap1.Text.Trim
                    .texto_cap2 = txtCap2.Text.Trim
                    .texto_cap3 = txtCap3.Text.Trim
                    .Saldos = Saldos
                    .Resta = Resta
                    .CtaCargo = txtCargo.Text.Trim
                    .CtaCredito = txtCredito.Text.Trim
                    .ExPesos = txtEXpesos.Text.Trim
                    .ExSM = txtEXsm.Text.Trim
                    .seImprime = Impresion
                    .SeTotaliza = Totaliza
                    ' AplicaFiniquito, EGPGrupo and Segmento_Finiquito store the combo's
                    ' SelectedIndex rather than its text, so reordering those combo items changes
                    ' the meaning of saved values.
                    .AplicaFiniquito = cmbAplicaFiniquito.SelectedIndex
                    .MELRETIXRenglon = cmbSeccionMELRETIX.SelectedValue
                    .MELRETIXRubro = Mid(cmbRubro.Text.Trim, 1, 1)
                    .EGPGrupo = cmbEGPGrupo.SelectedIndex
                    .GastosAusentismo = cmbGastosAuse.Text.Trim
                    .AplicaPSN = cmbAplicaPSN.Text.Trim
                    .AplicaIETU = cmbAplicaIETU.Text.Trim
                    .RefCruzada = txtRefCruzada.Text.Trim
                    .CapturasCeros = cmbMostrarCapturas.Text.Trim
                    ' The saved value is the CLAVE column bound in FiltraReferenciasSAT, while the
                    ' audit line below records the DESCRIPCION display text instead.
                    .ReferenciaSAT = CStr(cmbReferenciaSAT.SelectedValue)
                    .AplicaPoliza = AplicaPoliza.Trim
                    .AplicaNomina = cmbAplicaNomina.Text.Trim
                    .AplicaPtu = cmbAplicaPtu.Text.Trim
                    .AplicaAguinaldo = cmbAplicaAguinaldo.Text.Trim
                    .AplicaFondoAhorro = cmbAplicaFondoAhorro.Text.Trim
                    .AplicaEspecial = cmbAplicaEspecial.Text.Trim
                    .AplicaContingencia = cmbAplicaCont.Text.Trim
                    .AplicaEspecial2 = cmbAplicaEspecial2.Text.Trim
                    .CriterioCalculo = txtCriterio.Text.Trim
                    .Rec_NOM = cmbRecNom.Text.Trim
                    .Rec_PA = cmbRecPA.Text.Trim
                    .Rec_SIN = cmbRecSIN.Text.Trim
                    .Categoria = cmbCategoria.Text.Trim
                    .AplicaDepto = IIf(chkAplicaDepto.Checked = True, "SI", "NO")
                    .Auxiliar1 = txtAuxiliar1.Text.Trim
                    .Auxiliar2 = txtAuxiliar2.Text.Trim
                    .Desglozar = IIf(chkDesglozar.Checked = True, "SI", "NO")
                    .ClaseCon = cmbClase.Text.Trim
                    .PS_Fiscal = cmbPSFiscal.Text.Trim
                    .AplicaUMA = cmbAplicaUMA.Text.Trim
                    .TopeCap1 = CDbl(txtTopeCap1.Text.Trim)
                    .TopeCap2 = CDbl(txtTopeCap2.Text.Trim)
                    .TopeCap3 = CDbl(txtTopeCap3.Text.Trim)
                    .Segmento_Finiquito = cmbSegmento.SelectedIndex
                    .RefNeg = CStr(cmbRefNeg.SelectedValue)
                    .ExentoUMA = cmbExentoUma.Text.Trim
                    .Atnom = cmbAtnom.Text.Trim
                    .Atfin = cmbAtfin.Text.Trim
                End With
                ' The same insert call runs for a new record and for an edit; Operacion only
                ' changes the audit wording, where "A" gives ALTA and any other value gives
                ' EDITAR.
                mCONCEPTO.InsertCatalogoConceptosByConcepto()
                ' The audit text is built only after the insert returns, so a failed insert leaves
                ' no audit entry.
                _descripcionBITA = "CATALOGO CONCEPTOS, GRABAR Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")

                _descripcionBITA += ", Concepto: " & txtClave.Text.Trim & "-" & txtDescripcion.Text.Trim
                _descripcionBITA += ", Orden: " & txtOrden.Text.Trim
                _descripcionBITA += ", Tipo: " & Tipo_pdc.Trim
                _descripcionBITA += ", Vigente: " & Vigente.Trim
                _descripcionBITA += ", Frecuencia: " & Frecuencia.Trim
                _descripcionBITA += ", Reglamento: " & Reglamento
                _descripcionBITA += ", Finiquitos: " & Finiquitos.Trim
                _descripcionBITA += ", Variabilidad: " & Variabilidad.Trim
                _descripcionBITA += ", CAP1: " & txtCap1.Text.Trim
                _descripcionBITA += ", CAP2: " & txtCap2.Text.Trim
                _descripcionBITA += ", CAP3: " & txtCap3.Text.Trim
                _descripcionBITA += ", Saldos: " & Saldos.Trim
                _descripcionBITA += ", Resta: " & Resta.Trim
                _descripcionBITA += ", CTA de Cargo: " & txtCargo.Text.Trim
                _descripcionBITA += ", CTA de Credito: " & txtCredito.Text.Trim
                _descripcionBITA += ", Exento Pesos: " & txtEXpesos.Text.Trim
                _descripcionBITA += ", Exento SM: " & txtEXsm.Text.Trim
                _descripcionBITA += ", Impresion: " & Impresion.Trim
                _descripcionBITA += ", Totaliza: " & Totaliza.Trim
                ' For the fields saved as an index, the audit records the displayed text rather
                ' than the saved number.
                _descripcionBITA += ", Aplica Finiquito: " & cmbAplicaFiniquito.Text.Trim
                _descripcionBITA += ", EGPGrupo: " & cmbEGPGrupo.Text.Trim
                _descripcionBITA += ", MELRETIX Rubro: " & cmbRubro.Text.Trim
                _descripcionBITA += ", Gastos Ause: " & cmbGastosAuse.Text.Trim
                _descripcionBITA += ", Aplica PSN: " & cmbAplicaPSN.Text.Trim
                _descripcionBITA += ", Aplica IETU: " & cmbAplicaIETU.Text.Trim
                _descripcionBITA += ", Ref Cruzada: " & txtRefCruzada.Text.Trim
                _descripcionBITA += ", Mostrar Capturas Ceros: " & cmbMostrarCapturas.Text.Trim
                _descripcionBITA += ", Referencia SAT: " & cmbReferenciaSAT.Text.Trim
                _descripcionBITA += ", AplicaPoliza: " & AplicaPoliza.Trim
                _descripcionBITA += ", Aplica Nomina: " & cmbAplicaNomina.Text.Trim
                _descripcionBITA += ", Aplica Ptu: " & cmbAplicaPtu.Text.Trim
                _descripcionBITA += ", Aplica Aguinaldo: " & cmbAplicaAguinaldo.Text.Trim
                _descripcionBITA += ", Aplica FondoAhorro: " & cmbAplicaFondoAhorro.Text.Trim
                _descripcionBITA += ", Aplica Especial: " & cmbAplicaEspecial.Text.Trim
                _descripcionBITA += ", Aplica Contingencia: " & cmbAplicaCont.Text.Trim
                _descripcionBITA += ", Aplica Especial2: " & cmbAplicaEspecial2.Text.Trim
                _descripcionBITA += ", Recibo Nomina : " & cmbRecNom.Text.Trim
                _descripcionBITA += ", Recibo Pension : " & cmbRecPA.Text.Trim
                _descripcionBITA += ", Recibo Sindicato : " & cmbRecSIN.Text.Trim
                _descripcionBITA += ", Categoria : " & cmbCategoria.Text.Trim
                _descripcionBITA += ", Aplica Depto: " & IIf(chkAplicaDepto.Checked = True, "SI", "NO")
                _descripcionBITA += ", Auxiliar 1 : " & txtAuxiliar1.Text.Trim
                _descripcionBITA += ", Auxiliar 2 : " & txtAuxiliar2.Text.Trim
                _descripcionBITA += ", Desglozar : " & IIf(chkDesglozar.Checked = True, "SI", "NO")
                _descripcionBITA += ", Clase : " & cmbClase.Text.Trim
                _descripcionBITA += ", PS Fiscal : " & cmbPSFiscal.Text.Trim
                _descripcionBITA += ", Aplica UMA : " & cmbAplicaUMA.Text.Trim
                _descripcionBITA += ", Exento UMA: " & cmbExentoUma.Text.Trim
                _descripcionBITA += ", Tope Cap1 : " & txtTopeCap1.Text.Trim
                _descripcionBITA += ", Tope Cap2 : " & txtTopeCap2.Text.Trim
                _descripcionBITA += ", Tope Cap3 : " & txtTopeCap3.Text.Trim
                _descripcionBITA += ", Segmento : " & cmbSegmento.Text.Trim
                _descripcionBITA += ", Ref Neg : " & cmbRefNeg.Text.Trim
                _descripcionBITA += ", At nom : " & cmbAtnom.Text.Trim
                _descripcionBITA += ", At fin : " & cmbAtfin.Text.Trim

                ' CreaBitacora catches its own errors, so a failed audit write still shows this
                ' success message.
                CreaBitacora()
                MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Runs on every exit from the key box, even when it is empty, and looks the typed key up in
    ''' the catalog.
    ''' </summary>
    Private Sub txtClave_LostFocus(sender As Object, e As EventArgs) Handles txtClave.LostFocus
        ValidaExiste()
    End Sub

    Private Sub ValidaExiste()
        Dim Concepto As String

        Concepto = Me.txtClave.Text.Trim
        ' The lookup already filters by key; the Select then demands an exact CLAVE_CONCEPTO match
        ' and doubles any apostrophe, so a key such as O'X stays a valid filter literal. A match
        ' clears the key and puts focus back on it.
        dtCONCEPTOS = CLS_CONCEPTO.GetCatalogoConceptosByConcepto(Concepto)
        Dim rwCONCEPTO() As DataRow = dtCONCEPTOS.Select("CLAVE_CONCEPTO='" & txtClave.Text.Trim.Replace("'", "''") & "'")
        If rwCONCEPTO.Length > 0 Then
            MessageBox.Show("Clave de Concepto ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtClave.Text = ""
            Me.txtClave.Focus()
        End If
    End Sub

    ''' <summary>
    ''' A blank or all-space description is cleared to "" and focus is put back, so the user cannot
    ''' tab past it empty.
    ''' </summary>
    Private Sub txtDescripcion_LostFocus(sender As Object, e As EventArgs) Handles txtDescripcion.LostFocus
        If Me.txtDescripcion.Text.Trim = "" Then
            MessageBox.Show("Debe capturar descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtDescripcion.Text = ""
            Me.txtDescripcion.Focus()
        End If
    End Sub
    ''' <summary>
    ''' All three checks run without stopping at the first failure, so a form with all three fields
    ''' blank shows three messages in order. Orden is checked only for being non-blank; its number
    ''' comes from Val at save time.
    ''' </summary>
    Private Function ValidaCapturas() As Boolean
        Dim respuesta As Boolean

        respuesta = True

        If Me.txtClave.Text.Trim = "" Then
            respuesta = False
            MessageBox.Show("Debe capturar : Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
        If Me.txtDescripcion.Text.Trim = "" Then
            respuesta = False
            MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
        If Me.txtOrden.Text.Trim = "" Then
            respuesta = False
            MessageBox.Show("Debe capturar : Orden", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

        Return respuesta
    End Function

    ''' <summary>
    ''' Returns the key code to accept the key, or 0 to reject it. Backspace (8) always passes;
    ''' otherwise only digits, semicolon and period pass, so "5" returns 53 and "a" returns 0.
    ''' </summary>
    Public Function SoloNumeros(Keyascii As Short, texto As String) As Short
        Select Case Keyascii
            Case 8
                SoloNumeros = Keyascii
            Case Else
                If InStr("1234567890;.", Chr(Keyascii)) = 0 Then
                    SoloNumeros = 0
                Else
                    SoloNumeros = Keyascii
                End If
        End Select
    End Function
    ''' <summary>
    ''' Because index 0 is set before ValidaReglamento runs, a stored Reglamento outside the four
    ''' mapped values leaves the first entry selected.
    ''' </summary>
    Private Sub StatusCombos()
        ' A type other than the first forces "no ISPT" (Reglamento 0) and locks the combo.
        ' Only for the first type does ValidaReglamento run after this default, so a stored
        ' Reglamento of 80, 86, 79 or 0 re-selects its own entry.
        Me.cmbCalculoISPT.SelectedIndex = IIf(Me.cmbTipo.SelectedIndex <> 0, 3, 0)
        If Me.cmbTipo.SelectedIndex = 0 Then ValidaReglamento()
        Me.cmbCalculoISPT.Enabled = IIf(Me.cmbTipo.SelectedIndex <> 0, False, True)
    End Sub
    ''' <summary>
    ''' Any Reglamento other than 80, 86, 79 or 0 leaves the current selection unchanged.
    ''' </summary>
    Private Sub ValidaReglamento()
        If Reglamento = 80 Then
            Me.cmbCalculoISPT.SelectedIndex = 0
        ElseIf Reglamento = 86 Then
            Me.cmbCalculoISPT.SelectedIndex = 1
        ElseIf Reglamento = 79 Then
            Me.cmbCalculoISPT.SelectedIndex = 2
        ElseIf Reglamento = 0 Then
            Me.cmbCalculoISPT.SelectedIndex = 3
        End If
    End Sub
    ''' <summary>
    ''' Writes one audit row holding the date, the time, the login, the executable path with this
    ''' form's name, the _descripcionBITA text and the machine name. Errors are shown, not rethrown.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim mPARAMETROS As CLS_PARAMETROS
            mPARAMETROS = New CLS_PARAMETROS
            Dim glogin As String
            Dim gpc As String
            ' Text longer than 2000 characters is cut to its first 2000; shorter text passes
            ' through whole.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            With mPARAMETROS
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(Date.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = _descripcionBITA
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' While lcontinua is False, type changes neither reset the ISPT combo nor rebind the SAT
    ''' references.
    ''' </summary>
    Private Sub cmbTipo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTipo.SelectedIndexChanged
        If lcontinua Then
            StatusCombos()
            FiltraReferenciasSAT()
        End If
    End Sub
    Private Sub FiltraReferenciasSAT()
        ' The list is requested by the first character of the type text, the same code saved as
        ' TipoConcepto, so each type shows only its own references.
        dtREFERENCIASAT = CLS_GENERAL.GetCatalogoConceptosReferenciasSAT(Mid(Me.cmbTipo.Text.Trim, 1, 1))
        cmbReferenciaSAT.DataSource = dtREFERENCIASAT
        cmbReferenciaSAT.DisplayMember = "DESCRIPCION"
        cmbReferenciaSAT.ValueMember = "CLAVE"
        ' This selects the first reference by default when the table has rows.
        If dtREFERENCIASAT IsNot Nothing AndAlso dtREFERENCIASAT.Rows.Count > 0 Then
            cmbReferenciaSAT.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' The selected tab index is passed as the sequence, so each tab can have its own help video.
    ''' </summary>
    Private Sub LinkLabel1_Click(sender As Object, e As EventArgs) Handles LinkLabel1.Click
        Ejecuta_Link_Video(tcConceptos.SelectedIndex)
    End Sub
    Private Sub Ejecuta_Link_Video(Secuencia As Integer)
        Try
            Dim pLink As String
            Dim Pantalla As String
            Dim Modulo As String

            Pantalla = Me.Name.Trim
            Modulo = IO.Path.GetFileName(Application.ExecutablePath)
            ' Drops the last four characters of the executable file name, so "APP.exe" becomes
            ' "APP", the module name used for the lookup.
            Modulo = Mid(Modulo.Trim, 1, Len(Modulo.Trim) - 4)
            pLink = CLS_CATALOGOS.GetLinkURLVideo(Modulo.Trim, Pantalla.Trim, Secuencia)
            ' An empty link shows a no-video message instead of starting a process; any exception,
            ' including a failed start, shows the generic video error.
            If pLink.Trim <> String.Empty Then
                System.Diagnostics.Process.Start("Iexplore.exe", pLink.Trim)
            Else
                MessageBox.Show("La Pantalla " & Pantalla.Trim & " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' One handler serves all three cap boxes. Setting Handled to True discards the key, so only
    ''' characters that SoloNumeros returns unchanged reach the text.
    ''' </summary>
    Private Sub txtTopeCap1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTopeCap1.KeyPress, txtTopeCap3.KeyPress, txtTopeCap2.KeyPress
        Dim Keyascii As Short = CShort(Asc(e.KeyChar))
        Keyascii = SoloNumeros(Keyascii, CType(sender, TextBox).Text)
        If Keyascii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub
End Class
End Namespace
