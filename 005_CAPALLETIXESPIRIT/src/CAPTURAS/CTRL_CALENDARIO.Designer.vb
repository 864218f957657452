Namespace CAPTURAS
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CTRL_CALENDARIO
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents pnlHeader As System.Windows.Forms.Panel
    Friend WithEvents lblDomingo As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents pnlDias As System.Windows.Forms.Panel
    Friend WithEvents lblTitulo As System.Windows.Forms.Label
    Friend WithEvents picMesSiguiente As System.Windows.Forms.PictureBox
    Friend WithEvents picMesAnterior As System.Windows.Forms.PictureBox
    Friend WithEvents picAnioSiguiente As System.Windows.Forms.PictureBox
    Friend WithEvents picAnioAnterior As System.Windows.Forms.PictureBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(CTRL_CALENDARIO))
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.picMesAnterior = New System.Windows.Forms.PictureBox()
        Me.picAnioSiguiente = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblDomingo = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.picAnioAnterior = New System.Windows.Forms.PictureBox()
        Me.lblTitulo = New System.Windows.Forms.Label()
        Me.picMesSiguiente = New System.Windows.Forms.PictureBox()
        Me.pnlDias = New System.Windows.Forms.Panel()
        Me.pnlHeader.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlHeader
        '
        Me.pnlHeader.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.pnlHeader.Controls.Add(Me.picMesAnterior)
        Me.pnlHeader.Controls.Add(Me.picAnioSiguiente)
        Me.pnlHeader.Controls.Add(Me.Label1)
        Me.pnlHeader.Controls.Add(Me.Label2)
        Me.pnlHeader.Controls.Add(Me.Label3)
        Me.pnlHeader.Controls.Add(Me.lblDomingo)
        Me.pnlHeader.Controls.Add(Me.Label4)
        Me.pnlHeader.Controls.Add(Me.Label5)
        Me.pnlHeader.Controls.Add(Me.Label6)
        Me.pnlHeader.Controls.Add(Me.picAnioAnterior)
        Me.pnlHeader.Controls.Add(Me.lblTitulo)
        Me.pnlHeader.Controls.Add(Me.picMesSiguiente)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(678, 64)
        Me.pnlHeader.TabIndex = 0
        '
        'picMesAnterior
        '
        Me.picMesAnterior.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.picMesAnterior.Image = CType(resources.GetObject("picMesAnterior.Image"), System.Drawing.Image)
        Me.picMesAnterior.Location = New System.Drawing.Point(41, 5)
        Me.picMesAnterior.Name = "picMesAnterior"
        Me.picMesAnterior.Size = New System.Drawing.Size(32, 32)
        Me.picMesAnterior.TabIndex = 57
        Me.picMesAnterior.TabStop = False
        '
        'picAnioSiguiente
        '
        Me.picAnioSiguiente.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.picAnioSiguiente.Image = CType(resources.GetObject("picAnioSiguiente.Image"), System.Drawing.Image)
        Me.picAnioSiguiente.Location = New System.Drawing.Point(642, 4)
        Me.picAnioSiguiente.Name = "picAnioSiguiente"
        Me.picAnioSiguiente.Size = New System.Drawing.Size(32, 32)
        Me.picAnioSiguiente.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picAnioSiguiente.TabIndex = 54
        Me.picAnioSiguiente.TabStop = False
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.BackColor = System.Drawing.Color.DarkOrange
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(0, 40)
        Me.Label1.Name = "Label1"
        Me.Label1.TabIndex = 47
        Me.Label1.Text = "Domingo"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.BackColor = System.Drawing.Color.DarkOrange
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(96, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.TabIndex = 48
        Me.Label2.Text = "Lunes"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.BackColor = System.Drawing.Color.DarkOrange
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(192, 40)
        Me.Label3.Name = "Label3"
        Me.Label3.TabIndex = 49
        Me.Label3.Text = "Martes"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDomingo
        '
        Me.lblDomingo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblDomingo.BackColor = System.Drawing.Color.DarkOrange
        Me.lblDomingo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblDomingo.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDomingo.Location = New System.Drawing.Point(288, 40)
        Me.lblDomingo.Name = "lblDomingo"
        Me.lblDomingo.TabIndex = 46
        Me.lblDomingo.Text = "Miercoles"
        Me.lblDomingo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.BackColor = System.Drawing.Color.DarkOrange
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(384, 40)
        Me.Label4.Name = "Label4"
        Me.Label4.TabIndex = 50
        Me.Label4.Text = "Jueves"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.BackColor = System.Drawing.Color.DarkOrange
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(480, 40)
        Me.Label5.Name = "Label5"
        Me.Label5.TabIndex = 51
        Me.Label5.Text = "Viernes"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label6.BackColor = System.Drawing.Color.DarkOrange
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(576, 40)
        Me.Label6.Name = "Label6"
        Me.Label6.TabIndex = 52
        Me.Label6.Text = "Sabado"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'picAnioAnterior
        '
        Me.picAnioAnterior.Image = CType(resources.GetObject("picAnioAnterior.Image"), System.Drawing.Image)
        Me.picAnioAnterior.Location = New System.Drawing.Point(5, 4)
        Me.picAnioAnterior.Name = "picAnioAnterior"
        Me.picAnioAnterior.Size = New System.Drawing.Size(32, 32)
        Me.picAnioAnterior.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picAnioAnterior.TabIndex = 53
        Me.picAnioAnterior.TabStop = False
        '
        'lblTitulo
        '
        Me.lblTitulo.Font = New System.Drawing.Font("Arial Rounded MT Bold", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitulo.ForeColor = System.Drawing.Color.Navy
        Me.lblTitulo.Location = New System.Drawing.Point(120, 4)
        Me.lblTitulo.Name = "lblTitulo"
        Me.lblTitulo.Size = New System.Drawing.Size(440, 32)
        Me.lblTitulo.TabIndex = 55
        Me.lblTitulo.Text = "ENERO 2007"
        Me.lblTitulo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'picMesSiguiente
        '
        Me.picMesSiguiente.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.picMesSiguiente.Image = CType(resources.GetObject("picMesSiguiente.Image"), System.Drawing.Image)
        Me.picMesSiguiente.Location = New System.Drawing.Point(600, 5)
        Me.picMesSiguiente.Name = "picMesSiguiente"
        Me.picMesSiguiente.Size = New System.Drawing.Size(32, 32)
        Me.picMesSiguiente.TabIndex = 56
        Me.picMesSiguiente.TabStop = False
        '
        'pnlDias
        '
        Me.pnlDias.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlDias.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlDias.Location = New System.Drawing.Point(0, 64)
        Me.pnlDias.Name = "pnlDias"
        Me.pnlDias.Size = New System.Drawing.Size(678, 338)
        Me.pnlDias.TabIndex = 1
        '
        'CTRL_CALENDARIO
        '
        Me.Controls.Add(Me.pnlDias)
        Me.Controls.Add(Me.pnlHeader)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "CTRL_CALENDARIO"
        Me.Size = New System.Drawing.Size(678, 402)
        Me.pnlHeader.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
