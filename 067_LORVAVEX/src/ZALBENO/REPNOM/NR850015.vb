' Builds a payroll receipt report. The user picks a payroll type, a period, a grouping level with
' its checked keys, and several filters, then sends the chosen workers through stored procedures
' and views the result in a Crystal Reports viewer. Load fills the combos and checks every
' grouping item, fills the periods, and only then sets lContinua. After that the change handlers
' refilter. FiltraTrabajadores builds the SQL condition fields and fills dtgTrab2 with the matched
' workers, giving dtgTrab1 an empty table of the same shape; the move buttons shift rows between
' the two. btnAceptar reuses CadenaFiltro and sends every row left in dtgTrab2 to the procedures.
Imports LORVAVEX.PROCNASA

Namespace ZALBENO.REPNOM
Public Class NR850015

    Private da As DataAccess.DataHelper
    ''' <summary>
    ''' Shared scratch table: infoLstconceptos and SelFechaPago both overwrite it, so it only holds
    ''' the result of the most recent of those two calls.
    ''' </summary>
    Private dt As DataTable
    Private row As DataRow
    Private dtPERIODOS As DataTable '     ayuda de tabla Periodos
    ''' <summary>
    ''' True when the last bulk action checked every grouping item; it decides the next toggle and
    ''' the button caption.
    ''' </summary>
    Private lSeleccionado As Boolean = False
    ''' <summary>
    ''' Stays False while Load sets the default selections, so the change handlers skip filtering
    ''' until periods exist; Load sets it to True just before the first FiltraTrabajadores.
    ''' </summary>
    Private lContinua As Boolean = False
    Private NomTabla As String
    ''' <summary>
    ''' SQL condition text over the T and N aliases, rebuilt by FiltraTrabajadores; btnAceptar
    ''' rewrites a copy of it into the grouping filter for the report procedure.
    ''' </summary>
    Private CadenaFiltro As String
    ''' <summary>
    ''' Second condition over the importe and cancelada columns, also rebuilt on every
    ''' FiltraTrabajadores call.
    ''' </summary>
    Private CadenaFiltro2 As String

#Region " Código generado por el Diseñador de Windows Forms "

    ''' <summary>
    ''' Only builds the designer controls; all data loading waits for the Load handler.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

