' A capture form whose load step shows a version string in the status bar, makes the form visible,
' fills its lookup combo boxes from catalog queries and puts focus on the company key box.
' SetCatalogosGenerales first resets the checkboxes and selectors to defaults, then binds each
' combo to its own table. Only when Operacion is "E" does it show the logo button and call
' TomaDatos, after every combo is already bound.
Imports CLASESNEGOCIO.ESPIRIT.CATALOGOS
Imports CLASESNEGOCIO.ESPIRIT.COMUN
Imports MINETRA.ESPIRIT.CATALOGOS.PRESENTATION

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC560011
    Inherits System.Windows.Forms.Form

    Private Sub NC560011_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim vstrCopyRight As String
        Dim vstrVersion As String

        Try
            vstrCopyRight = My.Application.Info.Copyright.ToString.Trim
            ' The version is fixed text, not read from the assembly info.
            vstrVersion = "20.6.25.1125"
            sbpMensaje.Text = vstrVersion.Trim
            ' The form becomes visible before the catalog queries run.
            Show()
            SetCatalogosGenerales()
            txtCveEmpresa.Focus()

        Catch ex As Exception
            ' Any failure in loading is shown in a message box prefixed with the method name, and
            ' the form stays open.
            MessageBox.Show("NC560011_Load : " & ex.Message)
        End Try

    End Sub
    Private Sub btnCerrar_Click(sender As System.Object, e As System.EventArgs) Handles btnCerrar.Click
        Dispose(True)
    End Sub
    Private Sub SetCatalogosGenerales()

        btnLogo.Visible = False
        cmbReplica.SelectedIndex = 1
        chkAplicarCC.Checked = False
        chkPrevisionFiscal.Checked = False
        chkAplicaUma.Checked = False
        chkAplicaDevISR.Checked = False
        cmbBloqBaja.SelectedIndex = 0
        txtComMan.Text = "0"
        HabilitaABC()

        dtREGIMENSAT = CLS_CATALOGOS.GetRegimenFiscalSAT()
        cmbRegimenFiscal.DataSource = dtREGIMENSAT
        cmbRegimenFiscal.DisplayMember = "DESCRIPCION"
        cmbRegimenFiscal.ValueMember = "CLAVE"
        cmbRegimenFiscal.SelectedIndex = 0

        dtBANCOS = CLS_CATALOGOS.GetCatalogoBancos
        cmbBanco.DataSource = dtBANCOS
        cmbBanco.DisplayMember = "nombre"
        cmbBanco.ValueMember = "clave"
        cmbBanco.SelectedIndex = 0

        ' Each bank combo gets its own table, because two combos bound to one source share a
        ' currency manager and would move together.
        dtBANCOSFA = CLS_CATALOGOS.GetCatalogoBancos
        cmbBancoFA.DataSource = dtBANCOSFA
        cmbBancoFA.DisplayMember = "nombre"
        cmbBancoFA.ValueMember = "clave"
        cmbBancoFA.SelectedIndex = 0

        dtPERFILES = CLS_GENERAL.GetCatPerfiles("")
        cmbPerfiles.DataSource = dtPERFILES
        cmbPerfiles.DisplayMember = "descripcion"
        cmbPerfiles.ValueMember = "clave"
        cmbPerfiles.SelectedIndex = 0
        ' This overrides the index set above, selecting the row whose clave is "999".
        cmbPerfiles.SelectedValue = "999"

        dtGRUPOS = CLS_GENERAL.GetCatGrupos("")
        cmbGrupos.DataSource = dtGRUPOS
        cmbGrupos.DisplayMember = "NOMBRE"
        cmbGrupos.ValueMember = "CLAVE"
        cmbGrupos.SelectedIndex = 0

        dtORIGENRECURSOS = CLS_GENERAL.GetOrigenRecursos()
        cmbOrigenRecursos.DataSource = dtORIGENRECURSOS
        cmbOrigenRecursos.DisplayMember = "DESCRIPCION"
        cmbOrigenRecursos.ValueMember = "CLAVE"
        cmbOrigenRecursos.SelectedIndex = 0

        If Operacion = "E" Then
            btnLogo.Visible = True
            TomaDatos()
        End If

    End Sub
End Class
End Namespace
