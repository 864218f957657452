' Builds payroll or settlement receipts for a chosen set of workers and either shows them on
' screen or exports one PDF per worker, optionally emailed. Load binds the receipt catalogue and
' the companies the login may see, then FiltraPorEmpresa reloads the grouping catalogues and runs
' FiltraPeriodos, FiltraTrabajadores and SelFechaPago in that order. FiltraTrabajadores turns the
' combo and checklist choices into SQL condition text, keeps a copy in CadenaFiltroOriginal, and
' fills the two worker grids, between which the user moves rows by hand. Both report paths rewrite
' that saved condition into column names, fill a per-login worker list through
' sp_rpt_ReciboCreaDatosGeneralesP0_, prepare report data through
' sp_rpt_ReciboCreaDatosGeneralesP1_, and then load the configured report file. The lContinua flag
' stays False until Load has bound everything, so combo events raised during binding do not start
' filtering early.
Imports System.Data.SqlClient
Imports MinetraCore
Imports MinetraLogic
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Espirit
Imports LORVAVEX.ESPIRIT.CLS_PERIODO
Imports System.IO
Imports System.Data
Imports System.Net.Mail
Imports System.Net
Imports LORVAVEX.MINETRA.WinForms.Common
Imports LORVAVEX.PROCNASA.Funciones

