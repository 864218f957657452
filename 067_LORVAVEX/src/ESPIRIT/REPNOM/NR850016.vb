' Lets the user pick workers and print their payroll receipts ("NOMINA") or severance receipts
' ("FINIQUITO") through a Crystal Reports viewer. Load fills the company combo from the user's
' profile. FiltraPorEmpresa then reloads every catalog for that company and runs FiltraPeriodos,
' FiltraTrabajadores, TomaValoresRecibos and SelFechaPago in that order. FiltraTrabajadores turns
' the checked grouping values and the combos into SQL filter text and fills two grids: workers in
' the right grid get printed, and the left grid holds those set aside. btnAceptar loads the right
' grid's worker keys into a work table through stored procedures and opens the report. The
' lContinua flag keeps change handlers from running until Load has finished wiring the combos.
Imports System.Data.SqlClient
Imports LORVAVEX.Procnasa.DataAccess
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Namespace ESPIRIT.REPNOM
Public Class NR850016
    Inherits System.Windows.Forms.Form

    '/// Objetos para el acceso a datos
    Private da As DataHelper
    '/// variables
    Private dt, dtPERIODOS, dtCOMPANIAS, dtCOMPANIAS2, dtSUCURSALES, dtTIPOTRABAJADOR, dtDEPARTAMENTOS As DataTable
    Private dtCENTROCOSTO, dtPUESTO, dtDIVISIONES, dtCATRECIBOS As DataTable
    Private row As DataRow
    ''' <summary>
    ''' Mirrors whether the last bulk action checked or unchecked every grouping value, so
    ''' btnSeleccionar knows which way to toggle next.
    ''' </summary>
    Private lSeleccionado As Boolean = False
    ''' <summary>
    ''' Stays False while Load sets initial SelectedIndex values, so the SelectedIndexChanged
    ''' handlers skip their reloads until the first FiltraPorEmpresa has completed.
    ''' </summary>
    Private lContinua As Boolean = False 'para cargar el formulario 
    Private NomTabla As String
    ''' <summary>
    ''' Worker filter exactly as FiltraTrabajadores built it, with the T., DV. and N. table
    ''' prefixes; btnAceptar rewrites a copy of it into report column names.
    ''' </summary>
    Private CadenaFiltroOriginal As String
    Private CadenaFiltro As String
    ''' <summary>
    ''' Second filter on the importe and cancelada columns, passed alongside CadenaFiltro when
    ''' workers are fetched.
    ''' </summary>
    Private CadenaFiltro2 As String
    Private DTRecibos As DataTable
    Private rows() As DataRow
    ''' <summary>
    ''' Report file paths for the original and copy formats, filled by TomaValoresRecibos;
    ''' btnAceptar loads one of them depending on cmbForma.
    ''' </summary>
    Private _RECIBO_ORIGINAL As String
    Private _RECIBO_COPIA As String
    ''' <summary>
    ''' Key of the company selected in cmbEmpresa; every catalog, period and worker query is scoped
    ''' by it.
    ''' </summary>
    Private FiltroEmpresa As String
    Private _Operacion_Origen As String
    Private _tipreporte As String
    ''' <summary>
    ''' Must be set before the form loads: "N" selects payroll receipts and limits personnel
    ''' filtering and ValidaCalculo to that mode, and any other value selects severance receipts.
    ''' </summary>
    Public Property Operacion_Origen() As String
        Get
            Return _Operacion_Origen
        End Get
        Set(ByVal Value As String)
            _Operacion_Origen = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    ''' <summary>
    ''' Sets the mode, the default combo choices and the receipt catalog, then binds the user's
    ''' companies. Setting cmbEmpresa.SelectedIndex does not reload anything because lContinua is
    ''' still False, so FiltraPorEmpresa is called explicitly before the flag is raised. If the user
    ''' has no companies, every input stays disabled and the flag stays False, so later events do
    ''' nothing.
    ''' </summary>
    Private Sub NR850016_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cmbCatRecibos.Visible = False

        SetTableStyle1_()
        SetTableStyle2_()

        ' Only "N" means payroll; any other origin falls to severance and shows the severance date
        ' panel.
        If Operacion_Origen = "N" Then
            _tipreporte = "NOMINA"
            Me.Label4.Text = "RECIBOS DE NOMINA"
            pnlFiniquitos.Visible = False
        Else
            _tipreporte = "FINIQUITO"
            Me.Label4.Text = "RECIBOS DE FINIQUITOS"
            pnlFiniquitos.Visible = True
        End If

        cmbEstadoFin.SelectedIndex = 0 'Cerrados
        cmbTipoRecibo.SelectedIndex = 0 '"Todos", "Netos a Pagar", "En Cero", "Negativos")
        cmbPersonal.SelectedIndex = 0 'Activo
        cmbNominaCancelada.SelectedIndex = 0 'No
        cmbMostrarDatos.SelectedIndex = 0 '"Empresa", "Sucursal")
        cmbInformacion.SelectedIndex = 0 ' normal 

        'INICIALIZA LOS CATALOGOS DE RECIBOS 
        dtCATRECIBOS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoRecibos("*")
        ' The receipt catalog combo is hidden, but it is still bound here so that
        ' cmbCatRecibos.SelectedValue has a value.
        If Not dtCATRECIBOS Is Nothing Then
            If dtCATRECIBOS.Rows.Count > 0 Then
                cmbCatRecibos.DataSource = dtCATRECIBOS
                cmbCatRecibos.DisplayMember = "txt29"
                cmbCatRecibos.ValueMember = "cve40"
                cmbCatRecibos.SelectedIndex = 0
            End If
        End If


        dtCOMPANIAS2 = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS2 Is Nothing AndAlso dtCOMPANIAS2.Rows.Count > 0 Then
            cmbEmpresa.Enabled = True
            cmbEmpresa.DataSource = dtCOMPANIAS2
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0

            cmbNomina.Enabled = True
            cmbPeriodos.Enabled = True
            dtpFechaPago.Enabled = True
            cmbPersonal.Enabled = True
            cmbForma.Enabled = True
            cmbAgrupacion.Enabled = True
            btnSeleccionar.Enabled = True
            cmbTipoRecibo.Enabled = True
            cmbTipoPago.Enabled = True
            cmbNominaCancelada.Enabled = True
            chkVerSaldos.Enabled = True
            chkValesEspecie.Enabled = True
            cmbMostrarDatos.Enabled = True
            txtClave.Enabled = True
            btnCargaTodos.Enabled = True
            btnCargaUno.Enabled = True
            btnQuitaUno.Enabled = True
            btnQuitaTodos.Enabled = True
            btnAceptar.Enabled = True
            btnRecibos.Enabled = True
            cmbInformacion.Enabled = True

            FiltraPorEmpresa()
            lContinua = True
        Else
            cmbEmpresa.Enabled = False
            cmbNomina.Enabled = False
            cmbPeriodos.Enabled = False
            dtpFechaPago.Enabled = False
            cmbPersonal.Enabled = False
            cmbForma.Enabled = False
            cmbAgrupacion.Enabled = False
            btnSeleccionar.Enabled = False
            cmbTipoRecibo.Enabled = False
            cmbTipoPago.Enabled = False
            cmbNominaCancelada.Enabled = False
            chkVerSaldos.Enabled = False
            chkValesEspecie.Enabled = False
            cmbMostrarDatos.Enabled = False
            txtClave.Enabled = False
            btnCargaTodos.Enabled = False
            btnCargaUno.Enabled = False
            btnQuitaUno.Enabled = False
            btnQuitaTodos.Enabled = False
            btnAceptar.Enabled = False
            btnRecibos.Enabled = False
            cmbInformacion.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Printing runs in three stored-procedure steps on one connection: clear the work table,
    ''' insert one row per worker in the right grid, then build the report data from the selection
    ''' and options. The chosen Crystal file is then loaded and shown modally. Any exception is
    ''' reported with the method name, and Finally always closes the viewer, report and connection
    ''' and re-enables the buttons.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim myReporte As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim frm As CR_VISOR
        Dim Insert As String
        Dim ir As Integer
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim Insert2 As String
        Dim rowsChecked As CheckedListBox.CheckedItemCollection
        Dim i As Integer
        Dim DTTrab2 As String
        Dim array As String
        Dim trab2 As DataTable
        Dim bmTr2 As BindingManagerBase
        Dim row As DataRow
        Dim Agrupacion, xVerSaldos, xVales, CategoriaNom As String

        Try
            ' Stops unless at least one grouping value is checked; validaCampos_ shows the warning
            ' itself.
            If validaCampos_(0) Then
                'Opciones de Agrupacion
                Agrupacion = cmbAgrupacion.Text.Trim
                'Opción para verSaldos
                xVerSaldos = IIf(chkVerSaldos.Checked, "S", "N")
                'Opción para vales en especie
                xVales = IIf(chkValesEspecie.Checked, "S", "N")

                ' Disabled during the run so a second click cannot start another load into the
                ' same work table; Finally re-enables both buttons.
                btnAceptar.Enabled = False
                btnCancelar.Enabled = False

                ' Rewrites a copy of the aliased filter into the column names the procedure
                ' expects. T.cve342 and T.cve110, produced for centro de costo and puesto, are not
                ' in this list and pass through unchanged. N.cve118 becomes "/" as a cut marker
                ' for the next step.
                CadenaFiltro = CadenaFiltroOriginal
                CadenaFiltro = CadenaFiltro.Replace("T.cve340", "CLAVE_COMPANIA")
                CadenaFiltro = CadenaFiltro.Replace("T.cve111", "CLAVE_SUCURSAL")
                CadenaFiltro = CadenaFiltro.Replace("T.cve329", "CLAVE_FACTOR")
                CadenaFiltro = CadenaFiltro.Replace("T.cve109", "CLAVE_DEPTO")
                CadenaFiltro = CadenaFiltro.Replace("DV.CLAVE", "CLAVE_DIVISION")
                CadenaFiltro = CadenaFiltro.Replace("N.cve118", "/")

                CadenaFiltro = Mid(CadenaFiltro, 1, InStr(CadenaFiltro, "/") - 6)

                'vacia la tabla temporal 
                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()
                cmd = New SqlCommand
                cmd.Connection = cn
                ' The timeout is in seconds, which gives the report procedures a very long window
                ' on large selections.
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
                ' Operation "C" with an empty worker key empties the work table before this run's
                ' workers are inserted.
                cmd.Parameters.Add("@operacion", "C")
                cmd.Parameters.Add("@clave_trabajador", "")
                ir = cmd.ExecuteNonQuery()
                ' The same command object is reused, so its parameters must be cleared after every
                ' call or the next Add would duplicate names.
                cmd.Parameters.Clear()
                'Recibos seleccionados 
                For Each row In CType(dtgTrab2.DataSource, DataTable).Rows
                    DTTrab2 = row("CLAVE_TRABAJADOR")
                    'Llena información a la tabla para la creacion del reporte 
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
                    cmd.Parameters.Add("@operacion", "I")
                    cmd.Parameters.Add("@clave_trabajador", DTTrab2)
                    ir = cmd.ExecuteNonQuery()
                    cmd.Parameters.Clear()
                Next
                CategoriaNom = cmbNomina.SelectedValue

                'Llena la tabla intermedia con la informacion del reporte
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP1_"
                cmd.Parameters.Add("@periodo", cmbPeriodos.Text.Trim)
                cmd.Parameters.Add("@TIPREPORTE", _tipreporte.Trim)
                cmd.Parameters.Add("@FECHAPAGO", dtpFechaPago.Value)
                cmd.Parameters.Add("@NOMINACAN", "* NOMINA CALCULADA *")
                cmd.Parameters.Add("@VERSALDOS", xVerSaldos.Trim)
                cmd.Parameters.Add("@VALESESPECIE", xVales.Trim)
                cmd.Parameters.Add("@AGRUPACION", Agrupacion.Trim)
                cmd.Parameters.Add("@FORMATO", "R")
                cmd.Parameters.Add("@OPERACION_ORIGEN", Operacion_Origen.Trim)
                cmd.Parameters.Add("@FIN_ACTIVO", cmbEstadoFin.SelectedIndex)
                cmd.Parameters.Add("@FECHA_I", dtpdel.Value)
                cmd.Parameters.Add("@FECHA_F", dtpAl.Value)
                cmd.Parameters.Add("@VEREMPSUC", cmbMostrarDatos.SelectedIndex.ToString)
                cmd.Parameters.Add("@FILTRORT", CadenaFiltro.Trim)
                cmd.Parameters.Add("@CVEEMPRESA", FiltroEmpresa.Trim)
                cmd.Parameters.Add("@VERIMPORTES", cmbTipoRecibo.SelectedIndex)
                cmd.Parameters.Add("@TIPONOMINA", CategoriaNom.Trim)
                cmd.Parameters.Add("@TIPOINFORMACION", Mid(cmbInformacion.Text.Trim, 1, 1))
                ir = cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()

                ''7.  CARGA EL REPORTE
                Cursor.Current = Cursors.WaitCursor
                myReporte = New CrystalDecisions.CrystalReports.Engine.ReportDocument
                ' Index 0 of cmbForma is the original; any other index loads the copy layout.
                ' OpenReportByTempCopy keeps the source .rpt file free while the report is open.
                If cmbForma.SelectedIndex = 0 Then
                    myReporte.Load(_RECIBO_ORIGINAL, CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                Else
                    myReporte.Load(_RECIBO_COPIA, CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                End If
                ' The report receives the grouping's display text so it can group by the same
                ' field the user filtered on.
                myReporte.SetParameterValue("@CampoAgrupacion", cmbAgrupacion.Text.Trim)

                ''9.  ABRE UNA NUEVA VENTANA PARA EL VISOR DE REPORTES
                frm = New CR_VISOR
                ' ReporteLogon is applied before the report is attached to the viewer so the
                ' viewer opens with connection details already set.
                frm.ReporteLogon(myReporte)
                frm.crvVisor.ReportSource = myReporte
                frm.ShowDialog()            'visualiza el reporte

            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            ' frm and myReporte may still be Nothing if validation failed or an earlier step
            ' threw, hence the checks before cleanup.
            If frm IsNot Nothing Then
                frm.Dispose()
                frm.Close()
            End If
            If myReporte IsNot Nothing Then
                myReporte.Close()
                myReporte.Dispose()
            End If
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Enter moves focus to the next control, like Tab, for keyboard-driven entry; this only fires
    ''' for the form if KeyPreview is on.
    ''' </summary>
    Private Sub NR850016_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Rebinds the checklist to the catalog for the chosen grouping. Rebinding loses all checks, so
    ''' every item is checked again and the toggle state is set to "all selected". Index 6 (worker
    ''' type) has a catalog here but no column in cadenaAyuda. Workers are refetched only after
    ''' load.
    ''' </summary>
    Private Sub cmbAgrupacion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAgrupacion.SelectedIndexChanged
        Dim i As Integer
        If sender Is cmbAgrupacion Then
            If cmbAgrupacion.SelectedIndex = 0 Then ' empresas
                infoLstconceptos2(lstconceptos, dtCOMPANIAS, "txt204", "cve153")
            ElseIf cmbAgrupacion.SelectedIndex = 1 Then ' Sucursales
                infoLstconceptos2(lstconceptos, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")
            ElseIf cmbAgrupacion.SelectedIndex = 2 Then ' Departamento
                infoLstconceptos2(lstconceptos, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            ElseIf cmbAgrupacion.SelectedIndex = 3 Then ' Centro costo
                infoLstconceptos2(lstconceptos, dtCENTROCOSTO, "txt1", "cve1")
            ElseIf cmbAgrupacion.SelectedIndex = 4 Then ' divisones
                infoLstconceptos2(lstconceptos, dtDIVISIONES, "DESCRIPCION", "CLAVE")
            ElseIf cmbAgrupacion.SelectedIndex = 5 Then ' Puesto
                infoLstconceptos2(lstconceptos, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            ElseIf cmbAgrupacion.SelectedIndex = 6 Then ' Tipo trabajador
                infoLstconceptos2(lstconceptos, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")
            End If

            lSeleccionado = True
            btnSeleccionar.Text = "Selecionar Todas las Opciones"
            For i = 0 To lstconceptos.Items.Count - 1
                lstconceptos.SetItemChecked(i, lSeleccionado)
            Next i
            If lSeleccionado Then
                btnSeleccionar.Text = "Deselecionar Todas las Opciones"
            Else
                btnSeleccionar.Text = "Selecionar Todas las Opciones"
            End If

            If lContinua Then FiltraTrabajadores()
        End If
    End Sub

    Private Sub btnSeleccionar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionar.Click
        Dim i As Integer
        ' Flips the stored state instead of reading the checkboxes, so mixed manual checks are all
        ' set to the opposite of the last bulk action.
        lSeleccionado = Not lSeleccionado
        For i = 0 To lstconceptos.Items.Count - 1
            lstconceptos.SetItemChecked(i, lSeleccionado)
        Next i
        If lSeleccionado Then
            btnSeleccionar.Text = "Deselecionar Todas las Opciones"
        Else
            btnSeleccionar.Text = "Selecionar Todas las Opciones"
        End If
        FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' Shows a hint in the status bar for whichever control gets focus.
    ''' </summary>
    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAgrupacion.GotFocus, lstconceptos.GotFocus, btnSeleccionar.GotFocus, _
            cmbTipoPago.GotFocus, btnAceptar.GotFocus
        If sender Is cmbAgrupacion Then
            sbpMensaje.Text = "Seleccione una Opción"
        ElseIf sender Is lstconceptos Then
            sbpMensaje.Text = "Seleccione una o varias Opciones"
        ElseIf sender Is btnSeleccionar Then
            sbpMensaje.Text = "Seleccionar o Deseleccionar todas las opciones"
        ElseIf sender Is cmbTipoPago Then
            sbpMensaje.Text = "Seleccione el Tipo de Pago a Consultar"
        ElseIf sender Is btnAceptar Then 'desprende la ayuda
            ' The condition is built from the current checks, but the status text is cleared
            ' rather than set to it.
            Dim desc As String = cadenaAyuda("", "", "(", ")", 1)
            sbpMensaje.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Returns False, moves focus to the select-all button and warns when nothing is checked.
    ''' opcion 0 shows the printing message and any other value shows the employee-help message.
    ''' </summary>
    Private Function validaCampos_(ByVal opcion As Integer) As Boolean
        If Me.lstconceptos.CheckedItems.Count <= 0 Then
            btnSeleccionar.Focus()
            If opcion = 0 Then
                MessageBox.Show("Seleccione Concepto(s) a consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                MessageBox.Show("Necesita seleccionar un Concepto(s) para la ayuda de Empleados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Binds the checklist to an ad hoc two-column query (Clave, Descripcion) built by
    ''' concatenating the given column and table names.
    ''' </summary>
    Public Overloads Function infoLstconceptos(ByVal clave As String, ByVal descripcion As String, ByVal tabla As String)
        dt = SqlHelper.ExecuteDatatable("select " & clave & " as Clave, " & descripcion & _
           " as Descripcion from " & tabla, gCONFIG.CONN_STRING_BOOK)
        lstconceptos.DataSource = dt
        lstconceptos.DisplayMember = "Descripcion"
        lstconceptos.ValueMember = "Clave"
    End Function

    ''' <summary>
    ''' DataSource is assigned before DisplayMember and ValueMember, so the list first binds with
    ''' default members and then rebinds to the named columns.
    ''' </summary>
    Public Overloads Function infoLstconceptos2(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function

    ''' <summary>
    ''' Builds "campo in (" followed by each checked value quoted, with apostrophes doubled, and a
    ''' trailing comma. It reads each value by selecting the item, which moves the list's selection.
    ''' Mid then drops the last comma and charfin and " And " are appended. Example: campo
    ''' "dbENC77.cve340", "(" and ")", checks 01 and 02 give "dbENC77.cve340 in ('01','02') And ".
    ''' </summary>
    Public Function armaCadenaSQL(ByVal campo As String, ByVal charini As String, ByVal charfin As String) As String
        Dim cadena As String
        Dim lista As CheckedListBox.CheckedItemCollection
        Dim i As Integer

        cadena = campo & " in " & charini

        lista = lstconceptos.CheckedItems
        For i = 0 To lista.Count - 1
            lstconceptos.SelectedItem = lista(i)
            cadena = cadena + "'" & lstconceptos.SelectedValue.ToString.Trim.Replace("'", "''") & "',"
        Next i
        cadena = Mid(cadena, 1, Len(cadena) - 1)
        cadena = cadena & charfin & " And "
        armaCadenaSQL = cadena
    End Function

    ''' <summary>
    ''' Chooses a dbENC77 column by grouping index and wraps the checked values with armaCadenaSQL.
    ''' campo is empty in every branch, so only opcion 1 places a column name before the list. The
    ''' last 5 characters, " And ", are then cut off; for example "x in ('01') And " becomes "x in
    ''' ('01')".
    ''' </summary>
    Public Function cadenaAyuda(ByVal char1 As String, ByVal char2 As String, ByVal char3 As String, ByVal char4 As String, ByVal opcion As Integer) As String
        Dim condicion As String
        Dim campo_min As String
        Dim campo As String

        If cmbAgrupacion.SelectedIndex = 0 Then 'Empresas
            campo_min = "dbENC77.cve340"
            campo = ""
        ElseIf cmbAgrupacion.SelectedIndex = 1 Then ' Sucursales 
            campo_min = "dbENC77.cve111"
            campo = ""
        ElseIf cmbAgrupacion.SelectedIndex = 2 Then ' Departamentos
            campo_min = "dbENC77.cve109"
            campo = ""
        ElseIf cmbAgrupacion.SelectedIndex = 3 Then ' Centro costos
            campo_min = "dbENC77.cve342"
            campo = ""
        ElseIf cmbAgrupacion.SelectedIndex = 4 Then ' divisiones
            campo_min = "dbENC77.cve110"
            campo = ""
        ElseIf cmbAgrupacion.SelectedIndex = 5 Then ' Puesto
            campo_min = "dbENC77.cve329"
            campo = ""
        End If

        If opcion = 1 Then
            condicion = armaCadenaSQL(char1 & campo_min & char2, char3, char4)
        Else
            condicion = armaCadenaSQL(char1 & campo & char2, char3, char4)
        End If

        condicion = Mid(condicion, 1, Len(condicion) - 5)
        cadenaAyuda = condicion

    End Function

    ''' <summary>
    ''' A new company invalidates every catalog and combo, so all of them are rebuilt.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then FiltraPorEmpresa()
    End Sub

    Private Sub dtpdel_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpdel.LostFocus, dtpAl.LostFocus
        If lContinua Then FiltraTrabajadores() ' vuelve a llenar las listas 
    End Sub

    Private Sub cmbEstadoFin_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEstadoFin.SelectedIndexChanged
        If lContinua Then FiltraTrabajadores() ' vuelve a llenar las listas 
    End Sub

    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        ' In a single-line If, both colon-separated calls belong to the Then clause, so neither
        ' runs before load. Periods are refreshed before the payment date is read from the new
        ' first period.
        If lContinua Then FiltraPeriodos() : SelFechaPago()
    End Sub

    Private Sub cmbPeriodos_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPeriodos.SelectedIndexChanged
        ' The payment date follows the selected period, and the worker list is refetched because
        ' the period is part of the query.
        If lContinua Then FiltraTrabajadores() : SelFechaPago()
    End Sub

    Private Sub cmbTipoPago_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoPago.SelectedIndexChanged
        If lContinua Then FiltraTrabajadores()
    End Sub
    Private Sub cmbTipoRecibo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoRecibo.SelectedIndexChanged
        If lContinua Then FiltraTrabajadores()
    End Sub
    Private Sub cmbPersonal_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPersonal.SelectedIndexChanged
        If lContinua Then FiltraTrabajadores()
    End Sub
    Private Sub cmbNominaCancelada_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNominaCancelada.SelectedIndexChanged
        If lContinua Then FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' Runs without the lContinua check, because checks can only change once the form is fully
    ''' loaded.
    ''' </summary>
    Private Sub lstconceptos_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstconceptos.LostFocus
        FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' Periods depend on both the payroll type and the company. SelectedIndex 0 assumes at least
    ''' one period is returned.
    ''' </summary>
    Private Sub FiltraPeriodos()
        dtPERIODOS = CLS_PERIODO.GetPeriodosByTipoNominaEmpresa(cmbNomina.SelectedValue, FiltroEmpresa.Trim)
        cmbPeriodos.DataSource = dtPERIODOS
        cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
        cmbPeriodos.SelectedIndex = 0
    End Sub

    '/// Función para filtrar los Trabajadores
    Private Sub FiltraTrabajadores()
        Dim filtro As String
        Dim dampos As String
        Dim dtTrab As DataTable
        Dim dtTrab2 As DataTable

        ' toma la opción de filtro indicada por el usuario
        If cmbAgrupacion.SelectedIndex = 0 Then 'Empresas
            filtro = "T.cve340"
        ElseIf cmbAgrupacion.SelectedIndex = 1 Then ' Sucursales 
            filtro = "T.cve111"
        ElseIf cmbAgrupacion.SelectedIndex = 2 Then ' Departamentos
            filtro = "T.cve109"
        ElseIf cmbAgrupacion.SelectedIndex = 3 Then ' Centro costos
            filtro = "T.cve342"
        ElseIf cmbAgrupacion.SelectedIndex = 4 Then ' divisiones
            filtro = "DV.CLAVE"
        ElseIf cmbAgrupacion.SelectedIndex = 5 Then ' Puesto
            filtro = "T.cve110"
        ElseIf cmbAgrupacion.SelectedIndex = 6 Then ' Tipo trabajador
            filtro = "T.cve329"
        End If

        Dim lista As CheckedListBox.CheckedItemCollection
        Dim i1 As Integer
        ' obtiene los renglones chequeados para capturar la clave
        lista = lstconceptos.CheckedItems
        If lista.Count > 0 Then
            CadenaFiltro = "(" & filtro & " in ("
            For i1 = 0 To lista.Count - 1
                lstconceptos.SelectedItem = lista(i1)
                dampos = lstconceptos.SelectedValue.ToString.Trim.Replace("'", "''")
                CadenaFiltro = CadenaFiltro + "'" & dampos & "'"
                If i1 < lista.Count - 1 Then
                    CadenaFiltro = CadenaFiltro + ","
                End If
            Next i1
            CadenaFiltro = CadenaFiltro & "))"
        Else
            ' With nothing checked, the list holds one empty literal so the IN clause stays
            ' syntactically complete.
            CadenaFiltro = "(" & filtro & " in ('')" & ")"
        End If

        ' segun el tipo de pago seleccionado se filtra el calculo
        If cmbTipoPago.SelectedIndex = 0 Then
            CadenaFiltro = CadenaFiltro + " AND (N.cve118 <> 'TODOS')"
        Else
            CadenaFiltro = CadenaFiltro + " AND (N.cve118 = '" & cmbTipoPago.Text.Trim.Replace("'", "''") & "')"
        End If
        ' toma el tipo de personal / activos o inactivos o ambos 
        If Operacion_Origen = "N" Then
            If cmbPersonal.SelectedIndex = 0 Then 'Activos 
                CadenaFiltro = CadenaFiltro + " AND (T.cve343 = 'SI') "
            ElseIf cmbPersonal.SelectedIndex = 1 Then 'No Activos 
                CadenaFiltro = CadenaFiltro + " AND (T.cve343 = 'NO') "
            ElseIf cmbPersonal.SelectedIndex = 2 Then 'Ambos 
                CadenaFiltro = CadenaFiltro + " "
            End If
        End If

        ' en la cadena de filtro original se guardara la misma que el filtro anterior (porque debe tener los puntos 
        ' dado que es la que sera enviada al procedimiento almecenado)
        CadenaFiltroOriginal = CadenaFiltro


        ' PROCESO DE TIPO DE RECIBO POR IMPORTE 
        If cmbTipoRecibo.SelectedIndex = 0 Then  'todos 
            ' Index 0 accepts every importe; with 1 and 0, the filter becomes " (importe > 0)  and
            ' (cancelada = 'NO') ". Any cancelled index other than 0 or 1 adds no clause.
            CadenaFiltro2 = " ((importe <> 0) or (importe = 0))"
        ElseIf cmbTipoRecibo.SelectedIndex = 1 Then ' positivos
            CadenaFiltro2 = " (importe > 0) "
        ElseIf cmbTipoRecibo.SelectedIndex = 2 Then ' cero
            CadenaFiltro2 = " (importe = 0) "
        ElseIf cmbTipoRecibo.SelectedIndex = 3 Then  ' negativos
            CadenaFiltro2 = " (importe < 0) "
        End If

        If cmbNominaCancelada.SelectedIndex = 0 Then  ' No canceladas  
            CadenaFiltro2 = CadenaFiltro2 & " and (cancelada = 'NO') "
        ElseIf cmbNominaCancelada.SelectedIndex = 1 Then  'canceladas 
            CadenaFiltro2 = CadenaFiltro2 & " and (cancelada = 'SI') "
        End If

        '----------------------------------------------------------------------------
        '2. obtiene la informacion de los trabajadores 
        dtTrab2 = CLS_CATALOGOS.GetTrabajadoresByPeriodo(cmbPeriodos.Text.Trim, CadenaFiltro, CadenaFiltro2, Operacion_Origen.Trim, cmbEstadoFin.SelectedIndex, dtpdel.Value, dtpAl.Value, FiltroEmpresa.Trim, cmbNomina.SelectedValue, Mid(cmbInformacion.Text.Trim, 1, 1))
        dtTrab2.DefaultView.Sort = "CLAVE_TRABAJADOR"
        ' AllowNew False keeps the grids from offering a blank new row; sorting both views by
        ' worker key keeps moved rows in key order.
        dtTrab2.DefaultView.AllowNew = False

        ' Clone copies only the schema, so the left grid starts empty but can accept rows imported
        ' from the right grid.
        dtTrab = dtTrab2.Clone
        dtTrab.DefaultView.Sort = "CLAVE_TRABAJADOR"
        dtTrab.DefaultView.AllowNew = False

        dtgTrab1.DataSource = dtTrab
        dtgTrab2.DataSource = dtTrab2

        Label3.Text = "Empleados: " & dtTrab2.Rows.Count

        ' Only payroll checks for pending calculations; that check can disable printing.
        If Operacion_Origen = "N" Then ValidaCalculo()
    End Sub

    '------------------------ SE TOMO DE LA CLASE CLS_UTILITARIOS ----------------------------------
    ' esta funcion se utiliza para inicializar en table style 1 y 2
    Private Sub SetTableStyle1_()
        Try
            Dim ts1 As DataGridTableStyle = dtgTrab1.TableStyles(0)
            Dim TextCol As DataGridTextBoxColumn
            TextCol = New DataGridTextBoxColumn
            TextCol.MappingName = "CLAVE_TRABAJADOR"
            TextCol.HeaderText = "Trabajador"
            TextCol.Alignment = HorizontalAlignment.Left
            TextCol.Width = 92
            TextCol.NullText = ""
            ts1.GridColumnStyles.Add(TextCol)
            ts1.ReadOnly = True
            ts1.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle1_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same column setup as SetTableStyle1_, applied to the right grid.
    ''' </summary>
    Private Sub SetTableStyle2_()
        Try
            Dim ts2 As DataGridTableStyle = dtgTrab2.TableStyles(0)
            Dim TextCol As DataGridTextBoxColumn
            TextCol = New DataGridTextBoxColumn
            TextCol.MappingName = "CLAVE_TRABAJADOR"
            TextCol.HeaderText = "Trabajador"
            TextCol.Alignment = HorizontalAlignment.Left
            TextCol.Width = 92
            TextCol.NullText = ""
            ts2.GridColumnStyles.Add(TextCol)
            ts2.ReadOnly = True
            ts2.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the left grid's current row, as tracked by its binding manager, to the right grid.
    ''' ImportRow copies the row before Remove deletes the original. The key filter is cleared so
    ''' the full left list shows again. Clearing txtClave then sets a "like '%'" filter through its
    ''' TextChanged handler.
    ''' </summary>
    Private Sub btnCargaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaUno.Click
        Dim t1, t2 As DataTable
        Dim row As DataRow
        Dim i As Integer

        Try
            t1 = dtgTrab1.DataSource
            t2 = dtgTrab2.DataSource
            If Not t1 Is Nothing Then
                If t1.Rows.Count > 0 Then
                    Dim bmTr1 As BindingManagerBase = dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                    Dim row1 As DataRow = CType(bmTr1.Current, DataRowView).Row
                    t2.ImportRow(row1)
                    t1.Rows.Remove(row1)
                    t1.DefaultView.RowFilter = ""
                End If
            End If
            txtClave.Text = ""
            Label3.Text = "Empleados: " & t2.Rows.Count
        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnQuitaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaUno.Click
        Try
            Dim t1 As DataTable = dtgTrab1.DataSource
            Dim t2 As DataTable = dtgTrab2.DataSource
            If Not t2 Is Nothing Then
                If t2.Rows.Count > 0 Then
                    Dim row As DataRow
                    ' The lookup key is dtgTrab2's source and member, so this returns the right
                    ' grid's position even though it is called on dtgTrab1.
                    Dim bmTr2 As BindingManagerBase = dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                    row = CType(bmTr2.Current, DataRowView).Row
                    t1.ImportRow(row)
                    t2.Rows.Remove(row)
                End If
            End If
            Label3.Text = "Empleados: " & t2.Rows.Count
        Catch ex As Exception
            MessageBox.Show("btnQuitaUno_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The loop bound is read once at the start, so there is one iteration per row originally in
    ''' the right grid. Each pass moves whatever row is current after the previous removal, which
    ''' empties the grid.
    ''' </summary>
    Private Sub btnQuitaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaTodos.Click
        Try
            Dim t1 As DataTable = dtgTrab1.DataSource
            Dim t2 As DataTable = dtgTrab2.DataSource
            Dim row As DataRow
            Dim i As Integer
            For i = 1 To t2.Rows.Count
                If Not t2 Is Nothing Then
                    If t2.Rows.Count > 0 Then
                        Dim bmTr2 As BindingManagerBase = dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                        Dim row1 As DataRow = CType(bmTr2.Current, DataRowView).Row
                        t1.ImportRow(row1)
                        t2.Rows.Remove(row1)
                    End If
                End If
            Next
            Label3.Text = "Empleados: " & t2.Rows.Count
        Catch ex As Exception
            MessageBox.Show("btnQuitaTodos_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The loop bound counts every left-grid row, including those hidden by the key filter. The
    ''' first move clears the filter, so later passes reach the hidden rows too and all rows end up
    ''' in the right grid. The error message reuses btnCargaUno's name.
    ''' </summary>
    Private Sub btnCargaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaTodos.Click
        Dim t1, t2 As DataTable
        Dim row As DataRow
        Dim i As Integer
        Try
            t1 = dtgTrab1.DataSource
            t2 = dtgTrab2.DataSource
            For i = 1 To t1.Rows.Count
                If Not t1 Is Nothing Then
                    If t1.Rows.Count > 0 Then
                        Dim bmTr1 As BindingManagerBase = dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                        Dim row1 As DataRow = CType(bmTr1.Current, DataRowView).Row
                        t2.ImportRow(row1)
                        t1.Rows.Remove(row1)
                        t1.DefaultView.RowFilter = ""
                    End If
                End If
            Next

            Label3.Text = "Empleados: " & t2.Rows.Count
        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Filters the left grid by key prefix as the user types and selects the first match so
    ''' btnCargaUno moves it. Apostrophes are doubled so a typed quote cannot break the filter
    ''' expression.
    ''' </summary>
    Private Sub txtClave_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        Try
            Dim t1 As DataTable = CType(dtgTrab1.DataSource, DataTable)
            t1.DefaultView.RowFilter = "CLAVE_TRABAJADOR like '" & txtClave.Text.Replace("'", "''") & "%'"
            Dim i As Integer = t1.DefaultView.Count
            If i > 0 Then dtgTrab1.Select(0)
        Catch ex As Exception
            MessageBox.Show("txtClave_TextChanged : " & ex.Message)
        End Try
    End Sub

    '/// Selecciona la Fecha de Pago
    Private Sub SelFechaPago()
        dt = SqlHelper.ExecuteDatatable("select fha65 as fecha_pago from dbDET46 where (cve64 = '" & cmbPeriodos.Text.Trim.Replace("'", "''") & "')", gCONFIG.CONN_STRING_BOOK)
        Me.dtpFechaPago.Value = dt.Rows(0)("FECHA_PAGO")
    End Sub

    '/// Validar el Calculo de la Nomina
    Private Sub ValidaCalculo()
        If CLS_CATALOGOS.GetCalculoPendienteByPeriodo(cmbNomina.SelectedValue, cmbPeriodos.Text.Trim, FiltroEmpresa.Trim) = False Then
            btnAceptar.Enabled = False
            MessageBox.Show("En este periodo existen conceptos sin calcular" & vbCrLf & "debe realizar un calculo general o individual", "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Else
            btnAceptar.Enabled = (Trim(_RECIBO_ORIGINAL) <> "" AndAlso Trim(_RECIBO_COPIA) <> "")
        End If
    End Sub

    ''' <summary>
    ''' Opens NR850017 modally and rereads the receipt configuration afterwards, so changes made
    ''' there take effect without reopening this form.
    ''' </summary>
    Private Sub btnRecibos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRecibos.Click
        Dim x As NR850017
        x = New NR850017
        x.ShowDialog()
        x.Dispose()
        TomaValoresRecibos()
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Dispose(True)
    End Sub

    ''' <summary>
    ''' Uses the first configuration row with a non-empty RECIBO_ORIGINAL. The first letter "N" of
    ''' cmbInformacion selects the RECIBO_ columns and any other letter selects the RECIBOPEN_
    ''' columns. Printing is enabled only when both chosen paths are non-blank.
    ''' </summary>
    Private Sub TomaValoresRecibos()
        DTRecibos = CLS_CATALOGOS.GetRecibos()
        rows = DTRecibos.Select("RECIBO_ORIGINAL <> ''")
        If rows.Length > 0 Then
            If Mid(cmbInformacion.Text, 1, 1) = "N" Then
                _RECIBO_ORIGINAL = Trim(rows(0).Item("RECIBO_ORIGINAL"))
                _RECIBO_COPIA = Trim(rows(0).Item("RECIBO_COPIA"))
            Else
                _RECIBO_ORIGINAL = Trim(rows(0).Item("RECIBOPEN_ORIGINAL"))
                _RECIBO_COPIA = Trim(rows(0).Item("RECIBOPEN_COPIA"))
            End If
            If _RECIBO_ORIGINAL.Trim = "" Or _RECIBO_COPIA.Trim = "" Then
                MessageBox.Show("No existen recibos configurados", "Recibos", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                btnAceptar.Enabled = False
            Else
                btnAceptar.Enabled = True
            End If
        Else
            MessageBox.Show("No existen recibos configurados", "Recibos", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            btnAceptar.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Takes the original report path from txt30 of the first matching catalog row for the hidden
    ''' catalog combo, and leaves _RECIBO_COPIA unchanged.
    ''' </summary>
    Private Sub TomaValoresCatalogoRecibos() ' Recibos 
        DTRecibos = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoRecibos(cmbCatRecibos.SelectedValue)
        rows = DTRecibos.Select("txt30 <> ''")
        If rows.Length > 0 Then
            _RECIBO_ORIGINAL = Trim(rows(0).Item("txt30"))
            If _RECIBO_ORIGINAL.Trim = "" Then
                MessageBox.Show("No existen recibos configurados", "Recibos", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                btnAceptar.Enabled = False
            Else
                btnAceptar.Enabled = True
            End If
        Else
            MessageBox.Show("No existen recibos configurados", "Recibos", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            btnAceptar.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The steps run in a fixed order: catalogs first, because the grouping list binds to them;
    ''' periods before workers, because the worker query reads cmbPeriodos.Text; and receipt paths
    ''' after workers, so TomaValoresRecibos sets the final print button state. On later company
    ''' changes, setting cmbNomina and cmbAgrupacion indexes can also fire their handlers before
    ''' these explicit calls.
    ''' </summary>
    Private Sub FiltraPorEmpresa()

        FiltroEmpresa = cmbEmpresa.SelectedValue

        dtCOMPANIAS = CLS_CATALOGOS.GetCatEmpresas(FiltroEmpresa.Trim)
        dtSUCURSALES = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        dtDEPARTAMENTOS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim, "")
        dtPUESTO = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtTIPOTRABAJADOR = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        dtDIVISIONES = CLS_CATALOGOS.GetCatDivisiones(FiltroEmpresa.Trim, "")

        '+++++++++++++++++++++++ Llenado de Combos ++++++++++++++++++++++++++++++
        '======== TIPOS DE NOMINA =========
        cmbNomina.DataSource = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login, FiltroEmpresa)
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0

        '======== TIPOS DE PAGO =========
        cmbTipoPago.DataSource = CLS_CATALOGOS.GetCatalogoTiposPago2()
        cmbTipoPago.DisplayMember = "descripcion"
        cmbTipoPago.ValueMember = "descripcion"

        ' '#### PONE TODO EN CERO PARA LOS COMBOS ###
        cmbAgrupacion.SelectedIndex = 0
        cmbTipoPago.SelectedIndex = 0
        cmbForma.SelectedIndex = 0 ' Original 

        ' LLENA La LISTA DE CONCEPTOS 
        Call infoLstconceptos2(lstconceptos, dtCOMPANIAS, "txt204", "cve153")
        lSeleccionado = True
        Dim i As Integer
        For i = 0 To lstconceptos.Items.Count - 1
            lstconceptos.SetItemChecked(i, lSeleccionado)
        Next i

        If lSeleccionado Then
            btnSeleccionar.Text = "Deselecionar Todas las Opciones"
        Else
            btnSeleccionar.Text = "Selecionar Todas las Opciones"
        End If
        FiltraPeriodos()
        FiltraTrabajadores()
        TomaValoresRecibos()
        SelFechaPago()
    End Sub

    ''' <summary>
    ''' The information type changes both the worker query and which report columns
    ''' TomaValoresRecibos reads, so both are refreshed.
    ''' </summary>
    Private Sub cmbInformacion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbInformacion.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
            TomaValoresRecibos()
        End If
    End Sub
End Class
End Namespace
