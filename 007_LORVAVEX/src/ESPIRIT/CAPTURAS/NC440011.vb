' Shows the stored logo of a company or, when Operacion is "S", of one of its branches, and
' replaces it with an image the user picks. Load reads the current logo for the trimmed keys.
' Cargar sets Archivo, which previews the chosen image and enables Grabar. Grabar copies that file
' to a temporary path and hands the copy to InsertLogo, along with the company and branch names
' looked up from the catalogs. CveEmpresa, CveSucursal and Operacion must be set before the form
' is shown, since Load uses them.
Imports System.IO

Namespace ESPIRIT.CAPTURAS
''' <summary>
''' Logo de una empresa o de una sucursal (lo abren el botón Logo de NC560011, empresas,
''' con Operacion "E" y sucursal vacía, y el de NC580011, sucursales, con Operacion "S"). Muestra el logo guardado
''' (CLS_GENERAL.GetLogo), deja escoger una imagen y la guarda con CLS_GENERAL.InsertLogo, que borra el archivo que
''' sube: se le pasa una copia.
''' </summary>
Public Class NC440011
    Inherits System.Windows.Forms.Form

    Public Property CveEmpresa As String = ""
    Public Property CveSucursal As String = ""
    ''' <summary>
    ''' Only "S" keeps CveSucursal. Load clears the branch for any other value, so the logo read and
    ''' saved is then the company's own.
    ''' </summary>
    Public Property Operacion As String = ""

    Private _archivo As String = ""
    Friend WithEvents Panel5 As Panel
    Friend WithEvents Label4 As Label
    Friend WithEvents lblClave As Label
    Friend WithEvents picLogo As PictureBox
    Friend WithEvents btnCargar As Button
    Friend WithEvents btnGrabar As Button
    Friend WithEvents btnCerrar As Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.Panel5 = New Panel With {.BorderStyle = BorderStyle.FixedSingle, .Location = New Point(8, 8), .Size = New Size(416, 32), .BackColor = SystemColors.ActiveCaption}
        Me.Label4 = New Label With {.Dock = DockStyle.Fill, .Text = "LOGO", .TextAlign = ContentAlignment.MiddleCenter,
                                    .Font = New Font("Microsoft Sans Serif", 15.75!, FontStyle.Bold), .ForeColor = SystemColors.HighlightText}
        Me.Panel5.Controls.Add(Me.Label4)
        Me.lblClave = New Label With {.Location = New Point(8, 48), .Size = New Size(416, 20)}
        Me.picLogo = New PictureBox With {.Location = New Point(8, 72), .Size = New Size(416, 200), .BorderStyle = BorderStyle.FixedSingle, .SizeMode = PictureBoxSizeMode.Zoom}
        Me.btnCargar = New Button With {.Location = New Point(128, 280), .Size = New Size(92, 32), .Text = "&Cargar"}
        Me.btnGrabar = New Button With {.Location = New Point(228, 280), .Size = New Size(92, 32), .Text = "&Grabar", .Enabled = False}
        Me.btnCerrar = New Button With {.Location = New Point(328, 280), .Size = New Size(92, 32), .Text = "C&errar"}
        Me.Controls.AddRange(New Control() {Me.Panel5, Me.lblClave, Me.picLogo, Me.btnCargar, Me.btnGrabar, Me.btnCerrar})
        Me.ClientSize = New Size(432, 320)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Name = "NC440011"
        Me.Text = "NC440011"
    End Sub

    Private Sub NC440011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If Operacion <> "S" Then CveSucursal = ""
            ' The branch part of the label appears only when a branch key remains after trimming.
            lblClave.Text = "Empresa: " & CveEmpresa.Trim & IIf(CveSucursal.Trim = "", "", "   Sucursal: " & CveSucursal.Trim)
            picLogo.Image = New CLS_GENERAL().GetLogo(CveEmpresa.Trim, CveSucursal.Trim)
        Catch ex As Exception
            MessageBox.Show("NC440011_Load : " & ex.Message)
        End Try
    End Sub

    ''' <summary>Escoge la imagen; el archivo que se graba es la ruta que tenga Archivo.</summary>
    Private Sub btnCargar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCargar.Click
        Using dlg As New OpenFileDialog With {.Filter = "Imágenes|*.jpg;*.jpeg;*.bmp;*.png;*.gif"}
            If dlg.ShowDialog() = DialogResult.OK Then Archivo = dlg.FileName
        End Using
    End Sub

    Public Property Archivo As String
        Get
            Return _archivo
        End Get
        Set(ByVal value As String)
            _archivo = value
            ' Loading from a MemoryStream of the file's bytes leaves the chosen file unlocked,
            ' unlike loading the image straight from its path.
            picLogo.Image = Image.FromStream(New MemoryStream(File.ReadAllBytes(value)))
            btnGrabar.Enabled = True
        End Set
    End Property

    Private Sub btnGrabar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        Try
            ' Builds a unique temporary name that keeps the extension, for example logo_ followed
            ' by 32 hex digits and .png. InsertLogo then deletes this copy, never the user's file.
            Dim Copia As String = Path.Combine(Path.GetTempPath(), "logo_" & Guid.NewGuid().ToString("N") & Path.GetExtension(_archivo))
            File.Copy(_archivo, Copia)
            Dim Empresa() As DataRow = CLS_GENERAL.GetCatEmpresas(CveEmpresa.Trim).Select()
            ' A company-level logo skips the branch query and passes an empty branch name.
            Dim Sucursal() As DataRow = If(CveSucursal.Trim = "", New DataRow() {}, CLS_GENERAL.GetCatSucursales(CveEmpresa.Trim, CveSucursal.Trim).Select())
            Call New CLS_GENERAL().InsertLogo(Copia, CveEmpresa.Trim, If(Empresa.Length > 0, CStr(Empresa(0)("txt204")), ""),
                                              CveSucursal.Trim, If(Sucursal.Length > 0, CStr(Sucursal(0)("txt12")), ""))
            ' Another save needs a new Cargar, which makes a fresh copy.
            btnGrabar.Enabled = False
            MessageBox.Show("Logo Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("btnGrabar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Close()
    End Sub

End Class
End Namespace
