Namespace ZALBENO.RELOJ
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CTRL_MENSAJES
    Inherits System.Windows.Forms.UserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents rtxtMensaje As System.Windows.Forms.RichTextBox
    Friend WithEvents PicDiaFestivo As System.Windows.Forms.PictureBox
    Friend WithEvents btnFake As System.Windows.Forms.Button

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.rtxtMensaje = New System.Windows.Forms.RichTextBox()
        Me.btnFake = New System.Windows.Forms.Button()
        Me.PicDiaFestivo = New System.Windows.Forms.PictureBox()
        CType(Me.PicDiaFestivo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'rtxtMensaje
        '
        Me.rtxtMensaje.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtxtMensaje.DetectUrls = False
        Me.rtxtMensaje.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtxtMensaje.Font = New System.Drawing.Font("Arial Rounded MT Bold", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtxtMensaje.Location = New System.Drawing.Point(0, 0)
        Me.rtxtMensaje.MaxLength = 250
        Me.rtxtMensaje.Name = "rtxtMensaje"
        Me.rtxtMensaje.ReadOnly = True
        Me.rtxtMensaje.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.rtxtMensaje.Size = New System.Drawing.Size(463, 396)
        Me.rtxtMensaje.TabIndex = 1
        Me.rtxtMensaje.Text = ""
        '
        'btnFake
        '
        Me.btnFake.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFake.Location = New System.Drawing.Point(24, 320)
        Me.btnFake.Name = "btnFake"
        Me.btnFake.Size = New System.Drawing.Size(80, 32)
        Me.btnFake.TabIndex = 0
        Me.btnFake.Text = "Button1"
        '
        'PicDiaFestivo
        '
        Me.PicDiaFestivo.Location = New System.Drawing.Point(39, 20)
        Me.PicDiaFestivo.Name = "PicDiaFestivo"
        Me.PicDiaFestivo.Size = New System.Drawing.Size(375, 360)
        Me.PicDiaFestivo.TabIndex = 2
        Me.PicDiaFestivo.TabStop = False
        '
        'CTRL_MENSAJES
        '
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.PicDiaFestivo)
        Me.Controls.Add(Me.rtxtMensaje)
        Me.Controls.Add(Me.btnFake)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "CTRL_MENSAJES"
        Me.Size = New System.Drawing.Size(463, 396)
        CType(Me.PicDiaFestivo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
