' Runs a general settlement calculation ("Cálculo General de Finiquitos") for one company, one
' payroll type and a set of checked branches, after the user confirms. On load the company list
' fills from a per-user catalog, and that fills the branch list (all checked) and the payroll
' types, then shows the current period of the chosen payroll. Accepting builds SQL IN filters from
' the selections, stops if the parameter check returns rows, asks for confirmation, shows the
' progress panel and calls CLS_FINIQUITO.CalculoFiniquitoGeneral, then writes a log entry.
' filtroEmpresa2 is set by FiltraDatos, so a company must be filtered before any period lookup or
' calculation.
Imports LORVAVEX.ESPIRIT.CALCULO


Namespace ESPIRIT.CALCULO.FINIQUITOS
Public Class NC510012
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    Private mPERIODO As CLS_PERIODO
    Private mFINIQUITOS As CLS_FINIQUITO
    ''' <summary>
    ''' The combo handlers ignore events while these flags are False, so the SelectedIndex and
    ''' DataSource changes made during loading don't trigger extra lookups. Load sets both flags to
    ''' True after the catalogs are filled.
    ''' </summary>
    Dim lContinua As Boolean = False
    Dim lContinua2 As Boolean = False
    ''' <summary>
    ''' Starts True because FiltraDatos checks every branch, so the first click of btnMarcar
    ''' unchecks them all.
    ''' </summary>
    Dim lSeleccionado As Boolean = True
    Dim filtroEmpresa2 As String
    ''' <summary>
    ''' Bare branch keys, separated by commas, taken from filtroSucursal for the log text. For
    ''' example, "CLAVE_SUCURSAL in ('A1','B2')" becomes "A1,B2".
    ''' </summary>
    Private _sucursales As String



    Private filtroEmpresa As String
    Private filtroSucursal As String
    Private dtEMPRESAS As DataTable

    ''' <summary>
    ''' The ItemCheck handler is attached only after SetCatalogosGenerales, so the branches checked
    ''' during the first fill don't run it.
    ''' </summary>
    Private Sub NC510012_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LimpiaCampos()
        SetCatalogosGenerales()
        pnlDatos.BringToFront()
        pnlProceso.SendToBack()
        lContinua = True
        lContinua2 = True
        AddHandler chkLSucursal.ItemCheck, AddressOf chkLSucursal_ItemCheck
    End Sub
    ''' <summary>
    ''' A click on any branch re-enables btnAceptar after a run was refused because of unconfigured
    ''' branches.
    ''' </summary>
    Private Sub chkLSucursal_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs)
        btnAceptar.Enabled = True
    End Sub
    ''' <summary>
    ''' Enter moves focus forward the same way Tab does.
    ''' </summary>
    Private Sub NC510012_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then Me.ProcessTabKey(True)
    End Sub
    Private Sub NC510012_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        mFINIQUITOS = New CLS_FINIQUITO()
        Try

            If validaDatos() = True Then
                ' The company filter holds a single key, for example CLAVE_COMPANIA in ('01'). The
                ' branch filter lists every checked key.
                filtroEmpresa = "CLAVE_COMPANIA in ('" & cmbEmpresa.SelectedValue.ToString.Trim & "')"
                filtroSucursal = ArmaCadenaSql(chkLSucursal, "CLAVE_SUCURSAL", "(", ")")

                Dim filtroNomina As String
                filtroNomina = "CLAVE_NOMINA in ('" & cmbNomina.SelectedValue.ToString.Trim & "')"

                Dim lEmpresa As String
                Dim lNomina As String
                lEmpresa = cmbEmpresa.SelectedValue.ToString.Trim
                lNomina = cmbNomina.SelectedValue.ToString.Trim
                ' These steps remove the field name, the keyword, the parentheses and the quotes.
                ' "CLAVE_SUCURSAL in ('A1','B2')" becomes "A1,B2".
                _sucursales = filtroSucursal
                _sucursales = _sucursales.Replace("CLAVE_SUCURSAL", "")
                _sucursales = _sucursales.Replace("in", "")
                _sucursales = _sucursales.Replace("(", "")
                _sucursales = _sucursales.Replace(")", "")
                _sucursales = _sucursales.Replace("'", "")
                _sucursales = _sucursales.Trim
                _sucursales = _sucursales.TrimEnd(","c)
                ' If any rows come back, the run is refused. btnAceptar stays disabled after that
                ' until the branch selection changes.
                Dim datossuc = CLS_TRABAJADORc.ValidaParametros(filtroEmpresa.Trim, filtroSucursal.Trim)
                ' If the check returns Nothing or an empty table, the run goes ahead.
                If Not datossuc Is Nothing Then
                    If datossuc.Rows.Count > 0 Then
                        btnAceptar.Enabled = False
                        MessageBox.Show("Existen Sucursales sin Configurar Parametros", "Calculo", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                        Exit Sub
                    End If
                End If
                If MessageBox.Show("¿Desea realizar Cálculo General de Finiquitos?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) <> DialogResult.Yes Then Exit Sub

                ' Hides the data panel and locks both buttons so the form can't start a second run
                ' while the calculation is working.
                pnlDatos.SendToBack()
                pnlDatos.Visible = False
                pnlProceso.BringToFront()
                btnAceptar.Enabled = False
                btnCancelar.Enabled = False

                Me.pBar1.Value = 0
                Me.lblHoraInicio.Text = Format(Now, "HH:mm:ss")
                Me.lblHoraFin.Text = ""
                ' DoEvents lets the panel switch and the start time repaint before the long
                ' synchronous calculation blocks the UI thread.
                Application.DoEvents()

                ' The period is loaded again from the label key and the company of the last
                ' filter, not taken from the combo handlers. The system parameters and environment
                ' variables are set from this period before the calculation runs.
                g_PERIODO_ACTUAL = Me.lblPeriodo.Text
                mPERIODO = CLS_PERIODO.GetPeriodoByClaveEmpresa(Me.lblPeriodo.Text, filtroEmpresa2.Trim)
                gPARAMS02.LoadParametrosSistema()
                SetVariablesDeEntorno(mPERIODO)

                ' The calculation gets the company as a bare key but the branches as a full IN
                ' clause. It also gets the label and the progress bar so it can report progress.
                CLS_FINIQUITO.CalculoFiniquitoGeneral(mPERIODO, lEmpresa, filtroSucursal, lNomina, Me.lblProceso, Me.pBar1, gUSUARIO.Login.Trim, filtroEmpresa2.Trim)

                Me.lblHoraFin.Text = Format(Now, "HH:mm:ss")

                ' The log entry is written only if the calculation returns. If it throws, the
                ' catch below shows the message and restores the buttons and the data panel.
                CreaBitacora()

                ' Same restore as in the catch block: buttons back on and the data panel in front
                ' again.
                btnAceptar.Enabled = True
                btnCancelar.Enabled = True
                pnlProceso.SendToBack()
                pnlDatos.Visible = True
                pnlDatos.BringToFront()
                Cursor.Current = Cursors.Default
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
            pnlProceso.SendToBack()
            pnlDatos.Visible = True
            pnlDatos.BringToFront()
            Cursor.Current = Cursors.Default
        End Try
    End Sub
    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Disposing the form closes it, so no Closing handling runs.
        Me.Dispose(True)
    End Sub
    ''' <summary>
    ''' Runs only after Load has finished and when the payroll list has a data source. It repeats
    ''' the period display that FiltraDatos does.
    ''' </summary>
    Private Sub cmbNomina_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedValueChanged
        Dim dtNOMINAS As DataTable = cmbNomina.DataSource
        If lContinua And Not dtNOMINAS Is Nothing Then

            mPERIODO = CLS_PERIODO.GetPeriodoActualEmpresa(cmbNomina.SelectedValue, filtroEmpresa2.Trim)
            Me.lblPeriodo.Text = mPERIODO.Clave.Trim
            Me.lblFechaInicio.Text = mPERIODO.FechaInicial.ToShortDateString
            Me.lblFechaFin.Text = mPERIODO.FechaFinal.ToShortDateString
            ' The prefix appears only for special periods. Both flags True shows "Especial: PTU",
            ' only the first shows "Especial: Aguinaldo", only the second shows "Especial: Fondo
            ' Ahorro", and neither shows just "Nomina".
            Me.lblEspecial.Text = IIf(mPERIODO.IsEspecial Or mPERIODO.IsEspecial2, "Especial: ", "")

            With mPERIODO
                If .IsEspecial = True And .IsEspecial2 = False Then
                    Me.lblEspecial.Text &= "Aguinaldo"
                ElseIf .IsEspecial = False And .IsEspecial2 = True Then
                    Me.lblEspecial.Text &= "Fondo Ahorro"
                ElseIf .IsEspecial = True And .IsEspecial2 = True Then
                    Me.lblEspecial.Text &= "PTU"
                Else
                    Me.lblEspecial.Text &= "Nomina"
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' With no companies for the user, the combos, btnMarcar and btnAceptar are disabled and
    ''' FiltraDatos never runs.
    ''' </summary>
    Private Sub SetCatalogosGenerales()

        dtEMPRESAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtEMPRESAS Is Nothing AndAlso dtEMPRESAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtEMPRESAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' The index change fires cmbEmpresa_SelectedIndexChanged, but lContinua2 is still
            ' False here, so FiltraDatos runs only once, through the explicit call below.
            Me.cmbEmpresa.SelectedIndex = 0
            HabilitaDesa(True)
            FiltraDatos()
        Else
            HabilitaDesa(False)
        End If
    End Sub
    Private Sub CheckAllListItems(ByVal chkList As CheckedListBox)
        Dim index As Integer
        For index = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(index, CheckState.Checked)
            chkList.SetItemChecked(index, True)
        Next
    End Sub
    Private Sub UnChecAllkListItems(ByVal chkList As CheckedListBox)
        Dim index As Integer
        For index = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(index, CheckState.Unchecked)
            chkList.SetItemChecked(index, False)
        Next
    End Sub
    ''' <summary>
    ''' The only rule checked is that at least one branch is checked. ArmaCadenaSql depends on this.
    ''' </summary>
    Private Function validaDatos() As Boolean
        If Me.chkLSucursal.CheckedItems.Count = 0 Then
            MessageBox.Show("Seleccione una Sucursal", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            chkLSucursal.Focus()
            Return False
        End If

        Return True
    End Function
    Private Sub LimpiaCampos()
        Me.lblPeriodo.Text = ""
        Me.lblFechaInicio.Text = ""
        Me.lblFechaFin.Text = ""
        Me.lblHoraInicio.Text = ""
        Me.lblHoraFin.Text = ""
    End Sub
    ''' <summary>
    ''' Builds "Campo in (" plus one quoted key per checked item, then cuts the trailing comma with
    ''' Mid and adds EndChar. Two items A1 and B2 give "CLAVE_SUCURSAL in ('A1','B2')". With nothing
    ''' checked, Mid would cut StartChar instead.
    ''' </summary>
    Function ArmaCadenaSql(ByVal CheckList As CheckedListBox, ByVal Campo As String, ByVal StartChar As String, ByVal EndChar As String) As String
        Dim strOutPut As String
        strOutPut = Campo & " in " & StartChar
        Dim checkedItems As CheckedListBox.CheckedItemCollection = CheckList.CheckedItems()
        Dim intIndex As Integer
        For intIndex = 0 To checkedItems.Count - 1
            ' Each checked item is made the selected item so its key can be read through
            ' SelectedValue. As a side effect, the list selection is left on the last checked
            ' item.
            CheckList.SelectedItem = checkedItems.Item(intIndex)
            strOutPut = strOutPut & "'" & CheckList.SelectedValue.ToString.Trim & "',"
        Next
        strOutPut = Mid(strOutPut, 1, Len(strOutPut) - 1)
        strOutPut = strOutPut + EndChar
        Return strOutPut

    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMarcar.Click

        ' Flips the flag first, then applies it to every branch and sets the button caption to the
        ' next action.
        lSeleccionado = Not lSeleccionado
        Dim i As Integer
        For i = 0 To chkLSucursal.Items.Count - 1
            chkLSucursal.SetItemChecked(i, lSeleccionado)
        Next
        If lSeleccionado = True Then
            btnMarcar.Text = "Desmarcar Todas"
        Else
            btnMarcar.Text = "Marcar Todas"
        End If

    End Sub

    ''' <summary>
    ''' procedimiento para Filtrar los datos de la empresa, Tipo Nomina, periodo, parametros, procedimientos Indeminizacion, parametros indemnizacion
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FiltraDatos()
        Dim dtNOMINAS As DataTable

        ' Resets and refills the branch list (all checked) and the payroll types for the current
        ' company. Setting the payroll SelectedIndex raises SelectedValueChanged, so once the form
        ' has loaded the period is loaded by that handler and again here.
        filtroEmpresa2 = cmbEmpresa.SelectedValue.ToString.Trim
        ' Clearing DataSource first drops the old company's branches before the new table is
        ' bound.
        chkLSucursal.DataSource = Nothing
        chkLSucursal.DataSource = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login.Trim, filtroEmpresa2.Trim)
        chkLSucursal.DisplayMember = "nombre_sucursal"
        chkLSucursal.ValueMember = "CLAVE_SUCURSAL"
        CheckAllListItems(chkLSucursal)
        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim, filtroEmpresa2.Trim)
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0

        dtNOMINAS = cmbNomina.DataSource
        If Not dtNOMINAS Is Nothing Then

            mPERIODO = CLS_PERIODO.GetPeriodoActualEmpresa(cmbNomina.SelectedValue, filtroEmpresa2.Trim)

            Me.lblPeriodo.Text = mPERIODO.Clave.Trim
            Me.lblFechaInicio.Text = mPERIODO.FechaInicial.ToShortDateString
            Me.lblFechaFin.Text = mPERIODO.FechaFinal.ToShortDateString
            Me.lblEspecial.Text = IIf(mPERIODO.IsEspecial Or mPERIODO.IsEspecial2, "Especial: ", "")

            With mPERIODO
                If .IsEspecial = True And .IsEspecial2 = False Then
                    Me.lblEspecial.Text &= "Aguinaldo"
                ElseIf .IsEspecial = False And .IsEspecial2 = True Then
                    Me.lblEspecial.Text &= "Fondo Ahorro"
                ElseIf .IsEspecial = True And .IsEspecial2 = True Then
                    Me.lblEspecial.Text &= "PTU"
                Else
                    Me.lblEspecial.Text &= "Nomina"
                End If
            End With

        End If

    End Sub
    ''' <summary>
    ''' Ignored until Load has finished, since SetCatalogosGenerales calls FiltraDatos itself.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua2 Then
            FiltraDatos()
        End If
    End Sub
    ''' <summary>
    ''' crea los registros que van a la tabla Bitacora intranet para el login de la accion que se realiza en esta pantalla
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreaBitacora()
        ' Errors are shown but not thrown again, so a failed log write doesn't stop the caller
        ' from restoring the form.
        Try

            Dim mPARAMETROS As New CLS_PARAMETROS
            Dim lDescripcion As String
            lDescripcion = "CALCULO NOMINA GENERAL, Empresa: " + cmbEmpresa.SelectedValue.ToString.Trim
            ' The payroll is logged by its displayed text, not its key. The branches come from
            ' _sucursales.
            lDescripcion += ", Sucursales: " + _sucursales.Trim + ", Tipo Nomina : " + cmbNomina.Text.Trim
            lDescripcion += ", Periodo : " + Me.lblPeriodo.Text.Trim
            ' Mid keeps at most the first 4000 characters of the description.
            lDescripcion = Mid(lDescripcion, 1, 4000)
            With mPARAMETROS
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath + "   forma : " + Me.Name
                .Bita_Descripcion = lDescripcion
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Besides switching the inputs on or off, this always clears the period labels. They are
    ''' filled again only when a period is loaded.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        cmbNomina.Enabled = Valor
        Me.lblPeriodo.Text = ""
        Me.lblFechaInicio.Text = ""
        Me.lblFechaFin.Text = ""
        Me.lblEspecial.Text = ""
        btnMarcar.Enabled = Valor
        btnAceptar.Enabled = Valor

    End Sub
End Class
End Namespace
