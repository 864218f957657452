''' <summary>
''' Reparto de PTU de una empresa (PTU.exe claves 10 y 30): los datos del reparto, el cálculo por CLS_PTU (sobre el
''' sueldo diario o sobre los sueldos acumulados del año), el detalle de un trabajador (PT210010), el paso a la nómina
''' actual, la impresión por CR_VISOR y la exportación a Excel.
''' </summary>
Public Class PT100010

    ''' <summary>
    ''' Only btnCalcular_Click assigns this field. The Afectar, Detalle and Imprimir handlers read
    ''' it, and btnCalcular_Click enables those three buttons only when the calculation returned
    ''' rows.
    ''' </summary>
    Private mPTU As CLS_PTU
    ''' <summary>
    ''' The result of the last calculation, bound to dgDatos; the loop in btnCalcular_Click sums its
    ''' Total column.
    ''' </summary>
    Private dtPTU As DataTable
    ' Se enciende al terminar de ligar las empresas, para que ligar el combo no recargue los catálogos dos veces.
    Private cargado As Boolean = False

    Private Sub PT100010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The column styles are built before any data is bound, so the grid shows only the
            ' columns that SetTableStyle_ defines.
            SetTableStyle_()
            ' The default exercise is the year before the current one: in year N the field starts
            ' as N - 1.
            txtAnio.Text = CStr(Now.Year - 1)
            cmbEmpresa.DataSource = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' Binding the combo raises SelectedIndexChanged, so cargado stays False until binding
            ' ends, and the catalogues are then loaded once by the call below.
            cargado = True
            FiltraporEmpresa_()
        Catch ex As Exception
            MessageBox.Show("PT100010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub PT100010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' KeyPreview está encendido: Enter avanza como Tab.
        If e.KeyCode = Keys.Enter Then Me.ProcessTabKey(True)
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If cargado Then FiltraporEmpresa_()
    End Sub

    Private Sub FiltraporEmpresa_()
        ' Rebinding replaces the items of both lists, so any marks made for the previous company
        ' are lost when the company changes.
        clbAusentismos.DataSource = CLS_CATALOGOS.GetCatalogoTipoAusentismosEmpresaByPTU(cmbEmpresa.SelectedValue.ToString.Trim)
        clbAusentismos.DisplayMember = "CLAVE_DESCRIPCION"
        clbAusentismos.ValueMember = "CLAVE_AUSENTISMO"
        clbRamasIMSS.DataSource = CLS_CATALOGOS.GetCatalogoRamaImss()
        clbRamasIMSS.DisplayMember = "DESCRIPCION"
        clbRamasIMSS.ValueMember = "CLAVE"
    End Sub

    ''' <summary>
    ''' Las claves marcadas de la lista entre comillas y separadas por comas ('F','I'), como las leen los
    ''' procedimientos del reparto.
    ''' </summary>
    Private Function ClavesMarcadas_(ByVal clb As CheckedListBox) As String
        ' Example: checked values "F " and "I" give 'F','I'. With nothing checked, the result is
        ' an empty string.
        Dim claves As New List(Of String)
        For Each item As DataRowView In clb.CheckedItems
            claves.Add("'" & item(clb.ValueMember).ToString.Trim & "'")
        Next
        Return String.Join(",", claves)
    End Function

    ''' <summary>
    ''' The checks run in order, and the first failure focuses its field and returns False. The year
    ''' only has to be numeric, while the amount must also be greater than zero.
    ''' </summary>
    Private Function ValidaCampos_() As Boolean
        If cmbEmpresa.SelectedValue Is Nothing Then
            MessageBox.Show("Seleccione la Empresa", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        If Not IsNumeric(txtAnio.Text) Then
            txtAnio.Focus()
            MessageBox.Show("Se necesita capturar el Ejercicio", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        If Not IsNumeric(txtMonto.Text) OrElse CDbl(txtMonto.Text) <= 0 Then
            txtMonto.Focus()
            MessageBox.Show("Se necesita capturar el Monto a Repartir", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Return True
    End Function

    Private Sub btnCalcular_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalcular.Click
        Dim total As Double = 0
        Try
            If Not ValidaCampos_() Then Exit Sub
            Cursor.Current = Cursors.WaitCursor
            mPTU = New CLS_PTU
            mPTU.Clave_Empresa = cmbEmpresa.SelectedValue.ToString
            mPTU.SP_Anio = CInt(txtAnio.Text)
            mPTU.SP_MontoRepartir = CDbl(txtMonto.Text)
            ' The ceiling and the valid days are not validated. Val reads the leading number, so
            ' "12abc" gives 12 and "" gives 0.
            mPTU.SP_SueldoDiarioTope = Val(txtTope.Text)
            mPTU.DiasVig = CInt(Val(txtDiasVig.Text))
            mPTU.Aplica_Ausentismo = If(chkAusentismos.Checked, 1, 0)
            mPTU.SP_Ausentismos = ClavesMarcadas_(clbAusentismos)
            mPTU.SP_RamasIMSS = ClavesMarcadas_(clbRamasIMSS)
            ' SP_TipoCalculo records the same choice of radio button that selects the method on
            ' the next line.
            mPTU.SP_TipoCalculo = If(rbSueldoAcumulado.Checked, 1, 0)
            dtPTU = If(rbSueldoAcumulado.Checked, mPTU.CalculoDePtuSdoAcum, mPTU.CalculoDePtu)
            ' A Nothing result leaves the previous grid, total and button states as they were.
            If dtPTU Is Nothing Then Exit Sub
            ' AllowNew False stops the bound grid from offering an empty row for new entries.
            dtPTU.DefaultView.AllowNew = False
            dgDatos.DataSource = dtPTU
            For Each dr As DataRow In dtPTU.Rows
                ' Null totals count as zero. For example, rows of 100.50, null and 200 add up to
                ' 300.50.
                total += IIf(IsDBNull(dr!Total), 0, dr!Total)
            Next
            ' For example, 1234 rows and a total of 1234567.891 display as "1,234 trabajadores"
            ' and "1,234,567.89".
            lblTotal.Text = Format(dtPTU.Rows.Count, "###,##0") & " trabajadores      Total repartido : " & Format(total, "###,##0.00")
            ' An empty result disables the three buttons that depend on mPTU; btnExportar is not
            ' tied to the result.
            btnAfectar.Enabled = dtPTU.Rows.Count > 0
            btnDetalle.Enabled = dtPTU.Rows.Count > 0
            btnImprimir.Enabled = dtPTU.Rows.Count > 0
        Catch ex As Exception
            MessageBox.Show("btnCalcular_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub btnAfectar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAfectar.Click
        Dim dt As DataTable
        Try
            If MessageBox.Show("Desea pasar el reparto de PTU a la nómina actual ?", "Presione el botón para continuar", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                dt = mPTU.AfectaPtuEnNomina
                ' The first cell of the first returned row is the count of workers shown in the
                ' message.
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    MessageBox.Show("PTU afectada en la nómina de " & dt.Rows(0)(0).ToString & " trabajadores.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("btnAfectar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnDetalle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDetalle.Click
        Dim frm As PT210010 = Nothing
        Try
            ' Las columnas 0 y 1 son Clave y Nombre por el orden de SetTableStyle_.
            frm = New PT210010
            ' The row comes from CurrentRowIndex, and the cells come from the column order set by
            ' SetTableStyle_.
            frm.ClaveTrabajador = dgDatos.Item(dgDatos.CurrentRowIndex, 0).ToString
            frm.NombreTrabajador = dgDatos.Item(dgDatos.CurrentRowIndex, 1).ToString
            ' The year comes from mPTU, so the detail uses the exercise of the last calculation
            ' even if txtAnio was edited afterwards.
            frm.Anio = mPTU.SP_Anio
            frm.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("btnDetalle_Click : " & ex.Message)
        Finally
            If frm IsNot Nothing Then frm.Dispose()
        End Try
    End Sub

    Private Sub btnImprimir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImprimir.Click
        Dim rpt As PT100010_R
        Dim vwrVisor As CR_VISOR = Nothing
        Try
            Cursor.Current = Cursors.WaitCursor
            rpt = New PT100010_R
            ' Company and year come from mPTU, so the printed report matches the last calculation,
            ' not the fields as they are now.
            rpt.SetParameterValue("@CLAVE_EMPRESA", mPTU.Clave_Empresa.Trim)
            rpt.SetParameterValue("@anio", mPTU.SP_Anio)
            vwrVisor = New CR_VISOR
            ' The logon is applied before the report is assigned as the viewer's source.
            vwrVisor.ReporteLogon(rpt)
            vwrVisor.crvVisor.ReportSource = rpt
            vwrVisor.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("btnImprimir_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            If vwrVisor IsNot Nothing Then vwrVisor.Dispose()
        End Try
    End Sub

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ' The export reads the grid itself, so it writes whatever the grid shows at that moment.
        Call ExportaDataGridToExcel(Me.dgDatos)
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' An empty format marks a text column and aligns it left; any format aligns the column right.
    ''' NullText "" shows DBNull as a blank cell.
    ''' </summary>
    Private Sub AgregaColumna_(ByVal mapping As String, ByVal titulo As String, ByVal ancho As Integer, ByVal formato As String)
        Dim xColumn As New DataGridTextBoxColumn
        xColumn.MappingName = mapping
        xColumn.HeaderText = titulo
        xColumn.Width = ancho
        xColumn.Format = formato
        xColumn.NullText = ""
        xColumn.Alignment = If(formato = "", HorizontalAlignment.Left, HorizontalAlignment.Right)
        tsPTU.GridColumnStyles.Add(xColumn)
    End Sub

    ''' <summary>
    ''' Clave y Nombre van primero: btnDetalle_Click lee las celdas 0 y 1.
    ''' </summary>
    Private Sub SetTableStyle_()
        ' The mapping names must match the column names of the calculated table, or those columns
        ' stay empty.
        AgregaColumna_("CLAVE_TRABAJADOR", "Clave", 50, "")
        AgregaColumna_("Nombre", "Nombre", 200, "")
        AgregaColumna_("fecha_alta", "Alta", 75, "dd/MM/yyyy")
        AgregaColumna_("fecha_baja", "Baja", 75, "dd/MM/yyyy")
        AgregaColumna_("Dias_Total", "D.Trans.", 55, "#0")
        AgregaColumna_("Ausentismo", "D.Aus.", 50, "#0")
        AgregaColumna_("Dias_Trabajados", "D.Trab.", 55, "#0")
        AgregaColumna_("Sueldo_Diario", "S.Diario", 70, "###,##0.00")
        AgregaColumna_("Sueldo_Anual", "Sueldo Año", 90, "###,##0.00")
        AgregaColumna_("Ptu_Dias", "PTU Días", 80, "###,##0.00")
        AgregaColumna_("Ptu_Sueldo", "PTU Sueldo", 80, "###,##0.00")
        AgregaColumna_("Total", "Total", 80, "###,##0.00")
        ' The style is read-only and has no row headers, so the user cannot edit the calculated
        ' figures in the grid.
        tsPTU.ReadOnly = True
        tsPTU.RowHeadersVisible = False
    End Sub

End Class