Namespace ESPIRIT.REPNOM
    Public Class NR850019

        Private da As PROCNASA.DataAccess.DataHelper
        ''' <summary>
        ''' Shared scratch table: infoLstconceptos binds it to the checklist and SelFechaPago
        ''' refills it with the pay-date query, so each call replaces whatever the other left in it.
        ''' </summary>
        Private dt As DataTable
        Private row As DataRow

        ''' <summary>
        ''' Grouping catalogues for the selected company, refilled by FiltraPorEmpresa and bound to
        ''' lstconceptos by cmbAgrupacion according to the selected grouping index.
        ''' </summary>
        Private dtPERIODOS As DataTable
        Private dtCOMPANIAS As DataTable
        Private dtCOMPANIAS2 As DataTable
        Private dtSUCURSALES As DataTable
        Private dtTIPOTRABAJADOR As DataTable
        Private dtDEPARTAMENTOS As DataTable
        Private dtCENTROCOSTO As DataTable
        Private dtPUESTO As DataTable
        Private dtDIVISIONES As DataTable
        Private dtCATRECIBOS As DataTable
        Private dtSUPERVISORES As DataTable

        ''' <summary>
        ''' True when the checklist items were last set to checked; btnSeleccionar toggles it, and
        ''' rebinding the list forces it back to True.
        ''' </summary>
        Dim lSeleccionado As Boolean = False
        ''' <summary>
        ''' Stays False until Load has bound the receipt catalogue and the companies, and stays
        ''' False for good if either is empty; change handlers test it so that SelectedIndexChanged
        ''' events raised while controls are being bound do not query workers before the catalogues
        ''' exist.
        ''' </summary>
        Dim lContinua As Boolean = False

        Private NomTabla As String

        ''' <summary>
        ''' Worker filter on the grouping column, pay type and personal flag, kept before
        ''' CadenaFiltro2 is built; both report paths restart from this copy because they overwrite
        ''' CadenaFiltro.
        ''' </summary>
        Private CadenaFiltroOriginal As String
        ''' <summary>
        ''' Working filter text; FiltraTrabajadores builds it with table aliases (T., DV., u., N.),
        ''' and the report paths rewrite those aliases into plain column names.
        ''' </summary>
        Private CadenaFiltro As String
        ''' <summary>
        ''' Second filter on importe and cancelada, sent only to the worker query, never to the
        ''' stored procedures.
        ''' </summary>
        Private CadenaFiltro2 As String

        Private DTRecibos As DataTable
        Private rows() As DataRow
        ''' <summary>
        ''' Path of the report file taken from column txt30 of the selected receipt;
        ''' FiltraTrabajadores does nothing when it is blank, and both report paths check that the
        ''' file exists before loading it.
        ''' </summary>
        Private _RECIBO_ORIGINAL As String
        Private _RECIBO_COPIA As String
        ''' <summary>
        ''' Key of the company selected in cmbEmpresa, set only by FiltraPorEmpresa and passed to
        ''' every catalogue, period, worker and stored-procedure call.
        ''' </summary>
        Private FiltroEmpresa As String

        Private _Operacion_Origen As String
        ''' <summary>
        ''' Set by the caller before the form loads: Load reads it to choose payroll mode ("N") or
        ''' settlement mode (any other value), and the worker query and stored procedures receive it
        ''' trimmed.
        ''' </summary>
        Public Property Operacion_Origen() As String
            Get
                Return _Operacion_Origen
            End Get
            Set(ByVal Value As String)
                _Operacion_Origen = Value
            End Set
        End Property
        Private _tipreporte As String
        Private _CVE_RECIBO_ As String

        Private _INFO_RECIBO_ As String
        ''' <summary>
        ''' Default output folder for the PDFs: the user's Personal (Documents) folder, copied into
        ''' txtRuta by Load.
        ''' </summary>
        Private MiRuta As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)

        '*** VARIABLES PARA ENVIO DE CORREOS **************
        Private dtCUENTASEMAIL As DataTable
        ''' <summary>
        ''' SMTP settings filled by CargaConfigEmail from the first configuration row whose
        ''' SmtpServer is not empty; the port is kept as text and converted with CInt only when a
        ''' message is sent.
        ''' </summary>
        Private SmtpServer As String = ""
        Private SmtpPort As String = ""
        Private SmtpLogin As String = ""
        Private SmtpPass As String = ""
        Private SmtpSSL As Boolean
        Private AdminEmail As String = ""
        ''' <summary>
        ''' Recipient name and address of the worker being emailed, replaced for each worker, plus
        ''' the body and the subject shared by every message in one run.
        ''' </summary>
        Private _nombre As String
        Private _correo As String
        Private _Mensaje As String
        Private _Subject As String

        Public Sub New()
            MyBase.New()

            'El Diseñador de Windows Forms requiere esta llamada.
            InitializeComponent()

            'Agregar cualquier inicialización después de la llamada a InitializeComponent()

        End Sub

        ''' <summary>
        ''' Order matters here: the grid column styles are added first, the mode is chosen from
        ''' Operacion_Origen, the combos get default indexes, and only when both the receipt
        ''' catalogue and the company list have rows are the controls enabled, the company
        ''' catalogues loaded, and lContinua set to True.
        ''' </summary>
        Private Sub NR850019_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

            Call SetTableStyle1_()
            Call SetTableStyle2_()
            If Operacion_Origen = "N" Then
                _tipreporte = "NOMINA"
                Label4.Text = "RECIBOS DE NOMINA"
                pnlFiniquitos.Visible = False
            Else
                _tipreporte = "FINIQUITO"
                Label4.Text = "RECIBOS DE FINIQUITOS"
                pnlFiniquitos.Visible = True
            End If
            ' Setting SelectedIndex raises the change handlers, but lContinua is still False here,
            ' so none of them filters workers.
            cmbEstadoFin.SelectedIndex = 0
            cmbTipoRecibo.SelectedIndex = 0
            cmbPersonal.SelectedIndex = 0
            cmbNominaCancelada.SelectedIndex = 0
            cmbMostrarDatos.SelectedIndex = 0
            cmbModo.SelectedIndex = 0
            Label19.Visible = False
            pbarPDF.Visible = False
            txtRuta.Text = MiRuta.Trim


            'VERIFICO SI TENGO RECIBOS
            dtCATRECIBOS = ESPIRIT.CLS_CATALOGOS.GetCatalogoRecibos("*")
            If dtCATRECIBOS IsNot Nothing AndAlso dtCATRECIBOS.Rows.Count > 0 Then
                cmbCatRecibos.DataSource = dtCATRECIBOS
                cmbCatRecibos.DisplayMember = "txt29"
                cmbCatRecibos.ValueMember = "cve40"
                cmbCatRecibos.SelectedIndex = 0
                ' Companies are filtered by the user's login; binding DataSource and SelectedIndex
                ' raises cmbEmpresa's handler, which does nothing yet because lContinua is False,
                ' so FiltraPorEmpresa is called explicitly below.
                dtCOMPANIAS2 = ESPIRIT.CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
                If dtCOMPANIAS2 IsNot Nothing AndAlso dtCOMPANIAS2.Rows.Count > 0 Then
                    cmbEmpresa.Enabled = True
                    cmbEmpresa.DataSource = dtCOMPANIAS2
                    cmbEmpresa.DisplayMember = "nombre_compania"
                    cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                    cmbEmpresa.SelectedIndex = 0
                    Call habilitades(True)
                    Call FiltraPorEmpresa()
                    ' Set only after FiltraPorEmpresa has run once, so later changes to any
                    ' filtering combo refresh the worker lists.
                    lContinua = True
                Else
                    Call habilitades(False)
                End If
            Else
                ' With no receipts configured every input control is disabled and lContinua stays
                ' False, so no handler queries workers.
                Call habilitades(False)
                MessageBox.Show("No Existen Recibos Configurados.", "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Sub

        ''' <summary>
        ''' Enables or disables the filtering and selection controls together; cmbModo, txtRuta,
        ''' btnRuta and btnCancelar are not touched, so the user can still close the form when
        ''' loading fails.
        ''' </summary>
        Private Sub habilitades(ByVal Valor As Boolean)
            cmbEmpresa.Enabled = Valor
            cmbNomina.Enabled = Valor
            cmbPeriodos.Enabled = Valor
            dtpFechaPago.Enabled = Valor
            cmbPersonal.Enabled = Valor
            cmbAgrupacion.Enabled = Valor
            btnSeleccionar.Enabled = Valor
            cmbTipoRecibo.Enabled = Valor
            cmbTipoPago.Enabled = Valor
            cmbNominaCancelada.Enabled = Valor
            chkVerSaldos.Enabled = Valor
            chkValesEspecie.Enabled = Valor
            cmbMostrarDatos.Enabled = Valor
            txtClave.Enabled = Valor
            btnCargaTodos.Enabled = Valor
            btnCargaUno.Enabled = Valor
            btnQuitaUno.Enabled = Valor
            btnQuitaTodos.Enabled = Valor
            btnAceptar.Enabled = Valor
            cmbCatRecibos.Enabled = Valor
            lstconceptos.Enabled = Valor
        End Sub

        ''' <summary>
        ''' Mode index 0 shows one combined report on screen; any other index goes to
        ''' IndividualPorPDF, which itself checks for index 2 to add email sending.
        ''' </summary>
        Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
            If cmbModo.SelectedIndex = 0 Then  'GENERAL POR PANTALLA
                Call GeneralPorPantalla()
            Else
                Call IndividualPorPDF()
            End If

        End Sub

        Private Sub NR850019_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
            ' Enter moves focus to the next control as Tab would.
            If e.KeyCode = Keys.Enter Then ProcessTabKey(True)
        End Sub

        ''' <summary>
        ''' The grouping index order 0 to 7 (company, branch, department, cost centre, division,
        ''' position, worker type, supervisor) must match the cases in FiltraTrabajadores, because
        ''' there the same index chooses which column the checked keys are compared with.
        ''' </summary>
        Private Sub cmbAgrupacion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAgrupacion.SelectedIndexChanged

            ' Acts only when the event comes from the grouping combo itself.
            If sender Is cmbAgrupacion Then
                If cmbAgrupacion.SelectedIndex = 0 Then
                    Call infoLstconceptos2(lstconceptos, dtCOMPANIAS, "txt204", "cve153")
                ElseIf cmbAgrupacion.SelectedIndex = 1 Then
                    Call infoLstconceptos2(lstconceptos, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")
                ElseIf cmbAgrupacion.SelectedIndex = 2 Then
                    Call infoLstconceptos2(lstconceptos, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
                ElseIf cmbAgrupacion.SelectedIndex = 3 Then
                    Call infoLstconceptos2(lstconceptos, dtCENTROCOSTO, "txt1", "cve1")
                ElseIf cmbAgrupacion.SelectedIndex = 4 Then
                    Call infoLstconceptos2(lstconceptos, dtDIVISIONES, "DESCRIPCION", "CLAVE")
                ElseIf cmbAgrupacion.SelectedIndex = 5 Then
                    Call infoLstconceptos2(lstconceptos, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
                ElseIf cmbAgrupacion.SelectedIndex = 6 Then
                    Call infoLstconceptos2(lstconceptos, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")
                ElseIf cmbAgrupacion.SelectedIndex = 7 Then
                    Call infoLstconceptos2(lstconceptos, dtSUPERVISORES, "Nombre", "clave_trabajador")
                End If
                ' A freshly bound list starts with every item checked, so lSeleccionado is forced
                ' to True and the button offers to deselect.
                lSeleccionado = True
                btnSeleccionar.Text = "Selecionar Todas las Opciones"
                Dim I As Integer

                For I = 0 To lstconceptos.Items.Count - 1
                    lstconceptos.SetItemChecked(I, lSeleccionado)
                Next I
                If lSeleccionado Then
                    btnSeleccionar.Text = "Deselecionar Todas las Opciones"
                Else
                    btnSeleccionar.Text = "Selecionar Todas las Opciones"
                End If
                ' Worker filtering waits for lContinua so that the call from FiltraPorEmpresa
                ' during Load does not query before the periods are bound.
                If lContinua Then
                    Call FiltraTrabajadores()
                End If

            End If

        End Sub

        ''' <summary>
        ''' Flips lSeleccionado, applies it to every item, relabels the button and always refilters,
        ''' because the checked keys form the IN list of the worker filter.
        ''' </summary>
        Private Sub btnSeleccionar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionar.Click
            Dim I As Integer

            lSeleccionado = Not lSeleccionado
            For I = 0 To lstconceptos.Items.Count - 1
                lstconceptos.SetItemChecked(I, lSeleccionado)
            Next I
            If lSeleccionado Then
                btnSeleccionar.Text = "Deselecionar Todas las Opciones"
            Else
                btnSeleccionar.Text = "Selecionar Todas las Opciones"
            End If

            Call FiltraTrabajadores()
        End Sub

        ''' <summary>
        ''' Writes a hint in the status bar for the control that got focus.
        ''' </summary>
        Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccionar.GotFocus, cmbAgrupacion.GotFocus, lstconceptos.GotFocus, cmbTipoPago.GotFocus, btnAceptar.GotFocus
            Dim cadena As String
            If sender Is cmbAgrupacion Then
                sbpMensaje.Text = "Seleccione una Opción"
            ElseIf sender Is lstconceptos Then
                sbpMensaje.Text = "Seleccione una o varias Opciones"
            ElseIf sender Is btnSeleccionar Then
                sbpMensaje.Text = "Seleccionar o Deseleccionar todas las opciones"
            ElseIf sender Is cmbTipoPago Then
                sbpMensaje.Text = "Seleccione el Tipo de Pago a Consultar"

            ElseIf sender Is btnAceptar Then
                cadena = cadenaAyuda("", "", "(", ")", 1)
                sbpMensaje.Text = ""
            End If

        End Sub

        ''' <summary>
        ''' Returns False and moves focus to btnSeleccionar when no item is checked; opcion 0 shows
        ''' the message used by both report paths, any other value the message for the employee
        ''' help.
        ''' </summary>
        Private Function validaCampos_(ByVal opcion As Integer) As Boolean

            If lstconceptos.CheckedItems.Count <= 0 Then
                btnSeleccionar.Focus()
                If opcion = 0 Then
                    MessageBox.Show("Seleccione Concepto(s) a consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Else
                    MessageBox.Show("Necesita seleccionar un Concepto(s) para la ayuda de Empleados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Return False
            Else
                Return True
            End If

        End Function

#Region "DataGrid1"
        ''' <summary>
        ''' Builds the SELECT by concatenating the given column and table names, aliasing them Clave
        ''' and Descripcion so the checklist can bind by those names; the arguments must be valid
        ''' SQL identifiers.
        ''' </summary>
        Public Function infoLstconceptos(ByVal clave As String, ByVal descripcion As String, ByVal tabla As String)

            dt = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable( _
                                "select " & clave & " as Clave, " & descripcion & " as Descripcion from " & tabla, gCONFIG.CONN_STRING_BOOK)

            lstconceptos.DataSource = dt
            lstconceptos.DisplayMember = "Descripcion"
            lstconceptos.ValueMember = "Clave"

        End Function

        ''' <summary>
        ''' Binds any table to the given checklist; display and value must name columns of that
        ''' table. The dt parameter hides the field of the same name, so the field is not changed.
        ''' </summary>
        Public Function infoLstconceptos2(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)

            clb.DataSource = dt
            clb.DisplayMember = display
            clb.ValueMember = value

        End Function

        ''' <summary>
        ''' Produces "campo in (...) And " from the checked items. Each item is selected in turn to
        ''' read its SelectedValue, which moves the list selection as a side effect. Example: campo
        ''' "X", charini "(", charfin ")" and checked keys A and B give "X in ('A','B') And ", the
        ''' Mid call removing the trailing comma after 'B'.
        ''' </summary>
        Public Function armaCadenaSQL(ByVal campo As String, ByVal charini As String, ByVal charfin As String) As String
            Dim Strcond As String = campo & " in " & charini
            Dim conceptos As CheckedListBox.CheckedItemCollection = lstconceptos.CheckedItems
            Dim i As Integer
            For i = 0 To conceptos.Count - 1
                lstconceptos.SelectedItem = conceptos(i)
                Strcond = Strcond & "'" & lstconceptos.SelectedValue.ToString.Trim & "',"
            Next
            Strcond = Mid(Strcond, 1, Len(Strcond) - 1)
            Strcond = Strcond & charfin & " And "
            Return Strcond
        End Function

        ''' <summary>
        ''' Maps grouping indexes 0 to 5 to a dbENC77 column; with opcion 1 that column is used,
        ''' otherwise CAMPO, which is empty in each branch. The last five characters, the " And "
        ''' added by armaCadenaSQL, are cut off. Example: index 1 with key S1 checked gives
        ''' "dbENC77.cve111 in ('S1')".
        ''' </summary>
        Public Function cadenaAyuda(ByVal char1 As String, ByVal char2 As String, ByVal char3 As String, ByVal char4 As String, ByVal opcion As Integer) As String
            Dim strcond As String
            Dim expresion As String
            Dim CAMPO As String
            If cmbAgrupacion.SelectedIndex = 0 Then
                expresion = "dbENC77.cve340"
                CAMPO = ""
            ElseIf cmbAgrupacion.SelectedIndex = 1 Then
                expresion = "dbENC77.cve111"
                CAMPO = ""
            ElseIf cmbAgrupacion.SelectedIndex = 2 Then
                expresion = "dbENC77.cve109"
                CAMPO = ""
            ElseIf cmbAgrupacion.SelectedIndex = 3 Then
                expresion = "dbENC77.cve342"
                CAMPO = ""
            ElseIf cmbAgrupacion.SelectedIndex = 4 Then
                expresion = "dbENC77.cve110"
                CAMPO = ""
            ElseIf cmbAgrupacion.SelectedIndex = 5 Then
                expresion = "dbENC77.cve329"
                CAMPO = ""
            End If

            If opcion = 1 Then
                strcond = armaCadenaSQL(char1 & expresion & char2, char3, char4)
            Else
                strcond = armaCadenaSQL(char1 & CAMPO & char2, char3, char4)
            End If

            strcond = Mid(strcond, 1, Len(strcond) - 5)
            Return strcond

        End Function

#End Region

        ''' <summary>
        ''' A new company means new catalogues, payroll types and periods, so everything is reloaded
        ''' once Load has finished.
        ''' </summary>
        Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
            If lContinua Then
                Call FiltraPorEmpresa()
            End If
        End Sub

        ''' <summary>
        ''' The date range is passed both to the worker query and to
        ''' sp_rpt_ReciboCreaDatosGeneralesP1_, so leaving either picker refreshes the worker lists.
        ''' </summary>
        Private Sub dtpdel_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles dtpdel.LostFocus, dtpAl.LostFocus
            If lContinua Then
                Call FiltraTrabajadores()
            End If
        End Sub

        Private Sub cmbEstadoFin_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEstadoFin.SelectedIndexChanged
            If lContinua Then
                Call FiltraTrabajadores()
            End If
        End Sub

        ''' <summary>
        ''' Periods must be reloaded first because both FiltraTrabajadores and SelFechaPago read
        ''' cmbPeriodos.Text as the period key.
        ''' </summary>
        Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
            If lContinua Then
                Call FiltraPeriodos()
                Call FiltraTrabajadores()
                Call SelFechaPago()
            End If
        End Sub

        ''' <summary>
        ''' A new period changes both the workers found and the pay date shown.
        ''' </summary>
        Private Sub cmbPeriodos_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPeriodos.SelectedIndexChanged
            If lContinua Then
                Call FiltraTrabajadores()
                Call SelFechaPago()
            End If
        End Sub

        Private Sub cmbTipoPago_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTipoPago.SelectedIndexChanged
            If lContinua Then
                Call FiltraTrabajadores()
            End If
        End Sub

        Private Sub cmbTipoRecibo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTipoRecibo.SelectedIndexChanged
            If lContinua Then
                Call FiltraTrabajadores()
            End If
        End Sub

        Private Sub cmbPersonal_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPersonal.SelectedIndexChanged
            If lContinua Then
                Call FiltraTrabajadores()
            End If
        End Sub

        Private Sub cmbNominaCancelada_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNominaCancelada.SelectedIndexChanged
            If lContinua Then
                Call FiltraTrabajadores()
            End If
        End Sub

        ''' <summary>
        ''' Not gated by lContinua; the checklist is disabled when Load finds no data, so it cannot
        ''' take or lose focus in that case.
        ''' </summary>
        Private Sub lstconceptos_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstconceptos.LostFocus
            Call FiltraTrabajadores()
        End Sub

        '********************* FUNCIONES *************************

        Private Sub FiltraPeriodos()
            ' Periods of the selected payroll type for the current company; no ValueMember is set,
            ' so later code uses cmbPeriodos.Text, the CLAVE_PERIODO shown, as the period key.
            dtPERIODOS = CLS_PERIODO.GetPeriodosByTipoNominaEmpresa(cmbNomina.SelectedValue, FiltroEmpresa.Trim)
            cmbPeriodos.DataSource = dtPERIODOS
            cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
            ' Selecting index 0 raises cmbPeriodos' handler, which refilters only when lContinua
            ' is already True.
            cmbPeriodos.SelectedIndex = 0
        End Sub

        ''' <summary>
        ''' Rebuilds both worker grids from the current choices. Both grids are cleared and the
        ''' count reset first, so when no report path is configured they stay empty.
        ''' </summary>
        Private Sub FiltraTrabajadores()
            Dim DTEMPLEADOS As DataTable = Nothing
            Dim DTCARGADOS As DataTable = Nothing

            dtgTrab1.DataSource = DTEMPLEADOS
            dtgTrab2.DataSource = DTCARGADOS
            Label3.Text = "Empleados: " & 0
            btnAceptar.Enabled = True

            ' Reloads the selected receipt's report path, key and information type; these decide
            ' whether the filter runs at all and which information type the query receives.
            Call TomaValoresCatalogoRecibos()

            ' Only a receipt with a configured report path gets a worker list.
            If _RECIBO_ORIGINAL.Trim <> "" Then

                Dim CadenaInf As String
                ' Chooses the column the checked keys are compared with; the aliases T, DV, u and
                ' N belong to the worker query, and the report paths replace most of them by name,
                ' so changes here must be repeated in their Replace calls.
                If cmbAgrupacion.SelectedIndex = 0 Then
                    CadenaInf = "T.cve340"
                ElseIf cmbAgrupacion.SelectedIndex = 1 Then
                    CadenaInf = "T.cve111"
                ElseIf cmbAgrupacion.SelectedIndex = 2 Then
                    CadenaInf = "T.cve109"
                ElseIf cmbAgrupacion.SelectedIndex = 3 Then
                    CadenaInf = "T.cve342"
                ElseIf cmbAgrupacion.SelectedIndex = 4 Then
                    CadenaInf = "DV.CLAVE"
                ElseIf cmbAgrupacion.SelectedIndex = 5 Then
                    CadenaInf = "T.cve110"
                ElseIf cmbAgrupacion.SelectedIndex = 6 Then
                    CadenaInf = "T.cve329"
                ElseIf cmbAgrupacion.SelectedIndex = 7 Then
                    CadenaInf = "u.clave_jefe"
                End If

                Dim Cadena As String = ""
                Dim itemC As Object
                Dim itemT As Object
                Dim conceptos As CheckedListBox.CheckedItemCollection = lstconceptos.CheckedItems
                Dim valor As String
                Dim empleados As String
                Dim i As Integer
                ' Example: grouping index 1 with keys S01 and S02 checked gives "(T.cve111 in
                ' ('S01','S02'))"; with nothing checked the list holds a single empty string.
                If conceptos.Count > 0 Then
                    CadenaFiltro = "(" & CadenaInf & " in ("
                    For i = 0 To conceptos.Count - 1
                        lstconceptos.SelectedItem = conceptos(i)
                        valor = lstconceptos.SelectedValue.ToString.Trim
                        CadenaFiltro = CadenaFiltro & "'" & valor & "'"
                        If i < (conceptos.Count - 1) Then
                            CadenaFiltro = CadenaFiltro & ","
                        End If
                    Next
                    CadenaFiltro = CadenaFiltro & "))"
                Else
                    CadenaFiltro = "(" & CadenaInf & " in (''))"
                End If

                If cmbTipoPago.SelectedIndex = 0 Then
                    CadenaFiltro = CadenaFiltro & " AND (N.cve118 <> 'TODOS')"
                Else
                    CadenaFiltro = CadenaFiltro & " AND (N.cve118 = '" & cmbTipoPago.Text.Trim & "')"
                End If

                ' The personal flag applies only to payroll receipts: index 0 keeps T.cve343 =
                ' 'SI', index 1 keeps 'NO', index 2 adds nothing.
                If Operacion_Origen = "N" Then
                    If cmbPersonal.SelectedIndex = 0 Then
                        CadenaFiltro = CadenaFiltro & " AND (T.cve343 = 'SI') "
                    ElseIf cmbPersonal.SelectedIndex = 1 Then
                        CadenaFiltro = CadenaFiltro & " AND (T.cve343 = 'NO') "
                    ElseIf cmbPersonal.SelectedIndex = 2 Then
                        CadenaFiltro = CadenaFiltro & " "
                    End If
                End If

                ' Saved here, before the amount and cancellation part is built, so the report
                ' paths receive only the grouping, pay-type and personal conditions.
                CadenaFiltroOriginal = CadenaFiltro


                ' Amount filter by receipt type: index 0 matches every non-null importe, 1
                ' positive, 2 zero and 3 negative net amounts.
                If cmbTipoRecibo.SelectedIndex = 0 Then 'Todos
                    CadenaFiltro2 = " ((importe <> 0) or (importe = 0))"
                ElseIf cmbTipoRecibo.SelectedIndex = 1 Then 'Netos a Pagar
                    CadenaFiltro2 = " (importe > 0) "
                ElseIf cmbTipoRecibo.SelectedIndex = 2 Then 'En cero
                    CadenaFiltro2 = " (importe = 0) "
                ElseIf cmbTipoRecibo.SelectedIndex = 3 Then 'Negativos
                    CadenaFiltro2 = " (importe < 0) "
                End If

                ' Index 0 keeps uncancelled payroll, index 1 cancelled; any other index adds no
                ' condition.
                If cmbNominaCancelada.SelectedIndex = 0 Then
                    CadenaFiltro2 = CadenaFiltro2 & " and (cancelada = 'NO') "
                ElseIf cmbNominaCancelada.SelectedIndex = 1 Then
                    CadenaFiltro2 = CadenaFiltro2 & " and (cancelada = 'SI') "
                End If


                ' Besides both filter strings, the query receives the period, the origin, the
                ' end-status index, the date range, the company, the payroll type and the
                ' information letter.
                DTCARGADOS = CLS_CATALOGOS.GetTrabajadoresByPeriodoCatRec(cmbPeriodos.Text.Trim, CadenaFiltro, CadenaFiltro2, Operacion_Origen.Trim,
                                                                          cmbEstadoFin.SelectedIndex, dtpdel.Value, dtpAl.Value, FiltroEmpresa.Trim,
                                                                          cmbNomina.SelectedValue, _INFO_RECIBO_.Trim)


                ' Sorting by worker key fixes the grid order; AllowNew False stops the grid from
                ' offering a blank new row.
                DTCARGADOS.DefaultView.Sort = "CLAVE_TRABAJADOR"
                DTCARGADOS.DefaultView.AllowNew = False

                ' Clone copies only the columns, so the left grid starts empty and every worker
                ' found starts on the right grid, the one the report paths read.
                DTEMPLEADOS = DTCARGADOS.Clone
                DTEMPLEADOS.DefaultView.Sort = "CLAVE_TRABAJADOR"
                DTEMPLEADOS.DefaultView.AllowNew = False

                dtgTrab1.DataSource = DTEMPLEADOS
                dtgTrab2.DataSource = DTCARGADOS
                ' The count always shows the right-hand grid, the workers that will get receipts.
                Label3.Text = "Empleados: " & DTCARGADOS.Rows.Count

                If DTCARGADOS IsNot Nothing AndAlso DTCARGADOS.Rows.Count > 0 Then
                    btnAceptar.Enabled = True
                End If

                ' Only payroll mode checks for pending calculations; it can disable btnAceptar
                ' again after the lines above enabled it.
                If Operacion_Origen = "N" Then
                    Call ValidaCalculo()
                End If

            End If
        End Sub

        ''' <summary>
        ''' Expects the designer to have created table style 0 on the left grid; adds a single
        ''' read-only worker-key column, so other columns of the bound table are not shown.
        ''' </summary>
        Private Sub SetTableStyle1_()

            Try

                Dim ts As DataGridTableStyle = CType(dtgTrab1.TableStyles(0), DataGridTableStyle)
                Dim TextCol As DataGridTextBoxColumn
                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "CLAVE_TRABAJADOR"
                TextCol.HeaderText = "Trabajador"
                TextCol.Alignment = HorizontalAlignment.Left
                TextCol.Width = 92
                TextCol.NullText = ""
                ts.GridColumnStyles.Add(TextCol)

                ts.ReadOnly = True
                ts.RowHeadersVisible = False

            Catch ex As Exception

                MessageBox.Show("SetTableStyle1_ : " & ex.Message)

            End Try

        End Sub

        ''' <summary>
        ''' Same single worker-key column for the right grid; both grids must keep the same mapping
        ''' because rows move between them.
        ''' </summary>
        Private Sub SetTableStyle2_()
            Try

                Dim ts As DataGridTableStyle = CType(dtgTrab2.TableStyles(0), DataGridTableStyle)
                Dim TextCol As DataGridTextBoxColumn
                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "CLAVE_TRABAJADOR"
                TextCol.HeaderText = "Trabajador"
                TextCol.Alignment = HorizontalAlignment.Left
                TextCol.Width = 92
                TextCol.NullText = ""
                ts.GridColumnStyles.Add(TextCol)

                ts.ReadOnly = True
                ts.RowHeadersVisible = False

            Catch ex As Exception

                MessageBox.Show("SetTableStyle2_ : " & ex.Message)

            End Try
        End Sub

        ''' <summary>
        ''' Moves the current row of the left grid to the right one. ImportRow copies the row while
        ''' it is still attached; Remove then drops it from the left. Clearing RowFilter and
        ''' txtClave removes the prefix search so the whole left list shows again.
        ''' </summary>
        Private Sub btnCargaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaUno.Click
            Try

                Dim dtEmp1 As DataTable = dtgTrab1.DataSource
                Dim dtEmp2 As DataTable = dtgTrab2.DataSource


                If (dtEmp1 IsNot Nothing) AndAlso (dtEmp1.Rows.Count > 0) Then

                    Dim bindMgr1 As BindingManagerBase = dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                    Dim row As DataRow = CType(bindMgr1.Current, DataRowView).Row
                    dtEmp2.ImportRow(row)
                    dtEmp1.Rows.Remove(row)
                    dtEmp1.DefaultView.RowFilter = ""

                End If

                txtClave.Text = ""
                Label3.Text = "Empleados: " & dtEmp2.Rows.Count

            Catch exp As Exception
                MessageBox.Show("btnCargaUno_Click : " & exp.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Moves the current row of the right grid back to the left; the left prefix filter is left
        ''' as it is.
        ''' </summary>
        Private Sub btnQuitaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaUno.Click
            Try

                Dim dtEmp1 As DataTable = dtgTrab1.DataSource
                Dim dtEmp2 As DataTable = dtgTrab2.DataSource

                If (dtEmp2 IsNot Nothing) AndAlso (dtEmp2.Rows.Count > 0) Then

                    Dim bindMgr2 As BindingManagerBase = dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                    Dim row As DataRow = CType(bindMgr2.Current, DataRowView).Row
                    dtEmp1.ImportRow(row)
                    dtEmp2.Rows.Remove(row)

                End If

                Label3.Text = "Empleados: " & dtEmp2.Rows.Count

            Catch exp As Exception
                MessageBox.Show("btnQuitaUno_Click : " & exp.Message)
            End Try
        End Sub

        ''' <summary>
        ''' The For bound is read once, so with three rows the loop runs three times, each pass
        ''' moving whatever row is current in the right grid, which empties it.
        ''' </summary>
        Private Sub btnQuitaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaTodos.Click
            Try

                Dim dtEmp1 As DataTable = dtgTrab1.DataSource
                Dim dtEmp2 As DataTable = dtgTrab2.DataSource

                Dim i As Integer
                For i = 1 To dtEmp2.Rows.Count
                    If (dtEmp2 IsNot Nothing) AndAlso (dtEmp2.Rows.Count > 0) Then
                        Dim bindMgr2 As BindingManagerBase = dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                        Dim row As DataRow = CType(bindMgr2.Current, DataRowView).Row
                        dtEmp1.ImportRow(row)
                        dtEmp2.Rows.Remove(row)
                    End If
                Next

                Label3.Text = "Empleados: " & dtEmp2.Rows.Count

            Catch exp As Exception
                MessageBox.Show("btnQuitaTodos_Click : " & exp.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Runs once per row counted at the start, each pass moving the current left row; RowFilter
        ''' is cleared every pass so the next current row comes from the whole table.
        ''' </summary>
        Private Sub btnCargaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaTodos.Click
            Try

                Dim dtEmp1 As DataTable = dtgTrab1.DataSource

                Dim dtEmp2 As DataTable = dtgTrab2.DataSource
                Dim row As DataRow
                Dim bindMgr1 As BindingManagerBase
                Dim i As Integer

                For i = 1 To dtEmp1.Rows.Count
                    If (dtEmp1 IsNot Nothing) AndAlso (dtEmp1.Rows.Count > 0) Then

                        bindMgr1 = dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                        row = CType(bindMgr1.Current, DataRowView).Row
                        dtEmp2.ImportRow(row)
                        dtEmp1.Rows.Remove(row)
                        dtEmp1.DefaultView.RowFilter = ""

                    End If
                Next

                Label3.Text = "Empleados: " & dtEmp2.Rows.Count

            Catch exp As Exception
                MessageBox.Show("btnCargaUno_Click : " & exp.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Filters the left grid to keys that start with the typed text, for example "12" gives
        ''' "CLAVE_TRABAJADOR like '12%'", and selects the first match so btnCargaUno moves it. The
        ''' text is inserted as typed, so a quote makes the expression invalid and the catch shows
        ''' the error.
        ''' </summary>
        Private Sub txtClave_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
            Try

                Dim dtEmp As DataTable = dtgTrab1.DataSource
                dtEmp.DefaultView.RowFilter = "CLAVE_TRABAJADOR like '" & txtClave.Text & "%'"
                Dim cnt As Integer = dtEmp.DefaultView.Count
                If cnt > 0 Then dtgTrab1.Select(0)

            Catch exp As Exception
                MessageBox.Show("txtClave_TextChanged : " & exp.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Reads the pay date of the selected company, payroll type and period by joining header
        ''' and detail on NUM_DOC, with parameters instead of concatenated values.
        ''' </summary>
        Private Sub SelFechaPago()
            Dim sqlStr As String = "SELECT D.FECHA_PAGO FROM dbENC46 E INNER JOIN dbDET46 D ON E.NUM_DOC = D.NUM_DOC WHERE " & _
                              "(E.CLAVE_EMPRESA = @CLAVE_EMPRESA) AND (E.cve63 = @CLAVE_NOMINA) AND (D.cve64 = @CLAVE_PERIODO)"

            Using conn As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_BOOK)
                Using cmd As New SqlClient.SqlCommand(sqlStr, conn)
                    cmd.Parameters.AddWithValue("@CLAVE_EMPRESA", FiltroEmpresa.Trim)
                    cmd.Parameters.AddWithValue("@CLAVE_NOMINA", cmbNomina.SelectedValue.ToString)
                    cmd.Parameters.AddWithValue("@CLAVE_PERIODO", cmbPeriodos.Text.Trim)
                    dt = New DataTable
                    Using adaptador As New SqlClient.SqlDataAdapter(cmd)
                        adaptador.Fill(dt)
                    End Using
                End Using
            End Using

            ' Takes the first matching row; with no row, reading Rows(0) raises an exception to
            ' the caller.
            dtpFechaPago.Value = CDate(dt.Rows(0).Item("FECHA_PAGO"))

        End Sub

        ''' <summary>
        ''' A False result from the pending-calculation check disables btnAceptar and tells the user
        ''' to run a general or individual calculation first; True re-enables it.
        ''' </summary>
        Private Sub ValidaCalculo()
            Dim Valor As Boolean = CLS_CATALOGOS.GetCalculoPendienteByPeriodo(cmbNomina.SelectedValue, cmbPeriodos.Text.Trim, FiltroEmpresa.Trim)
            If Valor = False Then
                btnAceptar.Enabled = False
                MessageBox.Show("En este periodo existen conceptos sin calcular" & vbCrLf & "debe realizar un calculo general o individual", "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                btnAceptar.Enabled = True
            End If

        End Sub

        Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
            ' Disposing the form closes it.
            Me.Dispose(True)
        End Sub

        ''' <summary>
        ''' Clears the three receipt values first, so a receipt without a report path leaves them
        ''' empty, which FiltraTrabajadores reads as "no report".
        ''' </summary>
        Private Sub TomaValoresCatalogoRecibos()
            _RECIBO_ORIGINAL = ""
            _CVE_RECIBO_ = ""
            _INFO_RECIBO_ = ""

            DTRecibos = ESPIRIT.CLS_CATALOGOS.GetCatalogoRecibos(cmbCatRecibos.SelectedValue)
            ' Only rows with a non-empty txt30 count and the first one wins; a txt30 made only of
            ' spaces passes this Select but is empty after Trim, which is the case the inner check
            ' below reports.
            rows = DTRecibos.Select("txt30 <> ''")
            If rows.Length > 0 Then
                _RECIBO_ORIGINAL = Trim(rows(0).Item("txt30"))
                _CVE_RECIBO_ = Trim(rows(0).Item("cve40"))
                _INFO_RECIBO_ = Trim(rows(0).Item("INFORMACION"))
                ' Catalogue codes 0, 1 and 2 become the letters N, P and S expected downstream.
                If _INFO_RECIBO_ = "0" Then
                    _INFO_RECIBO_ = "N"
                ElseIf _INFO_RECIBO_ = "1" Then
                    _INFO_RECIBO_ = "P"
                ElseIf _INFO_RECIBO_ = "2" Then
                    _INFO_RECIBO_ = "S"
                End If
                If _RECIBO_ORIGINAL.Trim = "" Then
                    MessageBox.Show("No existe ruta de recibo configurado", "Recibos", MessageBoxButtons.OK, MessageBoxIcon.Warning)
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
        ''' Reloads everything that depends on the company in the order the later calls need:
        ''' catalogues, payroll types, pay types, grouping, checklist, then periods, workers and pay
        ''' date.
        ''' </summary>
        Private Sub FiltraPorEmpresa()
            FiltroEmpresa = cmbEmpresa.SelectedValue
            dtCOMPANIAS = CLS_CATALOGOS.GetCatEmpresas(FiltroEmpresa.Trim)
            dtSUCURSALES = ESPIRIT.CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
            dtDEPARTAMENTOS = ESPIRIT.CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)
            dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim, "")
            dtPUESTO = ESPIRIT.CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)
            dtTIPOTRABAJADOR = ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
            dtDIVISIONES = CLS_CATALOGOS.GetCatDivisiones(FiltroEmpresa.Trim, "")
            dtSUPERVISORES = ESPIRIT.CLS_CATALOGOS.GetRelojSupervisores(FiltroEmpresa)

            ' Binding payroll types and setting index 0 raises cmbNomina's handler, which also
            ' reloads periods when lContinua is True, so after Load a company change can run the
            ' period and worker refresh more than once.
            cmbNomina.DataSource = ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login, FiltroEmpresa)
            cmbNomina.DisplayMember = "descripcion"
            cmbNomina.ValueMember = "CLAVE_NOMINA"
            cmbNomina.SelectedIndex = 0

            ' Pay types bind descripcion as both value and text; FiltraTrabajadores compares
            ' N.cve118 with that text.
            cmbTipoPago.DataSource = CLS_CATALOGOS.GetCatalogoTiposPago2()

            cmbTipoPago.DisplayMember = "descripcion"
            cmbTipoPago.ValueMember = "descripcion"

            cmbAgrupacion.SelectedIndex = 0

            cmbTipoPago.SelectedIndex = 0

            ' Bound explicitly because setting cmbAgrupacion to 0 raises no event when it is
            ' already 0, and the company list must be replaced with the new company's data; every
            ' item starts checked.
            infoLstconceptos2(lstconceptos, dtCOMPANIAS, "txt204", "cve153")
            lSeleccionado = True
            Dim I As Integer
            For I = 0 To lstconceptos.Items.Count - 1
                lstconceptos.SetItemChecked(I, lSeleccionado)
            Next I
            If lSeleccionado Then
                btnSeleccionar.Text = "Deselecionar Todas las Opciones"
            Else
                btnSeleccionar.Text = "Selecionar Todas las Opciones"
            End If

            Call FiltraPeriodos()
            Call FiltraTrabajadores()
            Call SelFechaPago()
        End Sub

        ''' <summary>
        ''' Opens the folder dialog at the current path and keeps the chosen folder after mod_path_,
        ''' cut to 255 characters.
        ''' </summary>
        Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRuta.Click
            Folder1.SelectedPath = txtRuta.Text.Trim
            If Folder1.ShowDialog = Windows.Forms.DialogResult.OK Then
                txtRuta.Text = Mid(mod_path_(Folder1.SelectedPath), 1, 255)
            End If
        End Sub

        ''' <summary>
        ''' Another receipt can have a different report path and information type, so the workers
        ''' are reloaded.
        ''' </summary>
        Private Sub cmbCatRecibos_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCatRecibos.SelectedIndexChanged
            If lContinua Then
                Call FiltraTrabajadores()
            End If
        End Sub

        ''' <summary>
        ''' Shows one combined report for every worker in the right grid, after filling the
        ''' per-login worker list and preparing the report data through the two stored procedures.
        ''' </summary>
        Private Sub GeneralPorPantalla()
            Dim objREPORT As ReportDocument
            Dim rptVisor As CR_VISOR

            Dim CadenaConexion As String
            Dim conn1 As SqlClient.SqlConnection
            Dim cmd1 As SqlClient.SqlCommand
            Dim filasafectadas As Integer
            Dim CadenIF As String
            Dim CadenaTabla As String
            Dim CadenaCondicion As String

            Dim CampoAgrupacion As String
            Dim VERSaldos As String
            Dim VALESESPECIE As String
            Dim CampoClave As String
            Dim NomCampos As String
            Dim NomCampos2 As String
            Dim Tabla As DataTable
            Dim Col As Integer
            Dim NomCampo As String
            Dim Columna As Integer
            Dim StTabla As String

            Dim ValTabla As String
            Dim Clave_Trabajador As String
            Dim row As DataRow
            Dim Valor As String
            Dim Fecha_Nomina As Date
            Dim Fecha_PagoDel As String
            Dim Fecha_PagoHast As String
            Dim Fecha_Calculo As String
            Dim LUGAR As String

            Dim CampoCve_trabajador As String = ""
            Dim FILTRO As String = ""
            Dim TIPO_FILTRO As String = ""
            Dim TIPO_CATALOGO As String = ""
            Dim TIPO_NOMINA As String = ""
            Dim userincrypt As String
            Dim ProgramaEncript As String
            Dim userincrypt2 As String

            Dim NominaCalculada_txt As String
            Dim _CLAVE_COMPANIA As String
            Dim VERIMPORTES As Integer
            Dim FILTRORT As String = ""
            Dim VEREMPSUC As String
            Dim NO_DESGLOSE As Boolean


            Dim NOMINACAN = "NOMINACAN"


            Dim _CLAVE_PUESTO As String
            Dim _CLAVE_DEPARTAMENTO As String
            Dim _CLAVE_CENTRO As String
            Dim _CLAVE_DIVISION As String
            Dim _CLAVE_SUPERVISOR As String
            Dim _CLAVE_FACTOR As String

            Try
                If validaCampos_(0) = True Then

                    ' The grouping name and the two flags S or N are sent to the stored procedure;
                    ' the grouping name also becomes a report parameter.
                    CampoAgrupacion = cmbAgrupacion.Text.Trim
                    VERSaldos = IIf(chkVerSaldos.Checked, "S", "N")
                    VALESESPECIE = IIf(chkValesEspecie.Checked, "S", "N")

                    btnAceptar.Enabled = False
                    btnCancelar.Enabled = False
                    Dim ultimo As Integer

                    ' Starts again from the saved filter each time, because the rewrite below
                    ' changes CadenaFiltro.
                    CadenaFiltro = CadenaFiltroOriginal

                    ' Replaces query aliases by column names. T.cve342 and T.cve110 have no
                    ' Replace, so they pass through unchanged.
                    CadenaFiltro = CadenaFiltro.Replace("T.cve340", "CLAVE_COMPANIA")
                    CadenaFiltro = CadenaFiltro.Replace("T.cve111", "CLAVE_SUCURSAL")
                    CadenaFiltro = CadenaFiltro.Replace("T.cve329", "CLAVE_FACTOR")
                    CadenaFiltro = CadenaFiltro.Replace("T.cve109", "CLAVE_DEPTO")
                    CadenaFiltro = CadenaFiltro.Replace("DV.CLAVE", "CLAVE_DIVISION")
                    CadenaFiltro = CadenaFiltro.Replace("u.clave_jefe", "CLAVE_SUPERVISOR")
                    CadenaFiltro = CadenaFiltro.Replace("N.cve118", "/")
                    CadenaFiltro = Mid(CadenaFiltro, 1, (InStr(CadenaFiltro, "/") - 6))


                    'Respaldo los que voy a tomar en cuenta para los recibos a generar con el Store Procedure sp_rpt_ReciboCreaDatosGeneralesP0_****

                    conn1 = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                    ' The worker list uses the system connection string, not the one used for
                    ' catalogue queries.
                    conn1.Open()
                    cmd1 = New SqlClient.SqlCommand()
                    cmd1.Connection = conn1
                    ' CommandTimeout is in seconds.
                    cmd1.CommandTimeout = 30000
                    cmd1.CommandType = CommandType.StoredProcedure
                    cmd1.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
                    ' Operation "C" with an empty worker key runs first for the current login;
                    ' then each worker in the right grid is sent with operation "I".
                    cmd1.Parameters.Add("@operacion", "C")
                    cmd1.Parameters.Add("@clave_trabajador", "")
                    cmd1.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
                    filasafectadas = cmd1.ExecuteNonQuery()
                    ' Parameters are cleared after every call so the same command can be reused
                    ' with a fresh list.
                    cmd1.Parameters.Clear()

                    For Each row In CType(dtgTrab2.DataSource, DataTable).Rows

                        Clave_Trabajador = row("CLAVE_TRABAJADOR")

                        cmd1.CommandType = CommandType.StoredProcedure
                        cmd1.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
                        cmd1.Parameters.Add("@operacion", "I")
                        cmd1.Parameters.Add("@clave_trabajador", Clave_Trabajador)
                        cmd1.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
                        filasafectadas = cmd1.ExecuteNonQuery()
                        cmd1.Parameters.Clear()


                    Next

                    conn1.Close()
                    cmd1.Dispose()
                    conn1.Dispose()

                    ' Payroll type key taken from cmbNomina's ValueMember.
                    NominaCalculada_txt = cmbNomina.SelectedValue

                    'Llama a la tabla temporal creada con el valor de periodo
                    conn1 = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                    ' Prepares the report data for the period from the worker list just filled,
                    ' passing every option from the form; @NOMINACAN, @FORMATO and @CVEGRUPO are
                    ' fixed values.
                    conn1.Open()
                    cmd1 = New SqlClient.SqlCommand()
                    cmd1.Connection = conn1
                    cmd1.CommandTimeout = 30000
                    cmd1.CommandType = CommandType.StoredProcedure
                    cmd1.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP1_"
                    cmd1.Parameters.Add("@periodo", cmbPeriodos.Text.Trim)
                    cmd1.Parameters.Add("@TIPREPORTE", _tipreporte.Trim)
                    cmd1.Parameters.Add("@FECHAPAGO", dtpFechaPago.Value)
                    cmd1.Parameters.Add("@NOMINACAN", "* NOMINA CALCULADA *")
                    cmd1.Parameters.Add("@VERSALDOS", VERSaldos.Trim)
                    cmd1.Parameters.Add("@VALESESPECIE", VALESESPECIE.Trim)
                    cmd1.Parameters.Add("@AGRUPACION", CampoAgrupacion.Trim)
                    cmd1.Parameters.Add("@FORMATO", "R")
                    cmd1.Parameters.Add("@OPERACION_ORIGEN", Operacion_Origen.Trim)

                    cmd1.Parameters.Add("@FIN_ACTIVO", cmbEstadoFin.SelectedIndex)
                    cmd1.Parameters.Add("@FECHA_I", dtpdel.Value)
                    cmd1.Parameters.Add("@FECHA_F", dtpAl.Value)
                    cmd1.Parameters.Add("@VEREMPSUC", cmbMostrarDatos.SelectedIndex.ToString)

                    cmd1.Parameters.Add("@FILTRORT", CadenaFiltro.Trim)
                    cmd1.Parameters.Add("@CVEEMPRESA", FiltroEmpresa.Trim)
                    cmd1.Parameters.Add("@VERIMPORTES", cmbTipoRecibo.SelectedIndex)
                    cmd1.Parameters.Add("@TIPONOMINA", NominaCalculada_txt.Trim)
                    cmd1.Parameters.Add("@TIPOINFORMACION", _INFO_RECIBO_.Trim)
                    cmd1.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
                    cmd1.Parameters.Add("@CVEGRUPO", "*")
                    filasafectadas = cmd1.ExecuteNonQuery()
                    cmd1.Parameters.Clear()

                    conn1.Close()
                    cmd1.Dispose()
                    conn1.Dispose()

                    ' Shown while the report loads and while the modal viewer stays open.
                    Cursor.Current = Cursors.WaitCursor

                    objREPORT = New ReportDocument()
                    rptVisor = New CR_VISOR

                    ' OpenReportByTempCopy opens a temporary copy of the report file; the report
                    ' receives the grouping name and login as parameters, and ReporteLogon is
                    ' called before the source is set.
                    If File.Exists(_RECIBO_ORIGINAL) Then
                        objREPORT.Load(_RECIBO_ORIGINAL, OpenReportMethod.OpenReportByTempCopy)
                        objREPORT.SetParameterValue("@CampoAgrupacion", cmbAgrupacion.Text.Trim)
                        objREPORT.SetParameterValue("@USUARIO", gUSUARIO.Login.Trim)

                        rptVisor.ReporteLogon(objREPORT)
                        rptVisor.crvVisor.ReportSource = objREPORT
                        rptVisor.ShowDialog()

                    Else
                        MessageBox.Show("No Existe el reporte : " & _RECIBO_ORIGINAL.Trim, "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("GeneralPorPantalla : " & ex.Message)
            Finally
                ' Runs on every exit: releases the viewer and report, restores the cursor and
                ' buttons, and closes the connection if the procedure failed before the explicit
                ' close.
                If rptVisor IsNot Nothing Then rptVisor.Dispose()
                If objREPORT IsNot Nothing Then objREPORT.Dispose()
                Cursor.Current = Cursors.Default
                btnAceptar.Enabled = True
                btnCancelar.Enabled = True
                If conn1 IsNot Nothing Then conn1.Close()
                If cmd1 IsNot Nothing Then cmd1.Dispose()
                If conn1 IsNot Nothing Then conn1.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Generates one PDF per worker in the right grid into the folder in txtRuta and, in mode
        ''' 2, emails each PDF. For each worker the worker list is refilled with that worker alone,
        ''' so every exported report covers just one person.
        ''' </summary>
        Private Sub IndividualPorPDF()
            Dim objREPORT As ReportDocument
            Dim rptVisor As CR_VISOR

            Dim CadenaConexion As String
            Dim conn1 As SqlClient.SqlConnection
            Dim cmd1 As SqlClient.SqlCommand
            Dim filasafectadas As Integer
            Dim CadenIF As String
            Dim CadenaTabla As String
            Dim CadenaCondicion As String

            Dim CampoAgrupacion As String
            Dim VERSaldos As String
            Dim VALESESPECIE As String
            Dim CampoClave As String
            Dim NomCampos As String
            Dim NomCampos2 As String
            Dim Tabla As DataTable
            Dim Col As Integer
            Dim NomCampo As String
            Dim Columna As Integer
            Dim StTabla As String

            Dim ValTabla As String
            Dim Clave_Trabajador As String
            Dim row As DataRow
            Dim Valor As String
            Dim Fecha_Nomina As Date
            Dim Fecha_PagoDel As String
            Dim Fecha_PagoHast As String
            Dim Fecha_Calculo As String
            Dim LUGAR As String

            Dim CampoCve_trabajador As String = ""
            Dim FILTRO As String = ""
            Dim TIPO_FILTRO As String = ""
            Dim TIPO_CATALOGO As String = ""
            Dim TIPO_NOMINA As String = ""
            Dim userincrypt As String
            Dim ProgramaEncript As String
            Dim userincrypt2 As String

            Dim NominaCalculada_txt As String
            Dim _CLAVE_COMPANIA As String
            Dim VERIMPORTES As Integer
            Dim FILTRORT As String = ""
            Dim VEREMPSUC As String
            Dim NO_DESGLOSE As Boolean


            Dim NOMINACAN = "NOMINACAN"


            Dim _CLAVE_PUESTO As String
            Dim _CLAVE_DEPARTAMENTO As String
            Dim _CLAVE_CENTRO As String
            Dim _CLAVE_DIVISION As String
            Dim _CLAVE_SUPERVISOR As String
            Dim _CLAVE_FACTOR As String

            Dim nombre_archivo As String = ""
            Dim ruta_Archivo As String
            Dim dtgTrab As DataTable
            Dim i As Integer = 0
            Dim AplicaCorreo As Boolean
            Dim Periodo As LORVAVEX.ESPIRIT.CLS_PERIODO
            Dim lOK As Boolean = True

            ' Folder and worker table are read before the Try, so the Finally message can name the
            ' folder.
            ruta_Archivo = txtRuta.Text.Trim
            dtgTrab = dtgTrab2.DataSource

            Try

                If validaCampos_(0) = True Then

                    Label19.Visible = True
                    pbarPDF.Visible = True

                    pbarPDF.Minimum = 0
                    ' The progress bar runs from 0 to the number of selected workers; i counts
                    ' them from 1.
                    pbarPDF.Maximum = dtgTrab.Rows.Count

                    Periodo = New LORVAVEX.ESPIRIT.CLS_PERIODO
                    ' The object created on the previous line is replaced by the lookup for the
                    ' period and company; its start and end dates build the email subject.
                    Periodo = CLS_PERIODO.GetPeriodoByClaveEmpresa(cmbPeriodos.Text.Trim, FiltroEmpresa.Trim)

                    ' Only mode 2 loads the SMTP settings; when they are incomplete lOK is False
                    ' and no file is generated.
                    If cmbModo.SelectedIndex = 2 Then
                        lOK = CargaConfigEmail()
                    End If

                    If lOK = True Then

                        _Mensaje = ""
                        ' Subject uses both period dates in short date format; the body stays
                        ' empty.
                        _Subject = "Recibo Pago de Nomina Del " & Periodo.FechaInicial.ToShortDateString & " al " & Periodo.FechaFinal.ToShortDateString

                        ' Creates the output folder, including missing parents, when it does not
                        ' exist yet.
                        If Not Directory.Exists(ruta_Archivo) Then Directory.CreateDirectory(ruta_Archivo)

                        CampoAgrupacion = cmbAgrupacion.Text.Trim
                        VERSaldos = IIf(chkVerSaldos.Checked, "S", "N")
                        VALESESPECIE = IIf(chkValesEspecie.Checked, "S", "N")

                        btnAceptar.Enabled = False
                        btnCancelar.Enabled = False
                        Dim ultimo As Integer

                        ' Same rewrite as in GeneralPorPantalla: aliases become column names and
                        ' everything from the pay-type condition on is dropped.
                        CadenaFiltro = CadenaFiltroOriginal

                        '*** CAMBIOS EN LAS PROPIEDADES DE LA TABLA *****************************************
                        CadenaFiltro = CadenaFiltro.Replace("T.cve340", "CLAVE_COMPANIA")
                        CadenaFiltro = CadenaFiltro.Replace("T.cve111", "CLAVE_SUCURSAL")
                        CadenaFiltro = CadenaFiltro.Replace("T.cve329", "CLAVE_FACTOR")
                        CadenaFiltro = CadenaFiltro.Replace("T.cve109", "CLAVE_DEPTO")
                        CadenaFiltro = CadenaFiltro.Replace("DV.CLAVE", "CLAVE_DIVISION")
                        CadenaFiltro = CadenaFiltro.Replace("u.clave_jefe", "CLAVE_SUPERVISOR")
                        CadenaFiltro = CadenaFiltro.Replace("N.cve118", "/")
                        CadenaFiltro = Mid(CadenaFiltro, 1, (InStr(CadenaFiltro, "/") - 6))
                        '**************************************************************************************************

                        conn1 = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                        ' One connection and command serve every worker; the parameters are
                        ' cleared after each call.
                        conn1.Open()
                        cmd1 = New SqlClient.SqlCommand()

                        cmd1.Connection = conn1
                        cmd1.CommandTimeout = 30000

                        NominaCalculada_txt = cmbNomina.SelectedValue

                        ' The report file is checked once, before any worker is processed.
                        If File.Exists(_RECIBO_ORIGINAL) Then

                            For Each row In CType(dtgTrab2.DataSource, DataTable).Rows

                                Clave_Trabajador = row("CLAVE_TRABAJADOR")

                                i = i + 1

                                ' Example: company E1, period P05 and worker 1234 give
                                ' "E1_P05_1234.pdf", so a later run for the same period overwrites
                                ' the same names.
                                nombre_archivo = FiltroEmpresa.Trim & "_" & cmbPeriodos.Text.Trim & "_" & Clave_Trabajador.Trim & ".pdf"

                                Label19.Text = "Generando: " & nombre_archivo

                                pbarPDF.Value = i
                                ' DoEvents lets the label and progress bar repaint during the long
                                ' loop.
                                Application.DoEvents()

                                Dim path As String = ruta_Archivo.Trim & "\" & nombre_archivo.Trim

                                ' The list is cleared with "C" and refilled with only this worker,
                                ' so the preparation below and the export read one person's data.
                                cmd1.CommandType = CommandType.StoredProcedure
                                cmd1.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
                                cmd1.Parameters.Add("@operacion", "C")
                                cmd1.Parameters.Add("@clave_trabajador", "")
                                cmd1.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)

                                filasafectadas = cmd1.ExecuteNonQuery()
                                cmd1.Parameters.Clear()

                                cmd1.CommandType = CommandType.StoredProcedure
                                cmd1.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
                                cmd1.Parameters.Add("@operacion", "I")
                                cmd1.Parameters.Add("@clave_trabajador", Clave_Trabajador)
                                cmd1.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)

                                filasafectadas = cmd1.ExecuteNonQuery()
                                cmd1.Parameters.Clear()

                                'Llama a la tabla temporal creada con el valor de periodo
                                cmd1.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP1_"
                                ' CommandType is still StoredProcedure from the calls above; the
                                ' options sent are the same as in GeneralPorPantalla.
                                cmd1.Parameters.Add("@periodo", cmbPeriodos.Text.Trim)
                                cmd1.Parameters.Add("@TIPREPORTE", _tipreporte.Trim)
                                cmd1.Parameters.Add("@FECHAPAGO", dtpFechaPago.Value)
                                cmd1.Parameters.Add("@NOMINACAN", "* NOMINA CALCULADA *")
                                cmd1.Parameters.Add("@VERSALDOS", VERSaldos.Trim)
                                cmd1.Parameters.Add("@VALESESPECIE", VALESESPECIE.Trim)
                                cmd1.Parameters.Add("@AGRUPACION", CampoAgrupacion.Trim)
                                cmd1.Parameters.Add("@FORMATO", "R")
                                cmd1.Parameters.Add("@OPERACION_ORIGEN", Operacion_Origen.Trim)

                                cmd1.Parameters.Add("@FIN_ACTIVO", cmbEstadoFin.SelectedIndex)
                                cmd1.Parameters.Add("@FECHA_I", dtpdel.Value)
                                cmd1.Parameters.Add("@FECHA_F", dtpAl.Value)
                                cmd1.Parameters.Add("@VEREMPSUC", cmbMostrarDatos.SelectedIndex.ToString)

                                cmd1.Parameters.Add("@FILTRORT", CadenaFiltro.Trim)
                                cmd1.Parameters.Add("@CVEEMPRESA", FiltroEmpresa.Trim)
                                cmd1.Parameters.Add("@VERIMPORTES", cmbTipoRecibo.SelectedIndex)
                                cmd1.Parameters.Add("@TIPONOMINA", NominaCalculada_txt.Trim)
                                cmd1.Parameters.Add("@TIPOINFORMACION", _INFO_RECIBO_.Trim)
                                cmd1.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
                                cmd1.Parameters.Add("@CVEGRUPO", "*")
                                filasafectadas = cmd1.ExecuteNonQuery()
                                cmd1.Parameters.Clear()
                                '********************************************************************************

                                Cursor.Current = Cursors.WaitCursor
                                ' A new report and viewer per worker, opened from a temporary
                                ' copy, with the same parameters and logon as the on-screen path.
                                objREPORT = New ReportDocument()
                                rptVisor = New CR_VISOR

                                objREPORT.Load(_RECIBO_ORIGINAL, OpenReportMethod.OpenReportByTempCopy)
                                objREPORT.SetParameterValue("@CampoAgrupacion", cmbAgrupacion.Text.Trim)
                                objREPORT.SetParameterValue("@USUARIO", gUSUARIO.Login.Trim)
                                rptVisor.ReporteLogon(objREPORT)
                                rptVisor.crvVisor.ReportSource = objREPORT

                                ' An existing file with the same name is deleted before the export
                                ' writes the new PDF.
                                If File.Exists(path) Then File.Delete(path)
                                Classes.CLS_CrystalReports.ExportReportToPdf(objREPORT, path)

                                ' Mode 2 also emails the file just exported.
                                If cmbModo.SelectedIndex = 2 Then

                                    'VERIFICA SI TIENE CORREOS DOMICILIARIOS PARA GENERAR EMAIL DE RECIBOS
                                    dtCUENTASEMAIL = CLS_TRABAJADOR.GetCuentasCorreoByTrabajador_(Clave_Trabajador.Trim)
                                    ' Only the first email row of the worker is used, and only
                                    ' when its CORREO_ELECTRONICO is not empty.
                                    If dtCUENTASEMAIL IsNot Nothing AndAlso dtCUENTASEMAIL.Rows.Count > 0 Then

                                        If dtCUENTASEMAIL.Rows(0)("CORREO_ELECTRONICO") <> String.Empty Then

                                            _nombre = dtCUENTASEMAIL.Rows(0)("NOMBRE")
                                            _correo = dtCUENTASEMAIL.Rows(0)("CORREO_ELECTRONICO")

                                            Dim correo As MailMessage = New MailMessage
                                            Dim smtp_Client As SmtpClient = New SmtpClient 'MAIL
                                            ' Attaches the PDF exported above for this worker.
                                            Dim att_Attachment As AttachmentBase = New Attachment(path)

                                            'CONFIGURACIONES DEL SERVICIO SMTP
                                            smtp_Client.Credentials = New NetworkCredential(SmtpLogin.Trim, SmtpPass.Trim)
                                            ' Host, port and SSL come from CargaConfigEmail; CInt
                                            ' converts the port kept as text.
                                            smtp_Client.Host = SmtpServer.Trim
                                            smtp_Client.Port = CInt(SmtpPort.Trim)
                                            smtp_Client.EnableSsl = SmtpSSL

                                            ' Sender is AdminEmail with a fixed display name;
                                            ' subject and body are UTF-8.
                                            correo.From = New MailAddress(AdminEmail, "Administrador Nomina", System.Text.Encoding.UTF8)
                                            correo.Subject = _Subject.Trim
                                            correo.SubjectEncoding = System.Text.Encoding.UTF8
                                            correo.Body = _Mensaje.Trim
                                            correo.Attachments.Add(att_Attachment)
                                            correo.BodyEncoding = System.Text.Encoding.UTF8
                                            correo.Priority = MailPriority.Normal
                                            correo.IsBodyHtml = False

                                            ' A malformed address or a failed send reports the
                                            ' worker and the loop moves on to the next
                                            ' one.
                                            Try
                                                correo.To.Add(_correo)
                                                smtp_Client.Send(correo)
                                            Catch nex As Exception When TypeOf nex Is SmtpException OrElse TypeOf nex Is FormatException
                                                MessageBox.Show("No se envio correo de trabajador : " & Clave_Trabajador.Trim, "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                            End Try
                                            ' Message and client are released per worker;
                                            ' disposing the MailMessage also releases its
                                            ' attachment.
                                            correo.Dispose()
                                            smtp_Client.Dispose()
                                        End If
                                    End If

                                End If
                                ' Report and viewer are closed and set to Nothing each pass, so
                                ' Finally does not dispose them a second time.
                                objREPORT.Close()
                                rptVisor.Close()
                                objREPORT.Dispose()
                                rptVisor.Dispose()
                                objREPORT = Nothing
                                rptVisor = Nothing

                            Next

                        Else
                            MessageBox.Show("No Existe el reporte : " & _RECIBO_ORIGINAL.Trim, "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If

                    End If

                End If

            Catch ex As Exception
                MessageBox.Show("IndividualPorPDF : " & ex.Message)
            Finally
                ' This message with the folder is shown from Finally, so it appears whichever
                ' branch was taken.
                MessageBox.Show("Recibos PDF Generados." & vbNewLine & ruta_Archivo.Trim, "Recibos PDF", MessageBoxButtons.OK, MessageBoxIcon.Information)
                If objREPORT IsNot Nothing Then objREPORT.Dispose()
                If rptVisor IsNot Nothing Then rptVisor.Dispose()
                ' Closes the shared connection, which stays open through the whole loop.
                If conn1 IsNot Nothing Then conn1.Close()
                If cmd1 IsNot Nothing Then cmd1.Dispose()
                If conn1 IsNot Nothing Then conn1.Dispose()
                Cursor.Current = Cursors.Default
                btnAceptar.Enabled = True
                btnCancelar.Enabled = True
                Label19.Visible = False
                pbarPDF.Visible = False
            End Try
        End Sub

        Private Sub cmbModo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbModo.SelectedIndexChanged
            ' The output folder controls are shown for every mode except 0, which shows the report
            ' on screen.
            Label20.Visible = IIf(cmbModo.SelectedIndex = 0, False, True)
            txtRuta.Visible = IIf(cmbModo.SelectedIndex = 0, False, True)
            btnRuta.Visible = IIf(cmbModo.SelectedIndex = 0, False, True)
        End Sub

#Region " CONFIGURACION DE CORREOS "

        ''' <summary>
        ''' Reads the mail settings from dbCONFIG99 through its own connection string and returns
        ''' whether server, port, login, password and admin address are all present.
        ''' </summary>
        Private Function CargaConfigEmail() As Boolean
            Dim OK As Boolean = True
            Dim Command As SqlClient.SqlCommand
            Dim DataAdapt As SqlClient.SqlDataAdapter
            Dim DT As New DataTable
            Dim Conn As SqlClient.SqlConnection
            Dim sqlStr As String
            Dim DR() As DataRow
            Try

                sqlStr = "SELECT * FROM dbCONFIG99"
                Conn = New SqlClient.SqlConnection(gCONFIG.EstuderConnectionString)
                Conn.Open()
                Command = New SqlClient.SqlCommand()
                Command.Connection = Conn
                Command.CommandTimeout = 30000
                Command.CommandType = CommandType.Text
                Command.CommandText = sqlStr
                DataAdapt = New SqlClient.SqlDataAdapter(Command)
                DataAdapt.Fill(DT)

                'TRAIGO LAS CONFIGURACIONES DE CORREO
                If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
                    ' Rows with an empty SmtpServer are skipped and the first remaining row
                    ' supplies every setting.
                    DR = DT.Select("SmtpServer <> ''")
                    If DR.Length > 0 Then
                        SmtpServer = DR(0).Item("SmtpServer")
                        SmtpPort = DR(0).Item("SmtpPort")
                        SmtpLogin = DR(0).Item("SmtpLogin")
                        SmtpPass = DR(0).Item("SmtpPass")
                        SmtpSSL = DR(0).Item("SmtpSSL")
                        AdminEmail = DR(0).Item("AdminEmail")
                    End If
                End If

                Conn.Close()
                Command.Dispose()
                DT.Dispose()
                DataAdapt.Dispose()
                Conn.Dispose()


                'VERIFICA EXISTAN LOS DATOS DE CORREO
                If SmtpServer.Trim = String.Empty Or SmtpPort.Trim = String.Empty Or SmtpLogin.Trim = String.Empty Or SmtpPass.Trim = String.Empty Or AdminEmail.Trim = String.Empty Then
                    ' Any one of server, port, login, password or admin address empty fails the
                    ' check; SmtpSSL is not tested.
                    OK = False
                    MessageBox.Show("No esta Configurado Correctamente el Servicio SMTP.", "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

                Return OK
            Catch exp As Exception
                ' After an exception the function ends without Return, so it yields the Boolean
                ' default False and IndividualPorPDF generates nothing.
                MessageBox.Show("CargaConfigEmail : " & exp.Message)
            Finally
                ' Cleanup runs whether or not the query succeeded; the connection and command may
                ' already have been closed and disposed above.
                If Conn IsNot Nothing Then Conn.Close()
                If Command IsNot Nothing Then Command.Dispose()
                DT.Dispose()
                If DataAdapt IsNot Nothing Then DataAdapt.Dispose()
                If Conn IsNot Nothing Then Conn.Dispose()
            End Try
        End Function

#End Region


    End Class
End Namespace
