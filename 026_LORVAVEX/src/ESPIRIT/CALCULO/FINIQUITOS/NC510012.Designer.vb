Namespace ESPIRIT.CALCULO.FINIQUITOS
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NC510012
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents pnlTitle As System.Windows.Forms.Panel
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
    Friend WithEvents cmbNomina As System.Windows.Forms.ComboBox
    Friend WithEvents pnlLinea As System.Windows.Forms.Panel
    Friend WithEvents chkLSucursal As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblFechaFin As System.Windows.Forms.Label
    Friend WithEvents lblFechaInicio As System.Windows.Forms.Label
    Friend WithEvents lblPeriodo As System.Windows.Forms.Label
    Friend WithEvents pnlDatos As System.Windows.Forms.Panel
    Friend WithEvents pnlProceso As System.Windows.Forms.Panel
    Friend WithEvents picProceso As System.Windows.Forms.PictureBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lblProceso As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents lblHoraInicio As System.Windows.Forms.Label
    Friend WithEvents lblHoraFin As System.Windows.Forms.Label
    Friend WithEvents pBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents lblTrabActivos As System.Windows.Forms.Label
    Friend WithEvents lblTrabCalculados As System.Windows.Forms.Label
    Friend WithEvents lblTrabNoCalculados As System.Windows.Forms.Label
    Friend WithEvents lblEspecial As System.Windows.Forms.Label
    Friend WithEvents pnlOpciones1 As System.Windows.Forms.Panel
    Friend WithEvents btnMarcar As System.Windows.Forms.Button

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(NC510012))
        Me.pnlTitle = New System.Windows.Forms.Panel
        Me.lblTitle = New System.Windows.Forms.Label
        Me.pnlDatos = New System.Windows.Forms.Panel
        Me.btnMarcar = New System.Windows.Forms.Button
        Me.lblEspecial = New System.Windows.Forms.Label
        Me.lblFechaFin = New System.Windows.Forms.Label
        Me.lblFechaInicio = New System.Windows.Forms.Label
        Me.lblPeriodo = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.pnlLinea = New System.Windows.Forms.Panel
        Me.cmbNomina = New System.Windows.Forms.ComboBox
        Me.chkLSucursal = New System.Windows.Forms.CheckedListBox
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.StatusBar1 = New System.Windows.Forms.StatusBar
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel
        Me.pnlOpciones1 = New System.Windows.Forms.Panel
        Me.btnCancelar = New System.Windows.Forms.Button
        Me.btnAceptar = New System.Windows.Forms.Button
        Me.pnlProceso = New System.Windows.Forms.Panel
        Me.lblTrabNoCalculados = New System.Windows.Forms.Label
        Me.lblTrabCalculados = New System.Windows.Forms.Label
        Me.lblTrabActivos = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lblHoraFin = New System.Windows.Forms.Label
        Me.lblHoraInicio = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.pBar1 = New System.Windows.Forms.ProgressBar
        Me.lblProceso = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.picProceso = New System.Windows.Forms.PictureBox
        Me.pnlTitle.SuspendLayout()
        Me.pnlDatos.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlOpciones1.SuspendLayout()
        Me.pnlProceso.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTitle
        '
        Me.pnlTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlTitle.BackgroundImage = CType(resources.GetObject("pnlTitle.BackgroundImage"), System.Drawing.Image)
        Me.pnlTitle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlTitle.Controls.Add(Me.lblTitle)
        Me.pnlTitle.Location = New System.Drawing.Point(8, 8)
        Me.pnlTitle.Name = "pnlTitle"
        Me.pnlTitle.Size = New System.Drawing.Size(552, 32)
        Me.pnlTitle.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(550, 30)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "CÁLCULO GENERAL DE FINIQUITOS"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlDatos
        '
        Me.pnlDatos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlDatos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlDatos.Controls.Add(Me.btnMarcar)
        Me.pnlDatos.Controls.Add(Me.lblEspecial)
        Me.pnlDatos.Controls.Add(Me.lblFechaFin)
        Me.pnlDatos.Controls.Add(Me.lblFechaInicio)
        Me.pnlDatos.Controls.Add(Me.lblPeriodo)
        Me.pnlDatos.Controls.Add(Me.Label7)
        Me.pnlDatos.Controls.Add(Me.Label6)
        Me.pnlDatos.Controls.Add(Me.Label5)
        Me.pnlDatos.Controls.Add(Me.pnlLinea)
        Me.pnlDatos.Controls.Add(Me.cmbNomina)
        Me.pnlDatos.Controls.Add(Me.chkLSucursal)
        Me.pnlDatos.Controls.Add(Me.cmbEmpresa)
        Me.pnlDatos.Controls.Add(Me.Label3)
        Me.pnlDatos.Controls.Add(Me.Label2)
        Me.pnlDatos.Controls.Add(Me.Label1)
        Me.pnlDatos.Location = New System.Drawing.Point(8, 48)
        Me.pnlDatos.Name = "pnlDatos"
        Me.pnlDatos.Size = New System.Drawing.Size(552, 304)
        Me.pnlDatos.TabIndex = 1
        '
        'btnMarcar
        '
        Me.btnMarcar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMarcar.Location = New System.Drawing.Point(24, 88)
        Me.btnMarcar.Name = "btnMarcar"
        Me.btnMarcar.Size = New System.Drawing.Size(107, 23)
        Me.btnMarcar.TabIndex = 18
        Me.btnMarcar.Text = "Desmarcar Todas"
        '
        'lblEspecial
        '
        Me.lblEspecial.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblEspecial.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEspecial.ForeColor = System.Drawing.Color.Maroon
        Me.lblEspecial.Location = New System.Drawing.Point(380, 226)
        Me.lblEspecial.Name = "lblEspecial"
        Me.lblEspecial.Size = New System.Drawing.Size(156, 21)
        Me.lblEspecial.TabIndex = 15
        Me.lblEspecial.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblFechaFin
        '
        Me.lblFechaFin.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblFechaFin.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFechaFin.ForeColor = System.Drawing.Color.Navy
        Me.lblFechaFin.Location = New System.Drawing.Point(293, 226)
        Me.lblFechaFin.Name = "lblFechaFin"
        Me.lblFechaFin.Size = New System.Drawing.Size(80, 21)
        Me.lblFechaFin.TabIndex = 14
        Me.lblFechaFin.Text = "01/15/2007"
        Me.lblFechaFin.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblFechaInicio
        '
        Me.lblFechaInicio.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblFechaInicio.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFechaInicio.ForeColor = System.Drawing.Color.Navy
        Me.lblFechaInicio.Location = New System.Drawing.Point(187, 226)
        Me.lblFechaInicio.Name = "lblFechaInicio"
        Me.lblFechaInicio.Size = New System.Drawing.Size(80, 21)
        Me.lblFechaInicio.TabIndex = 13
        Me.lblFechaInicio.Text = "01/01/2007"
        Me.lblFechaInicio.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblPeriodo
        '
        Me.lblPeriodo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPeriodo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPeriodo.ForeColor = System.Drawing.Color.Navy
        Me.lblPeriodo.Location = New System.Drawing.Point(85, 226)
        Me.lblPeriodo.Name = "lblPeriodo"
        Me.lblPeriodo.Size = New System.Drawing.Size(64, 21)
        Me.lblPeriodo.TabIndex = 12
        Me.lblPeriodo.Text = "2701"
        Me.lblPeriodo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(274, 228)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(14, 16)
        Me.Label7.TabIndex = 11
        Me.Label7.Text = "al"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(157, 228)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(19, 16)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "De"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(24, 229)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(53, 16)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Periodo :"
        '
        'pnlLinea
        '
        Me.pnlLinea.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlLinea.Location = New System.Drawing.Point(16, 288)
        Me.pnlLinea.Name = "pnlLinea"
        Me.pnlLinea.Size = New System.Drawing.Size(520, 4)
        Me.pnlLinea.TabIndex = 7
        '
        'cmbNomina
        '
        Me.cmbNomina.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNomina.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbNomina.Location = New System.Drawing.Point(168, 194)
        Me.cmbNomina.Name = "cmbNomina"
        Me.cmbNomina.Size = New System.Drawing.Size(352, 22)
        Me.cmbNomina.TabIndex = 6
        '
        'chkLSucursal
        '
        Me.chkLSucursal.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLSucursal.Location = New System.Drawing.Point(168, 56)
        Me.chkLSucursal.Name = "chkLSucursal"
        Me.chkLSucursal.Size = New System.Drawing.Size(352, 124)
        Me.chkLSucursal.TabIndex = 5
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbEmpresa.Location = New System.Drawing.Point(168, 20)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(352, 22)
        Me.cmbEmpresa.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(24, 196)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 16)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Tipo Nomina :"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(24, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(59, 16)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Sucursal :"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(24, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(59, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Empresa :"
        '
        'StatusBar1
        '
        Me.StatusBar1.Location = New System.Drawing.Point(0, 414)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.StatusBar1.ShowPanels = True
        Me.StatusBar1.Size = New System.Drawing.Size(568, 24)
        Me.StatusBar1.SizingGrip = False
        Me.StatusBar1.TabIndex = 2
        Me.StatusBar1.Text = "staBar"
        '
        'sbpEsc
        '
        Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Text = "<Esc> Menú anterior"
        Me.sbpEsc.Width = 119
        '
        'sbpMensaje
        '
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Width = 449
        '
        'pnlOpciones1
        '
        Me.pnlOpciones1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlOpciones1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlOpciones1.Controls.Add(Me.btnCancelar)
        Me.pnlOpciones1.Controls.Add(Me.btnAceptar)
        Me.pnlOpciones1.Location = New System.Drawing.Point(328, 360)
        Me.pnlOpciones1.Name = "pnlOpciones1"
        Me.pnlOpciones1.Size = New System.Drawing.Size(232, 48)
        Me.pnlOpciones1.TabIndex = 4
        '
        'btnCancelar
        '
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(120, 8)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(104, 32)
        Me.btnCancelar.TabIndex = 8
        Me.btnCancelar.Text = "      &Cerrar"
        '
        'btnAceptar
        '
        Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
        Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAceptar.Location = New System.Drawing.Point(8, 8)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(104, 32)
        Me.btnAceptar.TabIndex = 7
        Me.btnAceptar.Text = "        &Aceptar"
        '
        'pnlProceso
        '
        Me.pnlProceso.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlProceso.Controls.Add(Me.lblTrabNoCalculados)
        Me.pnlProceso.Controls.Add(Me.lblTrabCalculados)
        Me.pnlProceso.Controls.Add(Me.lblTrabActivos)
        Me.pnlProceso.Controls.Add(Me.Label15)
        Me.pnlProceso.Controls.Add(Me.Label14)
        Me.pnlProceso.Controls.Add(Me.Label4)
        Me.pnlProceso.Controls.Add(Me.Panel1)
        Me.pnlProceso.Controls.Add(Me.lblHoraFin)
        Me.pnlProceso.Controls.Add(Me.lblHoraInicio)
        Me.pnlProceso.Controls.Add(Me.Label13)
        Me.pnlProceso.Controls.Add(Me.Label9)
        Me.pnlProceso.Controls.Add(Me.Label12)
        Me.pnlProceso.Controls.Add(Me.Label11)
        Me.pnlProceso.Controls.Add(Me.Label10)
        Me.pnlProceso.Controls.Add(Me.pBar1)
        Me.pnlProceso.Controls.Add(Me.lblProceso)
        Me.pnlProceso.Controls.Add(Me.Label8)
        Me.pnlProceso.Controls.Add(Me.picProceso)
        Me.pnlProceso.Location = New System.Drawing.Point(8, 48)
        Me.pnlProceso.Name = "pnlProceso"
        Me.pnlProceso.Size = New System.Drawing.Size(552, 304)
        Me.pnlProceso.TabIndex = 5
        '
        'lblTrabNoCalculados
        '
        Me.lblTrabNoCalculados.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTrabNoCalculados.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTrabNoCalculados.Location = New System.Drawing.Point(456, 264)
        Me.lblTrabNoCalculados.Name = "lblTrabNoCalculados"
        Me.lblTrabNoCalculados.Size = New System.Drawing.Size(64, 21)
        Me.lblTrabNoCalculados.TabIndex = 23
        Me.lblTrabNoCalculados.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblTrabNoCalculados.Visible = False
        '
        'lblTrabCalculados
        '
        Me.lblTrabCalculados.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTrabCalculados.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTrabCalculados.Location = New System.Drawing.Point(456, 232)
        Me.lblTrabCalculados.Name = "lblTrabCalculados"
        Me.lblTrabCalculados.Size = New System.Drawing.Size(64, 21)
        Me.lblTrabCalculados.TabIndex = 22
        Me.lblTrabCalculados.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblTrabCalculados.Visible = False
        '
        'lblTrabActivos
        '
        Me.lblTrabActivos.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTrabActivos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTrabActivos.Location = New System.Drawing.Point(456, 200)
        Me.lblTrabActivos.Name = "lblTrabActivos"
        Me.lblTrabActivos.Size = New System.Drawing.Size(64, 21)
        Me.lblTrabActivos.TabIndex = 21
        Me.lblTrabActivos.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblTrabActivos.Visible = False
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(272, 264)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(121, 16)
        Me.Label15.TabIndex = 20
        Me.Label15.Text = "Trab. No Calculados :"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label15.Visible = False
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(272, 232)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(102, 16)
        Me.Label14.TabIndex = 19
        Me.Label14.Text = "Trab. Calculados :"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label14.Visible = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(272, 200)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(83, 16)
        Me.Label4.TabIndex = 18
        Me.Label4.Text = "Trab. Activos :"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label4.Visible = False
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Location = New System.Drawing.Point(16, 184)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(520, 4)
        Me.Panel1.TabIndex = 17
        '
        'lblHoraFin
        '
        Me.lblHoraFin.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblHoraFin.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHoraFin.Location = New System.Drawing.Point(136, 232)
        Me.lblHoraFin.Name = "lblHoraFin"
        Me.lblHoraFin.Size = New System.Drawing.Size(88, 21)
        Me.lblHoraFin.TabIndex = 16
        Me.lblHoraFin.Text = "23:59:59"
        Me.lblHoraFin.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblHoraInicio
        '
        Me.lblHoraInicio.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblHoraInicio.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHoraInicio.Location = New System.Drawing.Point(136, 200)
        Me.lblHoraInicio.Name = "lblHoraInicio"
        Me.lblHoraInicio.Size = New System.Drawing.Size(88, 21)
        Me.lblHoraInicio.TabIndex = 15
        Me.lblHoraInicio.Text = "00:00:01"
        Me.lblHoraInicio.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(24, 232)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(66, 16)
        Me.Label13.TabIndex = 14
        Me.Label13.Text = "Hora Final :"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(24, 200)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(72, 16)
        Me.Label9.TabIndex = 13
        Me.Label9.Text = "Hora Inicial :"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(270, 123)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(27, 16)
        Me.Label12.TabIndex = 12
        Me.Label12.Text = "50%"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(480, 123)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(33, 16)
        Me.Label11.TabIndex = 11
        Me.Label11.Text = "100%"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(58, 123)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(21, 16)
        Me.Label10.TabIndex = 10
        Me.Label10.Text = "0%"
        '
        'pBar1
        '
        Me.pBar1.Location = New System.Drawing.Point(64, 144)
        Me.pBar1.Name = "pBar1"
        Me.pBar1.Size = New System.Drawing.Size(432, 24)
        Me.pBar1.Step = 1
        Me.pBar1.TabIndex = 8
        '
        'lblProceso
        '
        Me.lblProceso.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblProceso.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProceso.Location = New System.Drawing.Point(160, 47)
        Me.lblProceso.Name = "lblProceso"
        Me.lblProceso.Size = New System.Drawing.Size(376, 21)
        Me.lblProceso.TabIndex = 7
        Me.lblProceso.Text = "Preparando Información..."
        Me.lblProceso.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(96, 48)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(56, 16)
        Me.Label8.TabIndex = 6
        Me.Label8.Text = "Proceso :"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'picProceso
        '
        Me.picProceso.Image = CType(resources.GetObject("picProceso.Image"), System.Drawing.Image)
        Me.picProceso.Location = New System.Drawing.Point(32, 32)
        Me.picProceso.Name = "picProceso"
        Me.picProceso.Size = New System.Drawing.Size(48, 48)
        Me.picProceso.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picProceso.TabIndex = 5
        Me.picProceso.TabStop = False
        '
        'NC510012
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(568, 438)
        Me.Controls.Add(Me.pnlOpciones1)
        Me.Controls.Add(Me.StatusBar1)
        Me.Controls.Add(Me.pnlTitle)
        Me.Controls.Add(Me.pnlDatos)
        Me.Controls.Add(Me.pnlProceso)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NC510012"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NC510012"
        Me.pnlTitle.ResumeLayout(False)
        Me.pnlDatos.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlOpciones1.ResumeLayout(False)
        Me.pnlProceso.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
