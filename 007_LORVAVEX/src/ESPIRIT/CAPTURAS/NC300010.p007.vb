' NC300010 (Consulta de acumulados): los miembros que las demás piezas del formulario llaman.
Imports LORVAVEX.PROCNASA

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC300010

    ''' <summary>
    ''' Habilita o deshabilita la captura: empresa, trabajador, año, operación y Aceptar.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        ' All five header controls take the same Valor; the edit fields of the Anual and Bimestral
        ' tabs are not touched here.
        cmbEmpresa.Enabled = Valor
        txtClave.Enabled = Valor
        txtAnio.Enabled = Valor
        cmbOperacion.Enabled = Valor
        btnAceptar.Enabled = Valor
    End Sub

    ''' <summary>
    ''' Toma la empresa elegida y carga sus trabajadores, sucursales, departamentos y puestos.
    ''' </summary>
    Private Sub FiltroPorEmpresa()
        Try
            ' FiltroEmpresa is the state the save and delete handlers later pass as the company;
            ' with no selection CStr gives Nothing, so the Trim below throws and the Catch reports
            ' it.
            FiltroEmpresa = CStr(cmbEmpresa.SelectedValue)
            ' All four tables are filtered by the current user's login and the chosen company; if
            ' a later call fails, the tables loaded before it already hold the new company's data.
            dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresTodosPorEmpresa(MOD_GLOBAL.gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
            dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(MOD_GLOBAL.gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
            dtDEPTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(MOD_GLOBAL.gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
            dtPUESTOS = CLS_CATALOGOS.GetCatalogoPuestosPfl(MOD_GLOBAL.gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        Catch ex As Exception
            MessageBox.Show("FiltroPorEmpresa : " & ex.Message)
        End Try
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Mientras Load llena el combo (lContinua2 aún en False) SetCatalogosGenerales hace el filtro.
        If lContinua2 Then Call FiltroPorEmpresa()
    End Sub

    ''' <summary>
    ''' Catálogo de conceptos para la ayuda (F4) y la validación de la clave de concepto.
    ''' </summary>
    Private Sub GetCatalogoConceptos_()
        Try
            ' dtCATALOGO feeds both the F4 help and the LostFocus lookup; if loading fails it
            ' keeps whatever it held before, and a Select on Nothing then ends in that handler's
            ' Catch.
            dtCATALOGO = CLS_CATALOGOS.GetCatalogoConceptos()
        Catch ex As Exception
            MessageBox.Show("GetCatalogoConceptos_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Los importes y el año sólo aceptan números.
    ''' </summary>
    Private Sub SetValidDataEntryEvents()
        ' Running this twice would attach ValidaNumeros twice to each box; that is harmless
        ' because the filter gives the same result on every run.
        For Each Caja As TextBox In New TextBox() {txtAnio, txtEnero, txtFebrero, txtMarzo, txtAbril, txtMayo, txtJunio, txtJulio, txtAgosto,
                                                   txtSeptiembre, txtOctubre, txtNoviembre, txtDiciembre,
                                                   txtBimestre1, txtBimestre2, txtBimestre3, txtBimestre4, txtBimestre5, txtBimestre6}
            AddHandler Caja.KeyPress, AddressOf ValidaNumeros
        Next
    End Sub

    Private Sub ValidaNumeros(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Digits, control keys such as Backspace, '.' and '-' pass, but nothing stops "1.2.3" or
        ' "--"; CDbl in the save handlers then throws and their Catch shows the message.
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) AndAlso e.KeyChar <> "."c AndAlso e.KeyChar <> "-"c Then
            e.Handled = True
        End If
    End Sub

#Region "Eventos de los controles del Acumulado Anual y Bimestral"
    ' Los botones de las pestañas Anual y Bimestral se atienden como los de la
    ' pestaña Mensual (NC300010.4.vb), con CLS_GENERAL.{Insert,Update,Delete}Acumulado{Anual,Bimestral}Trabajador.

    Private Sub btnEditarAnual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditarAnual.Click
        Try
            ' FilaActual returns Nothing on an empty or unbound grid, so Editar does nothing when
            ' there is no row to edit.
            Dim drFilaC As DataRow = FilaActual(dgAnual)
            If drFilaC Is Nothing Then Exit Sub
            ' Alta = False disables txtEditarClave, and btnGrabar reads that disabled state as an
            ' update of this existing concept.
            ModoEdicionAnual(True, False)
            ' Cells are assigned to Text through implicit conversion; a DBNull cell throws here
            ' and lands in the Catch, leaving the tab in edit mode.
            txtEditarClave.Text = drFilaC("CLAVE_CONCEPTO")
            txtEditarConcepto.Text = drFilaC("descripcion")
            txtEditarAnual.Text = drFilaC("anual")
            txtEditarAguinaldo.Text = drFilaC("aguinaldo")
            txtEditarPTU.Text = drFilaC("ptu")
            txtEditarFiniquito.Text = drFilaC("finiquito")
            txtEditarAnual.Focus()
        Catch ex As Exception
            MessageBox.Show("btnEditarAnual_Click : " + ex.Message)
        End Try
    End Sub

    Private Sub btnAgregar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregar.Click
        ' Alta = True enables the key box, so btnGrabar will insert and LostFocus will check the
        ' key against the catalog.
        ModoEdicionAnual(True, True)
        txtEditarClave.Text = ""
        txtEditarConcepto.Text = ""
        ' The Integer 0 converts to "0", so untouched amounts pass the blank check in btnGrabar
        ' and save as zero.
        txtEditarAnual.Text = 0
        txtEditarAguinaldo.Text = 0
        txtEditarPTU.Text = 0
        txtEditarFiniquito.Text = 0
        txtEditarClave.Focus()
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ModoEdicionAnual(False, False)
    End Sub

    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        Try
            ' Only the concept key is trimmed, so a key of only spaces counts as blank; the
            ' amounts are compared exactly as typed.
            If txtEditarClave.Text.Trim = "" Or txtEditarAnual.Text = "" Or txtEditarAguinaldo.Text = "" Or txtEditarPTU.Text = "" Or txtEditarFiniquito.Text = "" Then
                MessageBox.Show("No se Aceptan Campos en Blanco", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            ' Como en la pestaña Mensual: la clave deshabilitada indica actualización; habilitada, alta.
            If txtEditarClave.Enabled = False Then
                ' The key is the year and worker from the header boxes plus the trimmed concept
                ' and the company chosen in FiltroPorEmpresa; those header boxes stay locked while
                ' editing, so they cannot change under the edit.
                mGENERAL.UpdateAcumuladoAnualTrabajador(txtAnio.Text, txtClave.Text, txtEditarClave.Text.Trim, CDbl(txtEditarAnual.Text), CDbl(txtEditarAguinaldo.Text),
                                                        CDbl(txtEditarPTU.Text), CDbl(txtEditarFiniquito.Text), FiltroEmpresa.Trim)
                MessageBox.Show("Acumulado Actualizado Satisfactoriamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                mGENERAL.InsertAcumuladoAnualTrabajador(txtAnio.Text, txtClave.Text, txtEditarClave.Text.Trim, CDbl(txtEditarAnual.Text), CDbl(txtEditarAguinaldo.Text),
                                                        CDbl(txtEditarPTU.Text), CDbl(txtEditarFiniquito.Text), FiltroEmpresa.Trim)
                MessageBox.Show("Acumulado Agregado Satisfactoriamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            ' The grid is reloaded with the same worker and operation before leaving edit mode; if
            ' the save throws, both steps are skipped and the typed values stay in place for
            ' another try.
            GetAcumuladosAnuales_(txtClave.Text, cmbOperacion.SelectedIndex)
            ModoEdicionAnual(False, False)
        Catch ex As Exception
            MessageBox.Show("btnGrabar_Click : " + ex.Message)
        End Try
    End Sub

    Private Sub btnBorrarAnual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrarAnual.Click
        ' Delete works on the grid's current row and needs no edit mode.
        Dim drFilaC As DataRow = FilaActual(dgAnual)
        If drFilaC Is Nothing Then Exit Sub
        If MessageBox.Show("¿Desea Eliminar el Concepto : " & RTrim(drFilaC("CLAVE_CONCEPTO")) & " del Acumulado Anual del Trabajador? ", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
            ' The concept is passed exactly as stored in the row; only the prompt shows it with
            ' RTrim.
            mGENERAL.DeleteAcumuladoAnualTrabajador(txtAnio.Text, txtClave.Text, drFilaC("CLAVE_CONCEPTO"), FiltroEmpresa.Trim)
            MessageBox.Show("Acumulado Eliminado Satisfactoriamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' The grid is reloaded only when the user answers Yes, so it then shows the list
            ' without the deleted concept.
            GetAcumuladosAnuales_(txtClave.Text, cmbOperacion.SelectedIndex)
        End If
    End Sub

    Private Sub btnEditarBimestral_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditarBimestral.Click
        Try
            ' Same flow as btnEditarAnual, with the six bimestre_1 to bimestre_6 columns going to
            ' the six bimester boxes.
            Dim drFilaC As DataRow = FilaActual(dgBimestral)
            If drFilaC Is Nothing Then Exit Sub
            ModoEdicionBimestral(True, False)
            txtClaveBimestre.Text = drFilaC("CLAVE_CONCEPTO")
            txtConceptoBimestre.Text = drFilaC("descripcion")
            txtBimestre1.Text = drFilaC("bimestre_1")
            txtBimestre2.Text = drFilaC("bimestre_2")
            txtBimestre3.Text = drFilaC("bimestre_3")
            txtBimestre4.Text = drFilaC("bimestre_4")
            txtBimestre5.Text = drFilaC("bimestre_5")
            txtBimestre6.Text = drFilaC("bimestre_6")
            txtBimestre1.Focus()
        Catch ex As Exception
            MessageBox.Show("btnEditarBimestral_Click : " + ex.Message)
        End Try
    End Sub

    Private Sub btnAgregarBimestral_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregarBimestral.Click
        ' Alta = True enables txtClaveBimestre, which btnAceptarBimestral then reads as an insert.
        ModoEdicionBimestral(True, True)
        txtClaveBimestre.Text = ""
        txtConceptoBimestre.Text = ""
        For Each Caja As TextBox In New TextBox() {txtBimestre1, txtBimestre2, txtBimestre3, txtBimestre4, txtBimestre5, txtBimestre6}
            ' As in btnAgregar, the Integer 0 becomes "0" so the blank check passes for bimesters
            ' left untouched.
            Caja.Text = 0
        Next
        txtClaveBimestre.Focus()
    End Sub

    Private Sub btnCancelarBimestral_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelarBimestral.Click
        ModoEdicionBimestral(False, False)
    End Sub

    Private Sub btnAceptarBimestral_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptarBimestral.Click
        Try
            ' Each of the six bimesters must be non-blank; the key is trimmed before its check and
            ' the amounts are not.
            If txtClaveBimestre.Text.Trim = "" Or txtBimestre1.Text = "" Or txtBimestre2.Text = "" Or txtBimestre3.Text = "" Or
               txtBimestre4.Text = "" Or txtBimestre5.Text = "" Or txtBimestre6.Text = "" Then
                MessageBox.Show("No se Aceptan Campos en Blanco", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            ' A disabled txtClaveBimestre means the row came from btnEditarBimestral, so it is an
            ' update; otherwise it is an insert.
            If txtClaveBimestre.Enabled = False Then
                mGENERAL.UpdateAcumuladoBimestralTrabajador(txtAnio.Text, txtClave.Text, txtClaveBimestre.Text.Trim, CDbl(txtBimestre1.Text), CDbl(txtBimestre2.Text),
                                                            CDbl(txtBimestre3.Text), CDbl(txtBimestre4.Text), CDbl(txtBimestre5.Text), CDbl(txtBimestre6.Text), FiltroEmpresa.Trim)
                MessageBox.Show("Acumulado Actualizado Satisfactoriamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                mGENERAL.InsertAcumuladoBimestralTrabajador(txtAnio.Text, txtClave.Text, txtClaveBimestre.Text.Trim, CDbl(txtBimestre1.Text), CDbl(txtBimestre2.Text),
                                                            CDbl(txtBimestre3.Text), CDbl(txtBimestre4.Text), CDbl(txtBimestre5.Text), CDbl(txtBimestre6.Text), FiltroEmpresa.Trim)
                MessageBox.Show("Acumulado Agregado Satisfactoriamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            ' Reload first, then leave edit mode, as in btnGrabar.
            GetAcumuladosBimestrales_(txtClave.Text, cmbOperacion.SelectedIndex)
            ModoEdicionBimestral(False, False)
        Catch ex As Exception
            MessageBox.Show("btnAceptarBimestral_Click : " + ex.Message)
        End Try
    End Sub

    Private Sub btnBorrarBimiestral_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrarBimiestral.Click
        Dim drFilaC As DataRow = FilaActual(dgBimestral)
        If drFilaC Is Nothing Then Exit Sub
        If MessageBox.Show("¿Desea Eliminar el Concepto : " & RTrim(drFilaC("CLAVE_CONCEPTO")) & " del Acumulado Bimestral del Trabajador? ", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
            ' Delete uses the year, worker and company from the header, like the annual delete.
            mGENERAL.DeleteAcumuladoBimestralTrabajador(txtAnio.Text, txtClave.Text, drFilaC("CLAVE_CONCEPTO"), FiltroEmpresa.Trim)
            MessageBox.Show("Acumulado Eliminado Satisfactoriamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            GetAcumuladosBimestrales_(txtClave.Text, cmbOperacion.SelectedIndex)
        End If
    End Sub

    Private Sub txtClaveAnualBimestre_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEditarClave.LostFocus, txtClaveBimestre.LostFocus
        ' Como txtClaveMensual_LostFocus: la clave capturada debe estar en el catálogo de conceptos.
        Dim Clave As TextBox = CType(sender, TextBox)
        ' IIf pairs each key box with its own description box: txtEditarClave with
        ' txtEditarConcepto, and any other sender with txtConceptoBimestre.
        Dim Concepto As TextBox = IIf(Clave Is txtEditarClave, txtEditarConcepto, txtConceptoBimestre)
        Try
            ' A disabled key (editing an existing row) is not rechecked; lContinua is False while
            ' the help dialog takes focus, and an empty key is left for the blank check on save.
            If lContinua AndAlso Clave.Enabled AndAlso Clave.Text.Trim <> String.Empty Then
                ' Single quotes are doubled for the Select expression, so a key typed as A'1
                ' becomes the literal 'A''1'.
                Dim rows() As DataRow = dtCATALOGO.Select("CLAVE_CONCEPTO='" & Clave.Text.Trim.Replace("'", "''") & "'")
                If rows.Length > 0 Then
                    ' The typed key is replaced by the catalog's trimmed value, and the
                    ' description is filled from the same row.
                    Clave.Text = Trim(rows(0)("CLAVE_CONCEPTO"))
                    Concepto.Text = rows(0)("descripcion")
                Else
                    MessageBox.Show("Concepto no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    ' Clearing both boxes means the next LostFocus sees an empty key and skips the
                    ' lookup.
                    Clave.Text = ""
                    Concepto.Text = ""
                    ' Focus goes back to the key box, so the user stays on it until a valid
                    ' concept is entered or the box is left empty.
                    Clave.Focus()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_LostFocus : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Ayuda de conceptos (F4 o doble clic) de la clave que se captura en Anual o Bimestral, como la de Mensual; la
    ''' revisión de la clave queda para su LostFocus (lContinua en False mientras la ayuda está abierta).
    ''' </summary>
    Private Sub ayudaConceptos_(ByVal Clave As TextBox)
        Try
            ' The current text is passed as the starting value of the help; on Nothing the key box
            ' is left as it was.
            Dim drFilaConceptos As DataRow = ayudaF4x_(dtCATALOGO, Clave.Text, "Ayuda de conpetos", "CLAVE_CONCEPTO", "Clave", "descripcion", "Descripción", "", "", "", "")
            If Not drFilaConceptos Is Nothing Then Clave.Text = Trim(drFilaConceptos("CLAVE_CONCEPTO"))
        Catch ex As Exception
            MessageBox.Show("ayudaConceptos_ : " + ex.Message)
        End Try
    End Sub

    Private Sub txtClaveAnualBimestre_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEditarClave.DoubleClick, txtClaveBimestre.DoubleClick
        ' ayudaConceptos_ catches its own exceptions, so lContinua is always set back to True
        ' after the help closes.
        lContinua = False
        ayudaConceptos_(sender)
        lContinua = True
    End Sub

    Private Sub txtClaveAnualBimestre_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtEditarClave.KeyDown, txtClaveBimestre.KeyDown
        ' Only F4 opens the help; every other key goes through unchanged.
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaConceptos_(sender)
            lContinua = True
        End If
    End Sub

    Private Sub txtClaveAnualBimestre_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEditarClave.GotFocus, txtClaveBimestre.GotFocus
    End Sub

    ''' <summary>
    ''' Renglón actual de una rejilla con datos; Nothing si no hay renglones.
    ''' </summary>
    Private Function FilaActual(ByVal Rejilla As DataGrid) As DataRow
        ' Rejilla.DataSource is expected to be a DataTable or Nothing; any other source fails this
        ' conversion.
        Dim dtDatos As DataTable = Rejilla.DataSource
        If dtDatos Is Nothing OrElse dtDatos.Rows.Count = 0 Then Return Nothing
        ' The form's BindingContext for the same DataSource and DataMember gives the grid's
        ' current position; a DataTable binds through DataRowView, whose Row is the underlying
        ' DataRow.
        Return CType(Rejilla.BindingContext(Rejilla.DataSource, Rejilla.DataMember).Current, DataRowView).Row
    End Function

    ''' <summary>
    ''' Abre (o cierra) la captura de un renglón anual: la rejilla se acorta para mostrar los campos de captura.
    ''' </summary>
    Private Sub ModoEdicionAnual(ByVal Editando As Boolean, ByVal Alta As Boolean)
        ' The grid is disabled while editing, so the current row cannot change under the fields
        ' being filled.
        dgAnual.Enabled = Not Editando
        ' Editing sets the height to 320 and otherwise restores 352, so the grid gives up 32
        ' pixels while the edit fields are shown.
        dgAnual.Height = IIf(Editando, 320, 352)
        ' Alta decides both whether a new key can be typed and, through its Enabled state, whether
        ' saving inserts or updates.
        txtEditarClave.Enabled = Alta
        txtEditarConcepto.Enabled = False
        ' The worker key and year are locked because every save and delete takes them from these
        ' two boxes.
        txtClave.Enabled = Not Editando
        txtAnio.Enabled = Not Editando
        ' pnlBotones2 (edit buttons) is brought to the front while editing, and pnlBotones1 when
        ' not.
        If Editando Then pnlBotones2.BringToFront() Else pnlBotones1.BringToFront()
    End Sub

    ''' <summary>
    ''' Lo mismo para la pestaña Bimestral.
    ''' </summary>
    Private Sub ModoEdicionBimestral(ByVal Editando As Boolean, ByVal Alta As Boolean)
        ' Same rules as ModoEdicionAnual, applied to dgBimestral and txtClaveBimestre.
        dgBimestral.Enabled = Not Editando
        dgBimestral.Height = IIf(Editando, 320, 352)
        txtClaveBimestre.Enabled = Alta
        txtConceptoBimestre.Enabled = False
        txtClave.Enabled = Not Editando
        txtAnio.Enabled = Not Editando
        ' pnlbotonesB2 is brought to the front while editing, and pnlbotonesB1 when not.
        If Editando Then pnlbotonesB2.BringToFront() Else pnlbotonesB1.BringToFront()
    End Sub
#End Region

End Class
End Namespace
