' Loads catalog tables into this form's combo boxes and fills and checks its parameter fields.
' SetCatalogosGenerales_ binds the combos to catalog tables. Outside operation "A" it also builds
' mPARAMETROS for the company and the fixed branch, loads system parameters and calls
' LoadParametros. The parameter-type and year combos reload mPARAMETROS as system or projection
' parameters, but only while lContinua is true. KeyPress handlers go through checarNumeros or
' checarNumeros2, which ask SoloNumeros or SoloNumeros2 whether to keep the typed key.
Imports ADODB
Imports Minetra.Archivo
Imports System.Data.SqlClient
Imports System.IO

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC410012
    Inherits System.Windows.Forms.Form

#Region "GENERALES"
    ''' <summary>
    ''' Any exception in a step, such as SelectedIndex = 0 on an empty catalog, jumps to the Catch.
    ''' The remaining steps are then skipped and only a message box is shown.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()
        Try
            dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompanias()
            dtCRITERIOSISR = CLS_CATALOGOS.GetCatalogoCriteriosISR()
            dtMODOOPERACION = CLS_CATALOGOS.GetCatalogoModoOperacion()

            'Carga Lista de Ejercicios para Parametros de Proyecion
            dtEJERCICIO = CLS_PARAMETROS.GetEjercicioParamsProy("T", 0)
            cmbEjercicio.DataSource = dtEJERCICIO
            cmbEjercicio.DisplayMember = "EJERCICIO"
            cmbEjercicio.ValueMember = "EJERCICIO"
            cmbEjercicio.SelectedValue = Now.Date.Year

            cmbISPTproy.DataSource = dtCRITERIOSISR
            cmbISPTproy.DisplayMember = "DESCRIPCION"
            cmbISPTproy.ValueMember = "CLAVE"
            cmbISPTproy.SelectedIndex = 0

            cmbModoOperacion.DataSource = dtMODOOPERACION
            cmbModoOperacion.DisplayMember = "DESCRIPCION"
            cmbModoOperacion.ValueMember = "CLAVE"
            cmbModoOperacion.SelectedIndex = 0

            cmbComplementoPTU.SelectedIndex = 0

            'SE CARGA EL COMBO DE NOMINA
            dtTIPONOMINA = CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim, _CveEmpresa.Trim, "T")
            cmbNomina.DataSource = dtTIPONOMINA
            cmbNomina.DisplayMember = "descripcion"
            cmbNomina.ValueMember = "CLAVE_NOMINA"
            cmbNomina.SelectedIndex = 0

            ' The company key is trimmed and uppercased for the filter. If no row matches,
            ' odrcompania(0) throws, so the labels and branch setup below never run.
            Dim odrcompania As DataRow() = dtCOMPANIAS.Select("CLAVE_COMPANIA = '" & _CveEmpresa.ToUpper.Trim & "'")
            Dim drcompania As DataRow = odrcompania(0)

            lblCveEmpresa.Text = IIf(Not IsDBNull(drcompania.Item("CLAVE_COMPANIA")), Trim(drcompania.Item("CLAVE_COMPANIA")), "")
            lblNombreCompania.Text = IIf(Not IsDBNull(drcompania.Item("NOMBRE_COMPANIA")), Trim(drcompania.Item("NOMBRE_COMPANIA")), "")

            '****************************************************
            'se carga el combo de sucursales y su respectivo tipo
            '****************************************************
            dtSUCURSALES = CLS_GENERAL.GetSucursalesPrm(_CveEmpresa.ToUpper.Trim(), _Operacion)
            cmbSucursales.DataSource = dtSUCURSALES
            cmbSucursales.DisplayMember = "txt12"
            cmbSucursales.ValueMember = "cve16"

            ' In operation "A" the user picks the branch and no parameters are loaded here.
            ' Otherwise the branch is fixed to _CveSucursal and its parameters are loaded at once.
            If _Operacion = "A" Then
                cmbSucursales.SelectedIndex = 0
                cmbSucursales.Enabled = True
            Else
                cmbSucursales.SelectedValue = _CveSucursal.Trim()
                cmbSucursales.Enabled = False

                ' mPARAMETROS is created only on this path, and the combo handlers below rely on
                ' it when lContinua is true. Company and branch are set before any Load call so
                ' the load uses them.
                mPARAMETROS = New CLS_PARAMETROS()
                With mPARAMETROS
                    .ClaveCompania = _CveEmpresa.Trim
                    .ClaveSucursal = cmbSucursales.SelectedValue
                End With

                '****EMPIEZA DATOS GENERALES ******

                mPARAMETROS.TipoContrato = "Todos"
                mPARAMETROS.LoadParametrosSistema2()

                LoadParametros()

            End If

        Catch ex As Exception
            MessageBox.Show("SetCatalogosGenerales_ : " & ex.Message)
        End Try
    End Sub
#End Region
#Region "FUNCIONES Y PROCEDIMIENTOS VISUALES"
    ''' <summary>
    ''' Returns the key code to keep it or 0 to reject it. Digits, backspace (8) and Enter (13)
    ''' pass. A point (46) passes only when op is 0 and texto has no point yet. Example: texto "12"
    ''' plus "." returns 46, but texto "12.5" plus "." returns 0.
    ''' </summary>
    Public Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String, ByVal op As Integer) As Short
        If InStr("1234567890", Chr(Keyascii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = Keyascii
        End If
        Select Case Keyascii
            Case 8
                SoloNumeros = Keyascii
            Case 13
                SoloNumeros = Keyascii
            Case 46
                If op = 0 Then
                    If InStr(texto, ".") = 0 Then
                        SoloNumeros = Keyascii
                    Else
                    End If
                End If
        End Select
    End Function
    ''' <summary>
    ''' Because "." is in the accepted set, a point is kept even when texto already has one or op is
    ''' nonzero. Example: texto "1.5" plus "." returns 46.
    ''' </summary>
    Public Function SoloNumeros2(ByVal Keyascii As Short, ByVal texto As String, ByVal op As Integer) As Short
        If InStr("1234567890.", Chr(Keyascii)) = 0 Then
            SoloNumeros2 = 0
        Else
            SoloNumeros2 = Keyascii
        End If
        Select Case Keyascii
            Case 8
                SoloNumeros2 = Keyascii
            Case 13
                SoloNumeros2 = Keyascii
            Case 46
                If op = 0 Then
                    If InStr(texto, ".") = 0 Then
                        SoloNumeros2 = Keyascii
                    Else
                    End If
                End If
        End Select
    End Function
    ''' <summary>
    ''' Turns the SoloNumeros result into e.Handled, so a result of 0 swallows the key. sender must
    ''' be a TextBox, or CType throws.
    ''' </summary>
    Public Function checarNumeros(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByVal op As Integer)
        Dim valor As Short = Asc(e.KeyChar)

        valor = SoloNumeros(valor, CType(sender, TextBox).Text, op)
        If valor = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Function
    ''' <summary>
    ''' Same as checarNumeros, but uses SoloNumeros2, so decimal points are always let through.
    ''' </summary>
    Public Function checarNumeros2(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByVal op As Integer)
        Dim valor As Short = Asc(e.KeyChar)

        valor = SoloNumeros2(valor, CType(sender, TextBox).Text, op)
        If valor = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Function
#End Region
#Region "PARAMETROS NOMINA"
    ''' <summary>
    ''' One handler serves all these numeric fields. Passing op 0 allows at most one decimal point
    ''' per field.
    ''' </summary>
    Private Sub txtDiasAplicar_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtCuotaSindicalP.KeyPress, txtSeguroVidaConfianza.KeyPress, _
            txt2pSn.KeyPress, txtPolizaInfonavit.KeyPress, txtPremioAsistenciaCc.KeyPress, txtPremioAsistenciaPc.KeyPress, _
            txtPremioAsistenciaCs.KeyPress, txtPremioAsistenciaPs.KeyPress, txtPremioPuntualidadCc.KeyPress, txtPremioPuntualidadPc.KeyPress, _
            txtPremioPuntualidadCs.KeyPress, txtFondoAhorroCc.KeyPress, txtFondoAhorroCs.KeyPress, txtSeguroVidaSindicato.KeyPress, _
            txtAlimentos.KeyPress, txtCuartosExtras.KeyPress, txtPremioPuntualidadPs.KeyPress, txtPrimaDominical.KeyPress, _
            txtValesDespensaCc.KeyPress, txtValesDespensaPc.KeyPress, txtValesDespensaCs.KeyPress, txtValesDespensaPs.KeyPress, _
            txtFondoAhorroPc.KeyPress, txtFondoAhorroPs.KeyPress, txtInscripcionSindical.KeyPress, txtCuotaSindicalC.KeyPress, _
            txtTipoCambio.KeyPress, txtValorIETU.KeyPress, txtDiasProyecta.KeyPress, txtDiasAplicar.KeyPress, txtComplementoImporte.KeyPress
        checarNumeros(sender, e, 0)
    End Sub
    ''' <summary>
    ''' The share percentage uses checarNumeros2, so more than one point can be typed here.
    ''' </summary>
    Private Sub txtPorceSocio_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtPorceSocio.KeyPress
        checarNumeros2(sender, e, 0)
    End Sub
    Private Sub txtDiasAplicar_LostFocus(sender As Object, e As EventArgs) Handles txtDiasAplicar.LostFocus
        ValidaValores()
    End Sub
    Private Sub txtTipoTrabajador_LostFocus(sender As Object, e As EventArgs) Handles txtTipoTrabajador.LostFocus
        ValidaValores()
    End Sub
    ''' <summary>
    ''' Runs when either field loses focus. It keeps the days value between 0 and 16 and requires a
    ''' worker type for any nonzero days.
    ''' </summary>
    Private Sub ValidaValores()
        ' A blank or zero days value is reset to "0" and also clears the worker type.
        If txtDiasAplicar.Text = "" Or Val(txtDiasAplicar.Text) = 0 Then
            txtDiasAplicar.Text = "0"
            txtTipoTrabajador.Text = ""
        ElseIf Val(txtDiasAplicar.Text) > 16 Then
            MessageBox.Show("Dias Fuera de Rango (Maximo 16)", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtDiasAplicar.Text = "15"
            txtDiasAplicar.Focus()
        ElseIf Val(txtDiasAplicar.Text) >= 1 And Val(txtDiasAplicar.Text) <= 16 And txtTipoTrabajador.Text = "" Then
            MessageBox.Show("Debe especificar Tipo Trabajador", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtTipoTrabajador.Text = ""
            txtTipoTrabajador.Focus()
        ElseIf Val(txtDiasAplicar.Text) = 0 And txtTipoTrabajador.Text <> "" Then
            MessageBox.Show("Debe especificar Dias Aplicar", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtDiasAplicar.Text = "0"
            txtDiasAplicar.Focus()
        End If
    End Sub
#End Region
#Region "BITACORA Y CONSULTA WEB"
    ''' <summary>
    ''' Writes one audit row: today's date, 24-hour time, user login, executable path with form
    ''' name, the description and the computer name.
    ''' </summary>
    Private Sub CreaBitacora()
        Try

            Dim oPARA As New CLS_PARAMETROS

            ' The description is cut to its first 2000 characters before storing, and the cut
            ' value is also kept in _descripcionBITA.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            With oPARA
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath + "   forma : " + Me.Name
                .Bita_Descripcion = _descripcionBITA
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
#End Region

    Private Sub txtFactorSubcidio_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtFactorSubcidio.KeyPress
        checarNumeros(sender, e, 0)
    End Sub

    Private Sub txtFactorSubcidio_LostFocus(sender As Object, e As EventArgs) Handles txtFactorSubcidio.LostFocus
        ' Leaving the field empty stores "0", so later code reads a number instead of a blank.
        If txtFactorSubcidio.Text.Trim = String.Empty Then
            txtFactorSubcidio.Text = "0"
        End If
    End Sub

    Private Sub LinkLabel1_Click(sender As Object, e As EventArgs) Handles LinkLabel1.Click
        Ejecuta_Link_Video(TabControl1.SelectedIndex)
    End Sub

    ''' <summary>
    ''' The lookup key is the executable file name minus its last four characters, e.g. "ABC.exe"
    ''' becomes "ABC". It is combined with the form name and the tab index. A found URL opens in
    ''' Internet Explorer. Any exception shows only a generic error.
    ''' </summary>
    Private Sub Ejecuta_Link_Video(ByVal Secuencia As Integer)
        Try
            Dim lvarNombreFormaPadre As String = Name.Trim()
            Dim lvarNombrefrm As String = System.IO.Path.GetFileName(Application.ExecutablePath)
            lvarNombrefrm = Mid(lvarNombrefrm.Trim(), 1, Len(lvarNombrefrm.Trim()) - 4)
            Dim lvarURLVideo As String = CLS_CATALOGOS.GetLinkURLVideo(lvarNombrefrm.Trim(), lvarNombreFormaPadre.Trim(), Secuencia)
            If lvarURLVideo.Trim <> String.Empty Then
                Process.Start("Iexplore.exe", lvarURLVideo.Trim())
            Else
                MessageBox.Show("La Pantalla " + lvarNombreFormaPadre.Trim + " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub cmbTipoPrimaVacacional_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTipoPrimaVacacional.SelectedIndexChanged
        ' Only the second entry (index 1) enables the label and the payment-form combo.
        Label67.Enabled = IIf(cmbTipoPrimaVacacional.SelectedIndex = 1, True, False)
        cmbFPPrima.Enabled = IIf(cmbTipoPrimaVacacional.SelectedIndex = 1, True, False)
    End Sub

    ''' <summary>
    ''' MostrarNo runs before the lContinua check, so visibility follows the selection even when no
    ''' reload happens.
    ''' </summary>
    Private Sub cmbParametro_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbParametro.SelectedIndexChanged
        MostrarNo()

        If lContinua = True Then
            If cmbParametro.SelectedIndex = 0 Then
                mPARAMETROS.LoadParametrosSistema2()

                ' Setting Parent to Nothing takes TabPage4 off the TabControl while system
                ' parameters are shown.
                TabPage4.Parent = Nothing
                TabControl1.SelectedTab = TabPage1
            Else
                ' Projection parameters are loaded for the year shown in cmbEjercicio.
                mPARAMETROS.Ejercicio = cmbEjercicio.Text.Trim
                mPARAMETROS.LoadParametrosSistemaProyeccion()

                ' The Contains check stops TabPage4 from being added twice when the projection
                ' item is chosen again.
                If Not TabControl1.TabPages.Contains(TabPage4) Then
                    TabControl1.Controls.Add(TabPage4)
                    TabControl1.SelectedTab = TabPage4
                End If
            End If

            LoadParametros()
        End If
    End Sub

    ''' <summary>
    ''' Changing the year reloads projection parameters for that year and refreshes the fields, but
    ''' only when lContinua is true.
    ''' </summary>
    Private Sub cmbEjercicio_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEjercicio.SelectedIndexChanged
        If lContinua = True Then
            mPARAMETROS.Ejercicio = cmbEjercicio.Text.Trim
            mPARAMETROS.LoadParametrosSistemaProyeccion()
            LoadParametros()
        End If
    End Sub

    Private Sub MostrarNo()
        ' Index 0 hides the projection group, its label and the year combo. Any other index shows
        ' them.
        gbProyeccion.Visible = IIf(cmbParametro.SelectedIndex = 0, False, True)

        Label68.Visible = IIf(cmbParametro.SelectedIndex = 0, False, True)
        cmbEjercicio.Visible = IIf(cmbParametro.SelectedIndex = 0, False, True)
    End Sub

    Private Sub txtAumento_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtAumento.KeyPress
        checarNumeros2(sender, e, 0)
    End Sub

    Private Sub txtAumentoUMA_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtAumentoUMA.KeyPress
        checarNumeros2(sender, e, 0)
    End Sub

    Private Sub txtSalMin_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtSalMin.KeyPress
        checarNumeros(sender, e, 0)
    End Sub

    Private Sub chkStaffing_CheckedChanged(sender As Object, e As EventArgs) Handles chkStaffing.CheckedChanged
        ' Checking the box sets the numeric control to 50, and unchecking sets it to 0.
        ndStaffing.Value = IIf(chkStaffing.Checked, 50, 0)
    End Sub

End Class
End Namespace
