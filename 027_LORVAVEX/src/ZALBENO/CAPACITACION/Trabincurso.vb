' A Windows Forms screen that lists the training course catalog in a read-only grid and opens a
' report for the selected course. On load it creates the data-access object, builds the grid's
' column styles, then loads the catalog into the grid. Any cell change snaps the grid's current
' cell to column 0 and highlights that row. The edit button reads the course key from the grid's
' second column, passes it to the report as a parameter and shows the report modally, with the
' buttons disabled until the viewer closes.
Namespace ZALBENO.CAPACITACION
Partial Public Class Trabincurso

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

	''' <summary>
	''' Created on Load. GetCatalogoCursos reads the catalog through it.
	''' </summary>
	Dim mCAPACITACION As CLS_CAPACITACION
	''' <summary>
	''' Holds the catalog table bound to dgDatos, or an empty result when no courses exist.
	''' </summary>
	Dim dtCURSOS As DataTable
	Dim dtCURSOS_CONOCIMIENTOS As DataTable
	Dim dtCURSOS_DEPTOS As DataTable
	Dim dtCURSOS_PUESTOS As DataTable
	Dim dtCURSOS_RECURSOS As DataTable
	Dim dtCONOCIMIENTOS As DataTable
	Dim dtDEPTOS As DataTable
	Dim dtPUESTOS As DataTable
	Dim lcontinua As Boolean = True
	Dim lcargado As Boolean = False

	Private Sub Trabincurso_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Must run before SetCatalogosGenerales, because GetCatalogoCursos calls through
		' mCAPACITACION and would hit a null reference otherwise.
		mCAPACITACION = New CLS_CAPACITACION()

		SetTableStyle_()
		SetCatalogosGenerales()
	End Sub

	Private Sub Campos_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
		' Enter acts like Tab, moving focus to the next control in tab order.
		If e.KeyCode = Keys.Enter Then ProcessTabKey(True)
	End Sub

	Private Sub dgDatos_CurrentCellChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
		If sender Is dgDatos Then
			CurrentCellChanged(dgDatos)
		End If
	End Sub
	''' <summary>
	''' Moves the current cell to column 0 of the current row and selects that row, so clicking any
	''' cell highlights the whole row.
	''' </summary>
	Public Sub CurrentCellChanged(ByVal dg As System.Windows.Forms.DataGrid)
		Dim Col As DataGridCell
		Col.RowNumber = dg.CurrentRowIndex
		Col.ColumnNumber = 0
		dg.CurrentCell = Col
		dg.Select(Col.RowNumber)
	End Sub

	Private Sub btnEditar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEditar.Click
		Try
			' Index 1 is CLAVE_CURSO in the style order, after the hidden ID column at 0. Trim
			' drops padding before the key is sent to the report.
			Dim Clave_Curso As String = dgDatos.Item(dgDatos.CurrentRowIndex, 1).trim

			' Disabled while the report loads. Finally re-enables both buttons even if loading or
			' showing the report throws.
			btnEditar.Enabled = False
			btnSalir.Enabled = False
			Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

			Dim oReporte As New LORVAVEX.Trabincurso_R()
			Dim oReportes As New CR_VISOR()

			oReportes.ReporteLogon(oReporte)
			' The parameter name must match the one the report defines.
			oReporte.SetParameterValue("@CLAVE_CURSO", Clave_Curso)
			oReportes.crvVisor.ReportSource = oReporte
			' ShowDialog blocks until the viewer closes, so the buttons stay disabled for the
			' whole time the report is open.
			oReportes.ShowDialog()

		Catch ex As Exception
			MessageBox.Show("btnReporte_Click : " & ex.Message)
		Finally
			btnEditar.Enabled = True
			btnSalir.Enabled = True
		End Try
	End Sub

	Private Sub btnSalir_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSalir.Click
		' Disposing the form closes it.
		Me.Dispose(True)
	End Sub

	Private Sub SetCatalogosGenerales()
		GetCatalogoCursos()
	End Sub

	Private Sub SetTableStyle_()
		Try
			With Me.tsCursos
				Dim TextCol As DataGridTextBoxColumn

				TextCol = New DataGridTextBoxColumn()
				With TextCol
					.MappingName = "ID"
					.HeaderText = "Id"
					.Alignment = HorizontalAlignment.Left
					' Width 0 hides the column, but it still takes index 0. That keeps CLAVE_CURSO
					' at index 1 for btnEditar.
					.Width = 0
					.NullText = ""
				End With
				.GridColumnStyles.Add(TextCol)

				TextCol = New DataGridTextBoxColumn()
				With TextCol
					.MappingName = "CLAVE_CURSO"
					.HeaderText = "Clave"
					.Alignment = HorizontalAlignment.Center
					.Width = 50
					.NullText = ""
				End With
				.GridColumnStyles.Add(TextCol)

				TextCol = New DataGridTextBoxColumn()
				With TextCol
					.MappingName = "nombre_curso"
					.HeaderText = "Curso"
					.Alignment = HorizontalAlignment.Left
					.Width = 200
					.NullText = ""
				End With
				.GridColumnStyles.Add(TextCol)

				TextCol = New DataGridTextBoxColumn()
				With TextCol
					.MappingName = "tipo_curso"
					.HeaderText = "Tipo"
					.Alignment = HorizontalAlignment.Center
					.Width = 100
					.NullText = ""
				End With
				.GridColumnStyles.Add(TextCol)

				TextCol = New DataGridTextBoxColumn()
				With TextCol
					.MappingName = "obligatorio"
					.HeaderText = "Oblig."
					.Alignment = HorizontalAlignment.Center
					.Width = 50
					' Rows with no obligatorio value show "NO" instead of a blank.
					.NullText = "NO"
				End With
				.GridColumnStyles.Add(TextCol)

				TextCol = New DataGridTextBoxColumn()
				With TextCol
					.MappingName = "valor_curricular"
					.HeaderText = "Val. Curri."
					.Alignment = HorizontalAlignment.Center
					.Width = 70
					.NullText = ""
				End With
				.GridColumnStyles.Add(TextCol)

				TextCol = New DataGridTextBoxColumn()
				With TextCol
					.MappingName = "cupo_minimo"
					.HeaderText = "Cup. Min."
					.Alignment = HorizontalAlignment.Center
					.Width = 70
					' The integer 0 is converted to the text "0", so a null quota shows as zero.
					.NullText = 0
				End With
				.GridColumnStyles.Add(TextCol)

				TextCol = New DataGridTextBoxColumn()
				With TextCol
					.MappingName = "cupo_maximo"
					.HeaderText = "Cup. Max."
					.Alignment = HorizontalAlignment.Center
					.Width = 70
					.NullText = 0
				End With
				.GridColumnStyles.Add(TextCol)

				TextCol = New DataGridTextBoxColumn()
				With TextCol
					.MappingName = "observaciones"
					.HeaderText = ""
					.Alignment = HorizontalAlignment.Left
					.Width = 0
					.NullText = ""
				End With
				.GridColumnStyles.Add(TextCol)

				TextCol = New DataGridTextBoxColumn()
				With TextCol
					.MappingName = "dirigido"
					.HeaderText = ""
					.Alignment = HorizontalAlignment.Left
					.Width = 0
					.NullText = ""
				End With
				.GridColumnStyles.Add(TextCol)

				TextCol = New DataGridTextBoxColumn()
				With TextCol
					.MappingName = "costo_instructor"
					.HeaderText = "Cos. Inst."
					.Alignment = HorizontalAlignment.Center
					.Width = 80
					.NullText = 0
					' Adds grouping and two decimals; under en-US settings, 1234.5 shows as
					' "1,234.50".
					.Format = "###,###,#0.00"
				End With
				.GridColumnStyles.Add(TextCol)

				TextCol = New DataGridTextBoxColumn()
				With TextCol
					.MappingName = "costo_recursos"
					.HeaderText = "Cos. Recu."
					.Alignment = HorizontalAlignment.Center
					.Width = 80
					.NullText = 0
					.Format = "###,###,#0.00"
				End With
				.GridColumnStyles.Add(TextCol)

				TextCol = New DataGridTextBoxColumn()
				With TextCol
					.MappingName = "costo_xpersona"
					.HeaderText = ""
					.Alignment = HorizontalAlignment.Center
					.Width = 0
					.NullText = 0
					.Format = "###,###,#0.00"
				End With
				.GridColumnStyles.Add(TextCol)

				TextCol = New DataGridTextBoxColumn()
				With TextCol
					.MappingName = "temario"
					.HeaderText = ""
					.Alignment = HorizontalAlignment.Left
					.Width = 0
					.NullText = ""
				End With
				.GridColumnStyles.Add(TextCol)

				TextCol = New DataGridTextBoxColumn()
				With TextCol
					.MappingName = "borrar"
					.HeaderText = ""
					.Alignment = HorizontalAlignment.Center
					.Width = 0
					.NullText = ""
				End With
				.GridColumnStyles.Add(TextCol)

				' The grid is display-only; courses are not edited in place here.
				.ReadOnly = True
				.RowHeadersVisible = False
			End With
		Catch ex As Exception
			MessageBox.Show("SetTableStyle_ : " & ex.Message)
		End Try
	End Sub

	Public Sub GetCatalogoCursos()
		dtCURSOS = mCAPACITACION.GetCatalogoCursos()

		' On an empty catalog, the edit button is disabled and the grid is unbound, so btnEditar
		' never reads a row that does not exist.
		If dtCURSOS.Rows.Count > 0 Then
			dgDatos.DataSource = dtCURSOS
			btnEditar.Enabled = True
			' Highlights the first course, so the button has a current row to read.
			dgDatos.Select(0)
		Else
			btnEditar.Enabled = False
			dgDatos.DataSource = Nothing
		End If
	End Sub

End Class
End Namespace
