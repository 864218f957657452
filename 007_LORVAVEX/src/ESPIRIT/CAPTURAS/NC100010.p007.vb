' NC100010 (ABC de trabajadores): los miembros que las demás piezas del formulario llaman.
Imports LORVAVEX.PROCNASA

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC100010

    ''' <summary>
    ''' Ayuda (F4 o doble clic) del turno actual sobre el catálogo de turnos.
    ''' </summary>
    Private Sub ayudaTurnosActual()
        ' The help receives the shift catalogue loaded by CargaCatalogos and the typed text as its
        ' starting point. Only a returned row replaces the field with its CLAVE_HORARIO. When the
        ' help returns Nothing, the captured text stays as it was.
        Try
            Dim Row As DataRow = Funciones.ayudaF4x_(dtTURNOS, txtTurnoActual.Text.Trim, "Ayuda de turnos", "CLAVE_HORARIO", "Clave", "descripcion", "Descripción", "", "", "", "")
            If Row IsNot Nothing Then txtTurnoActual.Text = Trim(Row("CLAVE_HORARIO"))
        Catch ex As Exception
            MessageBox.Show("ayudaTurnosActual : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' La empresa capturada debe estar en el catálogo de empresas del usuario; su nombre se muestra al lado.
    ''' </summary>
    Private Sub CompaniaLostFocus()
        Try
            ' An empty company field is allowed here. It is caught later, because txtCompania is
            ' one of the required fields in ValidaCaptura.
            If txtCompania.Text.Trim = String.Empty Then Exit Sub
            ' The user's company list is read again on each exit from the field, so this check
            ' always runs against the current profile rather than against dtCOMPANIAS.
            Dim dtEmpresas As DataTable = CLS_CATALOGOS.GetCatalogoCompaniasPfl(MOD_GLOBAL.gUSUARIO.Login.Trim)
            ' Single quotes are doubled inside the filter literal, so a key such as A'1 becomes
            ' 'A''1' and the DataTable.Select expression stays valid.
            Dim FI As DataRow() = dtEmpresas.Select("CLAVE_COMPANIA='" & txtCompania.Text.Trim.Replace("'", "''") & "'")
            If FI.Length > 0 Then
                lblCompania.Text = Trim(FI(0)("nombre_compania"))
            Else
                MessageBox.Show("Clave de Compañía no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' An unknown key is cleared and not kept, so the screen never holds a company that
                ' is outside the user's catalogue.
                txtCompania.Text = ""
            End If
        Catch ex As Exception
            MessageBox.Show("CompaniaLostFocus : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Deja el expediente sólo para consulta: las pestañas de datos no aceptan captura.
    ''' </summary>
    Private Sub DeshabilitaCampos()
        ' Only the direct children of each tab page are disabled. A disabled container in Windows
        ' Forms also makes everything inside it unusable, so panels and group boxes carry their
        ' contents with them.
        For Each Pagina As TabPage In tabDatos.TabPages
            For Each Control As Control In Pagina.Controls
                Control.Enabled = False
            Next
        Next
    End Sub

    ''' <summary>
    ''' Salario diario integrado = salario diario × factor de integración + parte variable. El factor es el del tipo de
    ''' factor del trabajador para sus años de antigüedad (lblAntFactor: años cumplidos + 1, desde el alta, o desde el
    ''' reingreso si no respeta antigüedad); sin tabla del tipo de factor queda el factor que ya tiene. El sueldo mensual
    ''' es el diario × 30.4 y el integrado de Infonavit, el integrado.
    ''' </summary>
    Private Sub CalculaSalarioDiarioIntegrado()
        Try
            ' Antiquity counts from the entry date (mskFechaIngreso). It falls back to the alta
            ' date when the worker keeps antiquity (chkResAnt) or when the entry mask holds no
            ' valid date, because FechaMascara returns Nothing, which is Date.MinValue.
            Dim Inicio As Date = FechaMascara(mskFechaIngreso)
            If chkResAnt.Checked OrElse Inicio = Nothing Then Inicio = FechaMascara(mskFechaAlta)
            If Inicio <> Nothing Then
                ' Example: an alta 400 days ago gives 400 \ 365 = 1, plus 1 = 2. A start date 10
                ' days in the future gives -10 \ 365 = 0, plus 1 = 1. A start date 400 days ahead
                ' would give 0, and Math.Max raises it to 1.
                lblAntFactor.Text = Math.Max(DateDiff(DateInterval.Day, Inicio, Now.Date) \ 365 + 1, 1).ToString
                If lblClaveFactor.Text.Trim <> String.Empty Then
                    ' The factor detail is read per factor type and company, and it is stored in
                    ' dtFACTORES each time, so it always matches the type currently in
                    ' lblClaveFactor.
                    dtFACTORES = CLS_CATALOGOS.GetFactoresIntegracionDetallePorEmpresa(lblClaveFactor.Text.Trim, txtCompania.Text.Trim)
                    ' The year rows are ordered from highest to lowest and the first one is taken.
                    ' With ANIO rows 1, 2 and 5 and an antiquity of 3, the row for year 2 supplies
                    ' the factor. With no row at or below the antiquity, lblFactor is left
                    ' unchanged.
                    Dim FI As DataRow() = dtFACTORES.Select("ANIO <= " & lblAntFactor.Text, "ANIO DESC")
                    If FI.Length > 0 Then lblFactor.Text = Format(CDbl(FI(0)("FACTOR")), "0.0000")
                End If
            End If
            ' Example: a daily wage of 250 gives a monthly wage of 250 × 30.4 = 7600.00. A
            ' non-numeric daily wage leaves the monthly field untouched.
            If IsNumeric(txtSueldoDiario.Text) Then txtSueldoMensual.Text = Format(Math.Round(CDbl(txtSueldoDiario.Text) * 30.4, 2), "0.00")
            If IsNumeric(txtSueldoDiario.Text) AndAlso IsNumeric(lblFactor.Text) Then
                ' The variable part goes through Val, so an empty or non-numeric txtSueldoVariable
                ' adds 0. Example: 250 × 1.0452 + 0 = 261.30 after rounding to two decimals.
                txtSueldoIntegrado.Text = Format(Math.Round(CDbl(txtSueldoDiario.Text) * CDbl(lblFactor.Text) + Val(txtSueldoVariable.Text), 2), "0.00")
                ' The Infonavit wage is overwritten with the integrated wage on every
                ' recalculation. A value typed there by hand survives only until the next exit
                ' from the daily wage, the dates, the department or the position.
                txtSueldoInfonavit.Text = txtSueldoIntegrado.Text
            End If
        Catch ex As Exception
            MessageBox.Show("CalculaSalarioDiarioIntegrado : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Carga de la pantalla: las clases de datos, las empresas del usuario en cmbEmpresa
    ''' y, con la primera empresa, sus reglas de captura y la clave que se propone para el alta.
    ''' </summary>
    Private Sub NC100010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Fresh data objects are created on each load. mTRABAJADOR is replaced again by
            ' LimpiaCampos and CargaTrabajador, so none of them keeps state from an earlier
            ' worker.
            mTRABAJADOR = New CLS_TRABAJADOR
            mPARAMETROS = New CLS_PARAMETROS
            mCATALOGOS = New CLS_CATALOGOS
            ' lContinua sigue en False mientras se llena el combo, así SelectedIndexChanged no corre a medias.
            dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(MOD_GLOBAL.gUSUARIO.Login.Trim)
            If dtCOMPANIAS IsNot Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
                cmbEmpresa.DataSource = dtCOMPANIAS
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                ' The first company is selected while lContinua is still False, so
                ' cmbEmpresa_CambiaCatalogos returns at once instead of loading catalogues before
                ' the company's rules are read.
                cmbEmpresa.SelectedIndex = 0
                lContinua = True
                ' The order matters. Catalogues are loaded for the company that txtCompania holds
                ' at this point. LimpiaCampos then resets lists that already have data, and
                ' CambiaModo and ClaveNuevaAlta leave the screen ready for a new worker.
                TomaPropiedadesEmpresa()
                CargaCatalogos()
                LimpiaCampos()
                CambiaModo("A")
                ClaveNuevaAlta()
                ' Abierta con la clave de un trabajador (New(ClaveTrabajador)): se muestra para cambios.
                If _CLAVE_TRABAJADOR.Trim <> String.Empty Then
                    txtClaveTrabajador.Text = _CLAVE_TRABAJADOR.Trim
                    ' The stored key is cleared before TomaClaveTrabajador runs. Otherwise the
                    ' check Clave = _CLAVE_TRABAJADOR would stop it before it loads the worker.
                    _CLAVE_TRABAJADOR = ""
                    TomaClaveTrabajador()
                End If
            Else
                ' With no company available to the user, the screen is left without capture
                ' instead of being bound to an empty list.
                desabilitaCapturas()
            End If
        Catch ex As Exception
            MessageBox.Show("NC100010_Load : " & ex.Message)
        End Try
    End Sub


#Region "ABC: carga, captura y grabado del trabajador"
    ''' <summary>
    ''' Copia temporal (MOD_FOTOS.FormatPicture) de la fotografía escogida con btnFoto; se graba con btnGrabar.
    ''' </summary>
    Private _ArchivoFoto As String = ""
    ''' <summary>
    ''' This is the position key of the worker as loaded. In modification mode, a different position
    ''' in txtPuesto shows the cause-of-change list. LimpiaCampos empties it for a new alta.
    ''' </summary>
    Private _PuestoCargado As String = ""

    ''' <summary>
    ''' Los requisitos de contratación en el orden de sus botones btnFile1..18 / btnImp1..18 (el número de campo).
    ''' </summary>
    Private Function Documentos() As CheckBox()
        ' The array position is the field number minus one. ActivaDocumento, AgregaDocumento,
        ' MuestraTrabajador and AsignaTrabajador all depend on this exact order, so reordering it
        ' would mismatch buttons and stored flags.
        Return New CheckBox() {cbActa, cbComprobante, cbCredencial, cbConstancia, cbImss, cbCurp, cbRfc, cbFotos, cbRetencion,
                               cbLaborales, cbInduccion, cbPoliza, cbTarjeta, cbCroc, cbAntecedentes, cbCartilla, cbLicencia, cbNogravidez}
    End Function

    ''' <summary>
    ''' "Requerido" (SI/NO) de los seis últimos: tarjeta de salud, CROC, antecedentes, cartilla, licencia y no gravidez.
    ''' </summary>
    Private Function Requeridos() As ComboBox()
        ' The item at position i controls the document at position 12 + i of Documentos:
        ' cmbrequerido1 controls cbTarjeta and cmbrequerido6 controls cbNogravidez.
        Return New ComboBox() {cmbrequerido1, cmbrequerido2, cmbrequerido3, cmbrequerido4, cmbrequerido5, cmbrequerido6}
    End Function

    Private Shared Function FechaMascara(ByVal Campo As System.Windows.Forms.MaskedTextBox) As Date
        ' An unset Date is Date.MinValue, which equals Nothing in Visual Basic. Callers test "=
        ' Nothing" to tell an empty or invalid mask from a real date.
        Dim Fecha As Date
        ' The mask placeholders "_" are removed before parsing and the exact pattern dd/MM/yyyy is
        ' required. For example, 05/03/2021 parses, while 31/02/2021 or 5/3/2021 does not and
        ' gives Nothing.
        If Date.TryParseExact(Campo.Text.Replace("_", "").Trim, "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, Fecha) Then Return Fecha
        Return Nothing
    End Function

    Private Shared Sub PonFecha(ByVal Campo As System.Windows.Forms.MaskedTextBox, ByVal Fecha As Date)
        ' A MinValue date, meaning no date stored, shows as an empty mask instead of 01/01/0001.
        Campo.Text = IIf(Fecha = Nothing, "", Fecha.ToString("dd/MM/yyyy"))
    End Sub

    Private Shared Function Valor(ByVal Combo As ComboBox) As String
        ' No selection, or the blank row added by LlenaCombo whose non-text columns stay DBNull,
        ' both read as an empty string.
        If Combo.SelectedValue Is Nothing OrElse IsDBNull(Combo.SelectedValue) Then Return ""
        Return CStr(Combo.SelectedValue).Trim
    End Function

    Private Shared Sub PonValor(ByVal Combo As ComboBox, ByVal Dato As String)
        If Combo.DataSource Is Nothing Then Exit Sub
        ' When the value is not in the list, SelectedValue leaves no selection (index -1). The
        ' next line then falls back to the first item, which is the blank row on optional lists.
        Combo.SelectedValue = If(Dato, "").Trim
        If Combo.SelectedIndex < 0 AndAlso Combo.Items.Count > 0 Then Combo.SelectedIndex = 0
    End Sub

    Private Shared Sub PonTexto(ByVal Combo As ComboBox, ByVal Dato As String)
        ' FindStringExact returns -1 when no item text matches (ignoring case), so an unknown
        ' stored text leaves the list with no selection instead of a wrong one.
        Combo.SelectedIndex = Combo.FindStringExact(If(Dato, "").Trim)
    End Sub

    ''' <summary>
    ''' Liga un catálogo a la lista: valor y texto en las columnas indicadas; con renglón vacío al principio cuando el
    ''' dato es opcional.
    ''' </summary>
    Private Shared Sub LlenaCombo(ByVal Combo As ComboBox, ByVal dt As DataTable, ByVal Opcional As Boolean, Optional ByVal ColValor As Integer = 0, Optional ByVal ColTexto As Integer = 1)
        ' A null catalogue, or one with fewer than two columns, leaves the list unbound. Valor
        ' then returns an empty string for it.
        If dt Is Nothing OrElse dt.Columns.Count < 2 Then Exit Sub
        If Opcional Then
            ' The blank row is inserted into the DataTable passed in, not into a copy. Text
            ' columns get "" and every other column stays DBNull, which Valor turns into "".
            Dim Vacio As DataRow = dt.NewRow()
            For Each Columna As DataColumn In dt.Columns
                If Columna.DataType Is GetType(String) Then Vacio(Columna) = ""
            Next
            ' InsertAt(0) puts the blank row first, so SelectedIndex 0 in LimpiaControles and the
            ' fallback in PonValor both land on "no value".
            dt.Rows.InsertAt(Vacio, 0)
        End If
        Combo.DataSource = dt
        ' Column positions, not names, select text and value. Passing 1, 1 uses the second column
        ' for both, so the stored value is the displayed text.
        Combo.DisplayMember = dt.Columns(ColTexto).ColumnName
        Combo.ValueMember = dt.Columns(ColValor).ColumnName
    End Sub

    ''' <summary>
    ''' Catálogos de la empresa (sucursales, departamentos, puestos, turnos, tipos de nómina, causas de cambio de
    ''' puesto) y, la primera vez, los generales (relación departamento-puesto, bancos, estados, escolaridad, carreras,
    ''' tipos de jornada).
    ''' </summary>
    Private Sub CargaCatalogos()
        Dim Usuario As String = MOD_GLOBAL.gUSUARIO.Login.Trim
        Dim Empresa As String = txtCompania.Text.Trim
        ' The previous flag is kept and restored in Finally, so a caller that had already turned
        ' events off (CargaTrabajador, LimpiaCampos) keeps them off after this returns.
        Dim lAntes As Boolean = lContinua
        Try
            ' With events off, rebinding cmbTipoNomina does not trigger the prompt to remove the
            ' worker from the payroll period, and rebinding the education list does not refilter
            ' careers.
            lContinua = False
            dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(Usuario, Empresa)
            dtDEPTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(Usuario, Empresa)
            dtPUESTOS = CLS_CATALOGOS.GetCatalogoPuestosPfl(Usuario, Empresa)
            dtTURNOS = CLS_CATALOGOS.GetCatalogoTurnosByEmpresa(Empresa)
            LlenaCombo(cmbTipoNomina, CLS_CATALOGOS.GetCatalogoTiposNominaPfl(Usuario, Empresa), False)
            dtCAMBIoPUESTO = CLS_CATALOGOS.GetCatalogoCambioPuestoByEmpresa(Empresa)
            LlenaCombo(cmbCambioPuesto, dtCAMBIoPUESTO, True)
            ' The general catalogues are read only once per form, guarded by the
            ' department-position relation. They do not depend on the company, so a company change
            ' reloads only the lists above.
            If dtDEPToPUESTO Is Nothing Then
                dtDEPToPUESTO = CLS_CATALOGOS.GetRelacionDepartamentoPuesto()
                dtBANCOS = CLS_CATALOGOS.GetCatalogoBancos()
                LlenaCombo(cmbBanco, dtBANCOS, True)
                Dim dtEstados As DataTable = CLS_CATALOGOS.GetCatalogoEstados()
                If dtEstados IsNot Nothing Then
                    ' Birthplace gets a copy of the states table. Each list then has its own blank
                    ' row, and the two lists do not share one CurrencyManager, which would move
                    ' one selection when the other changes.
                    LlenaCombo(cmbLugarNacimiento, dtEstados.Copy, True, 1, 1)
                    LlenaCombo(cmbEstado, dtEstados, True, 1, 1)
                End If
                LlenaCombo(cmbEscolaridad, CLS_CATALOGOS.GetCatalogoEscolaridad(), True)
                dtGRADO = CLS_CATALOGOS.GetCatalogoCarreras()
                LlenaCombo(cmbCarrera, dtGRADO, True)
                dtTIPOSJORNADA = CLS_CATALOGOS.GetCatalogoTiposJornada()
                LlenaCombo(cmbJornada, dtTIPOSJORNADA, False, 1, 1)
            End If
        Catch ex As Exception
            MessageBox.Show("CargaCatalogos : " & ex.Message)
        Finally
            lContinua = lAntes
        End Try
    End Sub

    ''' <summary>
    ''' A = alta (clave nueva), M = modificación del trabajador mostrado; la fecha de modificación sólo en M.
    ''' </summary>
    Private Sub CambiaModo(ByVal Modo As String)
        ' The mode is kept in two members, and both are set together so that every reader sees the
        ' same "A" or "M".
        _modo_operacion = Modo
        ModoOperacion = Modo
        lblModificacion.Visible = (Modo = "M")
        mskFechaModificacion.Visible = (Modo = "M")
        ' The modification date defaults to today each time the screen enters M. AsignaTrabajador
        ' sends it as FechaImss.
        If Modo = "M" Then PonFecha(mskFechaModificacion, Now.Date)
        lblCambioPuesto.Visible = False
        cmbCambioPuesto.Visible = False
        ' History is offered only for a worker already loaded, and only when saving is enabled on
        ' this screen.
        btnHistorial.Enabled = (Modo = "M") AndAlso btnGrabar.Enabled
    End Sub

    ''' <summary>
    ''' Deja la captura en blanco para un alta, con cada lista en su valor inicial.
    ''' </summary>
    Private Sub LimpiaCampos()
        Dim lAntes As Boolean = lContinua
        ' Events are turned off while the controls are reset. Otherwise each list change and each
        ' unchecked document would run its handler in the middle of the clear.
        lContinua = False
        lblCambioPuesto.Visible = False
        cmbCambioPuesto.Visible = False
        LimpiaControles(pnlEncabezado)
        LimpiaControles(tabDatos)
        For Each Etiqueta As Label In {lblSucursal, lblDepto, lblPuesto, lblClaveFactor, lblDescTipoFactor, lblFactor, lblTipoTrabajador,
                                       lblDescTipoTrabajador, lblClaveCentro, lblDescCentro, lblAntFactor}
            Etiqueta.Text = ""
        Next
        ' These fixed positions set the defaults for a new worker. For cmbCalcularNomina, index 1
        ' is the position MuestraTrabajador uses for CalcularNomina = True.
        cmbRegimen.SelectedIndex = 2
        cmbTipoContrato.SelectedIndex = 2
        cmbCalcularNomina.SelectedIndex = 1
        cmbdesplazado.SelectedIndex = 1
        PonTexto(cmbJornada, "MIXTA")
        txtNacionalidad.Text = "MEXICANA"
        txtVig_tarjeta.Text = "0"
        dtpFechaNacimiento.Value = Now.Date
        picFoto.Image = Nothing
        picEstatusActivo.Visible = True
        picEstatusInactivo.Visible = False
        ' Each document is unchecked by LimpiaControles first. This pass then disables its btnFile
        ' and btnImp buttons to match.
        For Each Documento As CheckBox In Documentos()
            ActivaDocumento(Documento)
        Next
        _ArchivoFoto = ""
        _PuestoCargado = ""
        ' A cleared screen counts as not saved. btnGrabar sets the flag back to True only after
        ' reloading the worker it stored.
        _RegistroGuardado = False
        mTRABAJADOR = New CLS_TRABAJADOR
        lContinua = lAntes
    End Sub

    Private Sub LimpiaControles(ByVal Contenedor As Control)
        For Each Control As Control In Contenedor.Controls
            ' The company and the worker key survive a clear. This keeps the key typed for a new
            ' alta and the company the catalogues were loaded for.
            If Control Is cmbEmpresa OrElse Control Is txtCompania OrElse Control Is txtClaveTrabajador Then Continue For
            If TypeOf Control Is System.Windows.Forms.MaskedTextBox OrElse TypeOf Control Is TextBox Then
                Control.Text = ""
            ElseIf TypeOf Control Is ComboBox Then
                Dim Combo As ComboBox = Control
                ' Lists go back to their first item, which on optional catalogues is the blank
                ' row. LimpiaCampos then overrides several of them with fixed defaults.
                If Combo.Items.Count > 0 Then Combo.SelectedIndex = 0
            ElseIf TypeOf Control Is CheckBox Then
                CType(Control, CheckBox).Checked = False
            End If
            ' The walk goes down into every nested container, such as tab pages, panels and group
            ' boxes, so every text box and list inside the tabs is reached.
            If Control.HasChildren Then LimpiaControles(Control)
        Next
    End Sub

    ''' <summary>
    ''' La clave capturada: la de un trabajador que existe lo muestra para cambios; otra deja la captura para un alta.
    ''' Una clave numérica se completa con ceros a los dígitos de la empresa cuando ésta los pide.
    ''' </summary>
    Private Sub txtClaveTrabajador_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.LostFocus
        ' This only runs with events on, so keys written by code during loading or clearing do not
        ' start another load.
        If lContinua Then TomaClaveTrabajador()
    End Sub

    Private Sub TomaClaveTrabajador()
        Try
            Dim Clave As String = txtClaveTrabajador.Text.Trim
            If Clave = String.Empty Then Exit Sub
            ' Padding applies only when the company asks for zeros, the key is numeric and it is
            ' shorter than required. With 6 digits, 123 becomes 000123. A key such as A12 is kept
            ' as typed.
            If mCATALOGOS.CEROS_CVETRAB AndAlso IsNumeric(Clave) AndAlso Clave.Length < mCATALOGOS.DIGITOS_CVETRAB Then
                Clave = Clave.PadLeft(mCATALOGOS.DIGITOS_CVETRAB, "0"c)
                txtClaveTrabajador.Text = Clave
            End If
            ' The worker already on screen is not reloaded, so leaving the key field again does
            ' not discard edits in progress.
            If Clave = _CLAVE_TRABAJADOR Then Exit Sub
            If CLS_TRABAJADOR.ExisteTrabajador(Clave) Then
                CargaTrabajador(Clave)
            ElseIf _modo_operacion = "M" Then
                LimpiaCampos()
                _CLAVE_TRABAJADOR = ""
                CambiaModo("A")
            End If
        Catch ex As Exception
            MessageBox.Show("TomaClaveTrabajador : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Trae el trabajador con las clases de 014 (kardex, RH, nómina, IMSS, extras, pensión, requisitos, fotografía)
    ''' y lo muestra en todas las pestañas, en modo de modificación.
    ''' </summary>
    Private Sub CargaTrabajador(ByVal Clave As String)
        Dim lAntes As Boolean = lContinua
        Try
            ' LimpiaCampos restores lContinua to its own saved value, so events are turned off
            ' again right after it before any data is loaded.
            LimpiaCampos()
            lContinua = False
            mTRABAJADOR = New CLS_TRABAJADOR
            With mTRABAJADOR
                .Clave = Clave
                .LoadKardexBasico()
                .GetTrabajadorDatosRh()
                .GetTrabajadorDatosNomina()
                .GetTrabajadorDatosInfonavit()
                .GetTrabajadorDatosExtras()
                .GetTrabajadorDatosPension()
                ' A worker from another company switches the company list, with events off so that
                ' handler does not fire. The company's rules and catalogues are then reloaded so
                ' the sucursal, department and position keys validate against the right company.
                If .ClaveCompania.Trim <> String.Empty AndAlso .ClaveCompania.Trim <> Valor(cmbEmpresa) Then
                    cmbEmpresa.SelectedValue = .ClaveCompania.Trim
                    TomaPropiedadesEmpresa()
                    CargaCatalogos()
                End If
                ' Hiring requirements are read for the worker's company only after any company
                ' switch above.
                .GetTrabajadorRequisitosContratacion(.ClaveCompania)
            End With
            MuestraTrabajador()
            picFoto.Image = mTRABAJADOR.GetFotografia()
            ' These three values are remembered only after a successful load. The key stops a
            ' repeat load, the payroll type is the baseline for
            ' cmbTipoNomina_SelectedIndexChanged, and the position is the baseline for
            ' cause-of-change detection.
            _CLAVE_TRABAJADOR = Clave
            _TipoNominaActual = mTRABAJADOR.ClaveTipoNomina
            _PuestoCargado = mTRABAJADOR.ClavePuesto
            CambiaModo("M")
        Catch ex As Exception
            MessageBox.Show("CargaTrabajador : " & ex.Message)
        Finally
            lContinua = lAntes
        End Try
    End Sub

    Private Sub MuestraTrabajador()
        With mTRABAJADOR
            txtClaveTrabajador.Text = .Clave
            txtPaterno.Text = .Paterno.Trim
            txtMaterno.Text = .Materno.Trim
            txtNombre.Text = .Nombre.Trim
            PonFecha(mskFechaAlta, .FechaAlta)
            PonFecha(mskFechaIngreso, .FechaIngreso)
            PonFecha(mskFechaBaja, .FechaBaja)
            chkReqPersonal.Checked = (UCase(Trim(.Req_Personal)) = "SI")
            picEstatusActivo.Visible = .Activo
            picEstatusInactivo.Visible = Not .Activo
            ' General
            txtSucursal.Text = .ClaveSucursal.Trim
            txtDepto.Text = .ClaveDepartamento.Trim
            txtPuesto.Text = .ClavePuesto.Trim
            ' Validating the keys fills their names. Department and position also fill the factor
            ' type, worker type and cost centre from the department-position relation, which the
            ' two lines that follow overwrite with the worker's stored values when those are not
            ' empty.
            ValidaClave(txtSucursal)
            ValidaClave(txtDepto)
            ValidaClave(txtPuesto)
            If .TipoFactor.Trim <> String.Empty Then lblClaveFactor.Text = .TipoFactor.Trim
            If .ClaveCentroDeCosto.Trim <> String.Empty Then lblClaveCentro.Text = .ClaveCentroDeCosto.Trim
            ' The stored factor and antiquity are shown as saved. They are not recalculated on
            ' load, so the integrated wage shown is the stored one until a date, wage or position
            ' field is left.
            lblFactor.Text = Format(.FactorIntegracion, "0.0000")
            lblAntFactor.Text = .AntFactor.ToString
            txtSueldoDiario.Text = Format(.SueldoDiario, "0.00")
            txtSueldoVariable.Text = Format(.SueldoVariable, "0.00")
            txtSueldoIntegrado.Text = Format(.SueldoIntegrado, "0.00")
            txtSueldoInfonavit.Text = Format(.SueldoInfonavit, "0.00")
            txtSueldoMensual.Text = Format(.SueldoMensual, "0.00")
            ' RH
            txtCalle.Text = .Calle
            txtNumero.Text = .Numero
            txtColonia.Text = .Colonia
            ' The postal code is padded to five digits, so 1234 shows as 01234. A stored 0 or a
            ' negative value shows as empty.
            txtCP.Text = IIf(.CP > 0, Format(.CP, "00000"), "")
            txtMunicipio.Text = .Poblacion
            PonValor(cmbEstado, .Estado)
            txtLocalidad.Text = .Localidad
            txtTelefono.Text = .Telefono1
            txtCelular.Text = .Telefono2
            txtOtroTel.Text = .Telefono3
            ' A DateTimePicker rejects values below its MinDate, so an unset birth date (MinValue)
            ' leaves the control at today, as set by LimpiaCampos.
            If .FechaNacimiento > dtpFechaNacimiento.MinDate Then dtpFechaNacimiento.Value = .FechaNacimiento
            PonTexto(cmbSexo, .Sexo)
            PonTexto(cmbEstadoCivil, .EstadoCivil)
            txtNacionalidad.Text = .Nacionalidad
            PonValor(cmbLugarNacimiento, .LugarNacimiento)
            txtPadre.Text = .Padre
            txtMadre.Text = .Madre
            PonValor(cmbEscolaridad, .Escolaridad)
            ' Careers are filtered to the loaded education level before the career is selected.
            ' Otherwise the selection could point to a row hidden by an older filter.
            FiltraCarreras()
            PonValor(cmbCarrera, .Carrera)
            ' Nómina
            txtRFC.Text = .RFC
            PonValor(cmbTipoNomina, .ClaveTipoNomina)
            PonTexto(cmbTipoPago, .TipoPago)
            txtComisiones.Text = .Comisiones
            ' Numeric stored codes map straight to list positions. An out-of-range value leaves
            ' the default from LimpiaCampos instead of raising an error.
            If .Regimen >= 0 AndAlso .Regimen < cmbRegimen.Items.Count Then cmbRegimen.SelectedIndex = .Regimen
            PonTexto(cmbDerechoPTU, .PTU)
            PonTexto(cmbCuotaSindical, IIf(.CuotaSindical, "SI", "NO"))
            txtControlInterno.Text = .ControlInterno
            PonValor(cmbBanco, .Clave_Banco)
            txtCuentaBanco.Text = .CuentaBancaria
            txtNumTarjeta.Text = .Numero_Tarjeta
            txtCLABE.Text = .CLABE
            ' IMSS / Infonavit
            txtAfiliacion.Text = .Afiliacion
            PonTexto(cmbTipoContrato, .TipoContratacion)
            txtCurp.Text = .Curp
            PonTexto(cmbSemanaReducida, .SemanaReducida)
            txtAfore.Text = .Afore
            txtUnidadMedica.Text = .UnidadMedica
            txtAportacionAdicional.Text = Format(.AportacionVoluntaria, "0.00")
            PonTexto(cmbJornada, .TipoJornada)
            txtCredito.Text = .FolioCredito
            PonFecha(mskFechaOtorgaCredito, .FechaOtorgamiento)
            PonFecha(mskFechaInicioCredito, .FechaIniciaCredito)
            If .TipoCredito >= 0 AndAlso .TipoCredito < cmbTipoCredito.Items.Count Then cmbTipoCredito.SelectedIndex = .TipoCredito
            txtValorCredito.Text = Format(.ValorCredito, "0.00")
            txtValorBimestre.Text = Format(.ValorBimestral, "0.00")
            ' Reloj
            txtTurno.Text = .ClaveTurno
            txtTurnoActual.Text = .TurnoActual
            PonTexto(cmbDescanso1, .Descanso1)
            PonTexto(cmbDescanso2, .Descanso2)
            ' Extras
            cmbCalcularNomina.SelectedIndex = IIf(.CalcularNomina, 1, 0)
            If .OmiteCalculo >= 0 AndAlso .OmiteCalculo < cmbOmiteCalculo.Items.Count Then cmbOmiteCalculo.SelectedIndex = .OmiteCalculo
            PonFecha(mskTarjetaSalud, .TarjetaSalud)
            txtVig_tarjeta.Text = .vig_tarjeta
            txtReferencia.Text = .Referencia
            txtPuntuacion.Text = IIf(.Puntuacion <> 0, .Puntuacion.ToString, "")
            PonFecha(mskFM3, .VencimientoFM3)
            PonTexto(cmbtiposan, .TipoSangre)
            PonFecha(mskFM2, .VencimientoFM2)
            If .Desplazado >= 0 AndAlso .Desplazado < cmbdesplazado.Items.Count Then cmbdesplazado.SelectedIndex = .Desplazado
            PonTexto(cmbInduccion, .Induccion)
            txtLocker.Text = .Locker
            txtCorreoElectronico.Text = .CorreoElectronico
            txtNombreAccidente.Text = .LlamarAccidente
            txtTelefonoAccidente.Text = .TelefonoAccidente
            ' Beneficiarios
            txtbeneficiario1.Text = .Beneficiario1
            txtporcentaje1.Text = IIf(.Porcentaje1 <> 0, .Porcentaje1.ToString, "")
            txtbeneficiario2.Text = .Beneficiario2
            txtporcentaje2.Text = IIf(.Porcentaje2 <> 0, .Porcentaje2.ToString, "")
            txtbeneficiario3.Text = .Beneficiario3
            txtporcentaje3.Text = IIf(.Porcentaje3 <> 0, .Porcentaje3.ToString, "")
            txtbeneficiario4.Text = .Beneficiario4
            txtporcentaje4.Text = IIf(.Porcentaje4 <> 0, .Porcentaje4.ToString, "")
            ' Pensión
            txtOficioPension.Text = IIf(.OficioPension <> 0, .OficioPension.ToString, "")
            PonFecha(mskInicioPension, .FechaInicioPension)
            txtValorPension.Text = IIf(.ValorPension <> 0, .ValorPension.ToString, "")
            PonFecha(mskOtorgaPension, .FechaOtorgaPension)
            If .TipoPension >= 0 AndAlso .TipoPension < cmbTipoPension.Items.Count Then cmbTipoPension.SelectedIndex = .TipoPension
            If .TratamientoPension >= 0 AndAlso .TratamientoPension < cmbTratamientoPension.Items.Count Then cmbTratamientoPension.SelectedIndex = .TratamientoPension
            ' Requisitos de contratación
            Dim Entregados As Integer() = {.DocActa, .DocComprobante, .DocCredencial, .DocConstancia, .DocImss, .DocCurp, .DocRfc, .DocFotos,
                                           .DocRetencion, .DocLaborales, .DocInduccion, .DocPoliza, .DocTarjeta, .DocCroc, .DocAntecedentes,
                                           .DocCartilla, .DocLicencia, .DocNogravidez}
            Dim Imagenes As Integer() = {.img_Acta, .img_Comprobante_dom, .img_Cred_elector, .img_Cons_estudios, .img_Imss, .img_Curp, .img_Rfc,
                                         .img_fotos, .img_Retencion, .img_Laborales, .img_Induccion, .img_Poliza, .img_Tarjeta_salud, .img_Croc,
                                         .img_Antecedentes, .img_Cartilla, .img_Licencia_manejo, .img_Nogravidez}
            Dim SiNo As Integer() = {.SINODocTarjeta, .SINODocCroc, .SINODocAntecedentes, .SINODocCartilla, .SINODocLicencia, .SINONogravidez}
            ' The required flags are set before the delivered flags. Their handler disables and
            ' unchecks documents 12 to 17 when the text is NO, and the loop below then applies the
            ' stored delivered state. A stored 0 selects the second item; anything else selects
            ' the first.
            For i As Integer = 0 To 5
                Requeridos()(i).SelectedIndex = IIf(SiNo(i) = 0, 1, 0)
            Next
            ' Un documento con su imagen ya está entregado.
            For i As Integer = 0 To 17
                ' Example: DocActa = 0 with img_Acta = 1 still shows the birth certificate as
                ' delivered. ActivaDocumento is called explicitly because setting Checked to its
                ' current value raises no CheckedChanged.
                Documentos()(i).Checked = (Entregados(i) <> 0 OrElse Imagenes(i) <> 0)
                ActivaDocumento(Documentos()(i))
            Next
        End With
    End Sub

    ''' <summary>
    ''' Pasa la captura al trabajador (mTRABAJADOR) como la leen Alta y Modificacion.
    ''' </summary>
    Private Sub AsignaTrabajador()
        With mTRABAJADOR
            .Clave = txtClaveTrabajador.Text.Trim
            .Paterno = txtPaterno.Text.Trim
            .Materno = txtMaterno.Text.Trim
            .Nombre = txtNombre.Text.Trim
            .FechaAlta = FechaMascara(mskFechaAlta)
            .FechaIngreso = FechaMascara(mskFechaIngreso)
            ' In modification mode the IMSS date is the modification date from the screen. In an
            ' alta it equals the alta date.
            .FechaImss = IIf(_modo_operacion = "M", FechaMascara(mskFechaModificacion), FechaMascara(mskFechaAlta))
            .FechaAntiguedad = FechaMascara(mskFechaAntiguedad)
            .RespetaAntiguedad = chkResAnt.Checked
            .Req_Personal = IIf(chkReqPersonal.Checked, "SI", "NO")
            .ClaveCompania = txtCompania.Text.Trim
            .ClaveSucursal = txtSucursal.Text.Trim
            .ClaveDepartamento = txtDepto.Text.Trim
            .ClavePuesto = txtPuesto.Text.Trim
            .ClaveCentroDeCosto = lblClaveCentro.Text.Trim
            .TipoFactor = lblClaveFactor.Text.Trim
            .TipoTrabajador = lblTipoTrabajador.Text.Trim
            ' Val reads the leading number of a text and returns 0 for empty or non-numeric input.
            ' An empty label or wage field is therefore stored as 0, not rejected here.
            .FactorIntegracion = Val(lblFactor.Text)
            .Antiguedad = Val(lblAntFactor.Text)
            .SueldoDiario = Val(txtSueldoDiario.Text)
            .SueldoVariable = Val(txtSueldoVariable.Text)
            .SueldoIntegrado = Val(txtSueldoIntegrado.Text)
            .SueldoInfonavit = Val(txtSueldoInfonavit.Text)
            .SueldoMensual = Val(txtSueldoMensual.Text)
            ' The cause of change is sent only when the list is visible, that is, when the
            ' position changed in modification mode. Otherwise both cause fields are stored empty.
            .cve_cambio_puesto = IIf(cmbCambioPuesto.Visible, Valor(cmbCambioPuesto), "")
            .CausaCambioPuesto = .cve_cambio_puesto
            ' RH
            .Calle = txtCalle.Text.Trim
            .Numero = txtNumero.Text.Trim
            .Colonia = txtColonia.Text.Trim
            .CP = Val(txtCP.Text)
            .Poblacion = txtMunicipio.Text.Trim
            .Estado = Valor(cmbEstado)
            .Localidad = txtLocalidad.Text.Trim
            .Telefono1 = txtTelefono.Text.Trim
            .Telefono2 = txtCelular.Text.Trim
            .Telefono3 = txtOtroTel.Text.Trim
            .FechaNacimiento = dtpFechaNacimiento.Value.Date
            .Sexo = cmbSexo.Text
            .EstadoCivil = cmbEstadoCivil.Text
            .Nacionalidad = txtNacionalidad.Text.Trim
            .LugarNacimiento = Valor(cmbLugarNacimiento)
            .Padre = txtPadre.Text.Trim
            .Madre = txtMadre.Text.Trim
            .Escolaridad = Valor(cmbEscolaridad)
            .Carrera = Valor(cmbCarrera)
            ' An empty institute selection is stored as "00" rather than an empty string.
            .Cveinstituto = IIf(Valor(cmbInstitutos) = String.Empty, "00", Valor(cmbInstitutos))
            ' Math.Max turns "no selection" (-1) into 0, so every index-coded field stores at
            ' least 0.
            .EstadoNivel = Math.Max(cmbEstadoNivel.SelectedIndex, 0)
            ' Nómina
            .RFC = txtRFC.Text.Trim
            .ClaveTipoNomina = Valor(cmbTipoNomina)
            .TipoPago = cmbTipoPago.Text
            .Comisiones = txtComisiones.Text.Trim
            .Regimen = cmbRegimen.SelectedIndex
            .PTU = cmbDerechoPTU.Text
            .CuotaSindical = (cmbCuotaSindical.Text = "SI")
            .ControlInterno = txtControlInterno.Text.Trim
            .Clave_Banco = Valor(cmbBanco)
            .CuentaBancaria = txtCuentaBanco.Text.Trim
            .Numero_Tarjeta = txtNumTarjeta.Text.Trim
            .CLABE = txtCLABE.Text.Trim
            .ClaveTurno = txtTurno.Text.Trim
            .Descanso1 = cmbDescanso1.Text
            .Descanso2 = cmbDescanso2.Text
            ' IMSS / Infonavit
            .Afiliacion = txtAfiliacion.Text.Trim
            .TipoContratacion = cmbTipoContrato.Text
            .Curp = txtCurp.Text.Trim
            .SemanaReducida = cmbSemanaReducida.Text
            .Afore = txtAfore.Text.Trim
            .UnidadMedica = txtUnidadMedica.Text.Trim
            .AportacionVoluntaria = Val(txtAportacionAdicional.Text)
            .TipoJornada = Valor(cmbJornada)
            .FolioCredito = txtCredito.Text.Trim
            .FechaOtorgamiento = FechaMascara(mskFechaOtorgaCredito)
            .FechaIniciaCredito = FechaMascara(mskFechaInicioCredito)
            .TipoCredito = Math.Max(cmbTipoCredito.SelectedIndex, 0)
            .ValorCredito = Val(txtValorCredito.Text)
            .ValorBimestral = Val(txtValorBimestre.Text)
            ' Extras
            .CalcularNomina = (cmbCalcularNomina.Text = "SI")
            .OmiteCalculo = Math.Max(cmbOmiteCalculo.SelectedIndex, 0)
            .TarjetaSalud = FechaMascara(mskTarjetaSalud)
            ' An empty card validity is stored as "0", the same default LimpiaCampos puts in the
            ' field.
            .vig_tarjeta = IIf(txtVig_tarjeta.Text.Trim = String.Empty, "0", txtVig_tarjeta.Text.Trim)
            .Referencia = txtReferencia.Text.Trim
            .Puntuacion = Val(txtPuntuacion.Text)
            .VencimientoFM3 = FechaMascara(mskFM3)
            .TipoSangre = cmbtiposan.Text
            .VencimientoFM2 = FechaMascara(mskFM2)
            .Desplazado = Math.Max(cmbdesplazado.SelectedIndex, 0)
            .Induccion = cmbInduccion.Text
            .Locker = txtLocker.Text.Trim
            .CorreoElectronico = txtCorreoElectronico.Text.Trim
            .LlamarAccidente = txtNombreAccidente.Text.Trim
            .TelefonoAccidente = txtTelefonoAccidente.Text.Trim
            ' Beneficiarios
            .Beneficiario1 = txtbeneficiario1.Text.Trim
            .Porcentaje1 = Val(txtporcentaje1.Text)
            .Beneficiario2 = txtbeneficiario2.Text.Trim
            .Porcentaje2 = Val(txtporcentaje2.Text)
            .Beneficiario3 = txtbeneficiario3.Text.Trim
            .Porcentaje3 = Val(txtporcentaje3.Text)
            .Beneficiario4 = txtbeneficiario4.Text.Trim
            .Porcentaje4 = Val(txtporcentaje4.Text)
            ' Pensión
            .OficioPension = CInt(Val(txtOficioPension.Text))
            .FechaInicioPension = FechaMascara(mskInicioPension)
            .ValorPension = Val(txtValorPension.Text)
            .FechaOtorgaPension = FechaMascara(mskOtorgaPension)
            .TipoPension = Math.Max(cmbTipoPension.SelectedIndex, 0)
            .TratamientoPension = Math.Max(cmbTratamientoPension.SelectedIndex, 0)
            ' Requisitos de contratación: entregado 1/0, requerido SI 1 / NO 0
            Dim Doc As Integer() = Documentos().Select(Function(c) If(c.Checked, 1, 0)).ToArray
            .DocActa = Doc(0) : .DocComprobante = Doc(1) : .DocCredencial = Doc(2) : .DocConstancia = Doc(3) : .DocImss = Doc(4)
            .DocCurp = Doc(5) : .DocRfc = Doc(6) : .DocFotos = Doc(7) : .DocRetencion = Doc(8) : .DocLaborales = Doc(9)
            .DocInduccion = Doc(10) : .DocPoliza = Doc(11) : .DocTarjeta = Doc(12) : .DocCroc = Doc(13) : .DocAntecedentes = Doc(14)
            .DocCartilla = Doc(15) : .DocLicencia = Doc(16) : .DocNogravidez = Doc(17)
            ' Any text other than NO, including an empty one, counts as required (1).
            Dim SiNo As Integer() = Requeridos().Select(Function(c) If(c.Text = "NO", 0, 1)).ToArray
            .SINODocTarjeta = SiNo(0) : .SINODocCroc = SiNo(1) : .SINODocAntecedentes = SiNo(2)
            .SINODocCartilla = SiNo(3) : .SINODocLicencia = SiNo(4) : .SINONogravidez = SiNo(5)
        End With
    End Sub

    ''' <summary>
    ''' Los campos obligatorios (los de etiqueta en rojo oscuro del diseñador, y la fecha de alta), las claves de
    ''' catálogo y que el RFC, la CURP y la afiliación no sean de otro trabajador de la empresa. El primero que falla
    ''' se avisa y recibe el foco, en su pestaña.
    ''' </summary>
    Private Function ValidaCaptura() As Boolean
        Dim Obligatorios As New List(Of KeyValuePair(Of Control, Label))
        For Each Par As Control() In {New Control() {txtClaveTrabajador, Label1}, New Control() {txtPaterno, Label2}, New Control() {txtMaterno, Label3},
                                      New Control() {txtNombre, Label4}, New Control() {txtCompania, Label7}, New Control() {txtSucursal, Label8},
                                      New Control() {txtDepto, Label9}, New Control() {txtPuesto, Label10}, New Control() {txtSueldoDiario, Label12},
                                      New Control() {txtRFC, Label34}, New Control() {txtCurp, Label55}, New Control() {txtAfiliacion, Label54}}
            Obligatorios.Add(New KeyValuePair(Of Control, Label)(Par(0), Par(1)))
        Next
        ' The cause of change becomes mandatory only while it is visible.
        If cmbCambioPuesto.Visible Then Obligatorios.Add(New KeyValuePair(Of Control, Label)(cmbCambioPuesto, lblCambioPuesto))
        For Each Campo As KeyValuePair(Of Control, Label) In Obligatorios
            Dim Vacio As Boolean = (Campo.Key.Text.Trim = String.Empty)
            ' The daily wage must be a positive number. A text such as "0" or "abc" counts as
            ' missing even though it is not empty.
            If Campo.Key Is txtSueldoDiario Then Vacio = (Val(txtSueldoDiario.Text) <= 0)
            If Campo.Key Is cmbCambioPuesto Then Vacio = (Valor(cmbCambioPuesto) = String.Empty)
            ' The first empty field in list order stops the check. The message takes the label
            ' text with its colon removed.
            If Vacio Then Return Rechaza(Campo.Key, "Debe capturar : " & Campo.Value.Text.Replace(":", "").Trim)
        Next
        ' The alta date has to parse as dd/MM/yyyy; a partly typed mask counts as missing.
        If FechaMascara(mskFechaAlta) = Nothing Then Return Rechaza(mskFechaAlta, "Debe capturar : " & lblFechaAlta.Text.Replace(":", "").Trim)
        For Each Campo As TextBox In {txtSucursal, txtDepto, txtPuesto}
            ' Keys are checked again here because a key typed while events were off never went
            ' through the lost-focus check.
            If Not ValidaClave(Campo) Then Return Rechaza(Campo, "Clave de " & NombreCatalogo(Campo) & " no existe")
        Next
        Dim Clave As String = txtClaveTrabajador.Text.Trim, Empresa As String = txtCompania.Text.Trim
        ' A duplicate key is an error only for an alta. In modification mode the key is the
        ' worker's own.
        If _modo_operacion = "A" AndAlso CLS_TRABAJADOR.ExisteTrabajador(Clave) Then Return Rechaza(txtClaveTrabajador, "La clave de trabajador ya existe.")
        ' Each of these calls returns True when the value is already taken. The worker's own key
        ' and company are passed along with the captured value.
        If CLS_TRABAJADOR.ValidaRFCTrabajador(Clave, txtRFC.Text, Empresa) Then Return Rechaza(txtRFC, "El R.F.C. ya existe.")
        If CLS_TRABAJADOR.ValidaCURPTrabajador(Clave, txtCurp.Text, Empresa) Then Return Rechaza(txtCurp, "La CURP ya existe.")
        If CLS_TRABAJADOR.ValidaAfiliacionTrabajador(Clave, txtAfiliacion.Text, Empresa) Then Return Rechaza(txtAfiliacion, "El numero de Afiliación ya existe.")
        Return True
    End Function

    Private Function Rechaza(ByVal Campo As Control, ByVal Mensaje As String) As Boolean
        MessageBox.Show(Mensaje, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Dim Contenedor As Control = Campo.Parent
        ' The walk climbs from the field up through its parents until it reaches a tab page.
        ' Fields in the header have none, so the selected tab does not change for them.
        While Contenedor IsNot Nothing AndAlso Not TypeOf Contenedor Is TabPage
            Contenedor = Contenedor.Parent
        End While
        If Contenedor IsNot Nothing Then tabDatos.SelectedTab = Contenedor
        Campo.Focus()
        ' Rechaza always returns False, so callers can write Return Rechaza(...) to stop
        ' validation in one line.
        Return False
    End Function

    Private Function NombreCatalogo(ByVal Campo As TextBox) As String
        If Campo Is txtSucursal Then Return "Sucursal"
        ' Any field other than sucursal or department is named as a position.
        Return IIf(Campo Is txtDepto, "Departamento", "Puesto")
    End Function

    ''' <summary>
    ''' La clave de sucursal, departamento o puesto en su catálogo de la empresa: muestra su nombre y, con
    ''' departamento y puesto, el tipo de factor, el tipo de trabajador y el centro de costos de su relación.
    ''' </summary>
    Private Function ValidaClave(ByVal Campo As TextBox) As Boolean
        ' The position catalogue is the default. Sucursal and department replace the table, the
        ' label and the column stem, which build CLAVE_ and NOMBRE_ column names such as
        ' CLAVE_DEPTO and NOMBRE_DEPTO.
        Dim dtCatalogo As DataTable = dtPUESTOS, Etiqueta As Label = lblPuesto, Columna As String = "PUESTO"
        If Campo Is txtSucursal Then dtCatalogo = dtSUCURSALES : Etiqueta = lblSucursal : Columna = "SUCURSAL"
        If Campo Is txtDepto Then dtCatalogo = dtDEPTOS : Etiqueta = lblDepto : Columna = "DEPTO"
        ' The name label is cleared first, so a failed lookup never leaves the name of an earlier
        ' key showing.
        Etiqueta.Text = ""
        If dtCatalogo Is Nothing OrElse Campo.Text.Trim = String.Empty Then Return False
        Dim FI As DataRow() = dtCatalogo.Select("CLAVE_" & Columna & "='" & Campo.Text.Trim.Replace("'", "''") & "'")
        If FI.Length = 0 Then Return False
        ' The field is rewritten with the key as the catalogue holds it, trimmed.
        Campo.Text = Trim(FI(0)("CLAVE_" & Columna))
        Etiqueta.Text = Trim(FI(0)("NOMBRE_" & Columna))
        If Campo IsNot txtSucursal AndAlso dtDEPToPUESTO IsNot Nothing Then
            ' The relation is matched with the current company, department and position together.
            ' While only one of department or position is filled, no row matches and the factor,
            ' type and cost centre labels keep their earlier values.
            Dim Rel As DataRow() = dtDEPToPUESTO.Select("CLAVE_EMPRESA='" & txtCompania.Text.Trim.Replace("'", "''") & "' AND CLAVE_DEPTO='" &
                                                       txtDepto.Text.Trim.Replace("'", "''") & "' AND CLAVE_PUESTO='" & txtPuesto.Text.Trim.Replace("'", "''") & "'")
            If Rel.Length > 0 Then
                ' Appending "" turns a DBNull column into an empty string before Trim.
                lblClaveFactor.Text = Trim(Rel(0)("CLAVE_FACTOR") & "")
                lblDescTipoFactor.Text = Trim(Rel(0)("DESC_FACTOR") & "")
                lblTipoTrabajador.Text = Trim(Rel(0)("TIPO_TRABAJADOR") & "")
                lblDescTipoTrabajador.Text = Trim(Rel(0)("DESC_TIPO_TRABAJADOR") & "")
                lblClaveCentro.Text = Trim(Rel(0)("CLAVE_CENTRO") & "")
                lblDescCentro.Text = Trim(Rel(0)("DESC_CENTRO") & "")
            End If
        End If
        ' The key is valid once it is found in its catalogue, even when no department-position
        ' relation matches.
        Return True
    End Function

    Private Sub txtSucursalDeptoPuesto_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSucursal.LostFocus, txtDepto.LostFocus, txtPuesto.LostFocus
        Dim Campo As TextBox = sender
        Try
            ' An empty field is not checked here. ValidaCaptura reports it when saving.
            If Not lContinua OrElse Campo.Text.Trim = String.Empty Then Exit Sub
            If Not ValidaClave(Campo) Then
                MessageBox.Show("Clave de " & NombreCatalogo(Campo) & " no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' An unknown key is cleared and the focus returns to it, so the user cannot leave
                ' with a bad key while events are on.
                Campo.Text = ""
                Campo.Focus()
                Exit Sub
            End If
            ' Un cambio de puesto en modificación pide su causa.
            If Campo Is txtPuesto AndAlso _modo_operacion = "M" Then
                ' Putting back the loaded position hides the cause of change again, and
                ' AsignaTrabajador then sends it empty.
                lblCambioPuesto.Visible = (txtPuesto.Text.Trim <> _PuestoCargado.Trim)
                cmbCambioPuesto.Visible = lblCambioPuesto.Visible
            End If
            ' Department and position can change the factor type through the relation, so the
            ' integrated wage is recalculated. A sucursal has no effect on it.
            If Campo IsNot txtSucursal Then CalculaSalarioDiarioIntegrado()
        Catch ex As Exception
            MessageBox.Show("txtSucursalDeptoPuesto_LostFocus : " & ex.Message)
        End Try
    End Sub

    Private Sub txtSueldoDiario_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSueldoDiario.LostFocus, txtSueldoVariable.LostFocus
        If lContinua Then CalculaSalarioDiarioIntegrado()
    End Sub

    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        Try
            If Not ValidaCaptura() Then Exit Sub
            Cursor.Current = Cursors.WaitCursor
            ' An alta starts from a new object, so values of a worker shown earlier that
            ' AsignaTrabajador does not overwrite are not carried into the new record.
            If _modo_operacion = "A" Then mTRABAJADOR = New CLS_TRABAJADOR
            AsignaTrabajador()
            If _modo_operacion = "A" Then
                mTRABAJADOR.Alta()
            Else
                mTRABAJADOR.Modificacion()
            End If
            If _ArchivoFoto <> String.Empty Then
                ' The photo is stored after Alta or Modificacion, so it is attached to a worker
                ' that already exists. The temporary path is then forgotten so it is not stored
                ' twice.
                mTRABAJADOR.InsertFotografia(_ArchivoFoto)
                _ArchivoFoto = ""
            End If
            ' The message is chosen before reloading, because CargaTrabajador switches the mode to
            ' M.
            Dim Mensaje As String = IIf(_modo_operacion = "A", "Registro Agregado Exitosamente.", "Registro Actualizado Exitosamente.")
            Dim Clave As String = mTRABAJADOR.Clave
            _CLAVE_TRABAJADOR = ""
            ' The saved worker is read back from the database, so the screen shows what was
            ' actually stored, including values derived there.
            CargaTrabajador(Clave)
            ' The saved flag is set after the reload because LimpiaCampos, called inside
            ' CargaTrabajador, resets it to False.
            _RegistroGuardado = True
            MessageBox.Show(Mensaje, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("btnGrabar_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Cancelar deja la pantalla lista para un alta; sin captura, cierra (Esc: "Menú anterior").
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Cancel closes the form only for an alta with no paternal surname and no name. Any other
        ' state is cleared back to a fresh alta with a new proposed key.
        If _modo_operacion = "A" AndAlso txtPaterno.Text.Trim = String.Empty AndAlso txtNombre.Text.Trim = String.Empty Then
            Close()
            Exit Sub
        End If
        LimpiaCampos()
        _CLAVE_TRABAJADOR = ""
        CambiaModo("A")
        txtClaveTrabajador.Text = ""
        ClaveNuevaAlta()
        txtClaveTrabajador.Focus()
    End Sub

    Private Sub NC100010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter moves the focus to the next control in tab order, like the Tab key.
        If e.KeyCode = Keys.Enter Then ProcessTabKey(True)
    End Sub

    Private Sub NC100010_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ValidaRegistroGrabado()
    End Sub

    Private Sub cmbEmpresa_CambiaCatalogos(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' A company chosen by code while events are off, during loading or a worker load, is
        ' ignored here.
        If Not lContinua Then Exit Sub
        CargaCatalogos()
        ' A worker shown for modification belongs to the previous company, so the screen is
        ' dropped back to a fresh alta with a key proposed for the new company.
        If _modo_operacion = "M" Then
            LimpiaCampos()
            _CLAVE_TRABAJADOR = ""
            CambiaModo("A")
            ClaveNuevaAlta()
        End If
    End Sub
#End Region

#Region "ABC: fechas, cuentas, turno, escolaridad y tipo de nómina"
    Private Sub mskFechaAlta_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles mskFechaAlta.LostFocus, mskFechaIngreso.LostFocus, mskFechaModificacion.LostFocus
        Dim Campo As System.Windows.Forms.MaskedTextBox = sender
        ' Removing "_" and "/" detects a mask that was never typed in, and such a field is left
        ' alone.
        If Not lContinua OrElse Campo.Text.Replace("_", "").Replace("/", "").Trim = String.Empty Then Exit Sub
        If FechaMascara(Campo) = Nothing Then
            MessageBox.Show("Fecha no valida", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Campo.Text = ""
            Campo.Focus()
        ElseIf Campo IsNot mskFechaModificacion Then
            CalculaSalarioDiarioIntegrado()
        End If
    End Sub

    ''' <summary>
    ''' Unidad médica, cuenta, CLABE, tarjeta y vigencia: sólo dígitos.
    ''' </summary>
    Private Sub SoloDigitos_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCLABE.KeyPress, txtCuentaBanco.KeyPress, txtNumTarjeta.KeyPress, txtUnidadMedica.KeyPress, txtVig_tarjeta.KeyPress
        ' Control characters such as Backspace stay allowed. Any other non-digit key is discarded.
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then e.Handled = True
    End Sub

    ''' <summary>
    ''' La unidad médica familiar es de tres dígitos: se completa con ceros a la izquierda.
    ''' </summary>
    Private Sub txtUnidadMedica_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUnidadMedica.LostFocus
        ' Example: 7 becomes 007 and 45 becomes 045. Three or more digits are left as they are.
        If txtUnidadMedica.Text.Trim <> String.Empty Then txtUnidadMedica.Text = txtUnidadMedica.Text.Trim.PadLeft(3, "0"c)
    End Sub

    Private Sub ayudaTurnos()
        Try
            Dim Row As DataRow = Funciones.ayudaF4x_(dtTURNOS, txtTurno.Text.Trim, "Ayuda de turnos", "CLAVE_HORARIO", "Clave", "descripcion", "Descripción", "", "", "", "")
            If Row IsNot Nothing Then txtTurno.Text = Trim(Row("CLAVE_HORARIO"))
        Catch ex As Exception
            MessageBox.Show("ayudaTurnos : " & ex.Message)
        End Try
    End Sub

    Private Sub txtTurno_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTurno.DoubleClick
        ' Events are off while the help window holds the focus, so the handlers that test
        ' lContinua stay quiet. The flag is then set to True, not restored to its earlier value.
        lContinua = False
        ayudaTurnos()
        lContinua = True
    End Sub

    Private Sub txtTurno_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTurno.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaTurnos()
            lContinua = True
        End If
    End Sub

    Private Sub txtTurno_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTurno.GotFocus
        sbpMensajes.Text = "<F4> Ayuda de turnos"
    End Sub

    Private Sub txtTurno_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTurno.LostFocus
        sbpMensajes.Text = ""
        ' A shift that ValidaTurno rejects is cleared and the focus stays in the field. This
        ' handler does not test lContinua.
        If Not ValidaTurno(txtTurno.Text) Then
            txtTurno.Text = ""
            txtTurno.Focus()
        End If
    End Sub

    ''' <summary>
    ''' El grado de estudios (carreras) se limita al nivel escogido.
    ''' </summary>
    Private Sub cmbEscolaridad_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEscolaridad.SelectedIndexChanged
        ' Only a user change refilters careers. During loading, MuestraTrabajador calls
        ' FiltraCarreras itself at the right moment.
        If lContinua Then FiltraCarreras()
    End Sub

    Private Sub FiltraCarreras()
        ' A career catalogue without the level column is left unfiltered.
        If dtGRADO Is Nothing OrElse Not dtGRADO.Columns.Contains("LIGA_ESCOLARIDAD") Then Exit Sub
        ' The filter goes on the table's DefaultView, which is what the bound career list shows.
        ' Rows with a null CLAVE_CARRERA stay visible whatever level is chosen.
        dtGRADO.DefaultView.RowFilter = "CLAVE_CARRERA IS NULL OR LIGA_ESCOLARIDAD = '" & Valor(cmbEscolaridad).Replace("'", "''") & "'"
    End Sub

    ''' <summary>
    ''' Cambiar de tipo de nómina a un trabajador: como con "Calcular nómina = NO", se ofrece quitarlo del periodo
    ''' actual de la nómina que tenía.
    ''' </summary>
    Private Sub cmbTipoNomina_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTipoNomina.SelectedIndexChanged
        ' This only applies in modification mode, with a loaded payroll type, and only when the
        ' selected type differs from that baseline.
        If lContinua AndAlso _modo_operacion = "M" AndAlso _TipoNominaActual <> String.Empty AndAlso Valor(cmbTipoNomina) <> _TipoNominaActual Then
            If MessageBox.Show("Desea Borrar al Empleado del Periodo Actual ?", "ABC-Trabajadores", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                ' The removal uses the previous payroll type, the one whose current period holds
                ' the worker.
                CLS_TRABAJADOR.BorraTrabajadorKardexNomina(txtCompania.Text.Trim, _TipoNominaActual, txtClaveTrabajador.Text.Trim)
            End If
            ' The baseline follows the new choice whether or not the worker was removed, so a
            ' second change asks again against the new type.
            _TipoNominaActual = Valor(cmbTipoNomina)
        End If
    End Sub
#End Region

#Region "ABC: RFC, documentos, fotografía, historial y otros datos"
    Private Shared ReadOnly PalabrasInconvenientes As String() = {"BUEI", "BUEY", "CACA", "CACO", "CAGA", "CAGO", "CAKA", "CAKO", "COGE", "COJA",
        "COJE", "COJI", "COJO", "CULO", "FETO", "GUEY", "JOTO", "KACA", "KACO", "KAGA", "KAGO", "KOGE", "KOJO", "KAKA", "KULO", "MAME", "MAMO",
        "MEAR", "MEAS", "MEON", "MION", "MOCO", "MULA", "PEDA", "PEDO", "PENE", "PUTA", "PUTO", "QULO", "RATA", "RUIN"}
    Private Shared ReadOnly Particulas As String() = {"DE", "DEL", "LA", "LAS", "LOS", "Y", "MC", "MAC", "VON", "VAN", "DA", "DAS", "DER", "DI", "DIE", "EL", "LE", "LES"}

    Private Sub btnGenerarRfc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGenerarRfc.Click
        Try
            If txtPaterno.Text.Trim = String.Empty Then
                ' The paternal surname and the first name must be present before generating.
                ' Rechaza shows the message and moves the focus to the missing field.
                Rechaza(txtPaterno, "Debe capturar : " & Label2.Text.Replace(":", "").Trim)
            ElseIf txtNombre.Text.Trim = String.Empty Then
                Rechaza(txtNombre, "Debe capturar : " & Label4.Text.Replace(":", "").Trim)
            Else
                txtRFC.Text = GeneraRFC(txtPaterno.Text, txtMaterno.Text, txtNombre.Text, dtpFechaNacimiento.Value)
            End If
        Catch ex As Exception
            MessageBox.Show("btnGenerarRfc_Click : " & ex.Message)
        End Try
    End Sub

    Private Shared Function NormalizaRFC(ByVal Texto As String) As String
        Dim Limpio As New System.Text.StringBuilder
        ' The text is upper-cased before matching accents, so both á and Á become A and ü becomes
        ' U. Ñ is kept as it is.
        For Each Letra As Char In If(Texto, "").ToUpper.Trim
            Dim i As Integer = "ÁÉÍÓÚÜÀÈÌÒÙ".IndexOf(Letra)
            Limpio.Append(If(i >= 0, "AEIOUUAEIOU"(i), Letra))
        Next
        ' Runs of spaces collapse into one and the ends are trimmed. For example, "  maría   josé
        ' " gives "MARIA JOSE".
        Return String.Join(" ", Limpio.ToString.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries))
    End Function

    ''' <summary>
    ''' RFC de persona física (reglas del SAT): inicial y primera vocal interna del paterno, inicial del materno y del
    ''' nombre (sin José / María cuando hay otro nombre, ni partículas como DE o DEL), la fecha AAMMDD, la homoclave del
    ''' nombre completo y el dígito verificador. Una palabra inconveniente cambia su última letra por X.
    ''' </summary>
    Private Shared Function GeneraRFC(ByVal Paterno As String, ByVal Materno As String, ByVal Nombre As String, ByVal Nacimiento As Date) As String
        ' Every name part is normalised, split into words, and particle words are dropped. For
        ' example, "de la Cruz" gives just "CRUZ".
        Dim Partes As Func(Of String, String()) = Function(t) NormalizaRFC(t).Split(" "c).Where(Function(p) p <> String.Empty AndAlso Not Particulas.Contains(p)).ToArray
        Dim Pat As String = String.Join(" ", Partes(Paterno)), Mat As String = String.Join(" ", Partes(Materno))
        Dim Nombres As String() = Partes(Nombre)
        Dim Nom As String = "X"
        If Nombres.Length > 0 Then Nom = Nombres(0)
        ' A leading José or María variant is skipped only when another name follows. "MARIA ELENA"
        ' uses ELENA, while "MARIA" alone stays MARIA. An empty name gives X.
        If Nombres.Length > 1 AndAlso {"JOSE", "J", "J.", "MARIA", "MA", "MA."}.Contains(Nombres(0)) Then Nom = Nombres(1)
        If Pat = String.Empty Then Pat = "X"
        Dim Base As String
        If Mat = String.Empty Then
            ' With no maternal surname, the base is two letters of the paternal surname and two of
            ' the name, padded with X. For example, LI with ANA gives LIAN.
            Base = (Pat & "XX").Substring(0, 2) & (Nom & "XX").Substring(0, 2)
        ElseIf Pat.Length <= 2 Then
            ' A paternal surname of one or two letters takes only its first letter, then the first
            ' letters of the maternal surname and of the name padded to two letters.
            Base = Pat.Substring(0, 1) & Mat.Substring(0, 1) & (Nom & "XX").Substring(0, 2)
        Else
            ' The first vowel after the paternal surname's initial letter is used, or X when there
            ' is none. For example, PEREZ, LOPEZ, JUAN gives P, E, L and J, so the base is PELJ.
            Dim Vocal As String = Pat.Substring(1).Where(Function(c) "AEIOU".Contains(c)).Select(Function(c) c.ToString).FirstOrDefault
            Base = Pat.Substring(0, 1) & If(Vocal, "X") & Mat.Substring(0, 1) & Nom.Substring(0, 1)
        End If
        Base = Base.Replace("Ñ", "X")
        ' Only an exact four-letter match in the list is changed, and its fourth letter becomes X.
        If PalabrasInconvenientes.Contains(Base) Then Base = Base.Substring(0, 3) & "X"
        ' The date adds yyMMdd; a birth on 7 March 1985 adds 850307. The two-character homoclave
        ' uses the full normalised name with particles kept, so base, date and homoclave give the
        ' twelve characters that the check digit covers.
        Dim RFC As String = Base & Nacimiento.ToString("yyMMdd") & Homoclave(NormalizaRFC(Paterno & " " & Materno & " " & Nombre))
        Return RFC & DigitoVerificadorRFC(RFC)
    End Function

    ''' <summary>
    ''' Homoclave: cada letra del nombre completo en su par de dígitos (espacio 00, A-I 11-19, J-R 21-29, S-Z 32-39,
    ''' Ñ 40), la suma de cada par por el dígito que le sigue, y sus tres últimas cifras en base 34.
    ''' </summary>
    Private Shared Function Homoclave(ByVal NombreCompleto As String) As String
        ' The digit string starts with "0", so the first pair read is "0" followed by the first
        ' digit of the first letter's code.
        Dim Cifras As New System.Text.StringBuilder("0")
        For Each Letra As Char In NombreCompleto
            Dim Codigo As Integer = 0
            If Char.IsDigit(Letra) Then
                ' Digits code as 00 to 09 and & as 10. Any character not covered by a branch,
                ' including a space, keeps code 00.
                Codigo = AscW(Letra) - AscW("0"c)
            ElseIf Letra = "&"c Then
                Codigo = 10
            ElseIf Letra >= "A"c AndAlso Letra <= "I"c Then
                Codigo = 11 + AscW(Letra) - AscW("A"c)
            ElseIf Letra >= "J"c AndAlso Letra <= "R"c Then
                Codigo = 21 + AscW(Letra) - AscW("J"c)
            ElseIf Letra >= "S"c AndAlso Letra <= "Z"c Then
                Codigo = 32 + AscW(Letra) - AscW("S"c)
            ElseIf Letra = "Ñ"c Then
                Codigo = 40
            End If
            Cifras.Append(Codigo.ToString("00"))
        Next
        Dim Suma As Integer = 0
        ' Pairs overlap because i moves one digit at a time. For the name A, the digits are "011",
        ' giving 01 × 1 + 11 × 1 = 12.
        For i As Integer = 0 To Cifras.Length - 2
            Suma += CInt(Cifras.ToString(i, 2)) * CInt(Cifras.ToString(i + 1, 1))
        Next
        Const Tabla As String = "123456789ABCDEFGHIJKLMNPQRSTUVWXYZ"
        Dim Resto As Integer = Suma Mod 1000
        ' The last three digits of the sum split into two base-34 symbols. For example, 12 gives
        ' Tabla(0) and Tabla(12), which is "1D". The largest value, 999, gives index 29 and stays
        ' inside the 34 symbols.
        Return Tabla(Resto \ 34) & Tabla(Resto Mod 34)
    End Function

    Private Shared Function DigitoVerificadorRFC(ByVal RFC12 As String) As String
        Const Tabla As String = "0123456789ABCDEFGHIJKLMN&OPQRSTUVWXYZ Ñ"
        Dim Suma As Integer = 0
        For i As Integer = 0 To RFC12.Length - 1
            ' Weights go from 13 down to 2 over the twelve characters. Positions in the table give
            ' 0 to 9 for digits, 10 to 23 for A to N, 24 for &, 25 to 36 for O to Z, 37 for a
            ' space and 38 for Ñ. A character not in the table counts as 0.
            Suma += Math.Max(Tabla.IndexOf(RFC12(i)), 0) * (13 - i)
        Next
        Dim Resto As Integer = Suma Mod 11
        If Resto = 0 Then Return "0"
        ' A remainder of 0 gives 0 and a remainder of 1 gives A; otherwise the digit is 11 minus
        ' the remainder, so a remainder of 3 gives 8.
        Return IIf(11 - Resto = 10, "A", (11 - Resto).ToString)
    End Function

    ''' <summary>
    ''' Un documento entregado puede llevar su imagen (btnFile) e imprimirla (btnImp).
    ''' </summary>
    Private Sub cbDocumento_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbActa.CheckedChanged, cbComprobante.CheckedChanged, cbCredencial.CheckedChanged,
            cbConstancia.CheckedChanged, cbImss.CheckedChanged, cbCurp.CheckedChanged, cbRfc.CheckedChanged, cbFotos.CheckedChanged, cbRetencion.CheckedChanged,
            cbLaborales.CheckedChanged, cbInduccion.CheckedChanged, cbPoliza.CheckedChanged, cbTarjeta.CheckedChanged, cbCroc.CheckedChanged, cbAntecedentes.CheckedChanged,
            cbCartilla.CheckedChanged, cbLicencia.CheckedChanged, cbNogravidez.CheckedChanged
        ActivaDocumento(sender)
    End Sub

    Private Sub ActivaDocumento(ByVal Documento As CheckBox)
        ' The field number is the position in Documentos plus one. The buttons are found by name
        ' among the direct children of tpRequisitos, so cbActa drives btnFile1 and btnImp1.
        Dim NumCampo As Integer = Array.IndexOf(Documentos(), Documento) + 1
        tpRequisitos.Controls("btnFile" & NumCampo).Enabled = Documento.Checked
        tpRequisitos.Controls("btnImp" & NumCampo).Enabled = Documento.Checked
    End Sub

    ''' <summary>
    ''' Un documento no requerido (NO) no se entrega.
    ''' </summary>
    Private Sub cmbrequerido_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbrequerido1.SelectedIndexChanged, cmbrequerido2.SelectedIndexChanged,
            cmbrequerido3.SelectedIndexChanged, cmbrequerido4.SelectedIndexChanged, cmbrequerido5.SelectedIndexChanged, cmbrequerido6.SelectedIndexChanged
        ' The sender's position in Requeridos, plus 12, picks the document. cmbrequerido1 maps to
        ' cbTarjeta at index 12.
        Dim Documento As CheckBox = Documentos()(12 + Array.IndexOf(Requeridos(), sender))
        Documento.Enabled = (CType(sender, ComboBox).Text <> "NO")
        ' Unchecking a document that is no longer required raises its CheckedChanged, which also
        ' disables its image buttons. This handler does not test lContinua, so it runs during
        ' loading too.
        If Not Documento.Enabled Then Documento.Checked = False
    End Sub

    ''' <summary>
    ''' Imagen escaneada de un requisito (btnFile1..18, el número de campo): se reduce con MOD_FOTOS y se graba en el
    ''' trabajador y la empresa; el documento queda como entregado.
    ''' </summary>
    Private Sub btnFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFile1.Click, btnFile2.Click, btnFile3.Click, btnFile4.Click,
            btnFile5.Click, btnFile6.Click, btnFile7.Click, btnFile8.Click, btnFile9.Click, btnFile10.Click, btnFile11.Click, btnFile12.Click, btnFile13.Click,
            btnFile14.Click, btnFile15.Click, btnFile16.Click, btnFile17.Click, btnFile18.Click
        ' Documents are stored under the worker key, so a key must be captured first. The worker
        ' does not need to be saved yet.
        If txtClaveTrabajador.Text.Trim = String.Empty Then
            Rechaza(txtClaveTrabajador, "Debe capturar : " & Label1.Text.Replace(":", "").Trim)
            Exit Sub
        End If
        ofdFotografia.Filter = "Imágenes|*.jpg;*.jpeg;*.png;*.bmp;*.gif|Todos los archivos|*.*"
        ofdFotografia.FileName = ""
        ' "btnFile" has seven characters, so the text from position 7 is the field number; for
        ' btnFile12 it is 12.
        If ofdFotografia.ShowDialog() = Windows.Forms.DialogResult.OK Then AgregaDocumento(CInt(CType(sender, Button).Name.Substring(7)), ofdFotografia.FileName)
    End Sub

    Private Sub AgregaDocumento(ByVal NumCampo As Integer, ByVal Archivo As String)
        Try
            ' MOD_FOTOS separa el nombre del archivo en la última "\" de la ruta.
            Dim Copia As String = Global.LORVAVEX.ZALBENO.CAPTURAS.MOD_FOTOS.FormatPicture2(Archivo.Replace(IO.Path.DirectorySeparatorChar, "\"c))
            ' When MOD_FOTOS returns Nothing, nothing is stored and the document keeps its state.
            If Copia Is Nothing Then Exit Sub
            mTRABAJADOR.InsertDocumentoRequisitos(NumCampo, txtClaveTrabajador.Text.Trim, txtCompania.Text.Trim, Copia)
            ' Marking the document delivered also enables its buttons through the CheckedChanged
            ' handler.
            Documentos()(NumCampo - 1).Checked = True
            MessageBox.Show("Documento agregado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("AgregaDocumento : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fotografía del trabajador: se reduce con MOD_FOTOS, se muestra y se graba con el trabajador (btnGrabar).
    ''' </summary>
    Private Sub btnFoto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFoto.Click
        ofdFotografia.Filter = "Imágenes|*.jpg;*.jpeg;*.png;*.bmp;*.gif"
        ofdFotografia.FileName = ""
        If ofdFotografia.ShowDialog() = Windows.Forms.DialogResult.OK Then TomaFotografia(ofdFotografia.FileName)
    End Sub

    Private Sub TomaFotografia(ByVal Archivo As String)
        Try
            ' Replacing the platform directory separator with "\" hands MOD_FOTOS a path it can
            ' split at its last backslash.
            Dim Copia As String = Global.LORVAVEX.ZALBENO.CAPTURAS.MOD_FOTOS.FormatPicture(Archivo.Replace(IO.Path.DirectorySeparatorChar, "\"c))
            If Copia Is Nothing Then Exit Sub
            ' The image is built from a copy of the file's bytes in memory, so the picture box
            ' does not keep the temporary file open. Only the path is kept until the worker is
            ' saved.
            picFoto.Image = Image.FromStream(New IO.MemoryStream(IO.File.ReadAllBytes(Copia)))
            _ArchivoFoto = Copia
        Catch ex As Exception
            MessageBox.Show("TomaFotografia : " & ex.Message)
        End Try
    End Sub

    Private Sub btnHistorial_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHistorial.Click
        ' History needs a worker that is already loaded. In alta mode the button does nothing.
        If _modo_operacion <> "M" Then Exit Sub
        ' The history dialog gets the loaded worker object and the company, and the Using block
        ' disposes of it when it closes.
        Using Historial As New NC100011(mTRABAJADOR, txtCompania.Text.Trim)
            Historial.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' "Otros...": los datos extras libres del trabajador en la empresa (dbTRABEXTRA por CLS_DATOsEXTRAS).
    ''' </summary>
    Private Sub btnExtras_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExtras.Click
        If _modo_operacion <> "M" Then Exit Sub
        Try
            Dim Extras As New Global.LORVAVEX.ZALBENO.CAPTURAS.CLS_DATOsEXTRAS(txtClaveTrabajador.Text.Trim)
            Dim dtExtras As DataTable = Extras.LoadDatosExtras(txtClaveTrabajador.Text.Trim, txtCompania.Text.Trim)
            ' A Nothing result from the extras load cancels the dialog. An empty result gets one
            ' row keyed by worker and company, so there is always a single row to edit.
            If dtExtras Is Nothing Then Exit Sub
            If dtExtras.Rows.Count = 0 Then
                Dim Nuevo As DataRow = dtExtras.NewRow
                Nuevo("CLAVE_TRABAJADOR") = txtClaveTrabajador.Text.Trim
                Nuevo("clave_empresa") = txtCompania.Text.Trim
                dtExtras.Rows.Add(Nuevo)
            End If
            Using Forma As New Form With {.Text = "Otros datos : " & txtClaveTrabajador.Text.Trim, .Size = New Size(640, 200), .StartPosition = FormStartPosition.CenterParent}
                ' Adding rows in the grid is turned off, so only the loaded row or the seeded row
                ' can be edited.
                Dim Rejilla As New DataGridView With {.Dock = DockStyle.Fill, .DataSource = dtExtras, .AllowUserToAddRows = False}
                Dim Aceptar As New Button With {.Text = "Grabar", .Dock = DockStyle.Bottom, .DialogResult = Windows.Forms.DialogResult.OK}
                Forma.Controls.Add(Rejilla)
                Forma.Controls.Add(Aceptar)
                ' Columns exist only after binding, so the key columns are hidden once data
                ' binding completes. The name comparison ignores case.
                AddHandler Rejilla.DataBindingComplete,
                    Sub()
                        For Each Columna As DataGridViewColumn In Rejilla.Columns
                            If {"ID", "CLAVE_TRABAJADOR", "CLAVE_EMPRESA"}.Contains(Columna.Name.ToUpper) Then Columna.Visible = False
                        Next
                    End Sub
                If Forma.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    ' EndEdit commits the cell being edited and EndCurrentEdit pushes the row edit
                    ' into the DataTable. Both run before SaveDatosExtras so the last change is
                    ' included.
                    Rejilla.EndEdit()
                    Rejilla.BindingContext(dtExtras).EndCurrentEdit()
                    Extras.SaveDatosExtras()
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show("btnExtras_Click : " & ex.Message)
        End Try
    End Sub
#End Region

End Class
End Namespace
