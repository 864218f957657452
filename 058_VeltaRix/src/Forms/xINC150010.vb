' Compares XML-imported amounts with payroll accumulations for one company, year, month and
' concept type. The constructor builds the filter bar and the grid, and Load fills the company
' list from the user's profile as "key - name". Confrontar collects every catalog concept of the
' chosen type into a quoted, comma-separated key list, passes it with the company key, the year
' text, the month name and the SAT flag to ConfrontaInvertvsNomina, and binds the result to the
' grid. Exportar sends whatever the grid currently shows to Excel.
Imports GarreVel.BusinessLayer

Namespace Forms

    ''' <summary>
    ''' "Confronta XML vs Acumulados" (opción AAG del menú).
    ''' Compara, para la empresa, el año, el mes y el tipo (percepciones, deducciones u otros pagos) elegidos, lo
    ''' acumulado de los XML importados contra los acumulados de nómina (CLS_AcumuladosMensualBAL.ConfrontaInvertvsNomina,
    ''' por concepto o por clave SAT) en todos los conceptos del catálogo de ese tipo, y deja exportar el resultado a Excel.
    ''' </summary>
    Public Class xINC150010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Private ReadOnly cmbEmpresa As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 320}
        ''' <summary>
        ''' Year is limited to 2000–2100 and starts at the current year.
        ''' </summary>
        Private ReadOnly numAnio As New NumericUpDown With {.Minimum = 2000, .Maximum = 2100, .Value = Date.Today.Year, .Width = 70}
        Private ReadOnly cmbMes As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 100}
        Private ReadOnly cmbTipo As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 110}
        Private ReadOnly chkPorSat As New CheckBox With {.Text = "Por clave SAT", .AutoSize = True}
        Private WithEvents btnConfrontar As New Button With {.Text = "Confrontar", .AutoSize = True}
        Private WithEvents btnExportar As New Button With {.Text = "Exportar", .AutoSize = True}
        Private ReadOnly GridConfronta As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False}

        Public Sub New()
            MyBase.New()
            Text = "Confronta XML vs Acumulados"
            FormNameBarStaticItem.Caption = "xINC150010"
            Dim Filtros As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
            Filtros.Controls.AddRange(New Control() {New Label With {.Text = "Empresa", .AutoSize = True}, cmbEmpresa,
                                                     New Label With {.Text = "Año", .AutoSize = True}, numAnio,
                                                     New Label With {.Text = "Mes", .AutoSize = True}, cmbMes,
                                                     New Label With {.Text = "Tipo", .AutoSize = True}, cmbTipo,
                                                     chkPorSat, btnConfrontar, btnExportar})
            ' El mes es el nombre de la columna de los acumulados (Enero .. Diciembre); el tipo, la letra antes del guion.
            cmbMes.Items.AddRange(New Object() {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"})
            ' Items are zero-based while Month starts at 1: month 3 selects index 2, "Marzo".
            cmbMes.SelectedIndex = Date.Today.Month - 1
            cmbTipo.Items.AddRange(New Object() {"P - Percepciones", "D - Deducciones", "O - Otros pagos"})
            cmbTipo.SelectedIndex = 0
            ClientPanel.Controls.Add(GridConfronta)
            ClientPanel.Controls.Add(Filtros)
        End Sub

        Private Sub xINC150010_Load(sender As Object, e As EventArgs) Handles Me.Load
            Try
                Dim dtBusiness As DataTable = New CLS_ProfileUser_BAL().GetBusiness(gUsuario.Login)
                For Each drBusiness As DataRow In dtBusiness.Rows
                    ' The "cve153 - txt204" text is later split at the hyphen to recover the
                    ' company key.
                    cmbEmpresa.Items.Add(String.Format("{0} - {1}", drBusiness.Item("cve153"), drBusiness.Item("txt204")))
                Next
                If cmbEmpresa.Items.Count > 0 Then cmbEmpresa.SelectedIndex = 0
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        Private Sub btnConfrontar_Click(sender As Object, e As EventArgs) Handles btnConfrontar.Click
            If cmbEmpresa.SelectedItem Is Nothing Then
                MessageBox.Show("Seleccione una empresa", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            Try
                Cursor = Cursors.WaitCursor
                ' Takes the text before the first hyphen, for example "001 - X" gives "001".
                Dim Empresa As String = cmbEmpresa.SelectedItem.ToString.Split("-"c)(0).Trim
                ' Uses the first letter: "D - Deducciones" gives "D".
                Dim Tipo As String = cmbTipo.SelectedItem.ToString.Substring(0, 1)
                Dim Claves As New List(Of String)
                For Each drConcepto As DataRow In New CLS_ConceptosBAL().GetConceptosByTipo(Tipo).Rows
                    ' Each key is trimmed, its single quotes are doubled and it is wrapped in
                    ' quotes, for example A'1 becomes 'A''1'. The joined result looks like
                    ' 'P1','P2'.
                    Claves.Add(String.Format("'{0}'", drConcepto.Item("CLAVE_CONCEPTO").ToString.Trim.Replace("'", "''")))
                Next
                ' Returns without querying; the Finally block still restores the cursor.
                If Claves.Count = 0 Then
                    MessageBox.Show("No hay conceptos de ese tipo en el catálogo", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End If
                ' Holds a single entry keyed by the type letter, with the whole key list as its
                ' value.
                Dim Conceptos As New Dictionary(Of String, String) From {{Tipo, String.Join(",", Claves)}}
                ' The year goes as text and the month as its name, which is also the accumulations
                ' column name.
                GridConfronta.DataSource = New CLS_AcumuladosMensualBAL().ConfrontaInvertvsNomina(Empresa, numAnio.Value.ToString, cmbMes.SelectedItem.ToString, Conceptos, chkPorSat.Checked)
                ' AllowUserToAddRows is False, so this counts result rows only.
                SetProgramMessage(String.Format("{0} renglones", GridConfronta.Rows.Count))
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                Cursor = Cursors.Default
            End Try
        End Sub

        Private Sub btnExportar_Click(sender As Object, e As EventArgs) Handles btnExportar.Click
            ' The grid is empty until a comparison has run, so exporting before that only shows
            ' the notice.
            If GridConfronta.Rows.Count > 0 Then
                LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_Excel.ExportAndOpenExcelFile(GridConfronta)
            Else
                MessageBox.Show("No se encontraron registros para exportar", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End Sub

    End Class
End Namespace
