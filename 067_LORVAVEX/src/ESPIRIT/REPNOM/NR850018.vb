' Windows form that lets the user pick a company, payroll type, period and a grouping (company,
' branch, department, cost center, division, position, factor or supervisor), builds the list of
' matching workers and prints their payroll or severance receipts through a Crystal Reports
' document. Operacion_Origen, set before the form loads, picks payroll mode ("N") or severance
' mode, which changes the title, the severance panel and the worker filters. Combo changes cascade
' through FiltraPorEmpresa, FiltraPeriodos, FiltraTrabajadores and SelFechaPago, guarded by
' lContinua so nothing refreshes while Load is still binding controls. FiltraTrabajadores leaves
' the filter text in CadenaFiltroOriginal and the receipt settings in _RECIBO_ORIGINAL and
' _INFO_RECIBO_, and btnAceptar_Click reuses both when it loads stored-procedure data and opens
' the report.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.DataAccess.SqlHelper
Imports System.IO.File
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports MinetraPresentation

Namespace ESPIRIT.REPNOM
Public Class NR850018
    Private da As DataHelper
    ''' <summary>
    ''' dt is shared scratch storage: both infoLstconceptos and SelFechaPago overwrite it, so it
    ''' never holds a value that outlives the call that filled it.
    ''' </summary>
    Private dt, dtPERIODOS, dtCOMPANIAS, dtCOMPANIAS2, dtSUCURSALES, dtTIPOTRABAJADOR As DataTable
    Private dtDEPARTAMENTOS, dtCENTROCOSTO, dtPUESTO, dtDIVISIONES As DataTable
    Private dtCATRECIBOS, dtSUPERVISORES As DataTable
    Private row As DataRow
    ''' <summary>
    ''' Tracks whether every grouping option is checked; btnSeleccionar toggles it and the caption
    ''' follows it, while a grouping change or a company change forces it back to True.
    ''' </summary>
    Private lSeleccionado As Boolean = False
    ''' <summary>
    ''' Stays False until Load has bound the companies and run the first FiltraPorEmpresa, so the
    ''' SelectedIndex assignments made during loading do not start the refresh handlers early.
    ''' </summary>
    Private lContinua As Boolean = False
    Private NomTabla As String
    ''' <summary>
    ''' Filter text built by FiltraTrabajadores with the query aliases (T., N., DV., u.);
    ''' btnAceptar_Click copies it into CadenaFiltro and rewrites the aliases before sending it to
    ''' the report procedure.
    ''' </summary>
    Private CadenaFiltroOriginal As String 'PREV-123
    ''' <summary>
    ''' CadenaFiltro holds the grouping, payment-type and staff-status conditions; CadenaFiltro2
    ''' holds the amount and cancelled-payroll conditions, which are applied separately.
    ''' </summary>
    Dim CadenaFiltro As String
    Dim CadenaFiltro2 As String
    Private DTRecibos As DataTable
    Private rows() As DataRow
    ''' <summary>
    ''' Report file path read from the txt30 column of the chosen receipt catalog entry; an empty
    ''' value stops FiltraTrabajadores from loading workers.
    ''' </summary>
    Private _RECIBO_ORIGINAL As String
    Private _RECIBO_COPIA As String
    ''' <summary>
    ''' Key of the company selected in cmbEmpresa, used to scope every catalog, payroll type, period
    ''' and worker lookup.
    ''' </summary>
    Private FiltroEmpresa As String
    Private _Operacion_Origen As String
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
    ''' <summary>
    ''' Information type of the receipt: the catalog codes "0", "1" and "2" become "N", "P" and "S"
    ''' in TomaValoresCatalogoRecibos, and any other value passes through unchanged.
    ''' </summary>
    Private _INFO_RECIBO_ As String

    Private Sub NR850018_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' The grid column styles are added first, so they exist before any worker table is bound
        ' to dtgTrab1 or dtgTrab2.
        Me.SetTableStyle1_()
        Me.SetTableStyle2_()
        ' Any value other than "N", including an unset property, puts the form in severance mode
        ' and shows the severance panel.
        If Operacion_Origen = "N" Then
            _tipreporte = "NOMINA"
            Label4.Text = "RECIBOS DE NOMINA"
            pnlFiniquitos.Visible = False
        Else
            _tipreporte = "FINIQUITO"
            Label4.Text = "RECIBOS DE FINIQUITOS"
            pnlFiniquitos.Visible = True
        End If

        cmbEstadoFin.SelectedIndex = 0
        cmbTipoRecibo.SelectedIndex = 0
        cmbPersonal.SelectedIndex = 0
        cmbNominaCancelada.SelectedIndex = 0
        cmbMostrarDatos.SelectedIndex = 0

        ' The "*" key asks for the whole receipt catalog; without at least one entry no company is
        ' loaded and the controls stay disabled.
        dtCATRECIBOS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoRecibos("*")
        If Not dtCATRECIBOS Is Nothing AndAlso dtCATRECIBOS.Rows.Count > 0 Then
            cmbCatRecibos.DataSource = dtCATRECIBOS
            cmbCatRecibos.DisplayMember = "txt29"
            cmbCatRecibos.ValueMember = "cve40"
            cmbCatRecibos.SelectedIndex = 0

            ' Only the companies allowed for the logged-in user are listed, so the user's profile
            ' limits what can be filtered or printed.
            dtCOMPANIAS2 = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim())
            If Not dtCOMPANIAS2 Is Nothing AndAlso dtCOMPANIAS2.Rows.Count > 0 Then
                cmbEmpresa.Enabled = True
                cmbEmpresa.DataSource = dtCOMPANIAS2
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                cmbEmpresa.SelectedIndex = 0

                ' The controls are enabled before the first FiltraPorEmpresa, and lContinua is set
                ' only after it, so the SelectedIndex changes made while filling combos do not
                ' fire the cascading handlers.
                habilitades(True)
                FiltraPorEmpresa()
                lContinua = True
            Else
                habilitades(False)
            End If
        Else
            habilitades(False)
            MessageBox.Show("No Existen Recibos Configurados.", "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub

    ''' <summary>
    ''' Enables or disables every input and action control at once; Load uses False when there is no
    ''' receipt catalog or no permitted company.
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

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        Dim ORep As ReportDocument
        Dim VERep As CR_VISOR
        Dim cleanPath, NomPeriodo, NomVerSaldos, NomValesEspecie, DifReportes As String
        Dim lReturn As Integer
        Dim oConexion As SqlClient.SqlConnection
        Dim oCommand As SqlClient.SQLCommand
        Dim FechaCorte As String
        Dim listaSeleccionados As CheckedListBox.CheckedItemCollection
        Dim NumSeleccionados, Item As Integer
        Dim Filtro As String
        Dim ClaveTrab As String
        Dim NomAgrupacion As String
        Dim dtTrabajadores As System.Data.DataTable
        Dim bmInquirer As System.Windows.Forms.BindingManagerBase
        Dim row As DataRow
        Dim ClaveTrabajador As String
        Dim ClaveNomina As String
        Dim NomNomina As String

        Try

            ' Stops unless at least one grouping option is checked; opcion 0 shows the message for
            ' printing receipts.
            If Not validaCampos_(0) Then
                Exit Sub
            End If

            NomAgrupacion = Me.cmbAgrupacion.Text.Trim()

            ' IIf turns the check boxes into the "S"/"N" flags the report procedure expects.
            NomVerSaldos = IIf(Me.chkVerSaldos.Checked, "S", "N")
            NomValesEspecie = IIf(Me.chkValesEspecie.Checked, "S", "N")
            ' Both buttons are disabled while the procedures and the viewer run, and the Finally
            ' block turns them back on in every case.
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False

            ' The stored filter is rewritten from the query aliases to the plain column names
            ' passed as @FILTRORT; only the aliases listed here are mapped, and the payment-type
            ' alias becomes the "/" marker used to cut the text.
            CadenaFiltro = CadenaFiltroOriginal
            CadenaFiltro = CadenaFiltro.Replace("T.cve340", "CLAVE_COMPANIA")
            CadenaFiltro = CadenaFiltro.Replace("T.cve111", "CLAVE_SUCURSAL")
            CadenaFiltro = CadenaFiltro.Replace("T.cve329", "CLAVE_FACTOR")
            CadenaFiltro = CadenaFiltro.Replace("T.cve109", "CLAVE_DEPTO")
            CadenaFiltro = CadenaFiltro.Replace("DV.CLAVE", "CLAVE_DIVISION")
            CadenaFiltro = CadenaFiltro.Replace("u.clave_jefe", "CLAVE_SUPERVISOR")
            CadenaFiltro = CadenaFiltro.Replace("N.cve118", "/")
            CadenaFiltro = Mid(CadenaFiltro, 1, (InStr(CadenaFiltro, "/") - 6))

            oConexion = New SqlClient.SQLConnection(gCONFIG.CONN_STRING_SIST)
            oConexion.Open()
            oCommand = New SqlClient.SQLCommand
            oCommand.Connection = oConexion
            oCommand.CommandTimeout = 30000
            oCommand.CommandType = CommandType.StoredProcedure
            ' Operation "C" is called once with an empty worker key, then operation "I" once per
            ' worker in the selected grid; each call carries the user login, which also reaches
            ' the later procedure and the report.
            oCommand.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
            oCommand.Parameters.Add("@operacion", "C")
            oCommand.Parameters.Add("@clave_trabajador", "")
            oCommand.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim())
            lReturn = oCommand.ExecuteNonQuery()
            oCommand.Parameters.Clear()
            ' The worker list sent is whatever dtgTrab2 holds now, including rows moved by hand
            ' with the transfer buttons.
            For Each row In DirectCast(dtgTrab2.DataSource, System.Data.DataTable).Rows
                ClaveTrab = CType(row("CLAVE_TRABAJADOR"), String)
                oCommand.CommandType = CommandType.StoredProcedure
                oCommand.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
                oCommand.Parameters.Add("@operacion", "I")
                oCommand.Parameters.Add("@clave_trabajador", ClaveTrab)
                oCommand.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim())
                lReturn = oCommand.ExecuteNonQuery()
                oCommand.Parameters.Clear()
            Next

            oConexion.Close()
            ' A fresh connection and command are opened for the second procedure after the worker
            ' rows have been sent.
            oCommand.Dispose()
            oConexion.Dispose()

            ' The payroll type key is read from the combo's SelectedValue, not its display text.
            ClaveNomina = Me.cmbNomina.SelectedValue
            oConexion = New SqlClient.SQLConnection(gCONFIG.CONN_STRING_SIST)
            oConexion.Open()
            oCommand = New SqlClient.SQLCommand
            oCommand.Connection = oConexion
            oCommand.CommandTimeout = 30000
            oCommand.CommandType = CommandType.StoredProcedure
            oCommand.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP1_"
            oCommand.Parameters.Add("@periodo", Me.cmbPeriodos.Text.Trim())
            oCommand.Parameters.Add("@TIPREPORTE", Me._tipreporte.Trim())
            oCommand.Parameters.Add("@FECHAPAGO", Me.dtpFechaPago.Value)
            ' The cancelled-payroll value sent here is a fixed literal; the cancelled-payroll
            ' combo affects only the worker list built in FiltraTrabajadores.
            oCommand.Parameters.Add("@NOMINACAN", "* NOMINA CALCULADA *")
            oCommand.Parameters.Add("@VERSALDOS", NomVerSaldos.Trim())
            oCommand.Parameters.Add("@VALESESPECIE", NomValesEspecie.Trim())
            oCommand.Parameters.Add("@AGRUPACION", NomAgrupacion.Trim())
            oCommand.Parameters.Add("@FORMATO", "R")
            oCommand.Parameters.Add("@OPERACION_ORIGEN", Me.Operacion_Origen.Trim())
            ' Combo positions are sent as numbers: the severance state index as @FIN_ACTIVO and
            ' the receipt amount index as @VERIMPORTES, using the same indexes FiltraTrabajadores
            ' uses.
            oCommand.Parameters.Add("@FIN_ACTIVO", Me.cmbEstadoFin.SelectedIndex)
            oCommand.Parameters.Add("@FECHA_I", Me.dtpdel.Value)
            oCommand.Parameters.Add("@FECHA_F", Me.dtpAl.Value)
            oCommand.Parameters.Add("@VEREMPSUC", Me.cmbMostrarDatos.SelectedIndex.ToString())

            oCommand.Parameters.Add("@FILTRORT", CadenaFiltro.Trim()) 'PREV-123
            oCommand.Parameters.Add("@CVEEMPRESA", FiltroEmpresa.Trim())
            oCommand.Parameters.Add("@VERIMPORTES", cmbTipoRecibo.SelectedIndex)
            oCommand.Parameters.Add("@TIPONOMINA", ClaveNomina.Trim())
            ' _INFO_RECIBO_ holds the N/P/S code chosen in TomaValoresCatalogoRecibos for the
            ' current receipt entry.
            oCommand.Parameters.Add("@TIPOINFORMACION", _INFO_RECIBO_.Trim())

            'Consulta trabajadores seleccionados por catálogo de recibos
            oCommand.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim())
            oCommand.Parameters.Add("@CVEGRUPO", "*")


            lReturn = oCommand.ExecuteNonQuery()
            oCommand.Parameters.Clear()
            oConexion.Close()
            oCommand.Dispose()
            oConexion.Dispose()

            Cursor.Current = Cursors.WaitCursor

            ORep = New ReportDocument
            VERep = New CR_VISOR

            ' Exists comes from the imported System.IO.File; a missing report path shows a message
            ' and opens nothing, after both procedures have already run.
            If Exists(_RECIBO_ORIGINAL) Then
                ' OpenReportByTempCopy makes the report engine work on a temporary copy of the
                ' file, not the file at that path.
                ORep.Load(_RECIBO_ORIGINAL, OpenReportMethod.OpenReportByTempCopy)
                ' The grouping name and the user login go to the report as parameters; the login
                ' is the same value given to both procedures.
                ORep.SetParameterValue("@CampoAgrupacion", Me.cmbAgrupacion.Text.Trim())
                ORep.SetParameterValue("@USUARIO", gUSUARIO.Login.Trim())
                ' ShowDialog blocks until the viewer closes, so the Finally disposal runs only
                ' after the user has finished with the report.
                VERep.ReporteLogon(ORep)
                VERep.crvVisor.ReportSource = ORep
                VERep.ShowDialog()
            Else
                MessageBox.Show("No Existe el reporte : " & _RECIBO_ORIGINAL.Trim(), "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        Catch unError As Exception
            MessageBox.Show("btnAceptar_Click : " & unError.Message)
        Finally
            ' Locals start as Nothing, so these checks also cover an exception raised before the
            ' report, the viewer or the connection was created; Close on a connection already
            ' closed does nothing.
            If VERep IsNot Nothing Then VERep.Dispose()
            If ORep IsNot Nothing Then ORep.Dispose()
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
            If oConexion IsNot Nothing Then oConexion.Close()
            If oCommand IsNot Nothing Then oCommand.Dispose()
            If oConexion IsNot Nothing Then oConexion.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Enter behaves like Tab and moves focus to the next control.
    ''' </summary>
    Private Sub NR850018_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Rebinds the options list to the catalog for the chosen grouping, checks every option and
    ''' refreshes the workers. The index order here must match FiltraTrabajadores, which turns the
    ''' same index into the filter column.
    ''' </summary>
    Private Sub cmbAgrupacion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAgrupacion.SelectedIndexChanged
        Dim i As Integer

        If sender Is cmbAgrupacion Then
            If cmbAgrupacion.SelectedIndex = 0 Then 'CIAS
                infoLstconceptos2(lstconceptos, dtCOMPANIAS, "txt204", "cve153")
            ElseIf cmbAgrupacion.SelectedIndex = 1 Then 'SUCURSALES
                infoLstconceptos2(lstconceptos, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")
            ElseIf cmbAgrupacion.SelectedIndex = 2 Then  'DEPARTAMENTO
                infoLstconceptos2(lstconceptos, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            ElseIf cmbAgrupacion.SelectedIndex = 3 Then  'CCOSTO
                infoLstconceptos2(lstconceptos, dtCENTROCOSTO, "txt1", "cve1")
            ElseIf cmbAgrupacion.SelectedIndex = 4 Then 'DIVISION
                infoLstconceptos2(lstconceptos, dtDIVISIONES, "DESCRIPCION", "CLAVE")
            ElseIf cmbAgrupacion.SelectedIndex = 5 Then  'PUESTO
                infoLstconceptos2(lstconceptos, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            ElseIf cmbAgrupacion.SelectedIndex = 6 Then  'FACTOR
                infoLstconceptos2(lstconceptos, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")
            ElseIf cmbAgrupacion.SelectedIndex = 7 Then  'SUPERVISOR
                infoLstconceptos2(lstconceptos, dtSUPERVISORES, "Nombre", "clave_trabajador")
            End If
            ' A new grouping always starts with all options checked, so the caption ends up as
            ' "Deselecionar".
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
            ' During Load this handler only rebinds the list; workers are loaded once lContinua is
            ' True.
            If lContinua Then
                FiltraTrabajadores()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Flips between checking and unchecking every option, then reloads the workers, with no
    ''' lContinua check.
    ''' </summary>
    Private Sub btnSeleccionar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionar.Click
        Dim i As Integer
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
    ''' Shows help text in the status bar for the control that got focus.
    ''' </summary>
    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) _
                                Handles cmbAgrupacion.GotFocus, lstconceptos.GotFocus, _
                                btnSeleccionar.GotFocus, cmbTipoPago.GotFocus, btnAceptar.GotFocus

        Dim Cadena As String

        If sender Is cmbAgrupacion Then
            sbpMensaje.Text = "Seleccione una Opción"

        ElseIf sender Is lstconceptos Then
            sbpMensaje.Text = "Seleccione una o varias Opciones"

        ElseIf sender Is btnSeleccionar Then
            sbpMensaje.Text = "Seleccionar o Deseleccionar todas las opciones"

        ElseIf sender Is cmbTipoPago Then
            sbpMensaje.Text = "Seleccione el Tipo de Pago a Consultar"

        ElseIf sender Is btnAceptar Then
            ' For the accept button the grouping text is built with opcion 1, but the status bar
            ' is cleared and the result is not shown.
            Cadena = cadenaAyuda("", "", "(", ")", 1)
            sbpMensaje.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' True when at least one option is checked; otherwise it moves focus to the select-all button
    ''' and shows a warning whose text depends on opcion (0 for printing, any other value for the
    ''' employee help).
    ''' </summary>
    Private Function validaCampos_(ByVal opcion As Integer) As Boolean
        Dim i As Integer

        If lstconceptos.CheckedItems.Count > 0 Then
            Return True
        Else
            btnSeleccionar.Focus()
            If opcion = 0 Then
                MessageBox.Show("Seleccione Concepto(s) a consultar", _
                "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                MessageBox.Show("Necesita seleccionar un Concepto(s) para la ayuda de Empleados", _
                "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

            Return False
        End If
    End Function

    ''' <summary>
    ''' Queries the given key column, description column and table, aliased to Clave and
    ''' Descripcion, and binds the options list to the result; it returns no value.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clave As String, ByVal descripcion As String, ByVal tabla As String)

        dt = SqlHelper.ExecuteDatatable("select " & clave & " as Clave, " & descripcion & " as Descripcion from " & tabla, gCONFIG.CONN_STRING_BOOK)
        lstconceptos.DataSource = dt
        lstconceptos.DisplayMember = "Descripcion"
        lstconceptos.ValueMember = "Clave"


    End Function

    ''' <summary>
    ''' The DataSource is set before DisplayMember and ValueMember; callers pass the column names of
    ''' each catalog.
    ''' </summary>
    Public Function infoLstconceptos2(ByVal clb As System.Windows.Forms.CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)

        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value

    End Function

    ''' <summary>
    ''' Builds "campo in (…) And " from the checked options: with campo "dbENC77.cve340", "(" and
    ''' ")" and checked keys 01 and 02 it gives "dbENC77.cve340 in ('01','02') And ".
    ''' </summary>
    Public Function armaCadenaSQL(ByVal campo As String, ByVal charini As String, ByVal charfin As String) As String

        Dim cadena As String
        Dim elemento As Integer
        Dim selecionados As CheckedListBox.CheckedItemCollection

        cadena = campo & " in " & charini

        selecionados = lstconceptos.CheckedItems
        For elemento = 0 To selecionados.Count - 1
            ' Reading a checked item's key means selecting it first, so the list's selection ends
            ' on the last checked item.
            lstconceptos.SelectedItem = selecionados.Item(elemento)
            cadena = cadena & "'" & lstconceptos.SelectedValue.ToString.Trim & "'" & ","
        Next elemento

        ' Drops the trailing comma; with nothing checked it drops the opening character instead.
        cadena = Mid(cadena, 1, (Len(cadena) - 1))
        cadena = cadena & charfin & " And "

        Return cadena
    End Function

    ''' <summary>
    ''' Picks a column for the current grouping and returns armaCadenaSQL's text with the trailing "
    ''' And " (five characters) removed; opcion 1 uses the key column and any other value the
    ''' description, which is empty here. Indexes 6 and 7 set no column, so the field part is only
    ''' char1 and char2.
    ''' </summary>
    Public Function cadenaAyuda(ByVal char1 As String, ByVal char2 As String, ByVal char3 As String, ByVal char4 As String, ByVal opcion As Integer) As String
        Dim cadena As String
        Dim clave, descLarga As String

        If cmbAgrupacion.SelectedIndex = 0 Then
            clave = "dbENC77.cve340"
            descLarga = ""
        ElseIf cmbAgrupacion.SelectedIndex = 1 Then
            clave = "dbENC77.cve111"
            descLarga = ""
        ElseIf cmbAgrupacion.SelectedIndex = 2 Then
            clave = "dbENC77.cve109"
            descLarga = ""
        ElseIf cmbAgrupacion.SelectedIndex = 3 Then
            clave = "dbENC77.cve342"
            descLarga = ""
        ElseIf cmbAgrupacion.SelectedIndex = 4 Then
            clave = "dbENC77.cve110"
            descLarga = ""
        ElseIf cmbAgrupacion.SelectedIndex = 5 Then
            clave = "dbENC77.cve329"
            descLarga = ""

        End If

        If opcion = 1 Then
            cadena = armaCadenaSQL(char1 & clave & char2, char3, char4)
        Else
            cadena = armaCadenaSQL(char1 & descLarga & char2, char3, char4)
        End If
        cadena = Mid(cadena, 1, Len(cadena) - 5)
        Return cadena
    End Function

    ''' <summary>
    ''' A company change reloads every catalog, but only after Load has finished.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then
            FiltraPorEmpresa()
        End If
    End Sub

    ''' <summary>
    ''' The date range is rechecked when either date picker loses focus, not on each value change.
    ''' </summary>
    Private Sub dtpdel_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpdel.LostFocus, dtpAl.LostFocus
        If lContinua Then
            FiltraTrabajadores()
        End If

    End Sub
    Private Sub cmbEstadoFin_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEstadoFin.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub
    ''' <summary>
    ''' A payroll type change reloads its periods first; the workers and the pay date are then read
    ''' from the newly chosen period.
    ''' </summary>
    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged

        If lContinua Then
            FiltraPeriodos()
            FiltraTrabajadores()
            SelFechaPago()
        End If
    End Sub
    Private Sub cmbPeriodos_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPeriodos.SelectedIndexChanged

        If lContinua Then
            FiltraTrabajadores()
            SelFechaPago()
        End If
    End Sub
    Private Sub cmbTipoPago_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoPago.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub
    Private Sub cmbTipoRecibo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTipoRecibo.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    Private Sub cmbPersonal_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPersonal.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    Private Sub cmbNominaCancelada_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNominaCancelada.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' Runs on every focus loss, without the lContinua guard, so leaving the options list always
    ''' reloads the workers.
    ''' </summary>
    Private Sub lstconceptos_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstconceptos.LostFocus
        FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' Periods come from the payroll type and the company; setting SelectedIndex to 0 fires the
    ''' period handler when lContinua is True.
    ''' </summary>
    Private Sub FiltraPeriodos()

        dtPERIODOS = CLS_PERIODO.GetPeriodosByTipoNominaEmpresa(cmbNomina.SelectedValue, FiltroEmpresa.Trim())
        cmbPeriodos.DataSource = dtPERIODOS
        cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
        cmbPeriodos.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Clears both grids, reloads the receipt settings, builds the filters from the combos, then
    ''' loads every matching worker into the selected grid and leaves the available grid empty.
    ''' </summary>
    Private Sub FiltraTrabajadores()

        Dim dtDisponibles As System.Data.DataTable = Nothing
        Dim dtSeleccionados As System.Data.DataTable = Nothing
        Dim ValorCadena As String
        Dim i, Item As Integer
        Dim listaSeleccionados As CheckedListBox.CheckedItemCollection

        dtgTrab1.DataSource = dtDisponibles
        dtgTrab2.DataSource = dtSeleccionados
        Label3.Text = "Empleados: 0"
        ' The accept button starts enabled; TomaValoresCatalogoRecibos and, in payroll mode,
        ' ValidaCalculo can turn it off again.
        btnAceptar.Enabled = True

        'Traer catalogo de recibos
        TomaValoresCatalogoRecibos()
        If Not _RECIBO_ORIGINAL.Trim() = "" Then

            ' Each grouping index maps to a query alias column; the order must match
            ' cmbAgrupacion_SelectedIndexChanged.
            If cmbAgrupacion.SelectedIndex = 0 Then 'CIAS
                ValorCadena = "T.cve340"
            ElseIf cmbAgrupacion.SelectedIndex = 1 Then 'SUCURSALES
                ValorCadena = "T.cve111"
            ElseIf cmbAgrupacion.SelectedIndex = 2 Then  'DEPARTAMENTO
                ValorCadena = "T.cve109"
            ElseIf cmbAgrupacion.SelectedIndex = 3 Then  'CCOSTO
                ValorCadena = "T.cve342"
            ElseIf cmbAgrupacion.SelectedIndex = 4 Then 'DIVISION
                ValorCadena = "DV.CLAVE"
            ElseIf cmbAgrupacion.SelectedIndex = 5 Then  'PUESTO
                ValorCadena = "T.cve110"
            ElseIf cmbAgrupacion.SelectedIndex = 6 Then  'FACTOR
                ValorCadena = "T.cve329"
            ElseIf cmbAgrupacion.SelectedIndex = 7 Then  'SUPERVISOR
                ValorCadena = "u.clave_jefe"
            End If

            listaSeleccionados = lstconceptos.CheckedItems
            If listaSeleccionados.Count > 0 Then
                CadenaFiltro = "(" & ValorCadena & " in ("
                For Item = 0 To listaSeleccionados.Count - 1
                    ' As in armaCadenaSQL, the key is read through SelectedValue, which moves the
                    ' list's selection.
                    lstconceptos.SelectedItem = listaSeleccionados.Item(Item)
                    ValorCadena = lstconceptos.SelectedValue.ToString().Trim()
                    CadenaFiltro += "'" & ValorCadena & "'"

                    If Item < (listaSeleccionados.Count - 1) Then
                        CadenaFiltro += ","
                    End If
                Next Item
                CadenaFiltro += "))"
            Else
                ' With nothing checked the list holds only an empty key, so the query returns only
                ' workers whose key is empty.
                CadenaFiltro = "(" & ValorCadena & " in (''))"
            End If

            'FILTRO POR TIPO DE PAGO
            If Me.cmbTipoPago.SelectedIndex = 0 Then
                'todos los tipos de pago
                CadenaFiltro += " AND (N.cve118 <> 'TODOS')"
            Else
                CadenaFiltro += " AND (N.cve118 = '" & Me.cmbTipoPago.Text.Trim() & "')"
            End If

            'FILTRO POR PERSONAL 
            If Operacion_Origen = "N" Then
                ' The staff-status condition applies only in payroll mode; index 2 adds just a
                ' space.
                If Me.cmbPersonal.SelectedIndex = 0 Then 'Activo
                    CadenaFiltro += " AND (T.cve343 = 'SI') "
                ElseIf Me.cmbPersonal.SelectedIndex = 1 Then 'No Activos
                    CadenaFiltro += " AND (T.cve343 = 'NO') "
                ElseIf Me.cmbPersonal.SelectedIndex = 2 Then 'Ambos
                    CadenaFiltro += " "
                End If
            End If
            'PREV-123 (Antes columna Cadena Filtro bajaba el valor de esta variable con info. )
            CadenaFiltroOriginal = CadenaFiltro

            'PRIMERO SE DEBE DE TRAER IMPORTE 0 O POS Y NEG, OBTENER EL CAMPO IMPORTE Y CON ESE VALOR SE VA A FILTRAR
            If Me.cmbTipoRecibo.SelectedIndex = 0 Then
                'todos los importes positivos, negativos y 0
                CadenaFiltro2 = " ((importe <> 0) or (importe = 0)) "
            ElseIf Me.cmbTipoRecibo.SelectedIndex = 1 Then
                'importes positivos
                CadenaFiltro2 = " (importe > 0) "
            ElseIf Me.cmbTipoRecibo.SelectedIndex = 2 Then
                'importes en cero
                CadenaFiltro2 = " (importe = 0) "
            ElseIf Me.cmbTipoRecibo.SelectedIndex = 3 Then
                'importes negativos
                CadenaFiltro2 = " (importe < 0) "
            End If

            ' Index 0 keeps only rows not cancelled and index 1 only cancelled ones; any other
            ' index adds no condition.
            If Me.cmbNominaCancelada.SelectedIndex = 0 Then
                CadenaFiltro2 += " and (cancelada = 'NO') "
            ElseIf Me.cmbNominaCancelada.SelectedIndex = 1 Then
                CadenaFiltro2 += " and (cancelada = 'SI') "
            End If

            'PREV-79 se anexó filtro cve343 para traer trabajadores deacuerdo al catálogo de Relojes Checadores.
            dtSeleccionados = CLS_CATALOGOS.GetTrabajadoresByPeriodoCatRec(cmbPeriodos.Text.Trim(), CadenaFiltro,
                                                                           CadenaFiltro2, Me.Operacion_Origen.Trim(),
                                                                           Me.cmbEstadoFin.SelectedIndex, Me.dtpdel.Value, Me.dtpAl.Value,
                                                                           Me.FiltroEmpresa.Trim(), cmbNomina.SelectedValue,
                                                                           Me._INFO_RECIBO_.Trim())

            ' Sorting by worker key fixes the order the transfer buttons walk through, and
            ' AllowNew stops the grid from adding a blank row.
            dtSeleccionados.DefaultView.Sort = "CLAVE_TRABAJADOR"
            dtSeleccionados.DefaultView.AllowNew = False
            ' Clone copies only the columns, so the available table starts empty with the same
            ' layout and rows can move between the two tables by ImportRow.
            dtDisponibles = dtSeleccionados.Clone()
            dtDisponibles.DefaultView.Sort = "CLAVE_TRABAJADOR"
            dtDisponibles.DefaultView.AllowNew = False

            dtgTrab1.DataSource = dtDisponibles
            dtgTrab2.DataSource = dtSeleccionados
            Label3.Text = "Empleados: " & dtSeleccionados.Rows.Count
            If Not dtSeleccionados Is Nothing AndAlso dtSeleccionados.Rows.Count > 0 Then
                btnAceptar.Enabled = True
            End If
            ' Only payroll mode checks for concepts not yet calculated before allowing printing.
            If Operacion_Origen = "N" Then
                ValidaCalculo()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Uses the table style at index 0 of the grid, which must already exist, and adds a single
    ''' read-only worker key column; any failure is shown in a message box.
    ''' </summary>
    Private Sub SetTableStyle1_()

        Try
            Dim tabla As DataGridTableStyle
            Dim column As DataGridTextBoxColumn

            tabla = dtgTrab1.TableStyles.Item(0)

            column = New DataGridTextBoxColumn
            column.MappingName = "CLAVE_TRABAJADOR"
            column.HeaderText = "Trabajador"
            column.Alignment = HorizontalAlignment.Left
            column.Width = 92
            column.NullText = ""
            tabla.GridColumnStyles.Add(column)
            tabla.ReadOnly = True
            tabla.RowHeadersVisible = False

        Catch unError As Exception
            MessageBox.Show("SetTableStyle1_ : " & unError.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same layout as SetTableStyle1_, applied to the selected-workers grid.
    ''' </summary>
    Private Sub SetTableStyle2_()

        Try
            Dim tabla As DataGridTableStyle
            Dim column As DataGridTextBoxColumn

            tabla = dtgTrab2.TableStyles.Item(0)

            column = New DataGridTextBoxColumn
            column.MappingName = "CLAVE_TRABAJADOR"
            column.HeaderText = "Trabajador"
            column.Alignment = HorizontalAlignment.Left
            column.Width = 92
            column.NullText = ""
            tabla.GridColumnStyles.Add(column)
            tabla.ReadOnly = True
            tabla.RowHeadersVisible = False

        Catch unError As Exception
            MessageBox.Show("SetTableStyle2_ : " & unError.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Moves the current row of the available grid into the selected table: ImportRow copies it and
    ''' Remove deletes the original.
    ''' </summary>
    Private Sub btnCargaUno_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCargaUno.Click
        Try
            Dim i As Integer
            Dim dtDisponibles As DataTable = DirectCast(dtgTrab1.DataSource, DataTable)
            Dim dtSeleccionados As DataTable = DirectCast(dtgTrab2.DataSource, DataTable)
            Dim bmInquirer As BindingManagerBase
            Dim row As DataRow

            If Not dtDisponibles Is Nothing AndAlso dtDisponibles.Rows.Count > 0 Then
                ' The grid's CurrencyManager gives the row under the cursor, taken from the
                ' filtered and sorted view.
                bmInquirer = dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                row = CType(bmInquirer.Current, DataRowView).Row
                dtSeleccionados.ImportRow(row)
                dtDisponibles.Rows.Remove(row)
                ' Clearing the row filter and then the key box shows the whole available list
                ' again; the text change reapplies a prefix filter with an empty prefix.
                dtDisponibles.DefaultView.RowFilter = ""
            End If
            txtClave.Text = ""
            Label3.Text = "Empleados: " & dtSeleccionados.Rows.Count
        Catch unError As Exception
            MessageBox.Show("btnCargaUno_Click : " & unError.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the current row of the selected grid back to the available table.
    ''' </summary>
    Private Sub btnQuitaUno_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnQuitaUno.Click
        Try
            Dim dtDisponibles As DataTable = DirectCast(dtgTrab1.DataSource, DataTable)
            Dim dtSeleccionados As DataTable = DirectCast(dtgTrab2.DataSource, DataTable)
            Dim bmInquirer As BindingManagerBase
            Dim row As DataRow

            If Not dtSeleccionados Is Nothing AndAlso dtSeleccionados.Rows.Count > 0 Then
                bmInquirer = dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                row = CType(bmInquirer.Current, DataRowView).Row
                dtDisponibles.ImportRow(row)
                dtSeleccionados.Rows.Remove(row)
            End If
            Label3.Text = "Empleados: " & dtSeleccionados.Rows.Count
        Catch unError As Exception
            MessageBox.Show("btnQuitaUno_Click : " & unError.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The loop bound is read once, so it runs as many times as rows existed, each pass moving
    ''' whatever row is current after the last removal.
    ''' </summary>
    Private Sub btnQuitaTodos_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnQuitaTodos.Click
        Try
            Dim i As Integer
            Dim dtDisponibles As DataTable = DirectCast(dtgTrab1.DataSource, DataTable)
            Dim dtSeleccionados As DataTable = DirectCast(dtgTrab2.DataSource, DataTable)
            Dim bmInquirer As BindingManagerBase
            Dim row As DataRow

            For i = 1 To dtSeleccionados.Rows.Count
                If Not dtSeleccionados Is Nothing AndAlso dtSeleccionados.Rows.Count > 0 Then
                    bmInquirer = dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                    row = CType(bmInquirer.Current, DataRowView).Row
                    dtDisponibles.ImportRow(row)
                    dtSeleccionados.Rows.Remove(row)
                End If
            Next i
            Label3.Text = "Empleados: " & dtSeleccionados.Rows.Count
        Catch unError As Exception
            MessageBox.Show("btnQuitaTodos_Click : " & unError.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves every available row; clearing the row filter on each pass brings rows hidden by the
    ''' key search into reach, so the starting count, which includes them, is enough.
    ''' </summary>
    Private Sub btnCargaTodos_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCargaTodos.Click
        Try
            Dim i As Integer
            Dim dtDisponibles As DataTable = DirectCast(dtgTrab1.DataSource, DataTable)
            Dim dtSeleccionados As DataTable = DirectCast(dtgTrab2.DataSource, DataTable)
            Dim bmInquirer As BindingManagerBase
            Dim row As DataRow

            For i = 1 To dtDisponibles.Rows.Count
                If Not dtDisponibles Is Nothing AndAlso dtDisponibles.Rows.Count > 0 Then
                    bmInquirer = dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                    row = CType(bmInquirer.Current, DataRowView).Row
                    dtSeleccionados.ImportRow(row)
                    dtDisponibles.Rows.Remove(row)
                    dtDisponibles.DefaultView.RowFilter = ""
                End If
            Next i
            Label3.Text = "Empleados: " & dtSeleccionados.Rows.Count
        Catch unError As Exception
            MessageBox.Show("btnCargaUno_Click : " & unError.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Filters the available list to keys starting with the typed text and highlights the first
    ''' match; the text goes into the filter expression as typed.
    ''' </summary>
    Private Sub txtClave_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        Try
            Dim dtDisponibles As DataTable = DirectCast(dtgTrab1.DataSource, DataTable)
            Dim count As Integer
            dtDisponibles.DefaultView.RowFilter = "CLAVE_TRABAJADOR like '" & txtClave.Text & "%'"
            count = dtDisponibles.DefaultView.Count
            If count > 0 Then
                dtgTrab1.Select(0)
            End If
        Catch unError As Exception
            MessageBox.Show("txtClave_TextChanged : " & unError.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the pay date of the current period by key; the first row is used, so the period
    ''' must return at least one row. Column names in a DataTable match case-insensitively, so
    ''' "FECHA_PAGO" finds the alias fecha_pago.
    ''' </summary>
    Private Sub SelFechaPago()
        Dim daFecha As New SqlClient.SqlDataAdapter("select fha65 as fecha_pago from dbDET46 where (cve64 = @periodo)", gCONFIG.CONN_STRING_BOOK)
        daFecha.SelectCommand.Parameters.AddWithValue("@periodo", cmbPeriodos.Text.Trim())
        dt = New DataTable
        daFecha.Fill(dt)
        daFecha.Dispose()
        dtpFechaPago.Value = dt.Rows(0).Item("FECHA_PAGO")
    End Sub

    ''' <summary>
    ''' When the lookup returns False the accept button is disabled and the user is told to run a
    ''' general or individual calculation first.
    ''' </summary>
    Private Sub ValidaCalculo()
        Dim lPrimerCalculo As Boolean

        lPrimerCalculo = CLS_CATALOGOS.GetCalculoPendienteByPeriodo(Me.cmbNomina.SelectedValue, Me.cmbPeriodos.Text.Trim(), Me.FiltroEmpresa.Trim())

        If Not lPrimerCalculo Then
            btnAceptar.Enabled = False
            MessageBox.Show("En este periodo existen conceptos sin calcular" & vbCrLf & "debe realizar un calculo general o individual", _
            "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Else
            btnAceptar.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Closes the form by disposing it.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Dispose(True)
    End Sub

    ''' <summary>
    ''' Resets the report path, key and information type, then takes them from the first catalog row
    ''' with a non-empty txt30; FiltraTrabajadores calls this before each reload so the chosen
    ''' receipt always matches.
    ''' </summary>
    Private Sub TomaValoresCatalogoRecibos()

        _RECIBO_ORIGINAL = ""
        _CVE_RECIBO_ = ""
        _INFO_RECIBO_ = ""

        DTRecibos = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoRecibos(cmbCatRecibos.SelectedValue)
        ' Rows with an empty path are excluded here, so the later empty check is reached only when
        ' the path is all spaces.
        rows = DTRecibos.Select("txt30 <> ''")

        If rows.Length > 0 Then
            _RECIBO_ORIGINAL = Trim(CType(rows(0)("txt30"), String))
            _CVE_RECIBO_ = Trim(CType(rows(0)("cve40"), String))
            _INFO_RECIBO_ = Trim(CType(rows(0)("INFORMACION"), String))

            If _INFO_RECIBO_ = "0" Then
                _INFO_RECIBO_ = "N"
            ElseIf _INFO_RECIBO_ = "1" Then
                _INFO_RECIBO_ = "P"
            ElseIf _INFO_RECIBO_ = "2" Then
                _INFO_RECIBO_ = "S"
            End If

            If _RECIBO_ORIGINAL.Trim() = "" Then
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
    ''' Reloads every grouping catalog for the selected company, several also limited by the user
    ''' login, then rebinds the payroll and payment-type combos.
    ''' </summary>
    Private Sub FiltraPorEmpresa()

        FiltroEmpresa = cmbEmpresa.SelectedValue

        dtCOMPANIAS = CLS_CATALOGOS.GetCatEmpresas(FiltroEmpresa.Trim())
        dtSUCURSALES = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        dtDEPARTAMENTOS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim(), "")
        dtPUESTO = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtTIPOTRABAJADOR = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        dtDIVISIONES = CLS_CATALOGOS.GetCatDivisiones(FiltroEmpresa.Trim(), "")
        dtSUPERVISORES = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetRelojSupervisores(FiltroEmpresa)


        ' After Load, the SelectedIndex assignments below fire their own handlers, so the period,
        ' worker and pay-date refresh may run more than once for one company change.
        cmbNomina.DataSource = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login, FiltroEmpresa)
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0

        cmbTipoPago.DataSource = CLS_CATALOGOS.GetCatalogoTiposPago2()
        cmbTipoPago.DisplayMember = "descripcion"
        cmbTipoPago.ValueMember = "descripcion"

        cmbAgrupacion.SelectedIndex = 0
        cmbTipoPago.SelectedIndex = 0

        ' The company list is bound directly because setting cmbAgrupacion to an index it already
        ' has does not raise its change event.
        infoLstconceptos2(lstconceptos, dtCOMPANIAS, "txt204", "cve153")

        Dim i As Integer

        lSeleccionado = True
        For i = 0 To lstconceptos.Items.Count - 1
            lstconceptos.SetItemChecked(i, lSeleccionado)
        Next i
        If lSeleccionado Then
            btnSeleccionar.Text = "Deselecionar Todas las Opciones"
        Else
            btnSeleccionar.Text = "Selecionar Todas las Opciones"
        End If
        ' Order matters: periods first, because FiltraTrabajadores and SelFechaPago both read the
        ' selected period.
        FiltraPeriodos()
        FiltraTrabajadores()
        SelFechaPago()
    End Sub

    ''' <summary>
    ''' A different receipt entry changes the report path and information type, so the worker list
    ''' is rebuilt.
    ''' </summary>
    Private Sub cmbCatRecibos_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCatRecibos.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub
End Class
End Namespace
