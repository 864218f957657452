Namespace ZALBENO.IMSS
    Partial Public Class NC420011
        Inherits System.Windows.Forms.Form

#Region " Código generado por el Diseñador de Windows Forms "

        'Form reemplaza a Dispose para limpiar la lista de componentes.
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

        'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
        'Puede modificarse utilizando el Diseñador de Windows Forms.  
        'No lo modifique con el editor de código.
        Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
        Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
        Friend WithEvents Panel2 As System.Windows.Forms.Panel
        Friend WithEvents btnCerrar As System.Windows.Forms.Button
        Friend WithEvents staBar As System.Windows.Forms.StatusBar
        Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
        Friend WithEvents dgDatos As System.Windows.Forms.DataGrid
        Friend WithEvents Panel1 As System.Windows.Forms.Panel
        Friend WithEvents btnExcel As System.Windows.Forms.Button
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NC420011))
            Me.staBar = New System.Windows.Forms.StatusBar()
            Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
            Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
            Me.btnCerrar = New System.Windows.Forms.Button()
            Me.Panel2 = New System.Windows.Forms.Panel()
            Me.dgDatos = New System.Windows.Forms.DataGrid()
            Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle()
            Me.Panel1 = New System.Windows.Forms.Panel()
            Me.btnExcel = New System.Windows.Forms.Button()
            CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.Panel2.SuspendLayout()
            CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.Panel1.SuspendLayout()
            Me.SuspendLayout()
            '
            'staBar
            '
            Me.staBar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.staBar.Location = New System.Drawing.Point(0, 291)
            Me.staBar.Name = "staBar"
            Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
            Me.staBar.ShowPanels = True
            Me.staBar.Size = New System.Drawing.Size(600, 24)
            Me.staBar.SizingGrip = False
            Me.staBar.TabIndex = 78
            Me.staBar.Text = "staBar"
            '
            'sbpEsc
            '
            Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
            Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
            Me.sbpEsc.Name = "sbpEsc"
            Me.sbpEsc.Text = "<Esc> Menú anterior"
            Me.sbpEsc.Width = 126
            '
            'sbpMensaje
            '
            Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
            Me.sbpMensaje.Name = "sbpMensaje"
            Me.sbpMensaje.Width = 474
            '
            'btnCerrar
            '
            Me.btnCerrar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.btnCerrar.Image = CType(resources.GetObject("btnCerrar.Image"), System.Drawing.Image)
            Me.btnCerrar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.btnCerrar.Location = New System.Drawing.Point(110, 7)
            Me.btnCerrar.Name = "btnCerrar"
            Me.btnCerrar.Size = New System.Drawing.Size(96, 32)
            Me.btnCerrar.TabIndex = 11
            Me.btnCerrar.Text = "      &Cerrar"
            '
            'Panel2
            '
            Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.Panel2.Controls.Add(Me.dgDatos)
            Me.Panel2.Location = New System.Drawing.Point(8, 3)
            Me.Panel2.Name = "Panel2"
            Me.Panel2.Size = New System.Drawing.Size(581, 224)
            Me.Panel2.TabIndex = 1
            '
            'dgDatos
            '
            Me.dgDatos.CaptionFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.dgDatos.CaptionVisible = False
            Me.dgDatos.DataMember = ""
            Me.dgDatos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.dgDatos.HeaderForeColor = System.Drawing.SystemColors.ControlText
            Me.dgDatos.Location = New System.Drawing.Point(8, 8)
            Me.dgDatos.Name = "dgDatos"
            Me.dgDatos.ReadOnly = True
            Me.dgDatos.RowHeadersVisible = False
            Me.dgDatos.Size = New System.Drawing.Size(565, 208)
            Me.dgDatos.TabIndex = 0
            Me.dgDatos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
            '
            'DataGridTableStyle1
            '
            Me.DataGridTableStyle1.DataGrid = Me.dgDatos
            Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
            Me.DataGridTableStyle1.ReadOnly = True
            Me.DataGridTableStyle1.RowHeadersVisible = False
            '
            'Panel1
            '
            Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.Panel1.Controls.Add(Me.btnExcel)
            Me.Panel1.Controls.Add(Me.btnCerrar)
            Me.Panel1.Location = New System.Drawing.Point(373, 234)
            Me.Panel1.Name = "Panel1"
            Me.Panel1.Size = New System.Drawing.Size(215, 48)
            Me.Panel1.TabIndex = 80
            '
            'btnExcel
            '
            Me.btnExcel.Image = CType(resources.GetObject("btnExcel.Image"), System.Drawing.Image)
            Me.btnExcel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.btnExcel.Location = New System.Drawing.Point(6, 7)
            Me.btnExcel.Name = "btnExcel"
            Me.btnExcel.Size = New System.Drawing.Size(96, 32)
            Me.btnExcel.TabIndex = 13
            Me.btnExcel.Text = "Excel"
            Me.btnExcel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            '
            'NC420011
            '
            Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
            Me.ClientSize = New System.Drawing.Size(600, 315)
            Me.Controls.Add(Me.Panel1)
            Me.Controls.Add(Me.staBar)
            Me.Controls.Add(Me.Panel2)
            Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.KeyPreview = True
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "NC420011"
            Me.ShowInTaskbar = False
            Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "NC420011"
            CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
            Me.Panel2.ResumeLayout(False)
            CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).EndInit()
            Me.Panel1.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

#End Region

    End Class
End Namespace
