' A Windows Forms screen for adding or editing one company's pay-frequency record. In edit mode
' ("E") it loads the stored frequency row and its periods, fills the controls and logs what it
' loaded; in any other mode it starts blank. Accept validates the inputs, sends every control
' value to CLS_PERIODO.ActualizaFrecuenciasPago as SI/NO flags and letter codes, then writes an
' audit entry through CreaBitacora. The category combo sets the period-day count, which option
' checkboxes are visible, and the absence cap that ValidaCapturas enforces. Operacion, CveEmpresa
' and TipoNomina must be set before the form loads, because Load reads them at once.
Imports System.Data
Imports System.Data.SqlTypes
Namespace ESPIRIT.CAPTURAS
Public Class NC520011

    ''' <summary>
    ''' In edit mode TomaDatos fills this table with the stored frequency rows for the company and
    ''' the current TipoNomina.
    ''' </summary>
    Dim dtFRECUENCIAS As New DataTable
    ''' <summary>
    ''' ValidaExiste fills this table with rows matching the typed code, to detect duplicates.
    ''' </summary>
    Dim dtFRECUENCIAS2 As New DataTable
    ''' <summary>
    ''' Bound to cmbTablaISPT, using DESCRIPCION as the display text and CLAVE as the value.
    ''' </summary>
    Dim dtTABLASISPT As New DataTable

#Region "Variables"
    Dim _operacion As String
    Dim _tiponomina As String
    Dim _PeriodoActual As String
    Dim cve_concepto As String
    Dim _usuario As String
    Dim _DiasPeriodo As Integer
    Dim _CveEmpresa As String
    Dim _DesEmpresa As String
    ''' <summary>
    ''' Stays False until Load has finished, so the SelectedIndexChanged event raised while
    ''' TomaDatos binds the period combo does not run ValidaDatosPeriodo.
    ''' </summary>
    Dim lcontinua As Boolean = False
    ''' <summary>
    ''' The period shown once loading is done; ValidaDatosPeriodo compares later selections against
    ''' it.
    ''' </summary>
    Dim _periodoActualSeleccionado As String
    Dim RespuestaPer As String
    ''' <summary>
    ''' Audit-log text, rebuilt before each CreaBitacora call and cut to 2000 characters there.
    ''' </summary>
    Dim _descripcionBITA As String
    ''' <summary>
    ''' Maximum absence cap for the current category (6, 10, 14, 16 or 30); set by TomaDatos and
    ''' ValidachkAplicaAviso and checked in ValidaCapturas.
    ''' </summary>
    Dim _tope_ause As Integer
#End Region

#Region "Propieades"
    ''' <summary>
    ''' Plain accessors for values the caller supplies before the form is shown.
    ''' </summary>
    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property

    Public Property CveEmpresa() As String
        Get
            Return _CveEmpresa
        End Get
        Set(ByVal Value As String)
            _CveEmpresa = Value
        End Set
    End Property

    Public Property DesEmpresa() As String
        Get
            Return _DesEmpresa
        End Get
        Set(ByVal Value As String)
            _DesEmpresa = Value
        End Set
    End Property

    Public Property Operacion() As String
        Get
            Return _operacion
        End Get
        Set(ByVal Value As String)
            _operacion = Value
        End Set
    End Property

    Public Property TipoNomina() As String
        Get
            Return _tiponomina
        End Get
        Set(ByVal Value As String)
            _tiponomina = Value
        End Set
    End Property

