' Shows the calendar rows returned by CLS_CALENDARIOS in a read-only grid, copies the selected row
' into an edit panel, saves the edited values back through the same object and can export the grid
' to Excel. On load, the single mPERIODO instance is created, the column styles are built and the
' table is bound. Editar_Click reads the grid by column position. Guardar_Click loads the edit
' boxes into mPERIODO's properties, calls its update and reloads the table, so one object both
' fetches and carries the edits.
Option Explicit On 

Public Class NC470010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Table bound to dgDatos; replaced with a fresh one on every reload.
    ''' </summary>
    Private dtCALENDARIOS As DataTable
    ''' <summary>
    ''' Created once at load and reused for every fetch and update, so its properties keep the
    ''' values of the last save until the next one overwrites them.
    ''' </summary>
    Private mPERIODO As CLS_CALENDARIOS

    ''' <summary>
    ''' mPERIODO must exist before GetCalendariosNomina calls into it; otherwise the fetch fails
    ''' with a null reference, which is caught and shown.
    ''' </summary>
    Private Sub NC470010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mPERIODO = New CLS_CALENDARIOS
        SetTableStyle_()
        GetCalendariosNomina()
    End Sub

    ''' <summary>
    ''' Whatever cell is clicked, the current cell moves to column 0 of the same row and that row is
    ''' highlighted, so the grid acts as a row picker and Editar_Click reads the highlighted row.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        ' DataGridCell is a structure, so its fields can be set without New.
        Dim mCellCurrently As DataGridCell
        mCellCurrently.RowNumber = dgDatos.CurrentRowIndex
        mCellCurrently.ColumnNumber = 0
        dgDatos.CurrentCell = mCellCurrently
        dgDatos.Select(mCellCurrently.RowNumber)

    End Sub

    ''' <summary>
    ''' Rebinds the grid to a freshly fetched table; if the fetch throws, the message carries the
    ''' method name and the grid keeps its previous source.
    ''' </summary>
    Private Sub GetCalendariosNomina()
        Try
            dtCALENDARIOS = mPERIODO.GetCalendariosNomina()
            ' Turning off AllowNew hides the grid's append row, so only fetched rows appear.
            dtCALENDARIOS.DefaultView.AllowNew = False
            dgDatos.DataSource = dtCALENDARIOS
            ' Row 0 is selected only when rows exist; an empty table leaves nothing selected.
            If dtCALENDARIOS.DefaultView.Count > 0 Then dgDatos.Select(0)
        Catch ex As Exception
            MessageBox.Show("GetCalendariosNomina : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds nine column styles to tsCalendario, one per mapped field, each with blank NullText so
    ''' DBNull cells show empty.
    ''' </summary>
    Private Sub SetTableStyle_()
        ' This first instance is replaced before use.
        Dim mColumna As DataGridTextBoxColumn = New DataGridTextBoxColumn

        Try
            With tsCalendario
                mColumna = New DataGridTextBoxColumn
                mColumna.MappingName = "CVE_TIPONOMINA"
                mColumna.HeaderText = "CveTipoNomina"
                mColumna.Alignment = HorizontalAlignment.Center
                mColumna.Width = 80
                mColumna.NullText = ""
                .GridColumnStyles.Add(mColumna)

                mColumna = New DataGridTextBoxColumn
                mColumna.MappingName = "DESCRIPCION"
                mColumna.HeaderText = "Descripcion"
                mColumna.Alignment = HorizontalAlignment.Center
                mColumna.Width = 150
                mColumna.NullText = ""
                .GridColumnStyles.Add(mColumna)

                mColumna = New DataGridTextBoxColumn
                mColumna.MappingName = "FI_PERIODONOMINA"
                mColumna.HeaderText = "Fecha Inicio Periodo"
                mColumna.Alignment = HorizontalAlignment.Center
                mColumna.NullText = ""
                mColumna.Width = 100
                ' Both date columns display as day/month/year.
                mColumna.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(mColumna)

                mColumna = New DataGridTextBoxColumn
                mColumna.MappingName = "FF_PERIODONOMINA"
                mColumna.HeaderText = "Fecha Fin Periodo"
                mColumna.Alignment = HorizontalAlignment.Center
                mColumna.Width = 100
                mColumna.NullText = ""
                mColumna.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(mColumna)

                mColumna = New DataGridTextBoxColumn
                mColumna.MappingName = "NAPP"
                mColumna.HeaderText = "PERIODO"
                mColumna.Alignment = HorizontalAlignment.Center
                mColumna.NullText = ""
                mColumna.Width = 80
                .GridColumnStyles.Add(mColumna)

                mColumna = New DataGridTextBoxColumn
                mColumna.MappingName = "PERIODOACTUAL"
                mColumna.HeaderText = "CLAVE_PERIODO"
                mColumna.Alignment = HorizontalAlignment.Center
                mColumna.NullText = ""
                mColumna.Width = 80
                .GridColumnStyles.Add(mColumna)

                mColumna = New DataGridTextBoxColumn
                mColumna.MappingName = "PERIODOSXMES"
                mColumna.HeaderText = "PeriodosxMes"
                mColumna.Alignment = HorizontalAlignment.Center
                mColumna.NullText = ""
                mColumna.Width = 40
                .GridColumnStyles.Add(mColumna)

                mColumna = New DataGridTextBoxColumn
                mColumna.MappingName = "FIN_PERIODO"
                mColumna.HeaderText = "FinDePeriodo"
                mColumna.Alignment = HorizontalAlignment.Center
                mColumna.NullText = ""
                mColumna.Width = 50
                .GridColumnStyles.Add(mColumna)

                mColumna = New DataGridTextBoxColumn
                mColumna.MappingName = "DIAS"
                mColumna.HeaderText = "DiasxPeriodo"
                mColumna.Alignment = HorizontalAlignment.Center
                mColumna.NullText = ""
                mColumna.Width = 40
                .GridColumnStyles.Add(mColumna)
                ' The style is made read-only after all columns are added; edits go through Panel3
                ' instead.
                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Hands the grid control itself to the export routine.
    ''' </summary>
    Private Sub btnExportar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ExportaDataGridToExcel(Me.dgDatos)
    End Sub

    Private Sub Editar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Editar.Click

        Try
            txtTipoNomina.BackColor = Color.White
            txtPeriodoNomina.BackColor = Color.White
            txtTipoNomina.ForeColor = Color.Black
            txtPeriodoNomina.ForeColor = Color.Black

            ' Panel3 and Panel4 share the same location and size, so the grid and the edit form
            ' are swapped by visibility and BringToFront.
            ' These indexes follow the order in which SetTableStyle_ adds its column styles (0
            ' CVE_TIPONOMINA, 1 DESCRIPCION, 2 and 3 the dates, 4 NAPP, 5 PERIODOACTUAL, 6
            ' PERIODOSXMES, 7 FIN_PERIODO, 8 DIAS); reordering the columns there changes which
            ' field lands in each box.
            txtTipoNomina.Text = Convert.ToString(dgDatos(dgDatos.CurrentRowIndex, 0)).Trim
            Label11.Text = Convert.ToString(dgDatos(dgDatos.CurrentRowIndex, 1)).Trim
            txtPeriodoNomina.Text = Convert.ToString(dgDatos(dgDatos.CurrentRowIndex, 4)).Trim
            ' CType to Date throws if the cell holds DBNull; the catch then shows the error before
            ' the panels are switched, so the edit panel never opens.
            dtpFechaInicial.Value = CType(dgDatos(dgDatos.CurrentRowIndex, 2), Date)
            dtpFechaFinal.Value = CType(dgDatos(dgDatos.CurrentRowIndex, 3), Date)
            txtPeriodoActual.Text = Convert.ToString(dgDatos(dgDatos.CurrentRowIndex, 5))
            txtPeriodosMes.Text = Convert.ToString(dgDatos(dgDatos.CurrentRowIndex, 6))
            txtFinPeriodo.Text = Convert.ToString(dgDatos(dgDatos.CurrentRowIndex, 7)).Trim
            txtDias.Text = Convert.ToString(dgDatos(dgDatos.CurrentRowIndex, 8))

            ' Hides the grid side and shows the edit panel in its place.
            Panel4.Visible = False
            Panel1.Visible = False

            Panel3.Visible = True
            Panel3.BringToFront()

        Catch ex As Exception
            MessageBox.Show("Editar_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Discards the edits: nothing is copied into mPERIODO, and the grid panel is shown again.
    ''' </summary>
    Private Sub Cancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancelar.Click
        Panel3.Visible = False
        Panel1.Visible = True
        Panel4.Visible = True
        Panel4.BringToFront()
    End Sub

    Private Sub Guardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Guardar.Click


        Try
            With mPERIODO
                ' CInt throws on empty or non-numeric text. The catch then runs before the update,
                ' so nothing is saved. CInt also rounds, so "7.5" becomes 8.
                .tipo_nomina = CInt(txtTipoNomina.Text.Trim)
                ' NAPP and FinPeriodo are passed as trimmed text, not converted.
                .NAPP = txtPeriodoNomina.Text.Trim
                .FechaInicial = (dtpFechaInicial.Value)
                .FechaFinal = dtpFechaFinal.Value
                .PeriodoActual = CInt(txtPeriodoActual.Text.Trim)
                .PeriodosMes = CInt(txtPeriodosMes.Text.Trim)
                .FinPeriodo = txtFinPeriodo.Text.Trim
                .Dias = CInt(txtDias.Text.Trim)
                ' Runs only after every property above is set, so the update sees the whole edited
                ' row. If it fails (its message already shown), the edit panel stays open.
                If Not .UpdateCalendariosNomina() Then Exit Sub
            End With
            MessageBox.Show("Los datos del Catalogo de Calendarios se han actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            ' Reloading replaces dtCALENDARIOS and selects row 0, so the previously edited row is
            ' no longer selected.
            GetCalendariosNomina()

            ' The panels switch back only after a successful save; any exception leaves the edit
            ' panel open with the user's values.
            Panel3.Visible = False
            Panel1.Visible = True
            Panel4.Visible = True
            Panel4.BringToFront()
        Catch ex As Exception
            MessageBox.Show("Guardar_Click : " & ex.Message)
        End Try
    End Sub
End Class
