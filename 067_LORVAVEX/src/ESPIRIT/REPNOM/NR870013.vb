' Builds and shows a payroll pre-report for one payroll type and period, narrowed by the
' selections in the embedded prefilter control. On accept, TrabMinMax first sets the lowest and
' highest worker keys for the period. A stored procedure then fills temporary tables, which are
' pruned in passes by company, branch and an optional grouping. A second procedure runs before the
' report is shown, and a third runs in the Finally block on the same command. The form-level
' fields dt, row, NomTabla, EmpDel and EmpAl are shared scratch state, so each handler or lookup
' overwrites what the previous one left.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Data
Imports System.Data.SqlClient

Namespace ESPIRIT.REPNOM
Public Class NR870013
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Every query result is stored here, so each call replaces the previous table.
    ''' </summary>
    Private da As DataHelper
    Private dt As DataTable
    ''' <summary>
    ''' Holds the row picked in the F4 help; the code treats Nothing as no pick.
    ''' </summary>
    Private row As DataRow
    ''' <summary>
    ''' Set to dbTRABNOMI_ACT when the period mode text is "Actual" and to dbTRABNOMI_HIST
    ''' otherwise, by both Ayuda and TrabMinMax.
    ''' </summary>
    Dim NomTabla As String
    ''' <summary>
    ''' EmpDel and EmpAl are the worker-key range filled by TrabMinMax; they stay empty strings when
    ''' the lookup finds no usable rows or fails.
    ''' </summary>
    Dim EmpDel As String
    Dim EmpAl As String
    Private mPREFILTRO As CTRL_PREFILTRO2

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub NR870013_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cmbOpciones As ComboBox
        cmbOpciones = New ComboBox
        ' The period controls start disabled and are enabled only once a payroll type has been
        ' resolved, in txtTipoNomina_LostFocus or Ayuda(0).
        cmbPeriodo.Enabled = False
        txtCvePeriodo.Enabled = False
        cmbReporte.SelectedIndex = 0
        cmbtipo.SelectedIndex = 0
        cmbTipoPago.SelectedIndex = 2
        ' This runs while cmbPeriodo is disabled, so cmbPeriodo_SelectedIndexChanged skips its
        ' query and does not look up a period for an empty payroll type.
        cmbPeriodo.SelectedIndex = 0

        'PREFILTRO
        Me.mPREFILTRO = New CTRL_PREFILTRO2
        Me.pnlPrefiltro.Controls.Add(Me.mPREFILTRO)
        Me.mPREFILTRO.CheckAllItems()
        ' These brace-wrapped table.field names are handed to the prefilter as stated; only the
        ' control's own code uses them.
        mPREFILTRO.campoCia = "{dbENC77.cve340}"
        mPREFILTRO.campoSuc = "{dbENC77.cve111}"
        mPREFILTRO.campoDepto = "{dbENC77.cve109}"
        mPREFILTRO.campoCentroCosto = "{dbENC1.cve1}"
        mPREFILTRO.campoPuesto = "{dbENC5.cve10}"
        mPREFILTRO.campoTipoTrabajador = "{dbENC4.cve6}"
        ' btnAceptar compares the prefilter's selected option against these exact strings, so
        ' renaming an item changes which grouping pass runs.
        cmbOpciones.Items.Add("Departamento")
        cmbOpciones.Items.Add("Centro Costo")
        cmbOpciones.Items.Add("Puesto")
        cmbOpciones.Items.Add("Tipo Trabajador")
        cmbOpciones.Items.Add("Sucursal")
        cmbOpciones.Items.Add("General")

        mPREFILTRO.cmbOpciones = cmbOpciones
        mPREFILTRO.Label7.Visible = False
        mPREFILTRO.btnSeleccion3.Visible = False
        mPREFILTRO.chklTrabajadores.Enabled = False
        mPREFILTRO.setCoordenadaspnlAgrupacion()

    End Sub
    Private Sub NR870013_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter moves focus to the next control, as Tab would.
        If e.KeyCode = Keys.Return Then
            Me.ProcessTabKey(True)
        End If
    End Sub
    Private Sub Campos_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pnlPrefiltro.GotFocus
        If sender Is pnlPrefiltro Then
            Me.sbpMensaje.Text = "Ajuste las opciones del Prefiltro"
        ElseIf sender Is btnAceptar Then
            Me.sbpMensaje.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Marks rows to keep in temporary tables on the server connection, prunes the rest, runs the
    ''' second procedure, shows the report, and always tries the cleanup procedure once a command
    ''' exists.
    ''' </summary>
    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim INI As Integer
        Dim cmd As SqlCommand
        Dim cn As SqlConnection
        Try

            ' When the prefilter lists do not validate, nothing runs; cmd stays Nothing, so the
            ' Finally block skips the cleanup procedure.
            If Me.mPREFILTRO.validaListas Then

                Dim recibo_ceros As String

                ' The buttons stay disabled during the run to prevent a second click, and the
                ' Finally block re-enables them.
                btnAceptar.Enabled = False
                btnCancelar.Enabled = False
                Cursor.Current = Cursors.WaitCursor

                Dim sTodos As String
                sTodos = ""
                ' Must run before the parameters below are added, because @DELEMP and @ALEMP read
                ' the EmpDel and EmpAl values it sets.
                Call TrabMinMax(Me.cmbPeriodo.Text, Me.txtCvePeriodo.Text)
                recibo_ceros = "N"
                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()
                cmd = New SqlCommand
                cmd.Connection = cn
                ' CommandTimeout is in seconds, so 30000 allows about 8.3 hours per statement.
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP1_"
                cmd.Parameters.Add("@tipo_periodo", Me.cmbPeriodo.Text.Trim)
                cmd.Parameters.Add("@periodo", Me.txtCvePeriodo.Text)
                cmd.Parameters.Add("@DELEMP", EmpDel)
                cmd.Parameters.Add("@ALEMP", EmpAl)
                cmd.Parameters.Add("@TIPO_PAGO", Me.cmbTipoPago.Text.Trim)
                cmd.Parameters.Add("@RECIBO_CEROS", recibo_ceros)
                cmd.Parameters.Add("@NOMCALC", Me.cmbtipo.Text.Trim)
                cmd.Parameters.Add("@EMPACTIVO", "Activo")
                cmd.Parameters.Add("@TIPREPORTE", Me.cmbReporte.Text.Trim)
                cmd.Parameters.Add("@FECHAPAGO", Date.Now)
                ' Everything that follows reuses this same connection and command against
                ' dbTMP_VIGENTES and dbTMP_RECIBONOMINA.
                INI = cmd.ExecuteNonQuery

                ' The P1 parameters must be removed before the same command is reused for plain
                ' text statements.
                cmd.Parameters.Clear()
                Dim strSql As String
                cmd.CommandType = CommandType.Text
                sTodos = "{sp_rpt_GetDetalleDatosGenerales_;1.CLAVE_COMPANIA} in ["
                ' Each filter pass follows the same pattern: mark every row 'N', mark rows
                ' matching a checked item 'S', copy the flag to the receipt rows by worker key,
                ' then delete the 'N' rows. The passes therefore intersect. With companies A and B
                ' checked, a worker in company C is removed from both tables. With nothing
                ' checked, every row is deleted.
                strSql = "UPDATE dbTMP_VIGENTES SET genera = 'N'"
                cmd.CommandText = strSql
                INI = cmd.ExecuteScalar
                Dim i As Integer
                Dim listacual As String
                With Me.mPREFILTRO.chklCompanias.CheckedItems
                    For i = 0 To .Count - 1
                        ' The value is read through the list's selection, so the loop moves the
                        ' visible selection to each checked item in turn.
                        Me.mPREFILTRO.chklCompanias.SelectedItem = .Item(i)
                        listacual = Me.mPREFILTRO.chklCompanias.SelectedValue.ToString.Trim
                        If i < .Count - 1 Then
                            sTodos = sTodos & "'" & listacual & "',"
                        Else
                            sTodos = sTodos & "'" & listacual & "'"
                        End If
                        strSql = "update dbTMP_VIGENTES set genera = 'S' where (CLAVE_COMPANIA = @valor)"
                        cmd.CommandText = strSql
                        cmd.Parameters.AddWithValue("@valor", listacual)
                        INI = cmd.ExecuteScalar
                        ' Clearing after every execution keeps @valor from being added twice to
                        ' the collection on the next iteration.
                        cmd.Parameters.Clear()
                    Next
                End With
                sTodos = sTodos & "] and "

                ' The COLLATE clause makes the two worker-key columns compare under one collation.
                ' Receipt rows with no matching worker are not touched by this UPDATE and keep
                ' their earlier flag.
                strSql = "UPDATE dbTMP_RECIBONOMINA SET genera = v.genera FROM dbTMP_RECIBONOMINA n INNER JOIN dbTMP_VIGENTES v ON v.CLAVE_TRABAJADOR COLLATE SQL_Latin1_General_CP1_CI_AS = n.CLAVE_TRABAJADOR"
                cmd.CommandText = strSql
                INI = cmd.ExecuteScalar

                ' This delete and the next both run after the flag was copied, so their order does
                ' not matter.
                strSql = "DELETE dbTMP_VIGENTES WHERE (genera = 'N')"
                cmd.CommandText = strSql
                INI = cmd.ExecuteScalar

                strSql = "DELETE dbTMP_RECIBONOMINA WHERE (genera = 'N')"
                cmd.CommandText = strSql
                INI = cmd.ExecuteScalar


                sTodos = sTodos & "{sp_rpt_GetDetalleDatosGenerales_;1.CLAVE_SUCURSAL} in ["
                strSql = "UPDATE dbTMP_VIGENTES SET genera = 'N'"
                cmd.CommandText = strSql
                INI = cmd.ExecuteScalar
                With Me.mPREFILTRO.chklSucursales.CheckedItems
                    For i = 0 To .Count - 1
                        Me.mPREFILTRO.chklSucursales.SelectedItem = .Item(i)
                        listacual = Me.mPREFILTRO.chklSucursales.SelectedValue.ToString.Trim
                        If i < .Count - 1 Then
                            sTodos = sTodos & "'" & listacual & "',"
                        Else
                            sTodos = sTodos & "'" & listacual & "'"
                        End If
                        strSql = "update dbTMP_VIGENTES set genera = 'S' where (CLAVE_SUCURSAL = @valor)"
                        cmd.CommandText = strSql
                        cmd.Parameters.AddWithValue("@valor", listacual)
                        INI = cmd.ExecuteScalar
                        cmd.Parameters.Clear()
                    Next
                End With
                sTodos = sTodos & "] and "

                strSql = "UPDATE dbTMP_RECIBONOMINA SET genera = v.genera FROM dbTMP_RECIBONOMINA n INNER JOIN dbTMP_VIGENTES v ON v.CLAVE_TRABAJADOR COLLATE SQL_Latin1_General_CP1_CI_AS = n.CLAVE_TRABAJADOR"
                cmd.CommandText = strSql
                INI = cmd.ExecuteScalar

                strSql = "DELETE dbTMP_VIGENTES WHERE (genera = 'N')"
                cmd.CommandText = strSql
                INI = cmd.ExecuteScalar

                strSql = "DELETE dbTMP_RECIBONOMINA WHERE (genera = 'N')"
                cmd.CommandText = strSql
                INI = cmd.ExecuteScalar

                Dim nombreCampoAgrupacion As String
                ' The grouping pass is skipped for "Sucursal", because the branch pass above
                ' already filtered by branch, and for "General".
                If mPREFILTRO.cmbOpcionSeleccionada <> "Sucursal" And mPREFILTRO.cmbOpcionSeleccionada <> "General" Then
                    If mPREFILTRO.cmbOpcionSeleccionada = "Departamento" Then
                        nombreCampoAgrupacion = "CLAVE_DEPTO"
                    ElseIf mPREFILTRO.cmbOpcionSeleccionada = "Centro Costo" Then
                        nombreCampoAgrupacion = "CLAVE_CENTRO"
                    ElseIf mPREFILTRO.cmbOpcionSeleccionada = "Puesto" Then
                        nombreCampoAgrupacion = "CLAVE_PUESTO"
                    ElseIf mPREFILTRO.cmbOpcionSeleccionada = "Tipo Trabajador" Then
                        nombreCampoAgrupacion = "CLAVE_FACTOR"
                    End If
                    sTodos = sTodos & "{sp_rpt_GetDetalleDatosGenerales_;1." & nombreCampoAgrupacion & "} in ["
                    strSql = "UPDATE dbTMP_VIGENTES SET genera = 'N'"
                    cmd.CommandText = strSql
                    INI = cmd.ExecuteScalar
                    With Me.mPREFILTRO.chklConceptos.CheckedItems
                        For i = 0 To .Count - 1
                            Me.mPREFILTRO.chklConceptos.SelectedItem = .Item(i)
                            listacual = Me.mPREFILTRO.chklConceptos.SelectedValue.ToString.Trim
                            If i < .Count - 1 Then
                                sTodos = sTodos & "'" & listacual & "',"
                            Else
                                sTodos = sTodos & "'" & listacual & "'"
                            End If
                            ' The column name is concatenated rather than passed as a parameter
                            ' because SQL parameters cannot stand for identifiers. Its value comes
                            ' only from the fixed names chosen above.
                            strSql = "update dbTMP_VIGENTES set genera = 'S' where (" & nombreCampoAgrupacion & " = @valor)"
                            cmd.CommandText = strSql
                            cmd.Parameters.AddWithValue("@valor", listacual)
                            INI = cmd.ExecuteScalar
                            cmd.Parameters.Clear()
                        Next
                    End With
                    sTodos = sTodos & "]"

                    strSql = "UPDATE dbTMP_RECIBONOMINA SET genera = v.genera FROM dbTMP_RECIBONOMINA n INNER JOIN dbTMP_VIGENTES v ON v.CLAVE_TRABAJADOR COLLATE SQL_Latin1_General_CP1_CI_AS = n.CLAVE_TRABAJADOR"
                    cmd.CommandText = strSql
                    INI = cmd.ExecuteScalar

                    strSql = "DELETE dbTMP_VIGENTES WHERE (genera = 'N')"
                    cmd.CommandText = strSql
                    INI = cmd.ExecuteScalar

                    strSql = "DELETE dbTMP_RECIBONOMINA WHERE (genera = 'N')"
                    cmd.CommandText = strSql
                    INI = cmd.ExecuteScalar
                End If
                ' P2 runs with an empty parameter collection, because each loop cleared its
                ' @valor.
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP2_"
                INI = cmd.ExecuteNonQuery

                Dim r As New PreNomina_Unico
                Dim cr As CR_VISOR

                ' The selected grouping option goes to the main report and to each of the three
                ' named subreports; every target receives its own SetParameterValue call.
                r.SetParameterValue("@FILTRO_CANCELADO", Me.cmbtipo.Text.Trim)
                r.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada)
                r.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada, "srPRECEPCIONESGRUPO")
                r.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada, "srDEDUCCIONESGRUPO")
                r.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada, "srFORMULASGRUPO")


                cr = New CR_VISOR
                ' Logon is applied before the report is attached to the viewer.
                cr.ReporteLogon(r)
                cr.crvVisor.ReportSource = r
                ' ShowDialog blocks until the viewer closes, so the report is disposed only after
                ' the user is done with it.
                cr.ShowDialog()
                cr.Dispose()
                r.Dispose()
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True

            ' P3 also runs after an error, as long as the command was created. Since cmd is
            ' created only after cn.Open succeeds, the connection is open at this point.
            If Not cmd Is Nothing Then
                Try
                    cmd.Parameters.Clear()
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP3_"
                    INI = cmd.ExecuteNonQuery
                Catch ex As Exception
                    MessageBox.Show("btnAceptar_Click : " & ex.Message)
                End Try
            End If
            ' The connection is closed only after P3, which needs it open.
            If Not cn Is Nothing Then cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            If Not cn Is Nothing Then cn.Dispose()
        End Try

    End Sub
    Private Sub txtTipoNomina_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTipoNomina.KeyDown
        ' F4 opens the payroll type help.
        If e.KeyCode = Keys.F4 Then
            Call Ayuda(0)
        End If
    End Sub
    Private Sub txtCvePeriodo_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCvePeriodo.KeyDown
        ' F4 opens the period help.
        If e.KeyCode = Keys.F4 Then
            Call Ayuda(1)
        End If
    End Sub
    Private Sub txtTipoNomina_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTipoNomina.LostFocus

        ' For "Actual", the period key is filled from txt61 of the matching dbENC46 row. If no row
        ' matches, Rows(0) throws, the exception is discarded, and the enabling lines after it are
        ' skipped.
        If txtTipoNomina.Text <> "" Then
            'Buscamos un periodo
            Try
                Dim strSql As String

                If Me.cmbPeriodo.Text = "Actual" Then
                    ' Single quotes in the typed value are doubled so they stay inside the SQL
                    ' literal.
                    strSql = "SELECT txt61 from dbENC46 where (cve63 = '" & Replace(Me.txtTipoNomina.Text, "'", "''") & "')"
                    dt = SqlHelper.ExecuteDatatable(strSql, gCONFIG.CONN_STRING_BOOK)
                    Me.txtCvePeriodo.Text = dt.Rows(0).Item("txt61").TRIM
                End If
                Me.cmbPeriodo.Enabled = True
                Me.txtCvePeriodo.Enabled = True

            Catch ex As Exception

            Finally

            End Try
        End If
    End Sub
    ''' <summary>
    ''' opcion 0 picks a payroll type and fills its period; opcion 1 picks a period for the current
    ''' type. The function has no Return, so it yields Nothing.
    ''' </summary>
    Public Function Ayuda(ByVal opcion As Integer) As Object
        If Me.cmbPeriodo.Text = "Actual" Then
            NomTabla = "dbTRABNOMI_ACT"
        Else
            NomTabla = "dbTRABNOMI_HIST"
        End If
        Dim sSQL2 As String
        Dim sSql As String = "select n.clave_trabajador, t.txt93, t.txt91, t.txt92 from " & NomTabla & " n INNER JOIN dbENC77 t ON n.CLAVE_TRABAJADOR = t.cve107 where (n.clave_periodo = '" & Replace(Me.txtCvePeriodo.Text, "'", "''") & "') GROUP BY n.CLAVE_TRABAJADOR, t.txt93, t.txt91, t.txt92 ORDER BY n.CLAVE_TRABAJADOR"
        dt = SqlHelper.ExecuteDatatable(sSql, gCONFIG.CONN_STRING_BOOK)
        If opcion = 0 Then
            ' The type list comes from dbENC46 and shows the key cve63 with its description txt60.
            sSql = "select cve63, txt60 from dbENC46 order by cve63"
            dt = SqlHelper.ExecuteDatatable(sSql, gCONFIG.CONN_STRING_BOOK)
            row = ayudaF4x_(dt, Me.txtTipoNomina.Text, "Ayuda de Tipos de Nomina", "Cve63", "Tipo de Nomina", "txt60", "Descripcion", "", "", "", "")
            If Not row Is Nothing Then
                Me.txtTipoNomina.Text = row("cve63").TRIM
                ' After a type is picked, its txt61 value becomes the period key, and the period
                ' controls are enabled.
                sSQL2 = "SELECT txt61 from dbENC46 where (cve63 = '" & Replace(Me.txtTipoNomina.Text, "'", "''") & "')"
                dt = SqlHelper.ExecuteDatatable(sSQL2, gCONFIG.CONN_STRING_BOOK)
                Me.txtCvePeriodo.Text = dt.Rows(0).Item("txt61").Trim
                Me.cmbPeriodo.Enabled = True
                Me.txtCvePeriodo.Enabled = True
            End If
        ElseIf opcion = 1 Then
            ' Periods are listed from dbTRABNOMI_HIST joined through dbdet46 to dbENC46,
            ' restricted to the chosen type and de-duplicated by GROUP BY.
            sSql = "Select CLAVE_PERIODO from dbTRABNOMI_HIST h inner join dbdet46 p ON h.clave_periodo = p.cve64 inner join dbENC46 tn ON p.NUM_DOC = tn.NUM_DOC where (tn.cve63 = '" & Replace(Me.txtTipoNomina.Text, "'", "''") & "') GROUP BY CLAVE_PERIODO ORDER BY CLAVE_PERIODO"
            dt = SqlHelper.ExecuteDatatable(sSql, gCONFIG.CONN_STRING_BOOK)
            row = ayudaF4x_(dt, Me.txtCvePeriodo.Text, "Ayuda de Períodos", "CLAVE_PERIODO", "Clave Período", "", "", "", "", "", "")
            If Not row Is Nothing Then
                Me.txtCvePeriodo.Text = row("CLAVE_PERIODO").Trim
            End If
        End If

    End Function
    ''' <summary>
    ''' Index 0 on an enabled combo reloads the period from the type. Any other index clears it, so
    ''' the user must then choose a period, for example with F4.
    ''' </summary>
    Private Sub cmbPeriodo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPeriodo.SelectedIndexChanged
        'Buscamos un periodo
        If Me.cmbPeriodo.SelectedIndex = 0 And Me.cmbPeriodo.Enabled Then
            Dim strSql As String
            strSql = "SELECT txt61 from dbENC46 where (cve63 = '" & Replace(Me.txtTipoNomina.Text, "'", "''") & "')"
            dt = SqlHelper.ExecuteDatatable(strSql, gCONFIG.CONN_STRING_BOOK)
            ' Unlike the LostFocus handler, this checks the row count, so an unknown type leaves
            ' the period text unchanged instead of throwing.
            If dt.Rows.Count > 0 Then
                Me.txtCvePeriodo.Text = dt.Rows(0).Item("txt61").TRIM
            End If
        Else
            Me.txtCvePeriodo.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Sets EmpDel and EmpAl to the lowest and highest clave_trabajador in the chosen table for the
    ''' period, by the column's ordering. For example, keys 00012 through 00450 give "00012" and
    ''' "00450".
    ''' </summary>
    Public Function TrabMinMax(ByVal opcionTipo As String, ByVal cveperiodo As String) As Object

        If opcionTipo = "Actual" Then
            NomTabla = "dbTRABNOMI_ACT"
        Else
            NomTabla = "dbTRABNOMI_HIST"
        End If
        ' Both values are reset first, so a failed lookup leaves empty strings rather than the
        ' previous run's range.
        EmpDel = ""
        EmpAl = ""

        Dim strsql As String = "select min(clave_trabajador) as clave from " & NomTabla & " where (clave_periodo = '" & Replace(cveperiodo, "'", "''") & "')"
        Try
            dt = SqlHelper.ExecuteDatatable(strsql, gCONFIG.CONN_STRING_BOOK)
            ' MIN without GROUP BY returns one row even for an unknown period. Its NULL value
            ' makes .TRIM raise an exception, which is caught, so both values stay empty.
            If dt.Rows.Count > 0 Then
                EmpDel = dt.Rows(0).Item("clave").TRIM
                strsql = "select max(clave_trabajador) as clave from " & NomTabla & " where (clave_periodo = '" & Replace(cveperiodo, "'", "''") & "')"
                dt = SqlHelper.ExecuteDatatable(strsql, gCONFIG.CONN_STRING_BOOK)
                EmpAl = dt.Rows(0).Item("clave").TRIM
            Else

            End If
        Catch ex As Exception
        Finally

        End Try

    End Function

End Class
End Namespace
