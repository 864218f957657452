' Windows form that collects company, payroll type, fiscal year, period, branch and date filters,
' then either pulls stamped or cancelled receipt UUIDs from each selected branch's ReciboNet
' project into a temporary relation load, or queries existing UUID relations, and shows the
' outcome in NR990016. Load chains SetCatalogosGenerales_ into FiltraPorEmpresa, which rebinds the
' dependent combos and then runs FiltraPeriodos and ValidaCalculo. The lContinua flag is set only
' after that first full fill, so the selection-changed handlers stay inert while the combos are
' being bound. btnAceptar dispatches on the cmbOperacion index: 0 synchronises TIMBRADOS, 1 runs
' Consultar and 2 synchronises CANCELADOS. FiltroEmpresa and dtSUCURSALES are set by
' FiltraPorEmpresa and read by every later step.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.Minetra.Reportes
Imports LORVAVEX.MINETRA.CoreFoundation.UIEnhancements
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraSplashScreen
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects

Namespace ESPIRIT.REPNOM
Public Class NR990015
    Private da As DataHelper
    Private row As DataRow
    Private lCancelar As Boolean = False
    Private dt As DataTable
    ''' <summary>
    ''' Closed, stamped periods for the current company, payroll type and exercise; FiltraPeriodos
    ''' rebuilds it on each refresh.
    ''' </summary>
    Private dtPERIODOS As DataTable
    Private dtCOMPANIAS2 As DataTable
    ''' <summary>
    ''' Branch catalog bound to chkSucursales; Sincronizar looks up ID_RECIBONET and DES_SUCURSAL
    ''' here by CLAVE_SUCURSAL.
    ''' </summary>
    Private dtSUCURSALES As DataTable
    ''' <summary>
    ''' Company key taken from cmbEmpresa in FiltraPorEmpresa; it is trimmed before each catalog
    ''' call.
    ''' </summary>
    Private FiltroEmpresa As String
    ''' <summary>
    ''' Stays False until the first company fill completes, and stays False permanently when the
    ''' user has no companies, so the combo handlers never refresh in that case.
    ''' </summary>
    Private lContinua As Boolean = False
    Private dtEJERCICIOS As DataTable
    Public cmbOpcionSeleccionada As String = ""

    Private Sub NR990015_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales_()
    End Sub
    ''' <summary>
    ''' Puts every combo on its first entry and both dates on today. It then loads the companies
    ''' allowed for the logged-in user and either fills the dependent catalogs or disables the
    ''' filter controls.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()
        cmbRecibos.SelectedIndex = 0
        dtpFechaIni.Value = Now.Date
        dtpFechaFin.Value = Now.Date
        cmbOperacion.SelectedIndex = 0
        cmbUUID.SelectedIndex = 0
        'Catalogo de Companias para llenar ComboBox
        dtCOMPANIAS2 = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If dtCOMPANIAS2 IsNot Nothing AndAlso dtCOMPANIAS2.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS2
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' This selection raises cmbEmpresa_SelectedIndexChanged while lContinua is still
            ' False, so the handler does nothing; FiltraPorEmpresa is called explicitly on the
            ' next lines instead.
            cmbEmpresa.SelectedIndex = 0
            HabilitaDesa(True)
            Call FiltraPorEmpresa()
            lContinua = True
        Else
            HabilitaDesa(False)
        End If

    End Sub

    ''' <summary>
    ''' Rebinds exercises, branches and payroll types for the selected company, then checks every
    ''' branch. The order matters: FiltraPeriodos reads cmbNomina.SelectedValue and
    ''' cmbEjercicio.SelectedValue, so both must be bound first, and ValidaCalculo reads
    ''' cmbPeriodos.Text, which only exists after FiltraPeriodos.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        FiltroEmpresa = cmbEmpresa.SelectedValue
        dtEJERCICIOS = CLS_CATALOGOS.GetEjerciciosAcumuladosEmpresa(FiltroEmpresa.Trim)
        cmbEjercicio.DataSource = dtEJERCICIOS
        cmbEjercicio.DisplayMember = "ejercicio"
        cmbEjercicio.ValueMember = "ejercicio"
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesUUID(gUSUARIO.Login, FiltroEmpresa)
        Call infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")
        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login, FiltroEmpresa)
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"

        ' Once lContinua is True, this selection also fires cmbNomina_SelectedIndexChanged, which
        ' runs FiltraPeriodos before the explicit call below.
        cmbNomina.SelectedIndex = 0
        Call CheckListItems_(chkSucursales)
        FiltraPeriodos()
        ValidaCalculo()
    End Sub
    ''' <summary>
    ''' The combo is cleared before querying, so an empty result leaves no stale periods. The period
    ''' combo and the accept button are enabled only when at least one period row comes back.
    ''' </summary>
    Private Sub FiltraPeriodos()
        dtPERIODOS = Nothing
        cmbPeriodos.DataSource = Nothing
        dtPERIODOS = CLS_PERIODO.GetFrecuenciasPeriodosCerradosTimbradoByEjercicio(FiltroEmpresa.Trim, cmbNomina.SelectedValue, cmbEjercicio.SelectedValue)
        cmbPeriodos.Enabled = IIf(dtPERIODOS IsNot Nothing AndAlso dtPERIODOS.Rows.Count > 0, True, False)
        btnAceptar.Enabled = IIf(dtPERIODOS IsNot Nothing AndAlso dtPERIODOS.Rows.Count > 0, True, False)
        If dtPERIODOS IsNot Nothing AndAlso dtPERIODOS.Rows.Count > 0 Then
            cmbPeriodos.DataSource = dtPERIODOS
            cmbPeriodos.DisplayMember = "PERIODO"
            cmbPeriodos.SelectedIndex = 0
        End If
    End Sub
    ''' <summary>
    ''' Runs only for the first receipt type, index 0 of cmbRecibos. A False answer from
    ''' GetCalculoPendienteByPeriodo disables Aceptar, overriding what FiltraPeriodos enabled, and
    ''' shows the uncalculated-concepts warning.
    ''' </summary>
    Private Sub ValidaCalculo()
        If cmbRecibos.SelectedIndex = 0 Then 'pregunta si el perido actual tiene algun concepto no calculado
            If CLS_CATALOGOS.GetCalculoPendienteByPeriodo(cmbNomina.SelectedValue, cmbPeriodos.Text.Trim, FiltroEmpresa.Trim) = False Then
                btnAceptar.Enabled = False
                MessageBox.Show("En este periodo existen conceptos sin calcular" & vbCrLf & _
                                            "debe realizar un calculo general o individual", "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                btnAceptar.Enabled = True
            End If

        End If
    End Sub
    Private Sub NR990015_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter moves focus to the next control in tab order, as Tab would.
        If e.KeyCode = Keys.Enter Then
            Call ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' Disabled while the chosen operation runs, so a second click cannot start it again. It is
        ' re-enabled afterwards without rechecking the periods or the pending calculation.
        btnAceptar.Enabled = False
        If cmbOperacion.SelectedIndex = 0 Then
            Call Sincronizar("TIMBRADOS")
        ElseIf cmbOperacion.SelectedIndex = 1 Then
            Call Consultar()
        ElseIf cmbOperacion.SelectedIndex = 2 Then
            Call Sincronizar("CANCELADOS")
        End If
        btnAceptar.Enabled = True
    End Sub
    ''' <summary>
    ''' Builds the quoted branch list from the checked items, sets policy number and date on a
    ''' CLS_CATALOGOS instance and reads PolizaUUID. For type F it then drops movements outside the
    ''' date range before opening NR990016.
    ''' </summary>
    Private Sub Poliza()
        Dim dtMovs As DataTable
        Dim lista As Windows.Forms.CheckedListBox.CheckedItemCollection
        Dim NumSuc As String
        Dim contador As Integer
        ' Tipo is the first character of the receipt-type text; the code compares it against "N"
        ' and "F".
        Dim Tipo As String = Mid(cmbRecibos.Text.Trim, 1, 1) '"N"
        Dim TipoNomina As String = cmbNomina.SelectedValue '"S1"
        Dim Sucursal As String = "("
        Dim aFilase() As DataRow
        Dim aRowe As DataRow
        Dim cls As New CLS_CATALOGOS
        Dim fi, ff As Date
        Dim ufi, uff As String

        lista = chkSucursales.CheckedItems
        If lista.Count > 0 Then
            For contador = 0 To lista.Count - 1
                ' Selecting each checked item makes SelectedValue return that item's
                ' CLAVE_SUCURSAL value member; as a side effect, the list's selection moves.
                chkSucursales.SelectedItem = lista.Item(contador)
                NumSuc = chkSucursales.SelectedValue.ToString.Trim
                Sucursal = Sucursal & "'" & NumSuc.Trim & "',"
            Next
            ' Removes the trailing comma and closes the list. Example: branches 01 and 02 give
            ' "('01','02'," which becomes "('01','02')".
            Sucursal = Mid(Sucursal, 1, Len(Sucursal.Trim) - 1) & ")"
            With cls
                .NumPoliza = txtNumPoliza.Text.Trim
                .FecPoliza = dtpPoliza.Value
                .Consulta = cmbUUID.SelectedIndex
                .Tipo = Tipo.Trim
                .Empresa = FiltroEmpresa.Trim
                .Sucursal = Sucursal.Trim
                .Tiponomina = TipoNomina.Trim
                .Periodo = cmbPeriodos.Text.Trim
                dtMovs = .PolizaUUID
            End With

            If Tipo.Trim = "F" Then
                fi = dtpFechaIni.Value
                ff = dtpFechaFin.Value
                For Each aRowe In dtMovs.Rows
                    cls.Fecha = aRowe.Item("FECHA_APLICACION")
                    If Tipo.Trim = "F" Then
                        If cls.Fecha < fi Or cls.Fecha > ff Then
                            ' Delete only marks rows here; AcceptChanges after the loop removes
                            ' them from the table before it reaches NR990016.
                            aRowe.Delete()
                        End If
                    End If
                Next
                dtMovs.AcceptChanges()
            End If

        End If

        Dim f As NR990016

        f = New NR990016

        f.Tipo = Tipo.Trim
        f.Operacion = cmbOperacion.SelectedIndex
        f.Dtmovs = dtMovs

        f.ShowDialog()

        f.Dispose()

    End Sub

    ''' <summary>
    ''' Uses the same branch list construction as Poliza, then reads ConsultaUUID with the
    ''' consultation mode taken from cmbUUID's index. For type N, Date.Now is passed as both date
    ''' bounds, so the pickers are ignored; for other types the picker range is used.
    ''' </summary>
    Private Sub Consultar()
        Dim dtMovs As DataTable
        Dim lista As Windows.Forms.CheckedListBox.CheckedItemCollection
        Dim NumSuc As String
        Dim contador As Integer
        Dim Tipo As String = Mid(cmbRecibos.Text.Trim, 1, 1) '"N"
        Dim TipoNomina As String = cmbNomina.SelectedValue '"S1"
        Dim Sucursal As String = "("
        Dim aFilase() As DataRow
        Dim aRowe As DataRow
        Dim cls As New CLS_CATALOGOS
        Dim fi, ff As Date
        Dim ufi, uff As String

        lista = chkSucursales.CheckedItems
        If lista.Count > 0 Then
            For contador = 0 To lista.Count - 1
                chkSucursales.SelectedItem = lista.Item(contador)
                NumSuc = chkSucursales.SelectedValue.ToString.Trim
                Sucursal = Sucursal & "'" & NumSuc.Trim & "',"
            Next
            Sucursal = Mid(Sucursal, 1, Len(Sucursal.Trim) - 1) & ")"
            With cls
                .Consulta = cmbUUID.SelectedIndex
                .Tipo = Tipo.Trim
                .Empresa = FiltroEmpresa.Trim
                .Sucursal = Sucursal.Trim
                .Tiponomina = TipoNomina.Trim
                .Periodo = cmbPeriodos.Text.Trim
                .Fecha_I = IIf(Tipo.Trim = "N", Date.Now, dtpFechaIni.Value)
                .Fecha_F = IIf(Tipo.Trim = "N", Date.Now, dtpFechaFin.Value)
                dtMovs = .ConsultaUUID
            End With

        End If

        Dim f As NR990016

        f = New NR990016

        f.Tipo = Tipo.Trim
        f.Operacion = cmbOperacion.SelectedIndex
        f.Dtmovs = dtMovs

        f.ShowDialog()

        f.Dispose()

    End Sub
    ''' <summary>
    ''' Clears the temporary UUID relation with an Operacion "B" call, then for each checked branch
    ''' fetches its receipts from ReciboNet and loads every row with Operacion "C". The dialog
    ''' afterwards gets only Tipo and Operacion, with no table.
    ''' </summary>
    Private Sub Sincronizar(ByVal UUIDOrigen As String)
        Dim dtMovs As DataTable
        Dim lista As Windows.Forms.CheckedListBox.CheckedItemCollection
        Dim NumSuc As String

        Dim contador As Integer
        Dim Tipo As String = Mid(cmbRecibos.Text.Trim, 1, 1) '"N"
        Dim TipoNomina As String = cmbNomina.SelectedValue '"S1"
        Dim IDProyecto As Integer
        Dim aFilase() As DataRow
        Dim aRowe As DataRow
        Dim NomSucursal As String
        Dim cls As New CLS_CATALOGOS
        Dim fi As Date
        Dim ff As Date
        Dim ufi As String
        Dim uff As String
        lista = chkSucursales.CheckedItems
        If lista.Count > 0 Then
            Try
                With cls
                    ' Placeholder values accompany the "B" call; a failure is only reported, and
                    ' branch processing continues anyway.
                    .Operacion = "B"
                    .Tipo = ""
                    .Empresa = ""
                    .Sucursal = ""
                    .Tiponomina = ""
                    .Periodo = ""
                    .Empleado = ""
                    .Uuid = ""
                    .Subtotal = 0.0
                    .Fecha = Now.Date
                    .FechaTimbrado = Now.Date
                    .FechaCancelado = Now.Date
                    .CargaTmpRelacionUUID()
                End With
            Catch ex As Exception
                MessageBox.Show("Inicializa Carga Temporal : " & ex.Message)
            End Try
            For contador = 0 To lista.Count - 1
                chkSucursales.SelectedItem = lista.Item(contador)
                NumSuc = chkSucursales.SelectedValue.ToString.Trim
                ' A branch with ID_RECIBONET 0 has no ReciboNet project; it is reported by name
                ' and skipped.
                aFilase = dtSUCURSALES.Select("CLAVE_SUCURSAL='" & NumSuc.Trim & "'")
                If aFilase.Length > 0 Then
                    IDProyecto = aFilase(0).Item("ID_RECIBONET")
                    NomSucursal = aFilase(0).Item("DES_SUCURSAL")
                End If
                If IDProyecto = 0 Then
                    MessageBox.Show("La Sucursal " & NomSucursal & " no Tiene Proyecto ReciboNet Definido.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    fi = dtpFechaIni.Value
                    ufi = fi.ToString("yyyy-MM-dd")

                    ff = dtpFechaFin.Value
                    uff = ff.ToString("yyyy-MM-dd")

                    ' Payroll receipts pass the selected payroll type and period. Any other type
                    ' passes the literal "FINIQUITO" for both.
                    If Tipo.Trim = "N" Then
                        dtMovs = GetUUIDRecibos(Tipo.Trim, FiltroEmpresa.Trim, NumSuc.Trim, TipoNomina.Trim, cmbPeriodos.Text.Trim, fi.ToString("yyyy-MM-dd"), ff.ToString("yyyy-MM-dd"), IDProyecto, UUIDOrigen.Trim)
                    Else
                        dtMovs = GetUUIDRecibos(Tipo.Trim, FiltroEmpresa.Trim, NumSuc.Trim, "FINIQUITO", "FINIQUITO", fi.ToString("yyyy-MM-dd"), ff.ToString("yyyy-MM-dd"), IDProyecto, UUIDOrigen.Trim)
                    End If

                    If dtMovs IsNot Nothing AndAlso dtMovs.Rows.Count > 0 Then
                        Try
                            For Each aRowe In dtMovs.Rows
                                With cls
                                    .Operacion = "C"
                                    .Tipo = Tipo.Trim
                                    .Empresa = aRowe.Item("EMPRESA").trim
                                    .Sucursal = aRowe.Item("SUCURSAL").trim
                                    .Tiponomina = aRowe.Item("TIPONOMINA").trim
                                    .Periodo = aRowe.Item("PERIODO").trim
                                    .Empleado = aRowe.Item("EMPLEADO").trim
                                    .Uuid = aRowe.Item("UUID").trim
                                    .Subtotal = aRowe.Item("SUBTOTAL")
                                    .Fecha = aRowe.Item("FECHA")
                                    .FechaTimbrado = aRowe.Item("FECHATIMBRADO")
                                    ' A DBNull FECHACANCELADO is replaced with the text
                                    ' "01/01/1900" before being assigned.
                                    .FechaCancelado = IIf(IsDBNull(aRowe.Item("FECHACANCELADO")) = False, aRowe.Item("FECHACANCELADO"), "01/01/1900")
                                    .CargaTmpRelacionUUID()
                                End With
                            Next
                        Catch ex As Exception
                            MessageBox.Show("Carga Temporal : " & ex.Message)
                        End Try
                    End If
                End If
            Next

        End If
        ' dtMovs holds whatever the last fetched branch returned, so the dialog opens only when
        ' that fetch produced a table.
        If dtMovs IsNot Nothing Then
            Dim f As NR990016

            f = New NR990016

            f.Tipo = Tipo.Trim
            f.Operacion = cmbOperacion.SelectedIndex
            f.Dtmovs = Nothing

            f.ShowDialog()

            f.Dispose()

        End If
    End Sub

    ''' <summary>
    ''' Finds the project whose Id matches IDProyecto in the deserialized project list and stops at
    ''' the first match. It then builds a CLS_ReciboBAL with that project's system connection string
    ''' and reads its receipts. It returns Nothing when the project is missing or when the
    ''' connection or query throws.
    ''' </summary>
    Public Function GetUUIDRecibos(ByVal Tipo As String, ByVal Empresa As String, ByVal Suc As String, ByVal TipoNom As String, ByVal Periodo As String, ByVal fi As String, ByVal ff As String, ByVal IDProyecto As Integer, ByVal UUIDOrigen As String) As DataTable
        'Cargar Lista de Proyectos
        'Buscar Proyecto
        'Establecer Conexion a ReciboNet
        'Ejecutar Consulta

        Dim dtRecibos As DataTable
        Dim oBal As New CLS_Project
        Dim lstProys As List(Of CLS_ProjectInfo) = oBal.DeserializeProjects()
        Dim configBO As CLS_Config99

        Dim bEncontreProy As Boolean = False

        For Each objProyect As CLS_ProjectInfo In lstProys

            If objProyect.Id = IDProyecto Then

                Try
                    configBO = oBal.GetConnectionStringsObject(objProyect)
                    bEncontreProy = True
                Catch ex As System.Exception
                    MessageBox.Show("ERROR en GetConnectionStrings. ", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
                Exit For
            End If
        Next

        'Buscar Proyecto para obtener Cadena de Conexion de ReciboNet
        If bEncontreProy = True Then
            'Establece Conexion a ReciboNet
            Try
                Dim reciboCore As New CLS_ReciboBAL()
                reciboCore.ConnectionString = configBO.SystemConnectionString

                ' The status argument comes from cmbOperacion (index 0 gives "TIMBRADOS", anything
                ' else "CANCELADAS"), not from the UUIDOrigen parameter.
                dtRecibos = reciboCore.GetRecibosTimbrados(Tipo.Trim, Empresa.Trim, Suc.Trim, TipoNom.Trim, Periodo.Trim, fi, ff, IIf(cmbOperacion.SelectedIndex = 0, "TIMBRADOS", "CANCELADAS"))
            Catch ex As System.Exception
                MessageBox.Show("Error del ID " & IDProyecto & "al establecer conexion con ReciboNet.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Else
            dtRecibos = Nothing
            MessageBox.Show("El ID " & IDProyecto & " de ReciboNet no Existe en Lista de Proyectos.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
        Return dtRecibos

    End Function

    ''' <summary>
    ''' Binds a table to a checked list box; DataSource is assigned before the display and value
    ''' members.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function

    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        ' The guard keeps period reloads from running while SetCatalogosGenerales_ is still
        ' binding.
        If lContinua Then
            FiltraPeriodos()
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion2.Click
        If sender Is btnSeleccion2 Then
            Call selecdeselec(chkSucursales, btnSeleccion2, 1)
        End If

    End Sub

    ''' <summary>
    ''' The first letter of the button caption drives the toggle. A caption starting with "S", or a
    ''' list with nothing checked, checks everything; otherwise everything is unchecked. The caption
    ''' swaps accordingly, e.g. "Seleccionar" becomes "Deseleccionar" and back.
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim lini As String = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or lini = "S" Then
            Call CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            Call UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    ''' <summary>
    ''' Sets both the check state and the checked flag for every item; an empty list is left
    ''' untouched.
    ''' </summary>
    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim contador As Integer
        For contador = 0 To (chkList.Items.Count - 1)
            chkList.SetItemCheckState(contador, CheckState.Checked)
            chkList.SetItemChecked(contador, True)
        Next
    End Sub
    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim contador As Integer
        For contador = 0 To (chkList.Items.Count - 1)
            chkList.SetItemCheckState(contador, CheckState.Unchecked)
            chkList.SetItemChecked(contador, False)
        Next
    End Sub
    Private Sub txtClave_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Shows the F4 search hint in the status panel while the field has focus; LostFocus clears
        ' it.
        sbpMensaje.Text = "<F4> Buscar Trabajadores"
    End Sub

    Private Sub txtClave_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        sbpMensaje.Text = ""
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then
            Call FiltraPorEmpresa()
        End If
    End Sub
    ''' <summary>
    ''' Toggles the main filter controls together; cmbEjercicio, chkSucursales and cmbOperacion are
    ''' not affected.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        dtpFechaIni.Enabled = Valor
        dtpFechaFin.Enabled = Valor
        cmbNomina.Enabled = Valor
        cmbPeriodos.Enabled = Valor
        btnSeleccion2.Enabled = Valor
        btnAceptar.Enabled = Valor
    End Sub

    Private Sub cmbRecibos_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbRecibos.SelectedIndexChanged
        ' The finiquito panel holding the date range shows for any receipt type except index 0;
        ' BringToFront keeps it above overlapping controls.
        pnlFiniquitos.Visible = IIf(cmbRecibos.SelectedIndex = 0, False, True)
        pnlFiniquitos.BringToFront()
    End Sub

    Private Sub cmbOperacion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbOperacion.SelectedIndexChanged
        ' The UUID filter is visible only for the consult operation (index 1). Index 2 hides it
        ' but leaves pnlPoliza as it was.
        If cmbOperacion.SelectedIndex = 0 Then
            Label7.Visible = False
            cmbUUID.Visible = False
            pnlPoliza.Visible = False
        ElseIf cmbOperacion.SelectedIndex = 1 Then
            Label7.Visible = True
            cmbUUID.Visible = True
            pnlPoliza.Visible = False
        ElseIf cmbOperacion.SelectedIndex = 2 Then
            Label7.Visible = False
            cmbUUID.Visible = False
        End If
    End Sub

    Private Sub cmbEjercicio_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEjercicio.SelectedIndexChanged
        ' A new exercise reloads the closed periods for the current company and payroll type.
        If lContinua Then
            Call FiltraPeriodos()
        End If
    End Sub
End Class
End Namespace