#End Region
   
    ''' <summary>
    ''' Sets the checkbox defaults before the catalogs load, so in edit mode TomaDatos overwrites
    ''' them with stored values. lcontinua is set only at the end, which enables period-change
    ''' checks. Any exception is shown in a message box prefixed with the method name.
    ''' </summary>
    Private Sub NC520011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim sVerApp As String
            Dim sIncApp As String
            sVerApp = My.Application.Info.Copyright.ToString.Trim
            sIncApp = "19.10.1.1018"
            Me.sbpMensaje.Text = sIncApp.Trim
            btnGenerarCal.Visible = False
            chkBloquea.Checked = False
            cmbTipoBloquea.Enabled = False
            cmbTipoBloquea.SelectedIndex = 0
            ChkAplicaAvisoAuse.Checked = False
            ' Defaults for a new record: SepD and subsidy on, every other option off.
            chkAplicaSepD.Checked = True
            chkAplicaSubs.Checked = True
            chkAplicaDiasN.Checked = False
            chkAplicaSDaño.Checked = False
            ' The form is made visible first, then the catalogs and stored data are loaded into
            ' it.
            Me.Show()
            SetCatalogosGenerales()
            lcontinua = True
            txtFrecuencia.Focus()
        Catch ex As Exception
            MessageBox.Show("NC520011_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Dispose(True) closes the form and releases its controls.
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Binds the ISPT-table combo and selects its first entry, then branches on the operation. Edit
    ''' loads the stored record. Any other mode hides the period selector and picks the first
    ''' category. That selection raises cmbCategoria_SelectedIndexChanged, which sets checkbox
    ''' visibility and the absence cap.
    ''' </summary>
    Private Sub SetCatalogosGenerales()
        dtTABLASISPT = CLS_PERIODO.GetTablasISPT
        cmbTablaISPT.DataSource = dtTABLASISPT
        cmbTablaISPT.DisplayMember = "DESCRIPCION"
        cmbTablaISPT.ValueMember = "CLAVE"
        cmbTablaISPT.SelectedIndex = 0
        ' IIf returns an Object, which is converted to Boolean for Visible.
        chkAplicaSepD.Visible = IIf(_operacion = "E", False, True)
        If _operacion = "E" Then
            TomaDatos()
        Else
            cmbPeriodos.Visible = False
            Label4.Visible = False
            _PeriodoActual = ""
            cmbCategoria.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Locks the frequency code and loads its stored row and periods. With periods, the period
    ''' combo is bound and the category selector is hidden. With none, the generate-calendar button
    ''' and category selector appear, so a category can be chosen before periods are generated. The
    ''' stored flags are then copied into the controls, and the loaded state is logged.
    ''' </summary>
    Private Sub TomaDatos()
        Dim dtPeriodos As DataTable
        Dim rPeriodo As DataRow()
        Dim rPeriodoD As DataRow
        Dim bvalor As Boolean = True
        txtFrecuencia.Enabled = False
        dtFRECUENCIAS = CLS_PERIODO.GetFrecuenciasPago(_CveEmpresa.Trim, _tiponomina.Trim)
        dtPeriodos = CLS_PERIODO.GetFrecuenciasPeriodos(_CveEmpresa.Trim, _tiponomina.Trim)
        If dtPeriodos.Rows.Count > 0 Then
            cmbPeriodos.DataSource = dtPeriodos
            cmbPeriodos.DisplayMember = "Periodo"
            cmbPeriodos.ValueMember = "Periodo"
            cmbPeriodos.SelectedIndex = 0
            Label5.Visible = False
            cmbCategoria.Visible = False
        Else
            bvalor = False
            btnGenerarCal.Visible = True
            Label4.Visible = False
            cmbPeriodos.Visible = False
            Label5.Visible = True
            cmbCategoria.Visible = True
        End If
        ' Apostrophes are doubled so the code stays a single literal in the DataTable.Select
        ' filter; the code is upper-cased before matching.
        rPeriodo = dtFRECUENCIAS.Select("frecuencia = '" & _tiponomina.ToUpper.Trim.Replace("'", "''") & "'")
        rPeriodoD = rPeriodo(0)
        txtFrecuencia.Text = IIf(Not IsDBNull(rPeriodoD.Item("frecuencia")), Trim(rPeriodoD.Item("frecuencia").ToString), "")
        txtDescripcion.Text = IIf(Not IsDBNull(rPeriodoD.Item("DESCRIPCION")), Trim(rPeriodoD.Item("DESCRIPCION").ToString), "")
        ' bvalor is False when no periods exist, so the stored current period is not applied to
        ' the hidden, empty combo.
        If bvalor = True Then
            cmbPeriodos.SelectedValue = IIf(Not IsDBNull(rPeriodoD.Item("PeriodoActual")), Trim(rPeriodoD.Item("PeriodoActual").ToString), "")
        End If
        ' A null ISPT table falls back to the value "99".
        cmbTablaISPT.SelectedValue = IIf(Not IsDBNull(rPeriodoD.Item("tabla_ispt")), Trim(rPeriodoD.Item("tabla_ispt").ToString), "99")
        ' Captured after the stored period is selected, so ValidaDatosPeriodo can tell when the
        ' user moves to another period.
        _periodoActualSeleccionado = cmbPeriodos.Text
        ' Category text maps to a combo index and an absence cap, e.g. QUINCENAL gives index 3 and
        ' cap 16; an unlisted category leaves both unchanged.
        If Trim(rPeriodoD.Item("CATEGORIA")) = "SEMANAL" Then
            cmbCategoria.SelectedIndex = 0
            _tope_ause = 6
        ElseIf Trim(rPeriodoD.Item("CATEGORIA")) = "DECENAL" Then
            cmbCategoria.SelectedIndex = 1
            _tope_ause = 10
        ElseIf Trim(rPeriodoD.Item("CATEGORIA")) = "CATORCENAL" Then
            cmbCategoria.SelectedIndex = 2
            _tope_ause = 14
        ElseIf Trim(rPeriodoD.Item("CATEGORIA")) = "QUINCENAL" Then
            cmbCategoria.SelectedIndex = 3
            _tope_ause = 16
        ElseIf Trim(rPeriodoD.Item("CATEGORIA")) = "MENSUAL" Then
            cmbCategoria.SelectedIndex = 4
            _tope_ause = 30
        End If
        Dim _opbloquea As String
        Dim _tipoBloquea As String
        Dim _opBloqueaAnt As String

        ' Null columns default to no blocking ("NO"), block type "P", and no blocking of earlier
        ' calendars ("NO").
        _opbloquea = IIf(Not IsDBNull(rPeriodoD.Item("BLOQUEACAL")), Trim(rPeriodoD.Item("BLOQUEACAL").ToString), "NO")
        _tipoBloquea = IIf(Not IsDBNull(rPeriodoD.Item("BLOQUEATIPO")), Trim(rPeriodoD.Item("BLOQUEATIPO").ToString), "P")
        _opBloqueaAnt = IIf(Not IsDBNull(rPeriodoD.Item("BLOQUEAAANT")), Trim(rPeriodoD.Item("BLOQUEAAANT").ToString), "NO")
        chkBloquea.Checked = IIf(_opbloquea = "SI", True, False)
        chkBloqueaAnteriores.Checked = IIf(_opBloqueaAnt = "SI", True, False)
        ' These flag columns hold SI/NO text and are compared without a null check.
        ChkAplicaAvisoAuse.Checked = IIf(rPeriodoD.Item("APLICA_AVISO_AUSE") = "SI", True, False)
        txtTopeAuse.Text = rPeriodoD.Item("TOPE_AVISO_AUSE")
        chkAplicaSubs.Checked = IIf(rPeriodoD.Item("APLICA_SUBS") = "SI", True, False)
        chkAplicaDiasN.Checked = IIf(rPeriodoD.Item("APLICA_MES_NAT") = "SI", True, False)
        chkAplicaSDaño.Checked = IIf(rPeriodoD.Item("APLICA_SD_AIA") = "SI", True, False)
        ' Enables or disables the cap textbox to match the loaded checkbox and recomputes the cap
        ' from the category index.
        ValidachkAplicaAviso()
        ' Block-type letter to combo index: P gives 0, C gives 1, A gives 2; any other letter
        ' keeps the index set in Load.
        If _tipoBloquea = "P" Then
            cmbTipoBloquea.SelectedIndex = 0
        ElseIf _tipoBloquea = "C" Then
            cmbTipoBloquea.SelectedIndex = 1
        ElseIf _tipoBloquea = "A" Then
            cmbTipoBloquea.SelectedIndex = 2
        End If
        ' Logs the values as loaded, before any edit. Operacion "A" is written as ALTA and every
        ' other value as EDITAR.
        _descripcionBITA = ("CATALOGO FRECUENCIAS DE PAGO, Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR"))
        _descripcionBITA += (", Empresa: " & Me.CveEmpresa.Trim)
        _descripcionBITA += (", Tipo Nomina: " & Me.txtFrecuencia.Text.Trim & "-" & Me.txtDescripcion.Text.Trim)
        _descripcionBITA += (", Periodo Actual: " & Me.cmbPeriodos.Text.Trim)
        _descripcionBITA += (", Categoria: " & Me.cmbCategoria.Text.Trim)
        _descripcionBITA += (", Tabla ISPT: " & Me.cmbTablaISPT.Text.Trim)
        _descripcionBITA += (", Bloquea Calendario : " & _opbloquea.Trim)
        _descripcionBITA += (", Tipo Bloquea : " & _tipoBloquea.Trim)
        _descripcionBITA += (", Bloquea Cal. Anteriores : " & _opBloqueaAnt.Trim)
        _descripcionBITA += (", Aplica Ausentismos : " & IIf(Me.ChkAplicaAvisoAuse.Checked = True, "SI", "NO"))
        _descripcionBITA += (", Tope Ausentismo : " & Me.txtTopeAuse.Text.Trim)
        _descripcionBITA += (", Aplica Subsidio  : " & IIf(Me.chkAplicaSubs.Checked = True, "SI", "NO"))
        _descripcionBITA += (", Aplica Dias Naturales : " & IIf(Me.chkAplicaDiasN.Checked = True, "SI", "NO"))
        _descripcionBITA += (", Aplica SD Actual Inicio Año  : " & IIf(Me.chkAplicaSDaño.Checked = True, "SI", "NO"))
        CreaBitacora()

    End Sub

    ''' <summary>
    ''' Saves only when ValidaCapturas passes. The period is sent only when its combo is visible and
    ''' non-empty, otherwise as an empty string. Combo indexes are turned back into letter codes: 0
    ''' gives P, 1 gives C, 2 gives A.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim opbloquea As String
        Dim opbloqueaAnt As String
        Dim tipoBloquea As String
        If ValidaCapturas() = True Then
            Try
                _PeriodoActual = ""
                If cmbPeriodos.Visible = True Then
                    If cmbPeriodos.Text.Trim <> "" Then
                        _PeriodoActual = cmbPeriodos.Text.Trim
                    End If
                End If
                opbloquea = IIf(chkBloquea.Checked, "SI", "NO")
                opbloqueaAnt = IIf(chkBloqueaAnteriores.Checked, "SI", "NO")
                If cmbTipoBloquea.SelectedIndex = 0 Then
                    tipoBloquea = "P"
                ElseIf cmbTipoBloquea.SelectedIndex = 1 Then
                    tipoBloquea = "C"
                ElseIf cmbTipoBloquea.SelectedIndex = 2 Then
                    tipoBloquea = "A"
                End If
                Dim _tope_ause As Integer
                ' An empty cap is saved as 0; otherwise Val parses the text, e.g. "12" gives 12.
                _tope_ause = IIf(txtTopeAuse.Text.Trim = String.Empty, 0, Val(txtTopeAuse.Text))
                ' The ISPT table is passed as the combo's SelectedValue, the CLAVE of the chosen
                ' row.
                CLS_PERIODO.ActualizaFrecuenciasPago(_CveEmpresa.Trim, _
                                                    txtFrecuencia.Text.Trim, _
                                                    txtDescripcion.Text.Trim, _
                                                    _PeriodoActual.Trim, _
                                                    Me.cmbCategoria.Text.Trim, _
                                                    _usuario, _
                                                    Me.cmbTablaISPT.SelectedValue, _
                                                    opbloquea.Trim, _
                                                    tipoBloquea.Trim, _
                                                    opbloqueaAnt.Trim, _
                                                    IIf(Me.ChkAplicaAvisoAuse.Checked = True, "SI", "NO"), _
                                                    _tope_ause, _
                                                    IIf(Me.chkAplicaSepD.Checked = True, "SI", "NO"), _
                                                    IIf(Me.chkAplicaSubs.Checked = True, "SI", "NO"), _
                                                    IIf(Me.chkAplicaDiasN.Checked = True, "SI", "NO"), _
                                                    IIf(Me.chkAplicaSDaño.Checked = True, "SI", "NO"))

                ' The save log also records the SepD flag, which the load log leaves out.
                _descripcionBITA = ("CATALOGO FRECUENCIAS DE PAGO, GRABAR Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR"))
                _descripcionBITA += (", Empresa: " & Me.CveEmpresa.Trim)
                _descripcionBITA += (", Tipo Nomina: " & Me.txtFrecuencia.Text.Trim & "-" & Me.txtDescripcion.Text.Trim)
                _descripcionBITA += (", Periodo Actual: " & Me.cmbPeriodos.Text.Trim)
                _descripcionBITA += (", Categoria: " & Me.cmbCategoria.Text.Trim)
                _descripcionBITA += (", Tabla ISPT: " & Me.cmbTablaISPT.Text.Trim)
                _descripcionBITA += (", Bloquea Calendario : " & opbloquea.Trim)
                _descripcionBITA += (", Tipo Bloquea : " & tipoBloquea.Trim)
                _descripcionBITA += (", Bloquea Cal. Anteriores : " & opbloqueaAnt.Trim)
                _descripcionBITA += (", Aplica Ausentismos : " & IIf(Me.ChkAplicaAvisoAuse.Checked = True, "SI", "NO"))
                _descripcionBITA += (", Tope Ausentismo : " & Me.txtTopeAuse.Text.Trim)
                _descripcionBITA += (", Aplica SepD: " & IIf(Me.chkAplicaSepD.Checked = True, "SI", "NO"))
                _descripcionBITA += (", Aplica Subsidio  : " & IIf(Me.chkAplicaSubs.Checked = True, "SI", "NO"))
                _descripcionBITA += (", Aplica Dias Naturales : " & IIf(Me.chkAplicaDiasN.Checked = True, "SI", "NO"))
                _descripcionBITA += (", Aplica SD Actual Inicio de Año : " & IIf(Me.chkAplicaSDaño.Checked = True, "SI", "NO"))
                CreaBitacora()
                MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' In add mode, the generate-calendar button appears after the first save, so
                ' periods can be generated for the newly saved frequency.
                If _operacion = "A" Then
                    btnGenerarCal.Visible = True
                End If
            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Checks for a duplicate code every time the field loses focus; in edit mode the field is
    ''' disabled by TomaDatos.
    ''' </summary>
    Private Sub txtFrecuencia_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFrecuencia.LostFocus
        ValidaExiste()

    End Sub
    ''' <summary>
    ''' Queries the frequency rows for the company and the typed code. If any row's frequency equals
    ''' the code, it warns, clears the field and returns focus there.
    ''' </summary>
    Private Sub ValidaExiste()
        Dim lexistePeriodo As Boolean = False
        Dim codigo As String
        codigo = Me.txtFrecuencia.Text.Trim
        dtFRECUENCIAS2 = CLS_PERIODO.GetFrecuenciasPago(_CveEmpresa.Trim, Me.txtFrecuencia.Text.Trim)
        Dim r_row() As DataRow = dtFRECUENCIAS2.Select("frecuencia='" & Me.txtFrecuencia.Text.Trim.Replace("'", "''") & "'")
        If r_row.Length > 0 Then
            MessageBox.Show("Frecuencia de Pago ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtFrecuencia.Text = ""
            Me.txtFrecuencia.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Runs all three checks, so several error messages can appear in a row; any failure makes the
    ''' result False. For the cap, e.g. with QUINCENAL (cap 16), entering 20 fails and 16 passes.
    ''' </summary>
    Private Function ValidaCapturas() As Boolean
        ValidaCapturas = True
        If Me.txtFrecuencia.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Frecuencia", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtFrecuencia.Focus()
        End If
        If Me.txtDescripcion.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtDescripcion.Focus()
        End If
        If txtTopeAuse.Text.Trim <> "" AndAlso CDbl(txtTopeAuse.Text) > _tope_ause Then
            ValidaCapturas = False
            MessageBox.Show("No puede capturar mas de " & _tope_ause & " ausentismos.")
            Me.txtTopeAuse.Focus()
        End If
    End Function

    ''' <summary>
    ''' Opens NC450011 modally with the frequency data and option flags and disposes it when it
    ''' closes. A GENERAR PERIODOS entry is then logged, whatever was done in the dialog.
    ''' </summary>
    Private Sub btnGenerarCal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGenerarCal.Click
        Dim oForma As New NC450011
        oForma.TipoNomina = txtFrecuencia.Text.Trim
        oForma.Descripcion = txtDescripcion.Text.Trim
        oForma.Categoria = cmbCategoria.Text.Trim
        oForma.usuario = _usuario
        oForma.CveEmpresa = _CveEmpresa.Trim
        oForma.AplicaSepD = chkAplicaSepD.Checked
        oForma.AplicaMesN = chkAplicaDiasN.Checked
        oForma.ShowDialog()
        oForma.Dispose()
        _descripcionBITA = ("CATALOGO FRECUENCIAS DE PAGO, Operacion: " & "GENERAR PERIODOS")
        _descripcionBITA += (", Empresa: " & Me.CveEmpresa.Trim)
        _descripcionBITA += (", Tipo Nomina: " & Me.txtFrecuencia.Text.Trim & "-" & Me.txtDescripcion.Text.Trim)
        _descripcionBITA += (", Periodo Actual: " & Me.cmbPeriodos.Text.Trim)
        _descripcionBITA += (", Categoria: " & Me.cmbCategoria.Text.Trim)
        _descripcionBITA += (", Aplica SepD: " & IIf(Me.chkAplicaSepD.Checked = True, "SI", "NO"))
        _descripcionBITA += (", Aplica Mes Nat.: " & IIf(Me.chkAplicaDiasN.Checked = True, "SI", "NO"))
        CreaBitacora()
    End Sub

    ''' <summary>
    ''' Hides the three option checkboxes, then shows only those for the chosen category: SEMANAL
    ''' shows SepD and SDaño, MENSUAL shows DiasN. It then refreshes the absence cap.
    ''' </summary>
    Private Sub cmbCategoria_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCategoria.SelectedIndexChanged
        chkAplicaSepD.Visible = False
        chkAplicaSDaño.Visible = False
        chkAplicaDiasN.Visible = False
        If cmbCategoria.Text.Trim = "SEMANAL" Then
            ' Days per period: SEMANAL 7, DECENAL 10, CATORCENAL 14, QUINCENAL 15, MENSUAL 30.
            _DiasPeriodo = 7
            chkAplicaSepD.Visible = True
            chkAplicaSDaño.Visible = True

        ElseIf cmbCategoria.Text.Trim = "DECENAL" Then
            _DiasPeriodo = 10
        ElseIf cmbCategoria.Text.Trim = "CATORCENAL" Then
            _DiasPeriodo = 14
        ElseIf cmbCategoria.Text.Trim = "QUINCENAL" Then
            _DiasPeriodo = 15
        ElseIf cmbCategoria.Text.Trim = "MENSUAL" Then
            _DiasPeriodo = 30
            chkAplicaDiasN.Visible = True
        End If
        ValidachkAplicaAviso()
    End Sub

    Private Sub cmbPeriodos_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPeriodos.SelectedIndexChanged
        ' Skipped while Load is still binding and preselecting the period combo.
        If lcontinua = True Then
            ValidaDatosPeriodo()
        End If

    End Sub

    ''' <summary>
    ''' Runs only when the selected period differs from the one loaded. It asks CLS_CALENDARIOS
    ''' about the loaded period and takes the first row with a non-empty CALCULO. If that value is
    ''' "SI", it opens NC52A011 with both periods and keeps the text the user confirmed there in
    ''' RespuestaPer.
    ''' </summary>
    Private Sub ValidaDatosPeriodo()
        Dim dtPeriodoCal As DataTable
        Dim val_calculo As String
        Dim rPeriodo As DataRow()
        Dim rPeriodoD As DataRow
        If _periodoActualSeleccionado.Trim <> cmbPeriodos.Text.Trim Then
            dtPeriodoCal = CLS_CALENDARIOS.ValidaCalculoPeriodo(_CveEmpresa.Trim, txtFrecuencia.Text.Trim, _periodoActualSeleccionado.Trim)
            rPeriodo = dtPeriodoCal.Select("CALCULO <> ''")
            rPeriodoD = rPeriodo(0)
            val_calculo = IIf(Not IsDBNull(rPeriodoD.Item("CALCULO")), Trim(rPeriodoD.Item("CALCULO")), "NO")
            If val_calculo = "SI" Then
                Dim oForma As New NC52A011
                oForma.TipoNomina = txtFrecuencia.Text.Trim
                oForma.CveEmpresa = _CveEmpresa.Trim
                oForma.PeriodoActual = _periodoActualSeleccionado.Trim
                oForma.PeriodoNuevo = cmbPeriodos.Text.Trim
                oForma.ShowDialog()
                RespuestaPer = oForma.txtConfirmar.Text.Trim
                oForma.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds one audit record: today's date, the time in 24-hour HH:mm:ss, the global user's
    ''' login, the executable path with the form name, the text and the machine name. Errors are
    ''' shown but not rethrown, so a failed log does not undo a save already made.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            'Graba Bitácora
            Dim oBita As New CLS_PARAMETROS

            ' Mid is 1-based, so this keeps at most the first 2000 characters.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            With oBita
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
    ''' Opens NC520012 modally, keyed by company and the TipoNomina property rather than the typed
    ''' code, and fills its two header labels.
    ''' </summary>
    Private Sub btnConfigRecibos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfigRecibos.Click
        Dim oForma As New NC520012
        oForma.CveEmp = _CveEmpresa.Trim
        oForma.CveNom = _tiponomina.Trim
        oForma.Label7.Text = _CveEmpresa.Trim & " - " & _DesEmpresa.Trim
        oForma.Label8.Text = txtFrecuencia.Text.Trim & " - " & txtDescripcion.Text.Trim
        oForma.ShowDialog()
        oForma.Dispose()
    End Sub

    Private Sub chkBloquea_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkBloquea.CheckedChanged
        ' The block type can be chosen only while calendar blocking is checked.
        cmbTipoBloquea.Enabled = chkBloquea.Checked
    End Sub

    ''' <summary>
    ''' Passes each typed key through SoloNumeros; a result of 0 sets Handled so the key is dropped,
    ''' e.g. "a" is dropped, "5" and Backspace (8) pass.
    ''' </summary>
    Private Sub txtTopeAuse_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTopeAuse.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        KeyAscii = CShort(SoloNumeros(KeyAscii, CType(sender, TextBox).Text))
        If KeyAscii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    ''' <summary>
    ''' Returns the key code when it is a digit 0-9 or Backspace (8), otherwise 0.
    ''' </summary>
    Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short
        If InStr("1234567890", Chr(Keyascii)) = 0 Then
            If Keyascii = 8 Then
                Return Keyascii
            Else
                Return 0
            End If
        Else
            Return Keyascii
        End If
    End Function
    Private Sub ChkAplicaAvisoAuse_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkAplicaAvisoAuse.CheckedChanged
        ValidachkAplicaAviso()
    End Sub
    ''' <summary>
    ''' Enables the cap label and textbox only while absence notices apply. The cap follows the
    ''' category index: 0 gives 6, 1 gives 10, 2 gives 14, 3 gives 16, 4 gives 30. With no selection
    ''' (-1) the cap is left as it was.
    ''' </summary>
    Private Sub ValidachkAplicaAviso()
        Label7.Enabled = IIf(ChkAplicaAvisoAuse.Checked = True, True, False)
        txtTopeAuse.Enabled = IIf(ChkAplicaAvisoAuse.Checked = True, True, False)
        If cmbCategoria.SelectedIndex = 0 Then
            _tope_ause = 6
        ElseIf cmbCategoria.SelectedIndex = 1 Then
            _tope_ause = 10
        ElseIf cmbCategoria.SelectedIndex = 2 Then
            _tope_ause = 14
        ElseIf cmbCategoria.SelectedIndex = 3 Then
            _tope_ause = 16
        ElseIf cmbCategoria.SelectedIndex = 4 Then
            _tope_ause = 30
        End If

    End Sub
End Class
End Namespace
