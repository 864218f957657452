' Lets the user pick a worker key, checks it against a worker table loaded once at Load, and lists
' that worker's closed finiquitos in a read-only grid. The worker table comes from a SQL query
' that keeps only workers with a finiquito row where ACTIVO = 0. From the selected grid row,
' Consultar opens NC620010_01 in CONSULTA mode. Desacumular calls
' CLS_FINIQUITO.DesacumulaFiniquitos after a check and a confirmation, writes a log entry through
' CLS_PARAMETROS and reloads the grid. The button handlers read grid columns 0 to 5 by position,
' so they depend on the column order set in SetTableStyle_.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.Funciones
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms.MessageBox
Imports LORVAVEX.ESPIRIT.CONTROL_ACCESOS
Imports LORVAVEX.PROCNASA.DataAccess

Namespace ESPIRIT.CALCULO.FINIQUITOS
Public Class NC630011

#Region " Windows Form Designer generated code "
    ''' <summary>
    ''' Holds the TRABAJADORES table filled in GetTrabajadores_; both the typed-key lookup and the
    ''' F4 help read it.
    ''' </summary>
    Dim dsTABLAS As New DataSet
    ''' <summary>
    ''' False only while the help dialog is open, so the LostFocus that opening it causes does not
    ''' check a half-typed key.
    ''' </summary>
    Dim lContinua As Boolean = True
