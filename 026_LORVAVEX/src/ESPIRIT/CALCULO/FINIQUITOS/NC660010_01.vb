' Lets a user pick a worker of one company, shows that worker's data, derives the service period,
' the integration-factor bracket and the monthly accumulated amounts, and edits the concept lines
' of a finiquito request before saving it. The caller sets ClaveEmpresa, and optionally a stored
' RequisicionFiniquitos, before the form loads. Choosing a worker runs LoadTrabajadrInformation,
' which fills labels that later lookups and FillRequisicionFiniquitoObject read back, so those
' steps run in a fixed order. The grid's CONCEPTOS table is the working copy of the lines. Grabar
' copies it into zReqResFiniquito, calls Save, then deletes the stored lines queued in
' m_ConceptosBorrados.
Imports LORVAVEX.ESPIRIT.Layers.Entity
Imports LORVAVEX.ESPIRIT.Layers.Business
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.exception

Namespace ESPIRIT.CALCULO.FINIQUITOS
''' <summary>
''' Labels are more than display: their Text and Tag values are read again by the SQL lookups, the
''' salary check and FillRequisicionFiniquitoObject, so changing a label's format affects those
''' readers.
''' </summary>
Public Class NC660010_01
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds every worker of ClaveEmpresa, loaded once in Load. It feeds the F4 help and is
    ''' filtered by CLAVE_TRABAJADOR to confirm a key and to read tipo_nomina.
    ''' </summary>
    Dim dtTRABAJADORES As DataTable
    ''' <summary>
    ''' Worker currently shown, replaced on each LoadTrabajador call. The salary check, the monthly
    ''' amounts and FillRequisicionFiniquitoObject read it afterwards.
    ''' </summary>
    Dim mTRABAJADOR As CLS_TRABAJADOR
    ''' <summary>
    ''' Set to False while the help dialog or the unknown-key message is open, and back to True
    ''' afterwards.
    ''' </summary>
    Dim lContinua As Boolean = True
    ''' <summary>
    ''' Request being edited. It is Nothing until a worker is loaded or the caller assigns one, and
    ''' an ID above zero marks a request already stored.
    ''' </summary>
    Dim m_RequisicionFiniquitos As CLS_RequisicionFiniquitoInfo
    Dim m_ClaveEmpresa As String
    ''' <summary>
    ''' IDs of stored lines removed from the grid. They are deleted from the database only after
    ''' Save reports success, and the list is never emptied because the form closes right after.
    ''' </summary>
    Dim m_ConceptosBorrados As New List(Of Integer)

    ''' <summary>
    ''' Assign a stored request here before showing the form to edit it; after a save it holds the
    ''' lines that were sent to Save.
    ''' </summary>
    Public Property RequisicionFiniquitos() As CLS_RequisicionFiniquitoInfo
        Get
            Return m_RequisicionFiniquitos
        End Get
        Set(ByVal value As CLS_RequisicionFiniquitoInfo)
            m_RequisicionFiniquitos = value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before Load runs, since Load passes it to the worker query.
    ''' </summary>
    Public Property ClaveEmpresa() As String
        Get
            Return m_ClaveEmpresa
        End Get
        Set(ByVal value As String)
            m_ClaveEmpresa = value
        End Set
    End Property

    ''' <summary>
    ''' Order matters: the grid table must exist before llenaCampos_ appends rows to it, and
    ''' dtTRABAJADORES must be loaded before llenaCampos_ validates the stored worker key. Any
    ''' exception stops the remaining steps and is shown as an information message.
    ''' </summary>
    Private Sub NC660010_01_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LimpiaCampos_()
            SetTableStyle_()
            CreateTablaConceptos_()

            dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresTodosEmpresaPfl(m_ClaveEmpresa)

            ' A request whose ID is zero or less is not shown here; one is built later, when a
            ' worker is chosen.
            If ((Not m_RequisicionFiniquitos Is Nothing) AndAlso (m_RequisicionFiniquitos.ID > 0)) Then
                llenaCampos_()
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' F4 opens the worker help; after it closes, focus moves to the entry date whether or not a
    ''' worker was picked.
    ''' </summary>
    Private Sub txtClaveTrabajador_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveTrabajador.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaTrabajadores_()
            lContinua = True
            dtpFechaIngreso.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Same help flow as F4, started by a double click.
    ''' </summary>
    Private Sub txtClaveTrabajador_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.DoubleClick
        lContinua = False
        ayudaTrabajadores_()
        lContinua = True
        dtpFechaIngreso.Focus()
    End Sub

    Private Sub txtClaveTrabajador_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.GotFocus
        staBar.Panels(1).Text = "<F4> Ayuda trabajadores"
    End Sub

    ''' <summary>
    ''' Needs a request object, which exists after a worker is loaded or a stored request is passed
    ''' in. The grid's table goes to NC660010_03, and whatever table the dialog holds afterwards is
    ''' bound back, however the dialog was closed.
    ''' </summary>
    Private Sub btnAgregarConcepto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregarConcepto.Click
        If Not m_RequisicionFiniquitos Is Nothing Then
            Using frm As New NC660010_03
                frm.dtConceptos = TryCast(dgDatos.DataSource, DataTable)
                frm.ShowDialog()

                dgDatos.DataSource = frm.dtConceptos
            End Using
        Else
            MessageBox.Show("Debe seleccionar un trabajador.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Stored lines (ID above zero) are dropped from the request's list and queued in
    ''' m_ConceptosBorrados; lines without an ID only leave the grid. Only the first row with the
    ''' chosen key is removed, so duplicate keys need one click each.
    ''' </summary>
    Private Sub btnEliminarConcepto_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEliminarConcepto.Click
        If dgDatos.CurrentRowIndex < 0 Then
            Exit Sub
        End If

        ' Column 1 is CLAVE_CONCEPTO in the table style, right after the hidden ID column at index
        ' 0.
        Dim claveConcepto As String = CStr(dgDatos.Item(dgDatos.CurrentRowIndex, 1))

        If Not String.IsNullOrEmpty(claveConcepto) Then
            Dim dt As DataTable = TryCast(dgDatos.DataSource, DataTable)
            ' The row is found by key rather than by CurrentRowIndex because the grid shows the
            ' default view sorted by orden, so grid positions need not match table positions.
            Dim drCon() As DataRow = dt.Select("CLAVE_CONCEPTO='" & claveConcepto & "'")

            If drCon.Length > 0 Then
                ' A null ID means the line was added in this session and has nothing stored to
                ' delete.
                Dim idCon As Integer = IIf(IsDBNull(drCon(0)("ID")), 0, drCon(0)("ID"))
                If idCon > 0 Then
                    m_RequisicionFiniquitos.zReqResFiniquito.RemoveAll(Function(x) x.ID = idCon)
                    m_ConceptosBorrados.Add(idCon)
                End If
                dt.Rows.Remove(drCon(0))
            End If
        End If
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Rebuilds the request's lines from the grid: stored lines are updated in place by ID, and the
    ''' rest are appended as new entries before the request goes to Save. Only a positive result
    ''' from Save runs the deletions, the message and Close; zero or less leaves the form open with
    ''' no message. Validation failures are thrown so the single Catch shows them.
    ''' </summary>
    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            If Not m_RequisicionFiniquitos Is Nothing Then
                If TypeOf dgDatos.DataSource Is DataTable AndAlso _
                   CType(dgDatos.DataSource, DataTable).Rows.Count > 0 Then

                    'Recuperamos los conceptos
                    Dim bal As New CLS_RequisicionFiniquitosBAL
                    Dim i As Integer = 0
                    ' New entries left by an earlier, unsuccessful save attempt are cleared first
                    ' so a retry does not append them twice.
                    m_RequisicionFiniquitos.zReqResFiniquito.RemoveAll(Function(x) x.ID = 0)

                    For Each dr As DataRow In CType(dgDatos.DataSource, DataTable).Rows
                        ' A null ID becomes 0, marking a line added in this session.
                        Dim id As Integer = IIf(IsDBNull(dr("ID")), 0, dr("ID"))

                        If id > 0 Then
                            ' Each grid ID came from this list through llenaCampos_, and removals
                            ' drop it from both, so the index is expected to exist. A -1 would
                            ' make the indexer throw, and the Catch would show it.
                            Dim ii As Integer = m_RequisicionFiniquitos.zReqResFiniquito.FindIndex(Function(x) x.ID = id)
                            With m_RequisicionFiniquitos.zReqResFiniquito(ii)
                                ' DataRow lookup by column name falls back to a case-insensitive
                                ' match, so "Cap1" and "Total" reach the table's "cap1" and
                                ' "total" columns.
                                .CAP1 = dr("Cap1")
                                .CAP2 = dr("Cap2")
                                .CAP3 = dr("Cap3")
                                .CAPTURADO = True
                                .CLAVE_CONCEPTO = dr("CLAVE_CONCEPTO")
                                .TOTAL = dr("Total")
                            End With
                        Else
                            ' ID stays at its default, so Save receives it as a new line.
                            Dim c As New CLS_RequisicionResFiniquitoInfo

                            With c
                                .CAP1 = dr("Cap1")
                                .CAP2 = dr("Cap2")
                                .CAP3 = dr("Cap3")
                                .CAPTURADO = True
                                .CLAVE_CONCEPTO = dr("CLAVE_CONCEPTO")
                                .TOTAL = dr("Total")
                            End With

                            m_RequisicionFiniquitos.zReqResFiniquito.Add(c)
                        End If
                    Next

                    i = bal.Save(m_RequisicionFiniquitos)
                    If i > 0 Then
                        ' Save only inserts and updates lines, so the removed saved lines are deleted here.
                        For Each idBorrado As Integer In m_ConceptosBorrados
                            ' Each deletion opens its own connection, separate from Save. If one
                            ' fails, the Catch shows it and the form stays open with the queue
                            ' intact.
                            Using cn As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST), cmd As New SqlClient.SqlCommand("DELETE FROM dbREQRESFINIQUITO WHERE ID = @ID", cn)
                                cmd.Parameters.AddWithValue("@ID", idBorrado)
                                cn.Open()
                                cmd.ExecuteNonQuery()
                            End Using
                        Next
                        MessageBox.Show("Registros actualizados.", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)

                        Me.Close()
                    End If
                Else
                    Throw New Exception("No tiene conceptos configurados para el trabajador.")
                End If
            Else
                Throw New Exception("Debe seleccionar un trabajador.")
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            ' Restored in Finally so neither an exception nor a validation message leaves the wait
            ' cursor on.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Handles both pickers and copies both values on every change, so the request follows the
    ''' pickers, including changes made in code by LimpiaCampos_ and LoadTrabajador. It does not
    ''' recompute the service period.
    ''' </summary>
    Private Sub dtpFechaIngreso_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFechaIngreso.ValueChanged, dtpFechaBaja.ValueChanged
        If Not m_RequisicionFiniquitos Is Nothing Then
            With m_RequisicionFiniquitos
                .FECHA_BAJA = dtpFechaBaja.Value
                .FECHA_INGRESO = dtpFechaIngreso.Value
            End With
        End If
    End Sub

    ''' <summary>
    ''' Creates the empty CONCEPTOS table behind the grid. Its ID column stays null for lines not
    ''' yet stored, which btnEliminarConcepto and Grabar both rely on.
    ''' </summary>
    Private Sub CreateTablaConceptos_()
        Dim tb As New DataTable("CONCEPTOS")

        Try
            Dim nC As New DataColumn("ID")
            nC.DataType = System.Type.GetType("System.Int32")
            tb.Columns.Add(nC)

            nC = New DataColumn("CLAVE_CONCEPTO")
            nC.DataType = System.Type.GetType("System.String")
            tb.Columns.Add(nC)

            nC = New DataColumn("descripcion")
            nC.DataType = System.Type.GetType("System.String")
            tb.Columns.Add(nC)

            nC = New DataColumn("cap1")
            nC.DataType = System.Type.GetType("System.Double")
            tb.Columns.Add(nC)

            nC = New DataColumn("cap2")
            nC.DataType = System.Type.GetType("System.Double")
            tb.Columns.Add(nC)

            nC = New DataColumn("cap3")
            nC.DataType = System.Type.GetType("System.Double")
            tb.Columns.Add(nC)

            nC = New DataColumn("total")
            nC.DataType = System.Type.GetType("System.Double")
            tb.Columns.Add(nC)

            nC = New DataColumn("capturado")
            nC.DataType = System.Type.GetType("System.Boolean")
            tb.Columns.Add(nC)

            nC = New DataColumn("orden")
            nC.DataType = System.Type.GetType("System.Int32")
            tb.Columns.Add(nC)

            ' The grid displays the default view, so rows appear ordered by orden rather than by
            ' insertion.
            tb.DefaultView.Sort = "orden"
            dgDatos.DataSource = tb

        Catch ex As Exception
            MessageBox.Show("CreateTableConceptos_ : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Defines the grid columns. Any exception is swallowed, leaving the grid without this style.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            Dim tsConceptos As New DataGridTableStyle
            tsConceptos.MappingName = "Conceptos"

            '----------------------------------------------------------------- 
            Dim tb As DataGridTextBoxColumn

            tb = New DataGridTextBoxColumn
            tb.MappingName = "ID"
            tb.HeaderText = "ID"
            ' Width 0 hides the ID but keeps it as column 0, which fixes CLAVE_CONCEPTO at index 1
            ' for btnEliminarConcepto.
            tb.Width = 0
            tsConceptos.GridColumnStyles.Add(tb)

            tb = New DataGridTextBoxColumn
            tb.MappingName = "CLAVE_CONCEPTO"
            tb.HeaderText = "Clave"
            tb.Width = 70
            tsConceptos.GridColumnStyles.Add(tb)

            '----------------------------------------------------------------- 
            tb = New DataGridTextBoxColumn
            tb.MappingName = "descripcion"
            tb.HeaderText = "Descripción"
            tb.Width = 340
            tsConceptos.GridColumnStyles.Add(tb)

            '---------------------------------------------------------------------------------- 
            tb = New DataGridTextBoxColumn
            tb.MappingName = "Cap1"
            tb.HeaderText = "Cap 1"
            ' Two fixed decimals: "##0.00" shows 3.5 as 3.50 and 0 as 0.00.
            tb.Format = "##0.00"
            tb.Alignment = HorizontalAlignment.Right
            tb.Width = 70
            tsConceptos.GridColumnStyles.Add(tb)

            tb = New DataGridTextBoxColumn
            tb.MappingName = "Cap2"
            tb.HeaderText = "Cap 2"
            tb.Format = "##0.00"
            tb.Alignment = HorizontalAlignment.Right
            tb.Width = 70
            tsConceptos.GridColumnStyles.Add(tb)

            tb = New DataGridTextBoxColumn
            tb.MappingName = "Cap3"
            tb.HeaderText = "Cap 3"
            tb.Format = "##0.00"
            tb.Alignment = HorizontalAlignment.Right
            tb.Width = 70
            tsConceptos.GridColumnStyles.Add(tb)

            tb = New DataGridTextBoxColumn
            tb.MappingName = "Total"
            tb.HeaderText = "Total"
            tb.Format = "#,###,##0.00"
            tb.Alignment = HorizontalAlignment.Right
            tb.Width = 100
            tsConceptos.GridColumnStyles.Add(tb)

            '---------------------------------------------------------------------------------- 
            tsConceptos.RowHeadersVisible = False
            ' Read-only, so lines change only through NC660010_03 or by removal.
            tsConceptos.ReadOnly = True
            dgDatos.TableStyles.Add(tsConceptos)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Loads the worker's kardex as of the current baja date, then its payroll data, and copies
    ''' both into the labels and pickers. Setting the pickers fires their ValueChanged handler.
    ''' GetDescripcionesDatos_ runs last because it reads the company, department and position keys
    ''' just placed in the labels.
    ''' </summary>
    Private Sub LoadTrabajador(ByVal ClaveTrabajador As String)
        Try
            mTRABAJADOR = New CLS_TRABAJADOR
            mTRABAJADOR.Clave = ClaveTrabajador
            ' Uses whatever dtpFechaBaja holds at this point: Now after LimpiaCampos_, otherwise
            ' the date left by the previous worker.
            mTRABAJADOR.LoadKardexBasicoByFecha(dtpFechaBaja.Value)
            mTRABAJADOR.GetTrabajadorDatosNomina()

            With mTRABAJADOR
                ' Each part is trimmed before the three are joined with single spaces.
                lblNombreTrabajador.Text = .Paterno.Trim & " " & _
                                           .Materno.Trim & " " & _
                                           .Nombre.Trim
                lblRFC.Text = .RFC
                lblClaveCompania.Text = .ClaveCompania
                lblClaveSucursal.Text = .ClaveSucursal
                lblClaveDepto.Text = .ClaveDepartamento
                lblClavePuesto.Text = .ClavePuesto
                lblClaveIntegracion.Text = .TipoFactor
                lblFactor.Text = Format(.FactorIntegracion, "#0.0000")    'Asignamos el factor obtenido del historial de salarios

                dtpFechaIngreso.Value = .FechaIngreso
                lblSueldoDiario.Text = Format(.SueldoDiario, "#,###,##0.00")
                ' The Tag carries the integrated salary, formatted the same way, next to the daily
                ' salary in Text.
                lblSueldoDiario.Tag = Format(.SueldoIntegrado, "#,###,##0.00")

                ' Assigning a date outside the picker's MinDate..MaxDate range throws. The
                ' exception is swallowed, so the picker keeps its previous value and loading
                ' continues.
                Try
                    dtpFechaBaja.Value = .FechaBaja
                Catch ex As Exception
                End Try

                txtCheque.Text = "0"
                picFoto.Image = .GetFotografia
            End With

            GetDescripcionesDatos_()

        Catch ex As Exception
            MessageBox.Show("LoadTrabajador : " + ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Runs three lookups keyed by label text, doubling single quotes so a key containing one stays
    ''' inside its SQL literal. A lookup with no row leaves that name empty. The labels are assigned
    ''' only after all three queries succeed, so an exception keeps the previous names visible.
    ''' </summary>
    Private Sub GetDescripcionesDatos_()
        Dim strSql As String
        Dim dt As DataTable

        Dim cNomCia As String = ""
        Dim cNomSuc As String = ""
        Dim cNomDep As String = ""
        Dim cNomPto As String = ""

        Try
            ' Rows with NUM_DOC of zero or less are excluded from every lookup here.
            strSql = "SELECT txt204 AS empresa FROM dbo.dbENC102 " & _
                         "WHERE (NUM_DOC>0) " & _
                           "AND (cve153 = '" & lblClaveCompania.Text.Trim.Replace("'", "''") & "')"

            dt = SqlHelper.ExecuteDatatable(strSql, gCONFIG.CONN_STRING_BOOK)
            If dt.Rows.Count > 0 Then
                cNomCia = dt.Rows(0)("empresa")
            End If

            strSql = "SELECT txt2 AS depto FROM dbo.dbENC2 " & _
                          "WHERE (cve3 = '" & lblClaveDepto.Text.Trim.Replace("'", "''") & "') " & _
                            "AND (NUM_DOC > 0) " & _
                            "AND (clave_empresa = '" & lblClaveCompania.Text.Trim.Replace("'", "''") & "')"

            dt = SqlHelper.ExecuteDatatable(strSql, gCONFIG.CONN_STRING_BOOK)
            If dt.Rows.Count > 0 Then
                cNomDep = dt.Rows(0)("depto")
            End If

            strSql = "SELECT txt6 AS puesto FROM dbo.dbENC5 " & _
                         "WHERE (cve10 = '" & lblClavePuesto.Text.Trim.Replace("'", "''") & "') " & _
                           "AND (NUM_DOC > 0) " & _
                           "AND (clave_empresa = '" & lblClaveCompania.Text.Trim.Replace("'", "''") & "')"

            dt = SqlHelper.ExecuteDatatable(strSql, gCONFIG.CONN_STRING_BOOK)

            If dt.Rows.Count > 0 Then
                cNomPto = dt.Rows(0)("puesto")
            End If

            lblNombreCompania.Text = cNomCia
            lblNombreDepto.Text = cNomDep
            lblNombrePuesto.Text = cNomPto

        Catch ex As Exception
            MessageBox.Show("GetDescripcionesDatos_ : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the salaries shown for the baja date. If the last "B" movement returned for Fecha
    ''' falls on the same calendar day, its daily and integrated salaries are shown; otherwise the
    ''' worker's current ones are. Only date parts are compared, so a movement stamped at any hour
    ''' of that day counts.
    ''' </summary>
    Private Sub ValidaSalariosUltimoMovimientoBaja(ByVal Fecha As Date)
        Try
            Dim row As DataRow = mTRABAJADOR.GetUltimoMovimiento(Fecha, "B")

            If Not (row Is Nothing) Then
                If (CType(row("fecha_movimiento"), Date).Date = Fecha.Date) Then
                    lblSueldoDiario.Text = Format(row("salario_diario"), "###,##0.00")
                    lblSueldoDiario.Tag = Format(row("salario_integrado"), "###,##0.00")
                Else
                    lblSueldoDiario.Text = Format(mTRABAJADOR.SueldoDiario, "###,##0.00")
                    lblSueldoDiario.Tag = Format(mTRABAJADOR.SueldoIntegrado, "###,##0.00")
                End If
            Else
                lblSueldoDiario.Text = Format(mTRABAJADOR.SueldoDiario, "###,##0.00")
                lblSueldoDiario.Tag = Format(mTRABAJADOR.SueldoIntegrado, "###,##0.00")
            End If

        Catch ex As Exception
            MessageBox.Show("ValidaSalariosUltimoMovimiento_ : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Splits the service period into fixed 365-day years and 30-day months. With baja 400 days
    ''' after ingreso, iDiff is 401, giving 1 year with 36 days left, then 1 month and 6 days.
    ''' </summary>
    Private Sub CalculaAnioMesDia_()
        Dim StartDate As Date = dtpFechaIngreso.Value
        Dim EndDate As Date = dtpFechaBaja.Value

        ' DateDiff counts day boundaries, and +1 includes both the entry day and the baja day. If
        ' baja precedes ingreso the count drops to zero or below, and since \ and Mod keep the
        ' sign, -4 yields 0 years, 0 months and -4 days.
        Dim iDiff As Integer = CInt(DateDiff(DateInterval.Day, StartDate, EndDate) + 1)

        lblTotalDias.Text = iDiff.ToString

        Dim piAnios As Integer = iDiff \ 365
        iDiff = iDiff Mod 365

        Dim piMeses As Integer = iDiff \ 30
        iDiff = iDiff Mod 30

        lblAnios.Text = piAnios.ToString
        lblMeses.Text = piMeses.ToString
        lblDias.Text = iDiff.ToString

        ' Must follow the label updates because SetDatosFactorIntegracion_ reads lblAnios.
        SetDatosFactorIntegracion_()
    End Sub

    ''' <summary>
    ''' Reads the worker's tipo_nomina, then compares the current period with the period containing
    ''' Fecha. Only when both share MesAcumula are that month's accumulations, in the current
    ''' period's year, read: concept PGR1 goes to lblPercepcion and concept 51 to lblISPT, each 0.00
    ''' when absent. Different months or an empty key give zeros. If either period is Nothing, both
    ''' labels keep their previous values.
    ''' </summary>
    Private Sub CalculaPercepcionesMes_(ByVal Fecha As Date)
        Dim dtAcumPeriodo As DataTable = Nothing

        Try
            Dim Acumulado As Double = 0
            Dim clave As String
            Dim drTrab As DataRow()
            Dim tipoNomina As String
            Dim ejercicio As Integer
            Dim mes As Integer

            If Not txtClaveTrabajador.Text.Trim = String.Empty Then
                clave = txtClaveTrabajador.Text.Trim

                ' The filter uses the untrimmed text, and drTrab(0) throws when no row matches,
                ' which the Catch shows. LoadTrabajadrInformation checks the same filter before
                ' this runs.
                drTrab = dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & txtClaveTrabajador.Text & "'")
                tipoNomina = drTrab(0)("tipo_nomina")

                Dim perActual As CLS_PERIODO = CLS_PERIODO.GetPeriodoByTipoNomina(tipoNomina.Trim)
                Dim perFecha As CLS_PERIODO = CLS_PERIODO.GetPeriodoByFecha(tipoNomina.Trim, Fecha)

                If Not perActual Is Nothing AndAlso Not perFecha Is Nothing Then
                    If perActual.MesAcumula = perFecha.MesAcumula Then
                        ejercicio = Year(perActual.FechaInicial)
                        mes = perActual.MesAcumula

                        mTRABAJADOR.Clave = clave
                        dtAcumPeriodo = mTRABAJADOR.GetAcumuladosByMes(ejercicio, mes)

                        'Acumulado de percepción
                        drTrab = dtAcumPeriodo.Select("CLAVE_CONCEPTO='PGR1'")
                        If drTrab.Length > 0 Then
                            Acumulado = CDbl(drTrab(0)("acumulado"))
                            lblPercepcion.Text = Format(Acumulado, "#,###,##0.00")
                        Else
                            lblPercepcion.Text = Format(0, "#,###,##0.00")
                        End If

                        'Acumulado de ISPT
                        drTrab = dtAcumPeriodo.Select("CLAVE_CONCEPTO='51'")
                        If drTrab.Length > 0 Then
                            Acumulado = CDbl(drTrab(0)("acumulado"))
                            lblISPT.Text = Format(Acumulado, "#,###,##0.00")
                        Else
                            lblISPT.Text = Format(0, "#,###,##0.00")
                        End If
                    Else
                        Acumulado = 0
                        lblPercepcion.Text = Format(Acumulado, "#,###,##0.00")
                        lblISPT.Text = Format(Acumulado, "#,###,##0.00")
                    End If
                End If
            Else
                Acumulado = 0
                lblPercepcion.Text = Format(Acumulado, "#,###,##0.00")
                lblISPT.Text = Format(Acumulado, "#,###,##0.00")
            End If

        Catch ex As Exception
            MessageBox.Show("CalculaPercepcionesMes_ : " + ex.Message)
        Finally
            ' Disposed in Finally even when a lookup fails.
            If Not dtAcumPeriodo Is Nothing Then
                dtAcumPeriodo.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Shows the F4 help over dtTRABAJADORES, listing nombre_completo and CLAVE_TRABAJADOR. A
    ''' returned row sets the trimmed key and loads the worker; Nothing leaves the form as it was.
    ''' </summary>
    Private Sub ayudaTrabajadores_()
        Try
            Dim drTrab As DataRow = Funciones.ayudaF4x_(dtTRABAJADORES, "", "Ayuda trabajadores", _
                                                         "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            If Not (drTrab Is Nothing) Then
                txtClaveTrabajador.Text = Trim(CStr(drTrab("CLAVE_TRABAJADOR")))
                LoadTrabajadrInformation()
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a new request from mTRABAJADOR and the labels, with an empty line list. An unstored
    ''' request is rebuilt on every call, dropping its in-memory lines; Grabar rebuilds the lines
    ''' from the grid anyway.
    ''' </summary>
    Private Sub FillRequisicionFiniquitoObject()
        ' A saved request (ID > 0) is never replaced here, so its ID and concept list survive.
        If (m_RequisicionFiniquitos Is Nothing) OrElse (m_RequisicionFiniquitos.ID <= 0) Then
            m_RequisicionFiniquitos = New CLS_RequisicionFiniquitoInfo

            With m_RequisicionFiniquitos
                .CLAVE_TRABAJADOR = txtClaveTrabajador.Text.Trim
                .NOMBRE = lblNombreTrabajador.Text.Trim
                .RFC = mTRABAJADOR.RFC.Trim
                .CLAVE_COMPANIA = mTRABAJADOR.ClaveCompania.Trim
                .CLAVE_SUCURSAL = mTRABAJADOR.ClaveSucursal.Trim
                .CLAVE_DEPTO = mTRABAJADOR.ClaveDepartamento.Trim
                .CLAVE_PUESTO = mTRABAJADOR.ClavePuesto.Trim
                .TIPO_FACTOR = mTRABAJADOR.TipoFactor.Trim
                .FACTOR_INTEGRACION = mTRABAJADOR.FactorIntegracion    'Asignamos el factor obtenido del historial de salarios
                .SALARIO_DIARIO = mTRABAJADOR.SueldoDiario
                .SALARIO_INTEGRADO = mTRABAJADOR.SueldoIntegrado
                ' CDbl parses label text that CalculaPercepcionesMes_ formatted with group
                ' separators, so that method must have run first.
                .PERCEPCION_MES = CDbl(lblPercepcion.Text)
                .ISPT_MES = CDbl(lblISPT.Text)
                .FECHA_INGRESO = dtpFechaIngreso.Value
                .FECHA_BAJA = dtpFechaBaja.Value
                ' Text that CDate cannot parse throws here, after the fields above are set, and
                ' the caller's Catch shows it.
                .FECHA_APLICACION = CDate(lblFechaAplicacion.Text)
                .HISTORIAL_VIG = "NO"
                .OPERACION = "N"
                .MODO = "MANUAL"

                .zReqResFiniquito = New List(Of CLS_RequisicionResFiniquitoInfo)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Reads the integration-factor brackets for the worker's factor type and company whose
    ''' antiguedad exceeds the completed years, in ascending order, and shows the first. With
    ''' lblAnios "2" and brackets 1, 2, 3 and 4, rows 3 and 4 match and bracket 3 is used. If
    ''' nothing matches, the labels keep their previous values.
    ''' </summary>
    Private Sub SetDatosFactorIntegracion_()
        Try
            Dim strSql As String

            Dim cAnios As String = lblAnios.Text
            Dim dtFactor As DataTable
            Dim drFactor As DataRow

            strSql = "SELECT FIE.cve6 AS CLAVE_FACTOR, " & _
                                  "FIE.txt4 AS descripcion, " & _
                                  "FID.cve9 AS antiguedad, " & _
                                  "FID.num2 AS dias_aguinaldo, " & _
                                  "FID.num3 AS dias_vacaciones, " & _
                                  "FID.num4 AS porcentaje_prima " & _
                          "FROM dbo.dbENC4 FIE " & _
                               "INNER JOIN dbo.dbDET4 FID ON FIE.NUM_DOC = FID.NUM_DOC " & _
                          "WHERE (FIE.cve6 = '" & lblClaveIntegracion.Text.Trim.Replace("'", "''") & "') AND " & _
                                "(CONVERT (int,FID.cve9) > '" & cAnios.Replace("'", "''") & "') AND " & _
                                "(FIE.clave_empresa = '" & lblClaveCompania.Text.Trim.Replace("'", "''") & "') " & _
                          "ORDER BY FIE.cve6, CONVERT (int,FID.cve9)"

            dtFactor = SqlHelper.ExecuteDatatable(strSql, gCONFIG.CONN_STRING_BOOK)
            If dtFactor.Rows.Count > 0 Then
                drFactor = dtFactor.Rows(0)
                ' IIf evaluates both arguments, so the column is read even when null; only the
                ' chosen value is assigned.
                lblNombreIntegracion.Text = IIf(Not IsDBNull(drFactor("descripcion")), drFactor("descripcion"), "")
                lblDiasAguinaldo.Text = IIf(Not IsDBNull(drFactor("dias_aguinaldo")), CStr(drFactor("dias_aguinaldo").ToString), "0")
                lblDiasVacaciones.Text = IIf(Not IsDBNull(drFactor("dias_vacaciones")), CStr(drFactor("dias_vacaciones").ToString), "0")
                lblPorcentajePrima.Text = IIf(Not IsDBNull(drFactor("porcentaje_prima")), drFactor("porcentaje_prima"), "0")
            End If

        Catch ex As Exception
            MessageBox.Show("SetDatosFactorIntegracion_ : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Resets pickers, labels and inputs to their empty state. Setting the pickers fires their
    ''' ValueChanged handler, which copies Now into an existing request. The grid, the request and
    ''' txtClaveTrabajador are left as they are.
    ''' </summary>
    Private Sub LimpiaCampos_()
        dtpFechaBaja.Value = Now
        dtpFechaIngreso.Value = Now
        dtpFiniquito.Value = Now

        lblNombreTrabajador.Text = ""
        lblRFC.Text = ""
        lblClaveCompania.Text = ""
        lblClaveSucursal.Text = ""
        lblNombreCompania.Text = ""
        lblClaveDepto.Text = ""
        lblNombreDepto.Text = ""
        lblClavePuesto.Text = ""
        lblNombrePuesto.Text = ""
        lblClaveIntegracion.Text = ""
        lblNombreIntegracion.Text = ""
        lblSueldoDiario.Text = "0.00"
        lblSueldoDiario.Tag = "0.00"
        lblPercepcion.Text = "0.00"
        lblISPT.Text = "0.00"
        lblFactor.Text = "0.0000"
        lblDiasAguinaldo.Text = ""
        lblDiasVacaciones.Text = ""
        lblPorcentajePrima.Text = ""

        lblAnios.Text = ""
        lblMeses.Text = ""
        lblDias.Text = ""
        lblTotalDias.Text = ""

        txtClaveFiniquito.Text = ""
        lblNombreFiniquito.Text = ""
        txtClaveCausa.Text = ""
        txtCheque.Text = "0"

        chkConsideraNomina.Checked = False

        picFoto.Image = Nothing
    End Sub

    ''' <summary>
    ''' Shows a stored request. Its dates are captured before LoadTrabajadrInformation because
    ''' loading the worker moves the pickers, and the handler writes those moves into the request.
    ''' Then one grid row is added per stored line, with its description taken from the concept
    ''' catalog.
    ''' </summary>
    Private Sub llenaCampos_()
        txtClaveTrabajador.Text = m_RequisicionFiniquitos.CLAVE_TRABAJADOR
        Dim fechaIngreso As Date = m_RequisicionFiniquitos.FECHA_INGRESO
        Dim fechaBaja As Date = m_RequisicionFiniquitos.FECHA_BAJA
        LoadTrabajadrInformation()

        ' Restores the stored dates after the worker load overwrote the pickers.
        dtpFechaIngreso.Value = fechaIngreso
        dtpFechaBaja.Value = fechaBaja
        ' Assigned explicitly as well, since ValueChanged does not fire when a picker already
        ' holds the same value.
        m_RequisicionFiniquitos.FECHA_INGRESO = fechaIngreso
        m_RequisicionFiniquitos.FECHA_BAJA = fechaBaja

        'Recuperamos los conceptos
        Dim dt As DataTable = TryCast(dgDatos.DataSource, DataTable)
        Dim dtConceptos As DataTable = CLS_CATALOGOS.GetCatalogoConceptos

        If Not (m_RequisicionFiniquitos.zReqResFiniquito Is Nothing) AndAlso (m_RequisicionFiniquitos.zReqResFiniquito.Count > 0) Then
            For Each reqRes As CLS_RequisicionResFiniquitoInfo In m_RequisicionFiniquitos.zReqResFiniquito

                Dim dr As DataRow = dt.NewRow

                dr.BeginEdit()
                With reqRes
                    dr("ID") = .ID
                    dr("Cap1") = .CAP1
                    dr("Cap2") = .CAP2
                    dr("Cap3") = .CAP3
                    dr("CLAVE_CONCEPTO") = .CLAVE_CONCEPTO
                    ' Indexing with (0) throws when the key is missing from the catalog. Load's
                    ' Catch shows it, and the rows added so far stay in the grid.
                    dr("descripcion") = dtConceptos.Select(String.Format("CLAVE_CONCEPTO = '{0}'", .CLAVE_CONCEPTO))(0)("descripcion")
                    dr("Total") = .TOTAL
                End With
                dr.EndEdit()

                dt.Rows.Add(dr)
            Next

            dgDatos.DataSource = dt
        End If
    End Sub

    ''' <summary>
    ''' Confirms the key exists in dtTRABAJADORES and then reloads the worker on every call. The
    ''' salary check, service period, monthly amounts and request creation run only for a key that
    ''' differs from the Tag, which holds the last key fully processed. An unknown key clears the
    ''' form and the Tag, so the next entry is processed in full.
    ''' </summary>
    Private Sub LoadTrabajadrInformation()
        Try
            If Not txtClaveTrabajador.Text.Trim = String.Empty Then
                Dim drTrab() As DataRow

                Cursor = Cursors.WaitCursor

                drTrab = dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & txtClaveTrabajador.Text & "'")

                If drTrab.Length > 0 Then
                    Dim drT As DataRow = drTrab(0)

                    LoadTrabajador(txtClaveTrabajador.Text.Trim)

                    ' Tag starts as Nothing, which compares as an empty string, so the first
                    ' non-empty key passes.
                    If txtClaveTrabajador.Text.Trim <> txtClaveTrabajador.Tag Then
                        ValidaSalariosUltimoMovimientoBaja(dtpFechaBaja.Value)

                        ' Order matters: CalculaAnioMesDia_ fills lblAnios for the factor lookup,
                        ' and CalculaPercepcionesMes_ fills the labels that
                        ' FillRequisicionFiniquitoObject parses.
                        CalculaAnioMesDia_()
                        CalculaPercepcionesMes_(dtpFechaBaja.Value)

                        txtClaveTrabajador.Tag = txtClaveTrabajador.Text.Trim

                        ' This has no effect once a saved request (ID > 0) exists.
                        FillRequisicionFiniquitoObject()
                    End If
                Else
                    ' The grid is not cleared here, so lines already captured stay in it.
                    lContinua = False
                    MessageBox.Show("Clave de Trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtClaveTrabajador.Text = ""
                    txtClaveTrabajador.Tag = ""
                    LimpiaCampos_()
                    txtClaveTrabajador.Focus()
                    lContinua = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_LostFocus : " + ex.Message)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub
End Class
End Namespace
