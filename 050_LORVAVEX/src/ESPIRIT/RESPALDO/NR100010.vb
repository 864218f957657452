' Configuración de un respaldo (botón Configurar de NR100040): lee y guarda las
' propiedades del respaldo con ZALBENO.RESPALDO.CLS_CATALOGOS (GetPropiedadesRespaldo / ActualizaPropiedadesRespaldo);
' las columnas que lee llevan el nombre de los parámetros con que se guardan.
Namespace ESPIRIT.RESPALDO
''' <summary>
''' Propiedades de un respaldo: rutas, compresión, depuración de la bitácora, días y hora. ModoOperacion "M" permite
''' guardar; cualquier otro valor solo muestra.
''' </summary>
Public Class NR100010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only the exact, case-sensitive value "M" enables Guardar. The caller must set it before the
    ''' form loads, because Load reads it.
    ''' </summary>
    Private _ModoOperacion As String = String.Empty
    ''' <summary>
    ''' The key is sent to both GetPropiedadesRespaldo and ActualizaPropiedadesRespaldo and is
    ''' appended to the title. Like ModoOperacion, it must be set before Load.
    ''' </summary>
    Private _ClaveResp As String = String.Empty

    Private txtRutaLocal As New TextBox, txtRutaExt1 As New TextBox, txtRutaExt2 As New TextBox
    Private txtAplicacionWinRAR As New TextBox
    Private chkComprimeZip As New CheckBox, chkCarpetaAplicaciones As New CheckBox, chkDepuraLog As New CheckBox
    Private nudNumDias As New NumericUpDown
    Private chkTodosDias As New CheckBox
    ''' <summary>
    ''' Seven boxes, indices 0 to 6, from Lun to Dom. Load's column list and Guardar's Lun..Dom
    ''' assignments rely on this same order.
    ''' </summary>
    Private chkDias(6) As CheckBox
    Private dtpHora As New DateTimePicker
    Private WithEvents btnGuardar As New Button
    Private WithEvents btnCerrar As New Button

    Public Property ModoOperacion() As String
        Get
            Return _ModoOperacion
        End Get
        Set(ByVal Value As String)
            _ModoOperacion = Value
        End Set
    End Property

    Public Property ClaveResp() As String
        Get
            Return _ClaveResp
        End Get
        Set(ByVal Value As String)
            _ClaveResp = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        Me.Text = "CONFIGURACION DE RESPALDO"
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New System.Drawing.Size(560, 330)
        ' Rows are placed down a running y coordinate. Each step adds the row height plus a gap,
        ' so inserting a row shifts everything below it.
        Dim y As Integer = 12
        AgregaRenglon("Ruta local:", txtRutaLocal, y) : y += 28
        AgregaRenglon("Ruta externa 1:", txtRutaExt1, y) : y += 28
        AgregaRenglon("Ruta externa 2:", txtRutaExt2, y) : y += 28
        AgregaRenglon("Aplicación WinRAR:", txtAplicacionWinRAR, y) : y += 32
        chkComprimeZip.Text = "Comprimir" : chkComprimeZip.SetBounds(140, y, 120, 22)
        chkCarpetaAplicaciones.Text = "Carpeta aplicaciones" : chkCarpetaAplicaciones.SetBounds(270, y, 200, 22)
        Me.Controls.AddRange(New Control() {chkComprimeZip, chkCarpetaAplicaciones}) : y += 28
        chkDepuraLog.Text = "Depurar bitácora" : chkDepuraLog.SetBounds(140, y, 130, 22)
        ' The upper limit is 3650. Load clamps stored values to it, so a stored 5000 shows as
        ' 3650.
        nudNumDias.Maximum = 3650 : nudNumDias.SetBounds(390, y, 70, 22)
        Dim lblDias As New Label With {.Text = "Días históricos:"}
        lblDias.SetBounds(280, y + 3, 105, 18)
        Me.Controls.AddRange(New Control() {chkDepuraLog, lblDias, nudNumDias}) : y += 32
        chkTodosDias.Text = "Todos los días" : chkTodosDias.SetBounds(140, y, 130, 22)
        Me.Controls.Add(chkTodosDias) : y += 26
        Dim nombres() As String = {"Lun", "Mar", "Mie", "Jue", "Vie", "Sab", "Dom"}
        For i As Integer = 0 To 6
            chkDias(i) = New CheckBox With {.Text = nombres(i)}
            ' Each box sits 55 px after the previous one, so Dom (i = 6) starts at 140 + 330 = 470
            ' and ends at 522.
            chkDias(i).SetBounds(140 + i * 55, y, 52, 22)
            Me.Controls.Add(chkDias(i))
        Next
        y += 30
        dtpHora.Format = DateTimePickerFormat.Time : dtpHora.ShowUpDown = True
        ' The width is set after AgregaRenglon because that helper first sizes every control to
        ' 400.
        AgregaRenglon("Hora:", dtpHora, y) : dtpHora.Width = 100 : y += 40
        btnGuardar.Text = "&Guardar" : btnGuardar.SetBounds(330, y, 100, 30)
        btnCerrar.Text = "&Cerrar" : btnCerrar.SetBounds(440, y, 100, 30)
        Me.Controls.AddRange(New Control() {btnGuardar, btnCerrar})
        ' CancelButton makes Esc act as Cerrar.
        Me.CancelButton = btnCerrar
    End Sub

    ''' <summary>
    ''' Lays out one row: a right-aligned label at x 8 (128 wide) and the control at x 140 (400
    ''' wide, so it ends at 540 in the 560-wide client area).
    ''' </summary>
    Private Sub AgregaRenglon(ByVal etiqueta As String, ByVal ctl As Control, ByVal y As Integer)
        Dim lbl As New Label With {.Text = etiqueta, .TextAlign = System.Drawing.ContentAlignment.MiddleRight}
        lbl.SetBounds(8, y, 128, 22)
        ctl.SetBounds(140, y, 400, 22)
        Me.Controls.Add(lbl)
        Me.Controls.Add(ctl)
    End Sub

    Private Sub NR100010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Text = "CONFIGURACION DE RESPALDO " & _ClaveResp
            ' The form is always filled, but only mode "M" can save it back.
            btnGuardar.Enabled = (_ModoOperacion = "M")
            Dim dt As DataTable = ZALBENO.RESPALDO.CLS_CATALOGOS.GetPropiedadesRespaldo(_ClaveResp)
            ' When nothing is found, every control keeps its blank or default value.
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Exit Sub
            Dim r As DataRow = dt.Rows(0)
            txtRutaLocal.Text = Texto(r, "RUTALOCAL")
            txtRutaExt1.Text = Texto(r, "RUTAEXT1")
            txtRutaExt2.Text = Texto(r, "RUTAEXT2")
            txtAplicacionWinRAR.Text = Texto(r, "APLICACIONWINRAR")
            chkComprimeZip.Checked = Bandera(r, "COMPRIMEZIP")
            chkCarpetaAplicaciones.Checked = Bandera(r, "CARPETA_APLICACIONES")
            chkDepuraLog.Checked = Bandera(r, "DEPURALOG")
            ' RESPHIST feeds the day count. Math.Min keeps it within the control's Maximum.
            If dt.Columns.Contains("RESPHIST") AndAlso Not IsDBNull(r("RESPHIST")) Then nudNumDias.Value = Math.Min(nudNumDias.Maximum, CDec(r("RESPHIST")))
            chkTodosDias.Checked = Bandera(r, "TODOSDIAS")
            Dim columnas() As String = {"LUN", "MAR", "MIE", "JUE", "VIE", "SAB", "DOM"}
            For i As Integer = 0 To 6
                chkDias(i).Checked = Bandera(r, columnas(i))
            Next
            ' The whole stored value is assigned, but the picker in time format with ShowUpDown
            ' shows only the hour.
            If dt.Columns.Contains("HORA") AndAlso Not IsDBNull(r("HORA")) Then dtpHora.Value = CDate(r("HORA"))
        Catch ex As Exception
            ' An exception here leaves the controls filled so far and empties the rest.
            MessageBox.Show("NR100010_Load : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' A missing column or a DBNull gives an empty string; any other value is converted to text and
    ''' trimmed.
    ''' </summary>
    Private Shared Function Texto(ByVal r As DataRow, ByVal columna As String) As String
        If Not r.Table.Columns.Contains(columna) OrElse IsDBNull(r(columna)) Then Return String.Empty
        Return r(columna).ToString().Trim()
    End Function

    ''' <summary>
    ''' The value is trimmed and upper-cased, so "1", "true", " Si " and a bit column's "True" all
    ''' count as checked, while "0", "S" or "N" do not. A missing column or a DBNull is False.
    ''' </summary>
    Private Shared Function Bandera(ByVal r As DataRow, ByVal columna As String) As Boolean
        If Not r.Table.Columns.Contains(columna) OrElse IsDBNull(r(columna)) Then Return False
        Dim v As String = r(columna).ToString().Trim().ToUpper()
        Return v = "1" OrElse v = "TRUE" OrElse v = "SI"
    End Function

    Private Sub btnGuardar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGuardar.Click
        Try
            ' A new catalog object gets every property from the controls, then saves them in one
            ' call.
            Dim oCAT As New ZALBENO.RESPALDO.CLS_CATALOGOS
            With oCAT
                .ClaveResp = _ClaveResp
                .RutaLocal = txtRutaLocal.Text
                .RutaExt1 = txtRutaExt1.Text
                .RutaExt2 = txtRutaExt2.Text
                .AplicacionWinRAR = txtAplicacionWinRAR.Text
                .ComprimeZip = chkComprimeZip.Checked
                .Carpeta_Aplicaciones = chkCarpetaAplicaciones.Checked
                .DepuraLog = chkDepuraLog.Checked
                ' The control has no decimal places by default, so the conversion keeps the whole
                ' number shown.
                .NumDias = CInt(nudNumDias.Value)
                .TodosDias = chkTodosDias.Checked
                .Lun = chkDias(0).Checked : .Mar = chkDias(1).Checked : .Mie = chkDias(2).Checked
                .Jue = chkDias(3).Checked : .Vie = chkDias(4).Checked : .Sab = chkDias(5).Checked
                .Dom = chkDias(6).Checked
                ' The full DateTime from the picker is sent, including its date part.
                .Hora = dtpHora.Value
                .ActualizaPropiedadesRespaldo()
            End With
            ' The confirmation shows only when ActualizaPropiedadesRespaldo returned without
            ' throwing.
            MessageBox.Show("Configuración guardada", "Respaldo", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("btnGuardar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Close()
    End Sub

End Class
End Namespace