#End Region
    ''' <summary>
    ''' Built by btnDesacumular_Click and read by CreaBitacora, which cuts it to 4000 characters.
    ''' </summary>
    Dim _descripcion As String

    
    ''' <summary>
    ''' The worker table must be loaded before any key lookup, and the table style must be set up
    ''' before SetCatalogoFiniquitos_ binds data.
    ''' </summary>
    Private Sub NC630011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GetTrabajadores_()
        SetTableStyle_()
    End Sub

    ''' <summary>
    ''' Enter moves focus to the next control like Tab, so leaving txtClave this way also runs its
    ''' LostFocus check.
    ''' </summary>
    Private Sub NC630011_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If
    End Sub

    Private Sub NC630011_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
    End Sub

    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus
        sbpMensaje.Text = "<F4> Ayuda de trabajadores"
    End Sub

    ''' <summary>
    ''' The flag is cleared around the help call so that focus moving to the dialog does not trigger
    ''' the check.
    ''' </summary>
    Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaTrabajadores_()
            lContinua = True
        End If
    End Sub

    Private Sub txtClave_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.DoubleClick
        lContinua = False
        ayudaTrabajadores_()
        lContinua = True
    End Sub

    ''' <summary>
    ''' Blank text does nothing and leaves the previous grid. A match replaces the text with the
    ''' stored trimmed key, shows the name and loads the grid. No match clears the grid and disables
    ''' both buttons but keeps the typed text.
    ''' </summary>
    Private Sub txtClave_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.LostFocus
        Try
            If lContinua Then
                If txtClave.Text.Trim <> String.Empty Then
                    ' Single quotes are doubled so the DataTable.Select filter stays valid; typing
                    ' O'N gives the filter CLAVE_TRABAJADOR='O''N'.
                    Dim irows() As DataRow = dsTABLAS.Tables("TRABAJADORES").Select("CLAVE_TRABAJADOR='" & txtClave.Text.Trim.Replace("'", "''") & "'")
                    If irows.Length > 0 Then
                        With irows(0)
                            txtClave.Text = Trim(.Item("CLAVE_TRABAJADOR"))
                            lblNombreEmp.Text = .Item("nombre")
                            SetCatalogoFiniquitos_(txtClave.Text)
                        End With
                    Else
                        dgFiniquitos.DataSource = Nothing
                        lblNombreEmp.Text = ""
                        btnConsultar.Enabled = False
                        btnDesacumular.Enabled = False
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_LostFocus : " & ex.Message)
        End Try
    End Sub

    Private Sub btnConsultar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConsultar.Click
        Try
            ' Both buttons are disabled whenever the DataSource is cleared, so this handler is
            ' normally reached with a bound table.
            Dim it As DataTable = dgFiniquitos.DataSource
            If it.Rows.Count > 0 Then
                ' Column 0 is the hidden ID column, so this reads the ID of the highlighted
                ' finiquito.
                Dim iID As Integer = dgFiniquitos.Item(dgFiniquitos.CurrentRowIndex, 0)
                Dim iFCalc As New NC620010_01(iID)
                iFCalc.ModoOperacion = "CONSULTA"
                iFCalc.ShowDialog()

            End If
        Catch ex As Exception
            MessageBox.Show("btnConsultar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnSalir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Any cell click is moved back to column 0 and the whole row is selected, so the grid behaves
    ''' as a row picker.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgFiniquitos.CurrentCellChanged
        Dim Celda As New DataGridCell
        With Celda
            .RowNumber = dgFiniquitos.CurrentRowIndex
            .ColumnNumber = 0
        End With
        dgFiniquitos.CurrentCell = Celda
        dgFiniquitos.Select(Celda.RowNumber)
    End Sub

    Private Sub SetCatalogoFiniquitos_(ByVal ClaveTrabajador As String)

        Try

            Dim dtDatos As DataTable = CLS_FINIQUITO.GetFiniquitosCerradosByTrabajador(ClaveTrabajador)

            ' The name must equal the style's MappingName "FINIQUITOS", or the grid ignores the
            ' custom columns and shows default ones.
            dtDatos.TableName = "FINIQUITOS"
            ' Hides the blank new-row line at the bottom of the grid.
            dtDatos.DefaultView.AllowNew = False
            dgFiniquitos.DataSource = dtDatos

            If dtDatos.Rows.Count > 0 Then
                dgFiniquitos.Select(0)
                btnConsultar.Enabled = True
                btnDesacumular.Enabled = True
            Else
                ' When the list is empty, the key and name are cleared and focus returns to
                ' txtClave for another entry.
                MessageBox.Show("No existen finiquitos del Trabajador " & ClaveTrabajador.Trim & "", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtClave.Text = ""
                lblNombreEmp.Text = ""
                txtClave.Focus()

                btnConsultar.Enabled = False
                btnDesacumular.Enabled = False
            End If
        Catch ex As Exception
            MessageBox.Show("SetCatalogoFiniquitos_ : " & ex.Message)
        End Try
    End Sub

    Private Sub SetTableStyle_()
        Try
            ' Reuses the first table style already on the grid instead of adding one; if none
            ' exists, the exception is caught and shown.
            Dim ts As DataGridTableStyle = dgFiniquitos.TableStyles(0)
            ts.MappingName = "FINIQUITOS"

            Dim cs As New DataGridTextBoxColumn
            cs.MappingName = "ID"
            cs.HeaderText = "ID"
            ' Width 0 hides the ID but keeps it at index 0, where the button handlers read it.
            cs.Width = 0
            ts.GridColumnStyles.Add(cs)


            cs = New DataGridTextBoxColumn
            cs.MappingName = "CLAVE_TRABAJADOR"
            cs.HeaderText = "Clave"
            cs.Width = 50
            ts.GridColumnStyles.Add(cs)


            cs = New DataGridTextBoxColumn
            cs.MappingName = "nombre"
            cs.HeaderText = "Nombre completo"
            cs.Width = 320
            ts.GridColumnStyles.Add(cs)

            cs = New DataGridTextBoxColumn
            cs.MappingName = "rfc"
            cs.HeaderText = "RFC"
            cs.Width = 110
            ts.GridColumnStyles.Add(cs)

            cs = New DataGridTextBoxColumn
            cs.MappingName = "fecha_baja"
            cs.HeaderText = "Fecha Baja"
            ' Only the two date columns get a day/month/year display format.
            cs.Format = "dd/MM/yyyy"
            cs.Width = 80
            ts.GridColumnStyles.Add(cs)

            cs = New DataGridTextBoxColumn
            cs.MappingName = "fecha_aplicacion"
            cs.HeaderText = "Fecha Aplicacion"
            cs.Format = "dd/MM/yyyy"
            cs.Width = 80
            ts.GridColumnStyles.Add(cs)

            ts.RowHeadersVisible = False
            ts.ReadOnly = True

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    Private Sub ayudaTrabajadores_()
        Try
            ' Passes the current text as the starting filter. A returned row sets the key;
            ' cancelling leaves the text unchanged. The grid loads on the next LostFocus, not
            ' here.
            Dim irow As DataRow = ayudaF4x_(dsTABLAS.Tables("TRABAJADORES"), txtClave.Text, "Ayuda trabajadores", "CLAVE_TRABAJADOR", "Clave", "nombre", "Nombre", "", "", "", "")
            If irow IsNot Nothing Then
                txtClave.Text = Trim(irow.Item("CLAVE_TRABAJADOR"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub

    Private Sub GetTrabajadores_()

        Dim sSql As String

        Try
            ' Each name joins three text fields with spaces, and NULL fields become empty. Workers
            ' are joined to finiquitos on both worker key and company, with an explicit collation
            ' on each side so the comparison works across differing collations. GROUP BY gives one
            ' row per worker even when they have several finiquitos.
            sSql = "SELECT RTRIM(T.cve107) AS CLAVE_TRABAJADOR, " &
                        "(CASE WHEN T.txt93 IS NOT NULL THEN RTRIM(T.txt93) ELSE '' END) + ' ' + " &
                        "(CASE WHEN T.txt91 IS NOT NULL THEN RTRIM(T.txt91) ELSE '' END) + ' ' + " &
                        "(CASE WHEN T.txt92 IS NOT NULL THEN RTRIM(T.txt92) ELSE '' END) as nombre " &
                        "FROM dbENC77 T " &
                        "INNER JOIN dbENC73 N ON T.num75 = N.NUM_DOC " &
                        "               INNER JOIN dbFINIQUITOS F ON T.cve107 COLLATE SQL_Latin1_General_CP1_CI_AS = F.clave_trabajador and " &
                        "                                            T.cve340 COLLATE SQL_Latin1_General_CP1_CI_AS = F.CLAVE_COMPANIA " &
                        "WHERE (T.NUM_DOC > 0) " &
                        "AND (F.ACTIVO = 0) " &
                        "GROUP BY T.cve107, T.txt93, T.txt91, T.txt92 "

            Dim dtTrabajadores As DataTable = SqlHelper.ExecuteDatatable(sSql, gCONFIG.CONN_STRING_BOOK)

            dtTrabajadores.TableName = "TRABAJADORES"
            ' A second table with the same name would throw, so this can run only once per form
            ' instance, which the Load handler ensures.
            dsTABLAS.Tables.Add(dtTrabajadores)
            ' With no eligible workers, key entry and Otra Consulta are disabled, leaving only
            ' Salir.
            If dtTrabajadores IsNot Nothing AndAlso dtTrabajadores.Rows.Count > 0 Then
                HabilitaDesa(True)
            Else
                HabilitaDesa(False)
            End If
        Catch ex As Exception
            MessageBox.Show("GetTrabajadores_ : " & ex.Message)
        End Try
    End Sub

    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        txtClave.Enabled = Valor
        btnOtraConsulta.Enabled = Valor
    End Sub


    Private Sub btnDesacumular_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDesacumular.Click
        Try
            ' The five values besides the ID are read by column position only to build the log
            ' text.
            Dim it As DataTable = dgFiniquitos.DataSource
            Dim iID As Integer
            Dim iTrabajador As String
            Dim iNombre As String
            Dim iRFC As String
            Dim iFBaja As Date
            Dim iFAplicacion As Date

            If it.Rows.Count > 0 Then
                iID = dgFiniquitos.Item(dgFiniquitos.CurrentRowIndex, 0)
                iTrabajador = dgFiniquitos.Item(dgFiniquitos.CurrentRowIndex, 1)
                iNombre = dgFiniquitos.Item(dgFiniquitos.CurrentRowIndex, 2)
                iRFC = dgFiniquitos.Item(dgFiniquitos.CurrentRowIndex, 3)
                iFBaja = dgFiniquitos.Item(dgFiniquitos.CurrentRowIndex, 4)
                iFAplicacion = dgFiniquitos.Item(dgFiniquitos.CurrentRowIndex, 5)

            End If
            ' A False result allows the operation; True shows the balance-type-concepts warning
            ' and changes nothing.
            If CLS_FINIQUITO.ValidaConceptosFiniquitos(iID) = False Then

                If MessageBox.Show("Desea realizar la Desacumulación del finiquito ?", "Consulta de Finiquitos", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    ' The inner Try makes a failure show its own error and skips both the log
                    ' entry and the reload.
                    Try
                        CLS_FINIQUITO.DesacumulaFiniquitos(iID)
                        MessageBox.Show("Finiquito Desacumulado Correctamente", "Consulta de Finiquitos", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        _descripcion = "FINIQUITOS Operacion : Desacumular "
                        _descripcion &= ", ID : " & iID
                        _descripcion &= ", Trabajador : " & iTrabajador.Trim
                        _descripcion &= ", Nombre : " & iNombre.Trim
                        _descripcion &= ", RFC : " & iRFC.Trim
                        ' Adding a Date to a string uses the current culture's default date
                        ' format, not the grid's dd/MM/yyyy.
                        _descripcion &= ", Fecha Baja : " & iFBaja.Date
                        _descripcion &= ", Fecha Aplicacion : " & iFAplicacion.Date

                        CreaBitacora()
                        ' Reloads from the data source so the grid shows the state after the
                        ' change; if nothing comes back, the form resets through the empty-list
                        ' path.
                        SetCatalogoFiniquitos_(txtClave.Text)
                    Catch ex As Exception
                        MessageBox.Show("Error al Desacumular Finiquito : " & ex.Message, "Consulta de Finiquitos", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                End If
            Else
                MessageBox.Show("No se puede desacumular finiquitos por tiene conceptos de tipo saldo", "Consulta de Finiquitos", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            MessageBox.Show("btnDesacumular_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub CreaBitacora()
        Try
            Dim oBitacora As New CLS_PARAMETROS
            ' Mid keeps at most the first 4000 characters; shorter text is unchanged.
            _descripcion = Mid(_descripcion, 1, 4000)
            With oBitacora
                .Bita_Fecha = Now.Date
                ' The time is stored as separate 24-hour text next to the date part of the same
                ' clock reading.
                .Bita_Hora = Format(System.DateTime.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                ' The executable path plus the form name records where the operation was run from.
                .Bita_Ejecuta = System.Windows.Forms.Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = _descripcion
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Returns the form to its starting state; the worker table stays loaded, so no new query runs.
    ''' </summary>
    Private Sub btnOtraConsulta_Click(sender As Object, e As EventArgs) Handles btnOtraConsulta.Click
        dgFiniquitos.DataSource = Nothing
        txtClave.Text = ""
        lblNombreEmp.Text = ""
        btnConsultar.Enabled = False
        btnDesacumular.Enabled = False
        txtClave.Focus()
    End Sub

End Class
End Namespace
