' CTRL_PREFILTROAS: prefiltro del aumento masivo de sueldos (NC500010).
' Es el CTRL_PREFILTRO de 062 (compañía, sucursales, departamentos) más lo que NC500010 lee: porcentaje, monto,
' salario mínimo, fecha de aplicación, la empresa elegida, el filtro de sucursales y los campos de puesto y tipo de
' trabajador.
Namespace ESPIRIT.IMSS
''' <summary>
''' Reuses the company, branch and department lists of CTRL_PREFILTRO and adds an increase group box
''' plus two stored strings. CveEmpresa and SucFiltro read the checked items of the base lists.
''' </summary>
Public Class CTRL_PREFILTROAS
    Inherits Global.REP_BRISAVAN.ZALBENO.REP_BRISAVAN.CTRL_PREFILTRO

    ''' <summary>
    ''' These controls are Public so the owning form can read the percentage, amount, minimum-wage
    ''' choice and application date directly.
    ''' </summary>
    Public WithEvents txtPorcentaje As System.Windows.Forms.TextBox
    Public WithEvents txtMonto As System.Windows.Forms.TextBox
    Public WithEvents rbSalariomin As System.Windows.Forms.RadioButton
    Public WithEvents dtpAplicacion As System.Windows.Forms.DateTimePicker
    Friend WithEvents rbCaptura As System.Windows.Forms.RadioButton
    Friend WithEvents lblPorcentaje As System.Windows.Forms.Label
    Friend WithEvents lblMonto As System.Windows.Forms.Label
    Friend WithEvents lblAplicacion As System.Windows.Forms.Label
    Friend WithEvents grpAumento As System.Windows.Forms.GroupBox

    ''' <summary>
    ''' Backing values for campoPuesto and campoTipo_trabajador. Nothing else in this class reads or
    ''' sets them, and both start empty.
    ''' </summary>
    Dim puesto As String = ""
    Dim tipo_trabajador As String = ""

    Public Sub New()
        MyBase.New()
        grpAumento = New System.Windows.Forms.GroupBox
        rbCaptura = New System.Windows.Forms.RadioButton
        rbSalariomin = New System.Windows.Forms.RadioButton
        lblPorcentaje = New System.Windows.Forms.Label
        txtPorcentaje = New System.Windows.Forms.TextBox
        lblMonto = New System.Windows.Forms.Label
        txtMonto = New System.Windows.Forms.TextBox
        lblAplicacion = New System.Windows.Forms.Label
        dtpAplicacion = New System.Windows.Forms.DateTimePicker

        ' Layout is suspended on both the group and the control while the children are sized and
        ' added, so everything is placed in one pass.
        grpAumento.SuspendLayout()
        Me.SuspendLayout()

        rbCaptura.Text = "Porcentaje o Monto"
        rbCaptura.Location = New System.Drawing.Point(16, 24)
        rbCaptura.Size = New System.Drawing.Size(180, 20)
        ' Checked by default, so the percentage and amount boxes start enabled. The two radio
        ' buttons share grpAumento and therefore exclude each other.
        rbCaptura.Checked = True

        rbSalariomin.Text = "Salario Mínimo"
        rbSalariomin.Location = New System.Drawing.Point(210, 24)
        rbSalariomin.Size = New System.Drawing.Size(160, 20)

        lblPorcentaje.Text = "Porcentaje :"
        lblPorcentaje.Location = New System.Drawing.Point(16, 60)
        lblPorcentaje.Size = New System.Drawing.Size(110, 20)
        txtPorcentaje.Location = New System.Drawing.Point(130, 58)
        txtPorcentaje.Size = New System.Drawing.Size(100, 20)
        txtPorcentaje.TextAlign = System.Windows.Forms.HorizontalAlignment.Right

        lblMonto.Text = "Monto :"
        lblMonto.Location = New System.Drawing.Point(16, 92)
        lblMonto.Size = New System.Drawing.Size(110, 20)
        txtMonto.Location = New System.Drawing.Point(130, 90)
        txtMonto.Size = New System.Drawing.Size(100, 20)
        txtMonto.TextAlign = System.Windows.Forms.HorizontalAlignment.Right

        lblAplicacion.Text = "Fecha Aplicación :"
        lblAplicacion.Location = New System.Drawing.Point(16, 124)
        lblAplicacion.Size = New System.Drawing.Size(110, 20)
        dtpAplicacion.Format = System.Windows.Forms.DateTimePickerFormat.Short
        dtpAplicacion.Location = New System.Drawing.Point(130, 122)
        dtpAplicacion.Size = New System.Drawing.Size(110, 20)

        grpAumento.Text = "Aumento"
        ' At x=336 with a width of 400, the group ends at 736, inside the 760-wide control set
        ' below.
        grpAumento.Location = New System.Drawing.Point(336, 8)
        grpAumento.Size = New System.Drawing.Size(400, 160)
        grpAumento.Controls.AddRange(New System.Windows.Forms.Control() {rbCaptura, rbSalariomin, lblPorcentaje, txtPorcentaje,
                                                                        lblMonto, txtMonto, lblAplicacion, dtpAplicacion})
        Me.Controls.Add(grpAumento)
        Me.Size = New System.Drawing.Size(760, 440)

        grpAumento.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>Con salario mínimo no se captura porcentaje ni monto.</summary>
    Private Sub rbSalariomin_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbSalariomin.CheckedChanged
        ' This handler fires on both check and uncheck. Choosing Porcentaje o Monto again
        ' re-enables the boxes but does not restore the cleared text.
        txtPorcentaje.Enabled = Not rbSalariomin.Checked
        txtMonto.Enabled = Not rbSalariomin.Checked
        If rbSalariomin.Checked Then
            ' Clearing the boxes keeps a value typed before the switch from staying in them while
            ' minimum wage is chosen.
            txtPorcentaje.Text = ""
            txtMonto.Text = ""
        End If
    End Sub

    Public Property campoPuesto() As String
        Get
            Return puesto
        End Get
        Set(ByVal Value As String)
            puesto = Value
        End Set
    End Property

    Public Property campoTipo_trabajador() As String
        Get
            Return tipo_trabajador
        End Get
        Set(ByVal Value As String)
            tipo_trabajador = Value
        End Set
    End Property

    ''' <summary>Clave de la única compañía marcada ("" si ninguna).</summary>
    Public ReadOnly Property CveEmpresa() As String
        Get
            ' Only the first checked company is returned, even when several are checked. Each item
            ' must be a DataRowView with a CLAVE_COMPANIA column, or the cast fails.
            If chklCompanias.CheckedItems.Count = 0 Then Return ""
            Return CType(chklCompanias.CheckedItems(0), DataRowView).Item("CLAVE_COMPANIA").ToString.Trim
        End Get
    End Property

    ''' <summary>Filtro de las sucursales marcadas: "campoSuc in ('a','b')" ("" si ninguna).</summary>
    Public ReadOnly Property SucFiltro() As String
        Get
            If chklSucursales.CheckedItems.Count = 0 Then Return ""
            ' armaCadenaSQL, from the base class, builds the text from the checked branches and
            ' the campoSuc field name between the given brackets.
            Dim Cadena As String = armaCadenaSQL(chklSucursales, campoSuc, "(", ")")
            ' Mid keeps characters 1 through Len-5, dropping the last five; for example, a
            ' 42-character string comes back as its first 37.
            Return Mid(Cadena, 1, Len(Cadena) - 5)
        End Get
    End Property

End Class
End Namespace