#End Region

    Private Sub NR850015_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '======================================================================
        'objetivo : Cargar datos del formulario
        '======================================================================

        '-----
        'llamada a la rutina que arma el datagrid
        SetTableStyle1_()
        ' Both grids get their single key column once, here; calling these again would add a
        ' second column to the same style.
        SetTableStyle2_()

        ' These defaults are set while lContinua is still False, so their SelectedIndexChanged
        ' handlers do not query the workers yet.
        cmbTipoRecibo.SelectedIndex = 0
        cmbPersonal.SelectedIndex = 0
        cmbNominaCancelada.SelectedIndex = 0
        cmbMostrarDatos.SelectedIndex = 0

        '-- Muestra Nomina 
        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNomina
        cmbNomina.DisplayMember = "descripcion"
        ' The payroll key becomes SelectedValue, which FiltraPeriodos and ValidaCalculo pass on.
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0

        '-- Muestra Tipo Pago
        cmbTipoPago.DataSource = CLS_CATALOGOS.GetCatalogoTiposPago2
        cmbTipoPago.DisplayMember = "descripcion"
        ' Value and display are the same description column, so FiltraTrabajadores compares
        ' N.cve118 with the text shown in the combo.
        cmbTipoPago.ValueMember = "descripcion"

        '-- Selecciona mostrar por: Empresa
        cmbAgrupacion.SelectedIndex = 0

        '-- Especifica Todos los tipos de pago
        cmbTipoPago.SelectedIndex = 0

        '-- Muestra los recibo Original
        cmbForma.SelectedIndex = 0

        ' Grouping index 0 is selected above, so the list is loaded with the same columns that
        ' cmbAgrupacion_SelectedIndexChanged uses for index 0.
        infoLstconceptos("cve153", "txt204", "dbENC102")

        '-----
        'marco 
        lSeleccionado = True
        ' Every key starts checked, so the first worker query covers the whole grouping.
        For a As Integer = 0 To lstconceptos.Items.Count - 1
            lstconceptos.SetItemChecked(a, lSeleccionado)
        Next

        If lSeleccionado Then
            btnSeleccionar.Text = "Deselecionar Todas las Opciones"
        Else
            btnSeleccionar.Text = "Selecionar Todas las Opciones"
        End If


        '------
        FiltraPeriodos()

        '-- Marcar que ya se cargó el formulario
        lContinua = True

        '--
        FiltraTrabajadores()
        ' FiltraPeriodos must run first, because both this call and FiltraTrabajadores read
        ' cmbPeriodos.Text; SelFechaPago then puts the period's pay date into dtpFechaPago.
        SelFechaPago()

    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        '======================================================================
        'objetivo : aceptar operacion
        '======================================================================
        Dim sqlConn As SqlClient.SqlConnection = Nothing
        Dim sqlCmd As SqlClient.SqlCommand = Nothing

        Try

            ' Nothing runs unless at least one grouping key is checked; opcion 0 picks the report
            ' wording of the warning.
            If validaCampos_(0) Then
                ' The grouping caption itself is sent to the procedure and also used as the report
                ' parameter.
                Dim cCampoAgrupacion As String = cmbAgrupacion.Text.Trim

                ' The checkboxes become the single-letter flags "S" or "N" that the procedure
                ' expects.
                Dim cVerSaldos As String = IIf(chkVerSaldos.Checked, "S", "N")
                Dim cValesEspecie As String = IIf(chkValesEspecie.Checked, "S", "N")

                ' Both buttons stay disabled while the procedures and viewer run; the Finally
                ' block enables them again whether the work succeeded or failed.
                btnAceptar.Enabled = False
                btnCancelar.Enabled = False

                Dim cFiltroRT As String = CadenaFiltro.Replace("T.cve340", "CLAVE_COMPANIA")
                cFiltroRT = cFiltroRT.Replace("T.cve111", "CLAVE_SUCURSAL")
                cFiltroRT = cFiltroRT.Replace("T.cve329", "CLAVE_FACTOR")
                cFiltroRT = cFiltroRT.Replace("T.cve109", "CLAVE_DEPTO")
                cFiltroRT = cFiltroRT.Replace("N.cve118", "/")
                ' The cut keeps the text before the 6 characters " AND (" that come just before
                ' "/". In the example this leaves "(CLAVE_COMPANIA in ('01','02')) " and the
                ' trailing space is trimmed when the parameter is added. FiltraTrabajadores always
                ' appends the N.cve118 clause, so the marker is present.
                cFiltroRT = Mid(cFiltroRT, 1, InStr(cFiltroRT, "/") - 6)


                ' This uses the system connection string; the list and pay-date queries use the
                ' book connection instead.
                sqlConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                sqlConn.Open()

                Dim iTotRecords As Integer
                Dim cCadena As String
                Dim cClaveTrabajador As String


                '-----
                '-- Crea tabla temporal en pago
                sqlCmd = New SqlClient.SqlCommand
                sqlCmd.Connection = sqlConn
                ' CommandTimeout is in seconds, so the long value gives the procedures plenty of
                ' time to finish.
                sqlCmd.CommandTimeout = 30000

                '-- Creamos los datos Generales para cada periodo
                sqlCmd.CommandType = CommandType.StoredProcedure
                ' Operation "C" with an empty worker key prepares the working data before any
                ' workers are added.
                sqlCmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
                '--
                sqlCmd.Parameters.Add("@operacion", "C")
                sqlCmd.Parameters.Add("@clave_trabajador", "")
                '--
                iTotRecords = sqlCmd.ExecuteNonQuery()
                ' The same command object is reused for every call, so its parameters must be
                ' cleared each time or the names would be added twice.
                sqlCmd.Parameters.Clear()


                '-----
                '----- Crea la tabla temporal de trabajadores y llena importes 
                For Each row As DataRow In CType(dtgTrab2.DataSource, DataTable).Rows


                    cClaveTrabajador = row("CLAVE_TRABAJADOR")

                    sqlCmd.CommandType = CommandType.StoredProcedure
                    sqlCmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
                    sqlCmd.Parameters.Add("@operacion", "I")
                    sqlCmd.Parameters.Add("@clave_trabajador", cClaveTrabajador)
                    ' Operation "I" adds one worker per call, which makes one round trip per row.
                    iTotRecords = sqlCmd.ExecuteNonQuery()
                    sqlCmd.Parameters.Clear()

                Next


                '-- Llena el recibo con los datos 
                sqlCmd.CommandType = CommandType.StoredProcedure
                ' Fills the receipt data for the chosen period once every worker has been inserted
                ' by the calls above.
                sqlCmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP1_"
                '--
                sqlCmd.Parameters.Add("@periodo", cmbPeriodos.Text.Trim)
                sqlCmd.Parameters.Add("@TIPREPORTE", "NOMINA")
                ' The pay date comes from the picker that SelFechaPago filled, or from the user if
                ' they changed it.
                sqlCmd.Parameters.Add("@FECHAPAGO", dtpFechaPago.Value)
                sqlCmd.Parameters.Add("@NOMINACAN", "* NOMINA CALCULADA *")
                sqlCmd.Parameters.Add("@VERSALDOS", cVerSaldos.Trim)
                sqlCmd.Parameters.Add("@VALESESPECIE", cValesEspecie.Trim)
                sqlCmd.Parameters.Add("@AGRUPACION", cCampoAgrupacion.Trim)
                sqlCmd.Parameters.Add("@FORMATO", "R")
                sqlCmd.Parameters.Add("@OPERACION_ORIGEN", "N")
                sqlCmd.Parameters.Add("@FIN_ACTIVO", 1)
                ' Both range dates are today's date.
                sqlCmd.Parameters.Add("@FECHA_I", Now.Date)
                sqlCmd.Parameters.Add("@FECHA_F", Now.Date)
                ' Only the first character of the "show data" option is passed.
                sqlCmd.Parameters.Add("@VEREMPSUC", Mid(cmbMostrarDatos.Text.Trim, 1, 1))
                ' The trimmed grouping filter built from CadenaFiltro above.
                sqlCmd.Parameters.Add("@FILTRORT", cFiltroRT.Trim)
                '--
                iTotRecords = sqlCmd.ExecuteNonQuery()
                sqlCmd.Parameters.Clear()

                ' The wait cursor is set only after the data procedures finish, and the Finally
                ' block restores it.
                Cursor.Current = Cursors.WaitCursor

                Dim objRpt As CrystalDecisions.CrystalReports.Engine.ReportDocument
                ' Index 0 of cmbForma chooses the first report class; any other index chooses the
                ' second.
                If cmbForma.SelectedIndex = 0 Then
                    objRpt = New LORVAVEX.NR850016_R    '<- Forma Original
                Else
                    objRpt = New LORVAVEX.NR850015_R2
                End If

                objRpt.SetParameterValue("@CampoAgrupacion", cmbAgrupacion.Text.Trim)

                Dim frm1 As New CR_VISOR
                ' Logon is applied to the report before it is bound to the viewer, so the viewer
                ' can read the data.
                frm1.ReporteLogon(objRpt)
                frm1.crvVisor.ReportSource = objRpt
                ' ShowDialog blocks until the viewer closes, and only then are the viewer and
                ' report released.
                frm1.ShowDialog()
                frm1.Dispose()
                objRpt.Close()
                objRpt.Dispose()

            End If

        Catch ex As Exception
            ' Any failure in validation, SQL or reporting ends up here, and the Finally block
            ' still runs.
            MessageBox.Show("btnAceptar_Click : " + ex.Message)
        Finally
            Cursor.Current = Cursors.Default

            btnAceptar.Enabled = True
            btnCancelar.Enabled = True

            ' The connection is closed before the command and connection are disposed; each step
            ' is skipped if the object was never created.
            If sqlConn IsNot Nothing Then sqlConn.Close()
            If sqlCmd IsNot Nothing Then sqlCmd.Dispose()
            If sqlConn IsNot Nothing Then sqlConn.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Enter moves focus like Tab. Keys pressed inside child controls reach this handler only when
    ''' the form's KeyPreview property is on.
    ''' </summary>
    Private Sub NR850015_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        '======================================================================
        'objetivo : procesa enters y shift-enters para campos de control
        '======================================================================
        If e.KeyCode = Keys.Enter Then

            '-- pasa al siguiente control
            ProcessTabKey(True)

        End If

    End Sub

    ''' <summary>
    ''' Each grouping index loads a key column, a description column and a table into lstconceptos.
    ''' FiltraTrabajadores and cadenaAyuda map the same indexes to their filter fields, so the three
    ''' lists must stay in the same order. An index outside 0–5 leaves the list as it was.
    ''' </summary>
    Private Sub cmbAgrupacion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAgrupacion.SelectedIndexChanged
        '======================================================================
        'objetivo : evento que selecciona las opciones del cmbAgrupacion
        '======================================================================
        If sender Is cmbAgrupacion Then

            'selecciona la información de la lista
            If cmbAgrupacion.SelectedIndex = 0 Then
                infoLstconceptos("cve153", "txt204", "dbENC102")
            ElseIf cmbAgrupacion.SelectedIndex = 1 Then
                infoLstconceptos("cve16", "txt12", "dbENC7")
            ElseIf cmbAgrupacion.SelectedIndex = 2 Then
                infoLstconceptos("cve3", "txt2", "dbENC2")
            ElseIf cmbAgrupacion.SelectedIndex = 3 Then
                infoLstconceptos("cve1", "txt1", "dbENC1")
            ElseIf cmbAgrupacion.SelectedIndex = 4 Then
                infoLstconceptos("cve10", "txt6", "dbENC5")
            ElseIf cmbAgrupacion.SelectedIndex = 5 Then
                infoLstconceptos("cve6", "txt4", "dbENC4")
            End If

            ' After the list is reloaded, every new key is checked again and the caption is set to
            ' match below.
            lSeleccionado = True
            btnSeleccionar.Text = "Selecionar Todas las Opciones"

            '-----
            'marco 
            For a As Integer = 0 To lstconceptos.Items.Count - 1
                lstconceptos.SetItemChecked(a, lSeleccionado)
            Next


            '-----
            If lSeleccionado Then
                btnSeleccionar.Text = "Deselecionar Todas las Opciones"
            Else
                btnSeleccionar.Text = "Selecionar Todas las Opciones"
            End If


            '------
            If lContinua Then FiltraTrabajadores()

        End If
    End Sub

    ''' <summary>
    ''' Each click flips between checking and unchecking every key, then requeries the workers. With
    ''' nothing checked, the worker filter becomes an empty IN list.
    ''' </summary>
    Private Sub btnSeleccionar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionar.Click
        '================================================================================
        'objetivo : selecciona o deselecciona alguno de los periodos de la lista
        '================================================================================
        lSeleccionado = Not lSeleccionado

        '-----
        'marco 
        For a As Integer = 0 To lstconceptos.Items.Count - 1
            lstconceptos.SetItemChecked(a, lSeleccionado)
        Next


        '-----
        If lSeleccionado Then
            btnSeleccionar.Text = "Deselecionar Todas las Opciones"
        Else
            btnSeleccionar.Text = "Selecionar Todas las Opciones"
        End If

        '------
        FiltraTrabajadores()

    End Sub
    ''' <summary>
    ''' Shows a hint in the status bar for the control that gains focus.
    ''' </summary>
    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.GotFocus, cmbAgrupacion.GotFocus, btnSeleccionar.GotFocus, lstconceptos.GotFocus, cmbTipoPago.GotFocus
        '=====================================================================
        'objetivo : despliega mensaje descriptor del campo 
        '=====================================================================
        If sender Is cmbAgrupacion Then
            sbpMensaje.Text = "Seleccione una Opción"

        ElseIf sender Is lstconceptos Then
            sbpMensaje.Text = "Seleccione una o varias Opciones"

        ElseIf sender Is btnSeleccionar Then
            sbpMensaje.Text = "Seleccionar o Deseleccionar todas las opciones"

        ElseIf sender Is cmbTipoPago Then
            sbpMensaje.Text = "Seleccione el Tipo de Pago a Consultar"

        ElseIf sender Is btnAceptar Then
            ' cadenaAyuda with opcion 1 builds a condition like "dbENC77.cve340 in ('A','B')" from
            ' the checked keys; the status text is then blanked.
            Dim cCadena As String = cadenaAyuda("", "", "(", ")", 1)
            sbpMensaje.Text = ""

        End If

    End Sub

    ''' <summary>
    ''' Returns True when at least one key is checked. On False it moves focus to btnSeleccionar so
    ''' the user can check keys; opcion 0 shows the report wording, and any other value shows the
    ''' employee help wording.
    ''' </summary>
    Private Function validaCampos_(ByVal opcion As Integer) As Boolean
        '=====================================================================
        'objetivo : Validar que se seleccione al menos un tipo de nomina
        '=====================================================================
        Dim resp As Boolean = lstconceptos.CheckedItems.Count > 0
        If Not resp Then
            btnSeleccionar.Focus()

            If opcion = 0 Then
                MessageBox.Show("Seleccione Concepto(s) a consultar", "Presione el botón para continuar", _
                System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                MessageBox.Show("Necesita seleccionar un Concepto(s) para la ayuda de Empleados", "Presione el botón para continuar", _
                System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If

        Return resp

    End Function

    ''' <summary>
    ''' Builds "select &lt;clave&gt; as Clave, &lt;descripcion&gt; as Descripcion from
    ''' &lt;tabla&gt;" from the arguments and binds the result to lstconceptos. The aliases give the
    ''' list fixed names for display and value whatever table was chosen. Callers set the check
    ''' state again after each reload.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clave As String, ByVal descripcion As String, ByVal tabla As String)
        '=====================================================================
        'objetivo : funcion que realiza el select con la informacion requerida 
        'de la tabla 
        '=====================================================================
        '-----
        'toma el valor de los campos
        dt = DataAccess.SqlHelper.ExecuteDatatable("select " + clave + " as Clave, " + descripcion + _
        " as Descripcion from " + tabla, gCONFIG.CONN_STRING_BOOK)

        '-----
        'lstconceptos 
        lstconceptos.DataSource = dt
        lstconceptos.DisplayMember = "Descripcion"
        lstconceptos.ValueMember = "Clave"

    End Function

    ''' <summary>
    ''' Returns "&lt;campo&gt; in &lt;charini&gt;'k1','k2'&lt;charfin&gt; And " from the checked
    ''' keys. Example: with "dbENC77.cve340", "(" and ")", and keys A and B checked, the result is
    ''' "dbENC77.cve340 in ('A','B') And ". The trailing " And " lets callers chain it or cut it
    ''' off.
    ''' </summary>
    Public Function armaCadenaSQL(ByVal campo As String, _
    ByVal charini As String, _
    ByVal charfin As String) As String

        'variables locales
        Dim cadena As String
        Dim i As Integer
        Dim items As CheckedListBox.CheckedItemCollection
        'inicializacion de variables
        cadena = campo + " in " + charini


        items = lstconceptos.CheckedItems
        For i = 0 To items.Count - 1
            ' Each checked item is made the selected item so that SelectedValue returns its key;
            ' the list is left with the last checked item selected.
            lstconceptos.SelectedItem = items(i)
            cadena = cadena + _
            "'" + lstconceptos.SelectedValue.ToString.Trim + "',"
        Next

        ' Drops the last character, which is the comma after the final key. With no keys checked
        ' it drops charini instead.
        cadena = Mid(cadena, 1, Len(cadena) - 1)
        cadena = cadena + charfin + " And "

        armaCadenaSQL = cadena

    End Function

    ''' <summary>
    ''' Picks the dbENC77 field for the current grouping index and wraps char1/char2 around it
    ''' before calling armaCadenaSQL. Every branch leaves campo2 empty, so any opcion other than 1
    ''' passes only char1 and char2 as the field.
    ''' </summary>
    Public Function cadenaAyuda(ByVal char1 As String, _
    ByVal char2 As String, _
    ByVal char3 As String, _
    ByVal char4 As String, _
    ByVal opcion As Integer) As String
        Dim cadena As String
        Dim campo As String
        Dim campo2 As String

        If cmbAgrupacion.SelectedIndex = 0 Then

            campo = "dbENC77.cve340"
            campo2 = ""

        ElseIf cmbAgrupacion.SelectedIndex = 1 Then

            campo = "dbENC77.cve111"
            campo2 = ""

        ElseIf cmbAgrupacion.SelectedIndex = 2 Then
            campo = "dbENC77.cve109"
            campo2 = ""

        ElseIf cmbAgrupacion.SelectedIndex = 3 Then
            campo = "dbENC77.cve342"
            campo2 = ""

        ElseIf cmbAgrupacion.SelectedIndex = 4 Then
            campo = "dbENC77.cve110"
            campo2 = ""

        ElseIf cmbAgrupacion.SelectedIndex = 5 Then
            campo = "dbENC77.cve329"
            campo2 = ""

        End If

        If opcion = 1 Then

            'llamada a la funcion de creación de cadenas
            cadena = armaCadenaSQL(char1 + campo + char2, char3, char4)

        Else
            cadena = armaCadenaSQL(char1 + campo2 + char2, char3, char4)

        End If

        '----- le quita el último paréntesis y el último and

        cadena = Mid(cadena, 1, (Len(cadena)) - 5)

        cadenaAyuda = cadena

    End Function

    ''' <summary>
    ''' A new payroll type reloads its periods, but only after Load. The period change that follows
    ''' refreshes the workers and pay date through cmbPeriodos_SelectedIndexChanged.
    ''' </summary>
    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        '======================================================================
        'objetivo : Muestra los periodos del tipo de nomina seleccionada
        '======================================================================

        '------
        If lContinua Then FiltraPeriodos()

    End Sub

    ''' <summary>
    ''' Both the worker list and the pay date depend on the period text, so both are refreshed
    ''' together.
    ''' </summary>
    Private Sub cmbPeriodos_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPeriodos.SelectedIndexChanged
        '======================================================================
        'objetivo : Filtra los trabajadores para el cmbPeriodos seleccionado
        '======================================================================

        If lContinua Then
            FiltraTrabajadores()
            SelFechaPago()
        End If

    End Sub

    Private Sub cmbTipoPago_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTipoPago.SelectedIndexChanged
        '======================================================================
        'objetivo : Filtra los trabajadores para cmbTipoPago seleccionado
        '======================================================================

        '------
        If lContinua Then FiltraTrabajadores()

    End Sub

    Private Sub cmbTipoRecibo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTipoRecibo.SelectedIndexChanged
        '======================================================================
        'objetivo : Filtra los trabajadores para cmbTipoRecibo seleccionado
        '======================================================================

        '------
        If lContinua Then FiltraTrabajadores()

    End Sub

    Private Sub cmbPersonal_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPersonal.SelectedIndexChanged
        '======================================================================
        'objetivo : Filtra los trabajadores para cmbPersonal seleccionado
        '======================================================================

        '------
        If lContinua Then FiltraTrabajadores()

    End Sub

    Private Sub cmbNominaCancelada_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNominaCancelada.SelectedIndexChanged
        '======================================================================
        'objetivo : Filtra los trabajadores para cmbNominaCancelada seleccionado
        '======================================================================

        '------
        If lContinua Then FiltraTrabajadores()

    End Sub

    ''' <summary>
    ''' Check changes in the list apply when focus leaves it. This handler does not test lContinua.
    ''' </summary>
    Private Sub lstconceptos_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstconceptos.LostFocus
        '======================================================================
        'objetivo : Filtra los trabajadores para lstconceptos seleccionado
        '======================================================================

        '------
        FiltraTrabajadores()

    End Sub

    ''' <summary>
    ''' Reloads the periods of the selected payroll type and selects the first one. An empty period
    ''' table makes the SelectedIndex assignment throw.
    ''' </summary>
    Private Sub FiltraPeriodos()
        '======================================================================
        'objetivo : Filtra la tabla de Periodos de acuerdo al tipo de Nomina
        '           Seleccionada
        '======================================================================

        '------
        dtPERIODOS = CLS_PERIODO.GetPeriodosByTipoNomina(cmbNomina.SelectedValue)
        cmbPeriodos.DataSource = dtPERIODOS
        cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
        cmbPeriodos.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Builds CadenaFiltro from the grouping field and the checked keys, with quotes doubled.
    ''' Example: grouping 0 with keys 01 and 0'2 gives "(T.cve340 in ('01','0''2'))". Payment type
    ''' and staff clauses are then added. CadenaFiltro2 is built from the receipt type and
    ''' cancellation choices. The query result goes to dtgTrab2, and dtgTrab1 gets an empty copy.
    ''' </summary>
    Private Sub FiltraTrabajadores()
        '======================================================================
        'objetivo : Filtra la tabla de trabajadores para cmbPeriodos seleccionado
        '======================================================================


        '------
        Dim dtOK As DataTable
        Dim dtCancel As DataTable

        Dim cCampoAgrupacion As String

        If cmbAgrupacion.SelectedIndex = 0 Then
            cCampoAgrupacion = "T.cve340"
        ElseIf cmbAgrupacion.SelectedIndex = 1 Then
            cCampoAgrupacion = "T.cve111"
        ElseIf cmbAgrupacion.SelectedIndex = 2 Then
            cCampoAgrupacion = "T.cve109"
        ElseIf cmbAgrupacion.SelectedIndex = 3 Then
            cCampoAgrupacion = "T.cve342"
        ElseIf cmbAgrupacion.SelectedIndex = 4 Then
            cCampoAgrupacion = "T.cve110"
        ElseIf cmbAgrupacion.SelectedIndex = 5 Then
            cCampoAgrupacion = "T.cve329"
        End If

        Dim items As CheckedListBox.CheckedItemCollection
        items = lstconceptos.CheckedItems

        '----- Forma DataSource
        If items.Count > 0 Then
            Dim f As Integer

            Dim cClave As String
            CadenaFiltro = "(" & cCampoAgrupacion & " in ("
            For f = 0 To items.Count - 1
                lstconceptos.SelectedItem = items(f)
                cClave = lstconceptos.SelectedValue.ToString.Trim
                CadenaFiltro &= "'" & cClave.Replace("'", "''") & "'"
                If f < items.Count - 1 Then
                    CadenaFiltro &= ","
                End If
            Next
            CadenaFiltro &= "))"

        Else
            ' With no keys checked the IN list holds only an empty string, so the condition still
            ' parses and matches only blank keys.
            CadenaFiltro = "(" & cCampoAgrupacion & " in (''))"

        End If

        If cmbTipoPago.SelectedIndex = 0 Then
            CadenaFiltro &= " AND (N.cve118 <> 'TODOS')"
        Else
            CadenaFiltro &= " AND (N.cve118 = '" & cmbTipoPago.Text.Trim.Replace("'", "''") & "')"
        End If

        If cmbPersonal.SelectedIndex = 0 Then
            CadenaFiltro &= " AND (T.cve343 = 'SI') "
        ElseIf cmbPersonal.SelectedIndex = 1 Then
            CadenaFiltro &= " AND (T.cve343 = 'NO') "
        ElseIf cmbPersonal.SelectedIndex = 2 Then
            ' Staff index 2 adds no condition, so both SI and NO workers pass.
            CadenaFiltro &= " "
        End If

        '----
        If cmbTipoRecibo.SelectedIndex = 0 Then
            ' Receipt index 0 accepts zero and non-zero amounts alike; 1 and 2 keep only non-zero
            ' or only zero amounts.
            CadenaFiltro2 = " ((importe <> 0) or (importe = 0))"
        ElseIf cmbTipoRecibo.SelectedIndex = 1 Then
            CadenaFiltro2 = " (importe <> 0) "
        ElseIf cmbTipoRecibo.SelectedIndex = 2 Then
            CadenaFiltro2 = " (importe = 0) "
        End If

        '-----
        If cmbNominaCancelada.SelectedIndex = 0 Then
            ' Cancellation index 0 keeps rows with cancelada 'NO' and index 1 keeps 'SI'; any
            ' other index adds no cancellation condition.
            CadenaFiltro2 &= " and (cancelada = 'NO') "
        ElseIf cmbNominaCancelada.SelectedIndex = 1 Then
            CadenaFiltro2 &= " and (cancelada = 'SI') "
        End If

        '-- Trabajadores con Calculo Total
        '-----
        dtCancel = CLS_CATALOGOS.GetTrabajadoresByPeriodo(cmbPeriodos.Text.Trim, CadenaFiltro, CadenaFiltro2, _
        "N", 0, Now.Date, Now.Date, "", "", "N")               'utilizamos la misma consulta

        '-- Se carga la información en el DataGrid
        dtCancel.DefaultView.Sort = "CLAVE_TRABAJADOR"
        ' AllowNew is off so the grid shows no blank row for new entries; the move buttons are the
        ' only way rows change.
        dtCancel.DefaultView.AllowNew = False
        ' Clone copies only the columns, so dtgTrab1 starts empty with the same shape as dtgTrab2
        ' and can take imported rows.
        dtOK = dtCancel.Clone
        dtOK.DefaultView.Sort = "CLAVE_TRABAJADOR"
        dtOK.DefaultView.AllowNew = False

        dtgTrab1.DataSource = dtOK
        dtgTrab2.DataSource = dtCancel
        ' The count is that of dtgTrab2, which is the set of workers the report will use.
        Label3.Text = "Empleados: " & dtCancel.Rows.Count

        '-- Valida Calculo Correcto.
        ValidaCalculo()

    End Sub


    ''' <summary>
    ''' Adds a read-only column for CLAVE_TRABAJADOR, 92 pixels wide, to the first table style of
    ''' dtgTrab1. This needs a table style already defined for the grid. Null keys show as empty
    ''' text.
    ''' </summary>
    Private Sub SetTableStyle1_()
        '======================================================================
        'objetivo : arma el datagrid  
        '======================================================================
        Try

            '-----
            'definición de variables
            Dim myTableStyle As DataGridTableStyle
            Dim myclave As DataGridTextBoxColumn

            '-----
            'Carga de valores
            myTableStyle = dtgTrab1.TableStyles(0)

            'Clave del Trabajador
            myclave = New DataGridTextBoxColumn
            myclave.MappingName = "CLAVE_TRABAJADOR"
            myclave.HeaderText = "Trabajador"
            myclave.Alignment = HorizontalAlignment.Left
            myclave.Width = 92
            myclave.NullText = ""
            myTableStyle.GridColumnStyles.Add(myclave)

            myTableStyle.ReadOnly = True
            myTableStyle.RowHeadersVisible = False


        Catch ex As Exception
            MessageBox.Show("SetTableStyle1_ : " + ex.Message)
            Exit Sub
        End Try

    End Sub
    ''' <summary>
    ''' Same layout as SetTableStyle1_, applied to dtgTrab2 so both grids look alike.
    ''' </summary>
    Private Sub SetTableStyle2_()
        '======================================================================
        'objetivo : arma el datagrid  
        '======================================================================
        Try

            '-----
            'definición de variables
            Dim myTableStyle As DataGridTableStyle
            Dim myclave As DataGridTextBoxColumn

            '-----
            'Carga de valores
            myTableStyle = dtgTrab2.TableStyles(0)

            'Clave del Trabajador
            myclave = New DataGridTextBoxColumn
            myclave.MappingName = "CLAVE_TRABAJADOR"
            myclave.HeaderText = "Trabajador"
            myclave.Alignment = HorizontalAlignment.Left
            myclave.Width = 92
            myclave.NullText = ""
            myTableStyle.GridColumnStyles.Add(myclave)

            myTableStyle.ReadOnly = True
            myTableStyle.RowHeadersVisible = False


        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " + ex.Message)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Moves the current row of dtgTrab1 into dtgTrab2: the values are imported first, then the row
    ''' is removed from its table. Nothing happens when dtgTrab1 is empty.
    ''' </summary>
    Private Sub btnCargaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaUno.Click
        '===========================================================================
        'objetivo : button que carga el renglon del datagrid 
        '============================================================================
        Try
            '----- Variables de trabajo
            Dim dtSep As DataTable
            Dim dtTrab As DataTable
            Dim row As DataRow
            Dim cm As BindingManagerBase

            '------ Carga la información de datos

            'Toma la info del datagrid de trabajadores
            dtSep = CType(dtgTrab1.DataSource, DataTable)
            dtTrab = CType(dtgTrab2.DataSource, DataTable)

            '-----  Elimina de los trabajado segun el renglon seleccionado del dataSep
            If Not dtSep Is Nothing Then
                If dtSep.Rows.Count > 0 Then
                    ' The binding manager for the table gives the row under the grid's cursor,
                    ' which can be a row picked by the txtClave filter.
                    cm = dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                    row = CType(cm.Current, DataRowView).Row

                    dtTrab.ImportRow(row)
                    dtSep.Rows.Remove(row)

                    ' Clearing the filter shows every remaining unselected worker again.
                    dtSep.DefaultView.RowFilter = ""
                End If
            End If

            '------ Limpiar las cajas de ayuda 
            txtClave.Text = ""

            ' The count refers to dtgTrab2.
            Label3.Text = "Empleados: " & dtTrab.Rows.Count

        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " + ex.Message)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Moves the current row of dtgTrab2 back into dtgTrab1, copying it before removing it, so it
    ''' drops out of the report set.
    ''' </summary>
    Private Sub btnQuitaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaUno.Click
        '============================================================================
        'objetivo : elimina el renglon del datagrid seleccionado   
        '============================================================================
        Try
            '----- Variables de trabajo
            Dim dtSep As DataTable
            Dim dtTrab As DataTable
            Dim row As DataRow
            Dim cm As BindingManagerBase

            '------ Carga la información de datos

            'Toma la info del datagrid de trabajadores
            dtSep = CType(dtgTrab1.DataSource, DataTable)
            dtTrab = CType(dtgTrab2.DataSource, DataTable)


            '-----  Elimina de los trabajado segun el renglon seleccionado del dataSep
            If Not dtTrab Is Nothing Then
                If dtTrab.Rows.Count > 0 Then

                    cm = dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                    row = CType(cm.Current, DataRowView).Row

                    dtSep.ImportRow(row)
                    dtTrab.Rows.Remove(row)

                End If

            End If

            Label3.Text = "Empleados: " & dtTrab.Rows.Count

        Catch ex As Exception
            MessageBox.Show("btnQuitaUno_Click : " + ex.Message)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' The loop count is fixed at the starting row count. Each pass moves whichever row is current
    ''' in dtgTrab2 to dtgTrab1, so three rows take three passes and leave dtgTrab2 empty.
    ''' </summary>
    Private Sub btnQuitaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaTodos.Click
        '============================================================================
        'objetivo : elimina renglon por renglon  
        '============================================================================
        Try
            '----- Variables de trabajo
            Dim dtSep As DataTable
            Dim dtTrab As DataTable
            Dim row As DataRow
            Dim cm As BindingManagerBase

            '------ Carga la información de datos

            'Toma la info del datagrid de trabajadores
            dtSep = CType(dtgTrab1.DataSource, DataTable)
            dtTrab = CType(dtgTrab2.DataSource, DataTable)


            '-----  Elimina de los trabajado segun el renglon seleccionado del dataSep
            For reg As Integer = 1 To dtTrab.Rows.Count

                If Not dtTrab Is Nothing Then
                    If dtTrab.Rows.Count > 0 Then

                        cm = dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                        row = CType(cm.Current, DataRowView).Row

                        dtSep.ImportRow(row)
                        dtTrab.Rows.Remove(row)

                    End If
                End If

            Next

            Label3.Text = "Empleados: " & dtTrab.Rows.Count

        Catch ex As Exception
            MessageBox.Show("btnQuitaTodos_Click : " + ex.Message)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Moves every row of dtgTrab1 into dtgTrab2, one current row per pass.
    ''' </summary>
    Private Sub btnCargaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaTodos.Click
        '============================================================================
        'objetivo : carga todos los renglones del dataGrid 
        '============================================================================
        Try
            '----- Variables de trabajo
            Dim dtSep As DataTable
            Dim dtTrab As DataTable
            Dim row As DataRow
            Dim cm As BindingManagerBase

            '------ Carga la información de datos

            'Toma la info del datagrid de trabajadores
            dtSep = CType(dtgTrab1.DataSource, DataTable)
            dtTrab = CType(dtgTrab2.DataSource, DataTable)

            ' The upper bound is read once before the loop, so removing rows inside the loop does
            ' not shorten the number of passes.
            For reg As Integer = 1 To dtSep.Rows.Count

                If Not dtSep Is Nothing Then
                    If dtSep.Rows.Count > 0 Then
                        cm = dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                        row = CType(cm.Current, DataRowView).Row

                        dtTrab.ImportRow(row)
                        dtSep.Rows.Remove(row)

                        ' The filter is cleared each pass, so the next current row is taken from
                        ' all remaining rows, not just the ones the filter showed.
                        dtSep.DefaultView.RowFilter = ""
                    End If
                End If

            Next


            Label3.Text = "Empleados: " & dtTrab.Rows.Count

        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " + ex.Message)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Filters dtgTrab1 to keys that start with the typed text and selects the first visible row,
    ''' so btnCargaUno moves that worker. Example: "12" gives "CLAVE_TRABAJADOR like '12%'", and
    ''' empty text matches every row.
    ''' </summary>
    Private Sub txtClave_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        '============================================================================
        'objetivo : filtra el registro del datagrid1   
        '============================================================================
        Try
            '----- Variables de trabajo
            Dim filas As Integer
            Dim dtSep As DataTable

            'Toma la info del datagrid de trabajadores
            dtSep = CType(dtgTrab1.DataSource, DataTable)
            ' Single quotes are doubled so a quote typed by the user stays part of the LIKE
            ' pattern.
            dtSep.DefaultView.RowFilter = "CLAVE_TRABAJADOR like '" + txtClave.Text.Replace("'", "''") + "%'"

            'Observar si se ha filtrado un renglon o deshabilitar el datagrid 
            filas = dtSep.DefaultView.Count
            If filas > 0 Then
                dtgTrab1.Select(0)
            End If

        Catch ex As Exception
            MessageBox.Show("txtClave_TextChanged : " + ex.Message)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Reads the pay date of the selected period and puts it in dtpFechaPago. It overwrites the
    ''' shared dt field. The period must return at least one row, or the Rows(0) lookup throws.
    ''' </summary>
    Private Sub SelFechaPago()
        '------
        dt = DataAccess.SqlHelper.ExecuteDatatable("select fha65 as fecha_pago from dbDET46 where (cve64 = '" & cmbPeriodos.Text.Trim.Replace("'", "''") & "')", gCONFIG.CONN_STRING_BOOK)
        dtpFechaPago.Value = CDate(dt.Rows(0)("FECHA_PAGO"))

    End Sub

    ''' <summary>
    ''' Asks whether the period's calculation is complete for the selected payroll type. When it is
    ''' not, btnAceptar is disabled and an error is shown; otherwise btnAceptar is enabled. The
    ''' Finally block of btnAceptar_Click enables the button again on its own.
    ''' </summary>
    Private Sub ValidaCalculo()
        '------
        Dim lCalculoCompl As Boolean = CLS_CATALOGOS.GetCalculoPendienteByPeriodo(cmbNomina.SelectedValue, _
        cmbPeriodos.Text.Trim, "")

        'Si no se ha realizado algun calculo por lo menos hasta la opcion de derechos 
        '   que es la ultima del proceso de calculo de toda la nomina se envia mensaje 
        '   que se debe de realizar el calculo

        If Not lCalculoCompl Then
            btnAceptar.Enabled = False
            MessageBox.Show("En este periodo existen conceptos sin calcular" & vbCrLf & _
            "debe realizar un calculo general o individual", "Proceso Abortado", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            btnAceptar.Enabled = True
        End If

    End Sub

End Class
End Namespace
