' Runs a setup wizard that collects SQL Server credentials, three database names and a project
' name, tests the connections, saves the settings and can optionally check database structures.
' Load fills the fields from the stored CLS_Config99 and shows the first panel. Back and Next then
' change the screen counter, which decides which stacked panel is in front and which of the three
' navigation buttons is enabled. Entering step 4 runs ValidaConexiones and, only if it succeeds,
' shows the summary built by ShowResumen. Finish writes the fields into mCONFIG, saves it and
' publishes it through gCONFIG. When any structure checkbox is marked, it also runs
' UpdateDatabaseEstructure, whose event table feeds the grid that SetTableStyle lays out.
Imports System.Windows.Forms
Imports System.data
Imports System.Data.SqlClient
Imports System.GC
Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace ESPIRIT
Public Class NC000011
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Settings being edited, created and read in Load; Finish writes every field into it before
    ''' calling Save, so Finish depends on Load having run first.
    ''' </summary>
    Dim mCONFIG As CLS_Config99
    Dim lContinua As Boolean = True
    ''' <summary>
    ''' Current wizard step, from 1 to 4. Load sets it to 1, and Back and Next change it before
    ''' their Select Case, so each case label is the step being entered.
    ''' </summary>
    Dim screen As Integer

    <STAThread()> _
    Public Shared Sub Main()
        ' Runs the message loop with this form as the main window, so the application ends when
        ' the form closes.
        Application.Run(NC000011)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Prefills every field from the stored configuration so that a later run edits the previous
    ''' values; Tag keeps the server name as it was loaded. It then shows panel 1, disables Back and
    ''' Finish and builds the grid columns, which is done here only because SetTableStyle appends
    ''' columns each time it runs.
    ''' </summary>
    Private Sub NC000011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        mCONFIG = New CLS_Config99("Lorvavex")
        mCONFIG.Read()
        txtServidor.Text = mCONFIG.Server
        txtServidor.Tag = mCONFIG.Server
        txtLogin.Text = mCONFIG.Username
        txtPass.Text = mCONFIG.Password
        cmbEspirit.Text = mCONFIG.DbSystem
        cmbPass.Text = mCONFIG.DbPass
        cmbEstuder.Text = mCONFIG.DbEstuder
        txtNombreProyecto.Text = mCONFIG.ProjectName

        ' The visible step is decided by z-order: the current panel is brought to the front and
        ' the others are pushed back.
        pnlPantalla1.BringToFront()
        pnlPantalla2.SendToBack()
        pnlPantalla3.SendToBack()
        pnlPantalla5.SendToBack()
        pnlPantalla7.SendToBack()

        btnAnterior.Enabled = False
        btnSiguiente.Enabled = True
        btnFinalizar.Enabled = False
        screen = 1
        SetTableStyle()

    End Sub

    ''' <summary>
    ''' Enter behaves like Tab: ProcessTabKey(True) moves the focus to the next control in tab
    ''' order.
    ''' </summary>
    Private Sub NC000011_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If

    End Sub
    Private Sub NC000011_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
    End Sub

    ''' <summary>
    ''' Decrements first, then shows the panel for the new step. Step 4 needs no case because Back
    ''' can only leave it. For example, Back on the summary (screen 4) gives 3, which brings
    ''' pnlPantalla3 forward and focuses the project name. Case 1 disables Back, so the counter
    ''' never drops below 1.
    ''' </summary>
    Private Sub btnAnterior_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnterior.Click
        screen -= 1
        Select Case screen
            Case 1
                pnlPantalla1.BringToFront()
                pnlPantalla2.SendToBack()
                pnlPantalla5.SendToBack()
                btnAnterior.Enabled = False
                btnSiguiente.Enabled = True
                btnFinalizar.Enabled = False
            Case 2
                pnlPantalla1.SendToBack()
                pnlPantalla2.BringToFront()
                pnlPantalla5.SendToBack()
                btnAnterior.Enabled = True
                btnSiguiente.Enabled = True
                btnFinalizar.Enabled = False
                txtServidor.Focus()
            Case 3
                pnlPantalla1.SendToBack()
                pnlPantalla2.SendToBack()
                pnlPantalla3.BringToFront()
                pnlPantalla5.SendToBack()
                btnAnterior.Enabled = True
                btnSiguiente.Enabled = True
                btnFinalizar.Enabled = False
                txtNombreProyecto.Focus()
        End Select
    End Sub
    ''' <summary>
    ''' Increments first, then shows the panel for the new step. Step 4 is guarded by
    ''' ValidaConexiones; on failure the counter is put back to 3, so the wizard stays on the
    ''' project-name panel and a later Next tries again. Next is disabled on step 4, so the counter
    ''' never goes past 4.
    ''' </summary>
    Private Sub btnSiguiente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSiguiente.Click
        screen += 1
        Select Case screen
            Case 2
                pnlPantalla1.SendToBack()
                pnlPantalla2.BringToFront()
                pnlPantalla3.SendToBack()
                pnlPantalla5.SendToBack()
                btnAnterior.Enabled = True
                btnSiguiente.Enabled = True
                btnFinalizar.Enabled = False
                txtServidor.Focus()
            Case 3
                pnlPantalla1.SendToBack()
                pnlPantalla2.SendToBack()
                pnlPantalla3.BringToFront()
                pnlPantalla5.SendToBack()
                btnAnterior.Enabled = True
                btnSiguiente.Enabled = True
                btnFinalizar.Enabled = False
                txtNombreProyecto.Focus()
            Case 4

                If ValidaConexiones() Then
                    pnlPantalla1.SendToBack()
                    pnlPantalla2.SendToBack()
                    pnlPantalla3.SendToBack()
                    pnlPantalla5.BringToFront()
                    btnAnterior.Enabled = True
                    btnSiguiente.Enabled = False
                    btnFinalizar.Enabled = True
                    ValidaConexiones()
                    ' The summary reads the live field values, so it shows exactly what Finish
                    ' will save.
                    ShowResumen()
                Else
                    screen -= 1
                End If

        End Select
    End Sub
    ''' <summary>
    ''' Copies the trimmed server, login, password and project name, and the untrimmed combo texts,
    ''' into mCONFIG, saves them and then points gCONFIG and its three connection strings at the
    ''' result. Any exception along the way is shown with the method name as a prefix, and the
    ''' success message is then skipped.
    ''' </summary>
    Private Sub btnFinalizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFinalizar.Click
        Dim cs As String
        Dim server As String
        Dim login As String
        Dim pass As String
        Dim db As String
        Dim DbPassword As String
        Dim DbEstuder As String

        Try

            server = txtServidor.Text.Trim
            login = txtLogin.Text.Trim
            pass = txtPass.Text.Trim
            db = cmbEspirit.Text
            DbPassword = cmbPass.Text
            DbEstuder = cmbEstuder.Text

            With mCONFIG
                .Server = txtServidor.Text.Trim
                .Username = txtLogin.Text.Trim
                .Password = txtPass.Text.Trim
                .DbSystem = cmbEspirit.Text
                .DbPass = cmbPass.Text
                .DbEstuder = cmbEstuder.Text
                .ProjectName = txtNombreProyecto.Text.Trim
                .LicenseObjectId = "usuarioejemplo"
            End With

            cs = "server=" & server & ";uid=" & login & ";pwd=" & pass & ";database=" & db.Trim & ";"
            cs = "server=" & server & ";uid=" & login & ";pwd=" & pass & ";database=" & DbEstuder.Trim & ";"
            cs = "server=" & server & ";uid=" & login & ";pwd=" & pass & ";database=" & DbPassword.Trim & ";"

            ' Save comes after every property is assigned, so the stored settings include all the
            ' values entered on every panel.
            mCONFIG.Save()

            gCONFIG = mCONFIG
            ' The three connection strings are read from mCONFIG only after all its fields are
            ' set, so they are built from the values just entered.
            gCONFIG.CONN_STRING_BOOK = mCONFIG.SystemConnectionString
            gCONFIG.CONN_STRING_PASS = mCONFIG.PassConnectionString
            gCONFIG.CONN_STRING_SIST = mCONFIG.EstuderConnectionString

            ' Las estructuras marcadas se comprueban al finalizar, como lo anuncia el resumen.
            If chkSistema.Checked Or chkPass.Checked Or chkEstuder.Checked Then
                ' Panel 7, with the progress grid, is brought forward before the checks start so
                ' their events are visible while they run.
                pnlPantalla7.BringToFront()
                UpdateDatabaseEstructure()
            End If

            MessageBox.Show("Configuración actualizada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            MessageBox.Show("btnFinalizar_Click : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Disposes the form directly; nothing is written to mCONFIG, so earlier settings stay as they
    ''' were.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Dispose(True)
    End Sub

    ''' <summary>
    ''' Runs the same validation that guards step 4, including its warnings; the only thing added
    ''' here is the success message.
    ''' </summary>
    Private Sub btnProbar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProbar.Click
        If ValidaConexiones() Then
            MessageBox.Show("Conexión con base de datos realizada con exito", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
    Private Sub btnActualiza1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnActualiza1.Click, btnActualiza2.Click, btnActualiza3.Click
    End Sub
    ''' <summary>
    ''' Whenever the current cell changes, the focus is moved to column 0 of the same row and the
    ''' whole row is selected, so the grid acts as a row selector.
    ''' </summary>
    Private Sub dgProcesos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgProcesos.CurrentCellChanged
        ' DataGridCell is a structure, so its fields can be set without New.
        Dim myDataGridCell As DataGridCell

        myDataGridCell.RowNumber = dgProcesos.CurrentRowIndex
        myDataGridCell.ColumnNumber = 0
        dgProcesos.CurrentCell = myDataGridCell
        dgProcesos.Select(myDataGridCell.RowNumber)

    End Sub

    ''' <summary>
    ''' Rebuilds the summary from scratch, because the first assignment replaces any earlier text.
    ''' It lists the server, the user and the three databases; the password is not shown. The
    ''' heading Comprobar Estructuras appears only when a checkbox is marked, followed by one line
    ''' per checked database. For example, with only chkPass checked the summary gets the heading
    ''' and the cmbPass text.
    ''' </summary>
    Private Sub ShowResumen()
        Try
            rtxtResumen.Text = "Haga click en Finalizar para guardar y ejecutar las siguientes acciones :"
            rtxtResumen.Text += vbCrLf
            rtxtResumen.Text += vbCrLf
            rtxtResumen.SelectionBullet = True
            rtxtResumen.Text += vbTab & "Servidor:" & vbCrLf
            rtxtResumen.Text += vbTab & vbTab & txtServidor.Text & vbCrLf
            rtxtResumen.Text += vbCrLf
            rtxtResumen.Text += vbTab & "Usuario:" & vbCrLf
            rtxtResumen.Text += vbTab & vbTab & txtLogin.Text & vbCrLf
            rtxtResumen.Text += vbCrLf
            rtxtResumen.Text += vbTab & "Bases de Datos:" & vbCrLf
            rtxtResumen.Text += vbTab & vbTab & cmbEspirit.Text & vbCrLf
            rtxtResumen.Text += vbTab & vbTab & cmbPass.Text & vbCrLf
            rtxtResumen.Text += vbTab & vbTab & cmbEstuder.Text & vbCrLf
            rtxtResumen.Text += vbCrLf

            If chkSistema.Checked Or chkPass.Checked Or chkEstuder.Checked Then
                rtxtResumen.Text += vbTab & "Comprobar Estructuras:" & vbCrLf
            End If
            If chkSistema.Checked Then
                rtxtResumen.Text += vbTab & vbTab & cmbEspirit.Text & vbCrLf
            End If
            If chkPass.Checked Then
                rtxtResumen.Text += vbTab & vbTab & cmbPass.Text & vbCrLf
            End If
            If chkEstuder.Checked Then
                rtxtResumen.Text += vbTab & vbTab & cmbEstuder.Text & vbCrLf
            End If

        Catch ex As Exception
            MessageBox.Show("ShowResumen : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the server, login and password in that order and stops at the first empty one with a
    ''' warning and focus on it. It then fills the three combos from the database list returned by
    ''' ListaBaseDeDatosOnServer. An empty result leaves the combos as they were.
    ''' </summary>
    Private Sub GetListaBaseDatosOnServer()
        Dim lDt As DataTable


        If txtServidor.Text.Trim = String.Empty Then
            MessageBox.Show("Debe indicar nombre del servidor", "Presione el botón para colntinuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtServidor.Focus()
            Exit Sub
        ElseIf txtLogin.Text.Trim = String.Empty Then
            MessageBox.Show("Debe indicar nombre de usuario", "Presione el botón para colntinuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtLogin.Focus()
            Exit Sub
        ElseIf txtPass.Text.Trim = String.Empty Then
            MessageBox.Show("Debe indicar contraseña de usuario", "Presione el botón para colntinuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtPass.Focus()
            Exit Sub
        End If

        lDt = ListaBaseDeDatosOnServer(txtServidor.Text.Trim, txtLogin.Text.Trim, txtPass.Text.Trim)

        If lDt.Rows.Count > 0 Then
            ' Each combo gets its own Copy of the table, and so its own binding position; picking
            ' a database in one combo therefore does not move the others.
            cmbEspirit.DataSource = lDt.Copy
            cmbEspirit.DisplayMember = "DATABASE_NAME"
            cmbEspirit.ValueMember = "DATABASE_NAME"

            cmbPass.DataSource = lDt.Copy
            cmbPass.DisplayMember = "DATABASE_NAME"
            cmbPass.ValueMember = "DATABASE_NAME"

            cmbEstuder.DataSource = lDt.Copy
            cmbEstuder.DisplayMember = "DATABASE_NAME"
            cmbEstuder.ValueMember = "DATABASE_NAME"
        End If
    End Sub

    ''' <summary>
    ''' Requires all three database combos to be non-empty, checking them in order. It then opens
    ''' and closes one connection per database, all with the same server, user and password. The
    ''' first failure shows a warning naming that database and returns False, and the remaining
    ''' databases are not tried. It returns True only when all three open. The server and login are
    ''' not checked for emptiness here; an empty one simply makes the first connection fail.
    ''' </summary>
    Private Function ValidaConexiones() As Boolean
        Dim cs As String
        Dim server As String
        Dim login As String
        Dim pass As String
        Dim db As String
        Dim DbPassword As String
        Dim DbEstuder As String

        Dim conn As New SqlConnection

        If cmbEspirit.Text.Trim = String.Empty Then
            MessageBox.Show("Debe indicar BD del Sistema", "Presione el botón para colntinuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cmbEspirit.Focus()
            Return False
        ElseIf cmbPass.Text.Trim = String.Empty Then
            MessageBox.Show("Debe indicar BD de Contraseñas", "Presione el botón para colntinuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cmbPass.Focus()
            Return False
        ElseIf cmbEstuder.Text.Trim = String.Empty Then
            MessageBox.Show("Debe indicar BD de Estuder", "Presione el botón para colntinuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cmbEstuder.Focus()
            Return False
        End If

        server = txtServidor.Text.Trim
        login = txtLogin.Text.Trim
        pass = txtPass.Text.Trim
        db = cmbEspirit.Text
        DbPassword = cmbPass.Text
        DbEstuder = cmbEstuder.Text

        ' Turns Nothing into an empty string so that the Trim calls below always have a string to
        ' work on.
        db = IIf(db IsNot Nothing, db, "")
        DbPassword = IIf(DbPassword IsNot Nothing, DbPassword, "")
        DbEstuder = IIf(DbEstuder IsNot Nothing, DbEstuder, "")

        ' Probamos connection espirit
        Try
            cs = "server=" & server & ";uid=" & login & ";pwd=" & pass & ";database=" & db.Trim & ";"
            conn = New SqlConnection(cs)
            conn.Open()
            conn.Close()
        Catch ex As Exception
            MessageBox.Show("No se pudo establecer conexión con la base de datos " & db.Trim, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        Finally
            ' Finally runs even on Return False, so each test connection is released before the
            ' next one is created.
            conn.Dispose()
        End Try
        ' Probamos connection pass
        Try
            cs = "server=" & server & ";uid=" & login & ";pwd=" & pass & ";database=" & DbPassword.Trim & ";"
            conn = New SqlConnection(cs)
            conn.Open()
            conn.Close()
        Catch ex As Exception
            MessageBox.Show("No se pudo establecer conexión con la base de datos " & DbPassword.Trim, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        Finally
            conn.Dispose()
        End Try
        ' Probamos connection estuder
        Try
            cs = "server=" & server & ";uid=" & login & ";pwd=" & pass & ";database=" & DbEstuder.Trim & ";"
            conn = New SqlConnection(cs)
            conn.Open()
            conn.Close()
        Catch ex As Exception
            MessageBox.Show("No se pudo establecer conexión con la base de datos " & DbEstuder.Trim, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        Finally
            conn.Dispose()
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Binds the grid to oDBSTRUCTURE.Eventos before any check runs, so events recorded during the
    ''' checks show up as they are added. Structure checks run before stored-procedure updates, and
    ''' chkSistema drives both the Book and the Espirit steps. An exception in any step stops all
    ''' later steps and is shown with the method name.
    ''' </summary>
    Private Sub UpdateDatabaseEstructure()
        Try
            Dim oDBSTRUCTURE As New CLS_DbSTRUCTURE

            dgProcesos.DataSource = oDBSTRUCTURE.Eventos

            If chkSistema.Checked Then oDBSTRUCTURE.VerificaEstructuraBook()
            If chkSistema.Checked Then oDBSTRUCTURE.VerificaEstructuraEspirit()
            If chkPass.Checked Then oDBSTRUCTURE.VerificaEstructuraAbcp()
            If chkEstuder.Checked Then oDBSTRUCTURE.VerificaEstructuraEstuder()

            ' Actualiza st procedures
            If chkSistema.Checked Then oDBSTRUCTURE.ActualizaStoreProcedureBooks()
            If chkSistema.Checked Then oDBSTRUCTURE.ActualizaStoreProceduresEspirit()

        Catch ex As Exception
            MessageBox.Show("UpdateDatabaseEstructure : " & ex.Message)
        End Try
    End Sub

    Private Sub SetTableStyle()
        Try
            Dim ts1 As DataGridTableStyle
            ' Uses the grid's first existing table style, so the grid must already have one;
            ' otherwise the failure is reported through the Catch.
            ts1 = dgProcesos.TableStyles(0)

            Dim tcID As New DataGridTextBoxColumn
            tcID.MappingName = "ID"
            tcID.HeaderText = "Id"
            tcID.Alignment = HorizontalAlignment.Right
            ' A width of 0 hides the column while keeping its data in the style; estatus below is
            ' hidden the same way.
            tcID.Width = 0
            ts1.GridColumnStyles.Add(tcID)

            Dim tcIconImage As CLS_ICON_COLUMN
            ' The icon column calls MyGetImageIndexForRow for each row to pick which image from
            ' Icons to draw.
            tcIconImage = New CLS_ICON_COLUMN(Icons, AddressOf MyGetImageIndexForRow)
            tcIconImage.HeaderText = ""
            tcIconImage.MappingName = "icono"
            ' The column is as wide as the first image in Icons, so Icons must hold at least one
            ' image.
            tcIconImage.Width = Icons.Images(0).Size.Width
            ts1.GridColumnStyles.Add(tcIconImage)

            Dim tcEstatus As New DataGridTextBoxColumn
            tcEstatus.MappingName = "estatus"
            tcEstatus.HeaderText = " "
            tcEstatus.Alignment = HorizontalAlignment.Right
            tcEstatus.Width = 0
            ts1.GridColumnStyles.Add(tcEstatus)

            Dim tcAccion As New DataGridTextBoxColumn
            tcAccion.MappingName = "accion"
            tcAccion.HeaderText = "Acción"
            tcAccion.Alignment = HorizontalAlignment.Left
            tcAccion.Width = 250
            tcAccion.NullText = ""
            ts1.GridColumnStyles.Add(tcAccion)

            Dim tcEstado As New DataGridTextBoxColumn()
            tcEstado.MappingName = "estado"
            tcEstado.HeaderText = "Estado"
            tcEstado.Alignment = HorizontalAlignment.Left
            tcEstado.Width = 70
            tcEstado.NullText = ""
            ts1.GridColumnStyles.Add(tcEstado)

            Dim tcMensaje As New DataGridTextBoxColumn()
            tcMensaje.MappingName = "mensaje"
            tcMensaje.HeaderText = "Mensaje"
            tcMensaje.Alignment = HorizontalAlignment.Left
            tcMensaje.Width = 115
            tcMensaje.NullText = ""
            ts1.GridColumnStyles.Add(tcMensaje)

            ' Se establece la propiedad de solo-lectura de la cuadrícula
            ' y se oculta la columna de encabezado de filas.
            ts1.ReadOnly = True
            ts1.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Maps the 1-based estatus of a row to a 0-based image index: estatus 1 gives image 0, and 3
    ''' gives image 2. The grid's DataSource must be a DataTable. rowNum indexes that table's Rows
    ''' directly, so it matches the grid row only while the rows are shown in table order.
    ''' </summary>
    Public Function MyGetImageIndexForRow(ByVal rowNum As Integer) As Integer
        Dim myDataTable As DataTable
        Dim myDataRow As DataRow
        Dim iconIndex As Integer


        myDataTable = CType(dgProcesos.DataSource, DataTable)
        myDataRow = myDataTable.Rows(rowNum)
        iconIndex = myDataRow("estatus") - 1
        Return iconIndex

    End Function

    Private Sub txtPass_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPass.LostFocus
        If txtServidor.Text.Trim <> String.Empty And txtLogin.Text.Trim <> String.Empty And txtPass.Text.Trim <> String.Empty Then
        End If
    End Sub
End Class
End Namespace
