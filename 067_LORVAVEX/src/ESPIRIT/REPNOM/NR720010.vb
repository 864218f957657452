' A form for editing the signature block stored for each company and operation. On load it binds
' the companies returned for the current user's login and selects the first operation and company.
' It then fetches that pair's row of TITULO, RAYA and SUBTITULO columns into sixteen text boxes.
' Changing either combo re-fetches for the new pair. The Accept button sends the trimmed box
' values, company key and operation index back through CLS_CATALOGOS.ActualizaFirmasByEmpresa.
Namespace ESPIRIT.REPNOM
Public Class NR720010

    Dim dtFIRMAS As DataTable
    Dim row As DataRow
    ''' <summary>
    ''' Stays False until Load has finished SetCatalogosGenerales, so the SelectedIndexChanged
    ''' events raised while setting indexes and binding cmbEmpresa don't trigger fetches;
    ''' SetCatalogosGenerales does the first fetch itself.
    ''' </summary>
    Dim lcontinua As Boolean = False
    Dim dtEMPRESAS As DataTable
    ''' <summary>
    ''' Company key shared by the fetch and the save; refreshed from cmbEmpresa on every combo
    ''' change.
    ''' </summary>
    Dim _filtroEmpresa As String

    Public Sub New()

        ' Llamada necesaria para Windows Forms.
        InitializeComponent()

    End Sub

    Private Sub NR720010_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales()
        lcontinua = True
    End Sub

    ''' <summary>
    ''' When no companies come back, the combo is cleared and Accept is disabled, because
    ''' _filtroEmpresa is only assigned in the other branch and the save reads it.
    ''' </summary>
    Private Sub SetCatalogosGenerales()

        cmbOperacion.SelectedIndex = 0
        dtEMPRESAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

        If Not dtEMPRESAS Is Nothing AndAlso dtEMPRESAS.Rows.Count > 0 Then
            Me.cmbEmpresa.DataSource = dtEMPRESAS
            Me.cmbEmpresa.DisplayMember = "nombre_compania"
            Me.cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            Me.cmbEmpresa.SelectedIndex = 0
            ' SelectedValue yields the CLAVE_COMPANIA column because ValueMember is set before the
            ' index is chosen.
            _filtroEmpresa = Me.cmbEmpresa.SelectedValue
            btnAceptar.Enabled = True
            FiltraporEmpresa(_filtroEmpresa, cmbOperacion.SelectedIndex)
        Else
            Me.cmbEmpresa.DataSource = Nothing
            btnAceptar.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Only the first returned row is used, and DBNull columns become empty text. With no row, all
    ''' sixteen boxes are blanked so the previous pair's values don't linger. Accept is enabled
    ''' either way, so a pair with no row can still be saved from the boxes.
    ''' </summary>
    Private Sub FiltraporEmpresa(cveemp As String, opera As Integer)
        dtFIRMAS = CLS_CATALOGOS.GetFirmasByEmpresa(cveemp, opera)
        btnAceptar.Enabled = True
        If Not dtFIRMAS Is Nothing AndAlso dtFIRMAS.Rows.Count > 0 Then
            row = dtFIRMAS.Rows(0)

            txtTitulo1.Text = IIf(Not IsDBNull(row.Item("TITULO1")), row.Item("TITULO1"), "")
            txtTitulo2.Text = IIf(Not IsDBNull(row.Item("TITULO2")), row.Item("TITULO2"), "")
            txtTitulo3.Text = IIf(Not IsDBNull(row.Item("TITULO3")), row.Item("TITULO3"), "")
            txtTitulo4.Text = IIf(Not IsDBNull(row.Item("TITULO4")), row.Item("TITULO4"), "")
            txtRaya1.Text = IIf(Not IsDBNull(row.Item("RAYA1")), row.Item("RAYA1"), "")
            txtRaya2.Text = IIf(Not IsDBNull(row.Item("RAYA2")), row.Item("RAYA2"), "")
            txtRaya3.Text = IIf(Not IsDBNull(row.Item("RAYA3")), row.Item("RAYA3"), "")
            txtRaya4.Text = IIf(Not IsDBNull(row.Item("RAYA4")), row.Item("RAYA4"), "")
            txtSub1A.Text = IIf(Not IsDBNull(row.Item("SUBTITULO1A")), row.Item("SUBTITULO1A"), "")
            txtSub2A.Text = IIf(Not IsDBNull(row.Item("SUBTITULO2A")), row.Item("SUBTITULO2A"), "")
            txtSub3A.Text = IIf(Not IsDBNull(row.Item("SUBTITULO3A")), row.Item("SUBTITULO3A"), "")
            txtSub4A.Text = IIf(Not IsDBNull(row.Item("SUBTITULO4A")), row.Item("SUBTITULO4A"), "")
            txtSub1B.Text = IIf(Not IsDBNull(row.Item("SUBTITULO1B")), row.Item("SUBTITULO1B"), "")
            txtSub2B.Text = IIf(Not IsDBNull(row.Item("SUBTITULO2B")), row.Item("SUBTITULO2B"), "")
            txtSub3B.Text = IIf(Not IsDBNull(row.Item("SUBTITULO3B")), row.Item("SUBTITULO3B"), "")
            txtSub4B.Text = IIf(Not IsDBNull(row.Item("SUBTITULO4B")), row.Item("SUBTITULO4B"), "")
        Else
            txtTitulo1.Text = ""
            txtTitulo2.Text = ""
            txtTitulo3.Text = ""
            txtTitulo4.Text = ""
            txtRaya1.Text = ""
            txtRaya2.Text = ""
            txtRaya3.Text = ""
            txtRaya4.Text = ""
            txtSub1A.Text = ""
            txtSub2A.Text = ""
            txtSub3A.Text = ""
            txtSub4A.Text = ""
            txtSub1B.Text = ""
            txtSub2B.Text = ""
            txtSub3B.Text = ""
            txtSub4B.Text = ""

        End If
    End Sub

    ''' <summary>
    ''' Enter moves focus forward like Tab.
    ''' </summary>
    Private Sub NR720010_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnAceptar_Click(sender As System.Object, e As System.EventArgs) Handles btnAceptar.Click
        Try
            Dim NR720010 As New CLS_CATALOGOS

            ' Both buttons are disabled and the wait cursor is shown for the save; Finally
            ' restores them even when the save throws.
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            With NR720010
                .Titulo1 = txtTitulo1.Text.Trim
                .Titulo2 = txtTitulo2.Text.Trim
                .Titulo3 = txtTitulo3.Text.Trim
                .Titulo4 = txtTitulo4.Text.Trim
                .Raya1 = txtRaya1.Text.Trim
                .Raya2 = txtRaya2.Text.Trim
                .Raya3 = txtRaya3.Text.Trim
                .Raya4 = txtRaya4.Text.Trim
                .Subt1A = txtSub1A.Text.Trim
                .Subt2A = txtSub2A.Text.Trim
                .Subt3A = txtSub3A.Text.Trim
                .Subt4A = txtSub4A.Text.Trim
                .Subt1B = txtSub1B.Text.Trim
                .Subt2B = txtSub2B.Text.Trim
                .Subt3B = txtSub3B.Text.Trim
                .Subt4B = txtSub4B.Text.Trim
                .Empresa = _filtroEmpresa.Trim
                ' The operation is sent as the index text, e.g. index 1 becomes "1", matching the
                ' integer index used when reading.
                .Operacion = cmbOperacion.SelectedIndex.ToString
                .ActualizaFirmasByEmpresa()
            End With

            MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            System.Windows.Forms.Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Shared by both combos. Before fetching, it re-reads the company key, since the operation
    ''' combo doesn't change it. Operation index 1 hides the fourth title, RAYA and subtitle boxes,
    ''' and any other index shows them. Hidden boxes keep their text and are still sent on save.
    ''' </summary>
    Private Sub cmbOperacion_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbOperacion.SelectedIndexChanged, cmbEmpresa.SelectedIndexChanged
        If lcontinua Then
            _filtroEmpresa = Me.cmbEmpresa.SelectedValue
            FiltraporEmpresa(_filtroEmpresa, cmbOperacion.SelectedIndex)
            txtTitulo4.Visible = IIf(cmbOperacion.SelectedIndex = 1, False, True)
            txtRaya4.Visible = IIf(cmbOperacion.SelectedIndex = 1, False, True)
            txtSub4A.Visible = IIf(cmbOperacion.SelectedIndex = 1, False, True)
            txtSub4B.Visible = IIf(cmbOperacion.SelectedIndex = 1, False, True)
        End If
    End Sub
End Class

End Namespace
