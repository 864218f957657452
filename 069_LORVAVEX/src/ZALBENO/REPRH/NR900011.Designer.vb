Namespace ZALBENO.REPRH
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NR900011
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblEmpresa = New System.Windows.Forms.Label()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.btnCerrar = New System.Windows.Forms.Button()
        Me.lblClave = New System.Windows.Forms.Label()
        Me.txtClave = New System.Windows.Forms.TextBox()
        Me.lblDescripcion = New System.Windows.Forms.Label()
        Me.txtDescripcion = New System.Windows.Forms.TextBox()
        Me.lblCantidad = New System.Windows.Forms.Label()
        Me.txtCantidad = New System.Windows.Forms.TextBox()
        Me.lblAdultos = New System.Windows.Forms.Label()
        Me.txtAdultos = New System.Windows.Forms.TextBox()
        Me.lblNinos = New System.Windows.Forms.Label()
        Me.txtNinos = New System.Windows.Forms.TextBox()
        Me.lblTotal = New System.Windows.Forms.Label()
        Me.txtTotal = New System.Windows.Forms.TextBox()
        Me.lblMaximo = New System.Windows.Forms.Label()
        Me.txtMaximo = New System.Windows.Forms.TextBox()
        Me.lblOcupadas = New System.Windows.Forms.Label()
        Me.txtOcupadas = New System.Windows.Forms.TextBox()
        Me.lblPorcOcupadas = New System.Windows.Forms.Label()
        Me.txtPorcOcupadas = New System.Windows.Forms.TextBox()
        Me.lblCasaMax = New System.Windows.Forms.Label()
        Me.txtCasaMax = New System.Windows.Forms.TextBox()
        Me.lblCasaReal = New System.Windows.Forms.Label()
        Me.txtCasaReal = New System.Windows.Forms.TextBox()
        Me.lblDisponibles = New System.Windows.Forms.Label()
        Me.txtDisponibles = New System.Windows.Forms.TextBox()
        Me.lblPorcDisponibles = New System.Windows.Forms.Label()
        Me.txtPorcDisponibles = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        Me.lblEmpresa.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblEmpresa.Location = New System.Drawing.Point(12, 9)
        Me.lblEmpresa.Name = "lblEmpresa"
        Me.lblEmpresa.Size = New System.Drawing.Size(360, 20)
        Me.lblClave.Location = New System.Drawing.Point(12, 39)
        Me.lblClave.Name = "lblClave"
        Me.lblClave.Size = New System.Drawing.Size(130, 20)
        Me.lblClave.Text = "Clave"
        Me.txtClave.Location = New System.Drawing.Point(150, 36)
        Me.txtClave.Name = "txtClave"
        Me.txtClave.Size = New System.Drawing.Size(90, 20)
        Me.txtClave.TabIndex = 0
        Me.Controls.Add(Me.lblClave)
        Me.Controls.Add(Me.txtClave)
        Me.lblDescripcion.Location = New System.Drawing.Point(12, 65)
        Me.lblDescripcion.Name = "lblDescripcion"
        Me.lblDescripcion.Size = New System.Drawing.Size(130, 20)
        Me.lblDescripcion.Text = "Descripcion"
        Me.txtDescripcion.Location = New System.Drawing.Point(150, 62)
        Me.txtDescripcion.Name = "txtDescripcion"
        Me.txtDescripcion.Size = New System.Drawing.Size(300, 20)
        Me.txtDescripcion.TabIndex = 1
        Me.Controls.Add(Me.lblDescripcion)
        Me.Controls.Add(Me.txtDescripcion)
        Me.lblCantidad.Location = New System.Drawing.Point(12, 91)
        Me.lblCantidad.Name = "lblCantidad"
        Me.lblCantidad.Size = New System.Drawing.Size(130, 20)
        Me.lblCantidad.Text = "Cant. Hab."
        Me.txtCantidad.Location = New System.Drawing.Point(150, 88)
        Me.txtCantidad.Name = "txtCantidad"
        Me.txtCantidad.Size = New System.Drawing.Size(90, 20)
        Me.txtCantidad.TabIndex = 2
        Me.txtCantidad.Tag = "hab_cantidad"
        Me.Controls.Add(Me.lblCantidad)
        Me.Controls.Add(Me.txtCantidad)
        Me.lblAdultos.Location = New System.Drawing.Point(12, 117)
        Me.lblAdultos.Name = "lblAdultos"
        Me.lblAdultos.Size = New System.Drawing.Size(130, 20)
        Me.lblAdultos.Text = "Adultos"
        Me.txtAdultos.Location = New System.Drawing.Point(150, 114)
        Me.txtAdultos.Name = "txtAdultos"
        Me.txtAdultos.Size = New System.Drawing.Size(90, 20)
        Me.txtAdultos.TabIndex = 3
        Me.txtAdultos.Tag = "hab_hues_adulto"
        Me.Controls.Add(Me.lblAdultos)
        Me.Controls.Add(Me.txtAdultos)
        Me.lblNinos.Location = New System.Drawing.Point(12, 143)
        Me.lblNinos.Name = "lblNinos"
        Me.lblNinos.Size = New System.Drawing.Size(130, 20)
        Me.lblNinos.Text = "Niños"
        Me.txtNinos.Location = New System.Drawing.Point(150, 140)
        Me.txtNinos.Name = "txtNinos"
        Me.txtNinos.Size = New System.Drawing.Size(90, 20)
        Me.txtNinos.TabIndex = 4
        Me.txtNinos.Tag = "hab_hues_nino"
        Me.Controls.Add(Me.lblNinos)
        Me.Controls.Add(Me.txtNinos)
        Me.lblTotal.Location = New System.Drawing.Point(12, 169)
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Size = New System.Drawing.Size(130, 20)
        Me.lblTotal.Text = "Tot. Huesp. Hab."
        Me.txtTotal.Location = New System.Drawing.Point(150, 166)
        Me.txtTotal.Name = "txtTotal"
        Me.txtTotal.Size = New System.Drawing.Size(90, 20)
        Me.txtTotal.TabIndex = 5
        Me.txtTotal.Tag = "hab_hues_total"
        Me.Controls.Add(Me.lblTotal)
        Me.Controls.Add(Me.txtTotal)
        Me.lblMaximo.Location = New System.Drawing.Point(12, 195)
        Me.lblMaximo.Name = "lblMaximo"
        Me.lblMaximo.Size = New System.Drawing.Size(130, 20)
        Me.lblMaximo.Text = "Max. Huesp."
        Me.txtMaximo.Location = New System.Drawing.Point(150, 192)
        Me.txtMaximo.Name = "txtMaximo"
        Me.txtMaximo.Size = New System.Drawing.Size(90, 20)
        Me.txtMaximo.TabIndex = 6
        Me.txtMaximo.Tag = "hab_hues_max"
        Me.Controls.Add(Me.lblMaximo)
        Me.Controls.Add(Me.txtMaximo)
        Me.lblOcupadas.Location = New System.Drawing.Point(12, 221)
        Me.lblOcupadas.Name = "lblOcupadas"
        Me.lblOcupadas.Size = New System.Drawing.Size(130, 20)
        Me.lblOcupadas.Text = "Hab. Ocupadas"
        Me.txtOcupadas.Location = New System.Drawing.Point(150, 218)
        Me.txtOcupadas.Name = "txtOcupadas"
        Me.txtOcupadas.Size = New System.Drawing.Size(90, 20)
        Me.txtOcupadas.TabIndex = 7
        Me.txtOcupadas.Tag = "hab_ocupadas"
        Me.Controls.Add(Me.lblOcupadas)
        Me.Controls.Add(Me.txtOcupadas)
        Me.lblPorcOcupadas.Location = New System.Drawing.Point(12, 247)
        Me.lblPorcOcupadas.Name = "lblPorcOcupadas"
        Me.lblPorcOcupadas.Size = New System.Drawing.Size(130, 20)
        Me.lblPorcOcupadas.Text = "% Hab. Ocupadas"
        Me.txtPorcOcupadas.Location = New System.Drawing.Point(150, 244)
        Me.txtPorcOcupadas.Name = "txtPorcOcupadas"
        Me.txtPorcOcupadas.Size = New System.Drawing.Size(90, 20)
        Me.txtPorcOcupadas.TabIndex = 8
        Me.txtPorcOcupadas.Tag = "hab_porc_ocupadas"
        Me.Controls.Add(Me.lblPorcOcupadas)
        Me.Controls.Add(Me.txtPorcOcupadas)
        Me.lblCasaMax.Location = New System.Drawing.Point(12, 273)
        Me.lblCasaMax.Name = "lblCasaMax"
        Me.lblCasaMax.Size = New System.Drawing.Size(130, 20)
        Me.lblCasaMax.Text = "Max. Huesp. Casa"
        Me.txtCasaMax.Location = New System.Drawing.Point(150, 270)
        Me.txtCasaMax.Name = "txtCasaMax"
        Me.txtCasaMax.Size = New System.Drawing.Size(90, 20)
        Me.txtCasaMax.TabIndex = 9
        Me.txtCasaMax.Tag = "hab_hues_casa_max"
        Me.Controls.Add(Me.lblCasaMax)
        Me.Controls.Add(Me.txtCasaMax)
        Me.lblCasaReal.Location = New System.Drawing.Point(12, 299)
        Me.lblCasaReal.Name = "lblCasaReal"
        Me.lblCasaReal.Size = New System.Drawing.Size(130, 20)
        Me.lblCasaReal.Text = "Real Huesp. Casa"
        Me.txtCasaReal.Location = New System.Drawing.Point(150, 296)
        Me.txtCasaReal.Name = "txtCasaReal"
        Me.txtCasaReal.Size = New System.Drawing.Size(90, 20)
        Me.txtCasaReal.TabIndex = 10
        Me.txtCasaReal.Tag = "hab_hues_casa_real"
        Me.Controls.Add(Me.lblCasaReal)
        Me.Controls.Add(Me.txtCasaReal)
        Me.lblDisponibles.Location = New System.Drawing.Point(12, 325)
        Me.lblDisponibles.Name = "lblDisponibles"
        Me.lblDisponibles.Size = New System.Drawing.Size(130, 20)
        Me.lblDisponibles.Text = "Hab. Disponibles"
        Me.txtDisponibles.Location = New System.Drawing.Point(150, 322)
        Me.txtDisponibles.Name = "txtDisponibles"
        Me.txtDisponibles.Size = New System.Drawing.Size(90, 20)
        Me.txtDisponibles.TabIndex = 11
        Me.txtDisponibles.Tag = "hab_disponibles"
        Me.Controls.Add(Me.lblDisponibles)
        Me.Controls.Add(Me.txtDisponibles)
        Me.lblPorcDisponibles.Location = New System.Drawing.Point(12, 351)
        Me.lblPorcDisponibles.Name = "lblPorcDisponibles"
        Me.lblPorcDisponibles.Size = New System.Drawing.Size(130, 20)
        Me.lblPorcDisponibles.Text = "% Hab. Disponibles"
        Me.txtPorcDisponibles.Location = New System.Drawing.Point(150, 348)
        Me.txtPorcDisponibles.Name = "txtPorcDisponibles"
        Me.txtPorcDisponibles.Size = New System.Drawing.Size(90, 20)
        Me.txtPorcDisponibles.TabIndex = 12
        Me.txtPorcDisponibles.Tag = "hab_porc_disponibles"
        Me.Controls.Add(Me.lblPorcDisponibles)
        Me.Controls.Add(Me.txtPorcDisponibles)
        Me.btnGuardar.Location = New System.Drawing.Point(150, 382)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(100, 28)
        Me.btnGuardar.TabIndex = 20
        Me.btnGuardar.Text = "&Guardar"
        Me.btnCerrar.Location = New System.Drawing.Point(260, 382)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(100, 28)
        Me.btnCerrar.TabIndex = 21
        Me.btnCerrar.Text = "&Cerrar"
        Me.Controls.Add(Me.lblEmpresa)
        Me.Controls.Add(Me.btnGuardar)
        Me.Controls.Add(Me.btnCerrar)
        Me.AcceptButton = Me.btnGuardar
        Me.CancelButton = Me.btnCerrar
        Me.ClientSize = New System.Drawing.Size(470, 422)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NR900011"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SEGMENTO COSTOS HOTEL"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents lblEmpresa As System.Windows.Forms.Label
    Friend WithEvents btnGuardar As System.Windows.Forms.Button
    Friend WithEvents btnCerrar As System.Windows.Forms.Button
    Friend WithEvents lblClave As System.Windows.Forms.Label
    Friend WithEvents txtClave As System.Windows.Forms.TextBox
    Friend WithEvents lblDescripcion As System.Windows.Forms.Label
    Friend WithEvents txtDescripcion As System.Windows.Forms.TextBox
    Friend WithEvents lblCantidad As System.Windows.Forms.Label
    Friend WithEvents txtCantidad As System.Windows.Forms.TextBox
    Friend WithEvents lblAdultos As System.Windows.Forms.Label
    Friend WithEvents txtAdultos As System.Windows.Forms.TextBox
    Friend WithEvents lblNinos As System.Windows.Forms.Label
    Friend WithEvents txtNinos As System.Windows.Forms.TextBox
    Friend WithEvents lblTotal As System.Windows.Forms.Label
    Friend WithEvents txtTotal As System.Windows.Forms.TextBox
    Friend WithEvents lblMaximo As System.Windows.Forms.Label
    Friend WithEvents txtMaximo As System.Windows.Forms.TextBox
    Friend WithEvents lblOcupadas As System.Windows.Forms.Label
    Friend WithEvents txtOcupadas As System.Windows.Forms.TextBox
    Friend WithEvents lblPorcOcupadas As System.Windows.Forms.Label
    Friend WithEvents txtPorcOcupadas As System.Windows.Forms.TextBox
    Friend WithEvents lblCasaMax As System.Windows.Forms.Label
    Friend WithEvents txtCasaMax As System.Windows.Forms.TextBox
    Friend WithEvents lblCasaReal As System.Windows.Forms.Label
    Friend WithEvents txtCasaReal As System.Windows.Forms.TextBox
    Friend WithEvents lblDisponibles As System.Windows.Forms.Label
    Friend WithEvents txtDisponibles As System.Windows.Forms.TextBox
    Friend WithEvents lblPorcDisponibles As System.Windows.Forms.Label
    Friend WithEvents txtPorcDisponibles As System.Windows.Forms.TextBox
End Class
End Namespace
