' Lets the user pick a company and one of seven catalog reports, then shows the chosen Crystal
' report in a modal viewer. On load, the company list is bound first, and the _lcontinua flag is
' raised only afterwards. Until then, _filtroempresa is set only by TomaCatalogo; afterwards, each
' change of company overwrites it. The report click builds the report for the selected catalog
' index, logs it on, passes the company and, for two of the reports, a detail value, then releases
' the viewer and report when done.
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports MinetraPresentation
Imports Procnasa.vbip
Imports System.Math
Imports LORVAVEX.ESPIRIT.CAPACITACION
Imports Jalvovia.Utils
Imports Espirit.Datos.Modelo
Imports Espirit.Datos.Catalogos

Namespace ESPIRIT.CAPACITACION
Public Class NC180010
    Dim dtEMPRESA As DataTable
    Dim _filtroempresa As String
    ''' <summary>
    ''' Blocks cmbEmpresa_SelectedIndexChanged from rewriting the filter while the data binding in
    ''' TomaCatalogo raises selection events.
    ''' </summary>
    Dim _lcontinua As Boolean = False

    Private Sub NC180010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales()
        '****activo la bandera que indica que ya cargo el formulario
        _lcontinua = True
        ' Runs after the flag is set, so the catalog change handler hides or shows the detail
        ' controls for the first entry.
        cmbCatalogos.SelectedIndex = 0
    End Sub

    Private Sub NC180010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus forward, as Tab would.
            Me.ProcessTabKey(True)
        End If
    End Sub

    Private Sub SetCatalogosGenerales()
        TomaCatalogo()
    End Sub

    Private Sub TomaCatalogo()
        Try
            ' The company list is filtered by the trimmed login of the current user; with no rows
            ' the combo stays unbound and no company filter is set.
            dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
            If dtEMPRESA IsNot Nothing AndAlso dtEMPRESA.Rows.Count > 0 Then
                cmbEmpresa.DataSource = dtEMPRESA
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                cmbEmpresa.SelectedIndex = 0
                _filtroempresa = CStr(cmbEmpresa.SelectedValue)
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("TomaCatalogo : " + ex.Message)
        End Try
    End Sub

    Private Sub btnReporte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReporte.Click
        Dim objRepFinal As ReportDocument = Nothing
        Dim frmvisor As CR_VISOR = Nothing
        Try
            btnReporte.Enabled = False
            btnCancelar.Enabled = False

            Cursor.Current = Cursors.WaitCursor

            ' Each index from 0 to 6 maps to its own report class, matching the order of the
            ' catalog combo entries.
            Select Case cmbCatalogos.SelectedIndex
                Case 0 : objRepFinal = New NC180010_R
                Case 1 : objRepFinal = New NC190010_R
                Case 2 : objRepFinal = New NC200010_R
                Case 3 : objRepFinal = New NC210010_R
                Case 4 : objRepFinal = New NC220010_R
                Case 5 : objRepFinal = New NC180020_R
                Case 6 : objRepFinal = New NC180030_R
            End Select

            frmvisor = New CR_VISOR
            frmvisor.ReporteLogon(objRepFinal)
            ' Every report gets the company in its main @CVEMPRESA parameter before any
            ' report-specific values are added.
            objRepFinal.SetParameterValue("@CVEMPRESA", _filtroempresa.Trim)

            If cmbCatalogos.SelectedIndex = 2 Then
                objRepFinal.SetParameterValue("@DETALLE", cmbDetalle.Text.Trim)
                ' This overload sets the same parameter inside the CURSOS subreport, which has its
                ' own copy.
                objRepFinal.SetParameterValue("@CVEMPRESA", _filtroempresa.Trim, "CURSOS")
            ElseIf cmbCatalogos.SelectedIndex = 4 Then
                objRepFinal.SetParameterValue("@DETALLE", cmbDetalle.Text.Trim)
                objRepFinal.SetParameterValue("@CVEMPRESA", _filtroempresa.Trim, "TRABAJADORES")
            End If

            frmvisor.crvVisor.ReportSource = objRepFinal
            frmvisor.ShowDialog()

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("btnAceptar_Click : " + ex.Message)

        Finally
            ' Runs whether or not the report opened, releasing the viewer, then closing the report
            ' before disposing it and re-enabling the buttons.
            If frmvisor IsNot Nothing Then frmvisor.Dispose()
            If objRepFinal IsNot Nothing Then
                objRepFinal.Close()
                objRepFinal.Dispose()
            End If
            Cursor.Current = Cursors.Default
            btnReporte.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Dispose(True)
    End Sub

    Private Sub cmbCatalogos_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCatalogos.SelectedIndexChanged
        ' Only catalogs 2 and 4 take @DETALLE, so the detail selector is shown just for them.
        If cmbCatalogos.SelectedIndex = 2 Or cmbCatalogos.SelectedIndex = 4 Then
            lblDetalle.Visible = True
            cmbDetalle.Visible = True
            ' Each time one of these catalogs is chosen, the detail selector resets to its second
            ' item.
            cmbDetalle.SelectedIndex = 1
        Else
            lblDetalle.Visible = False
            cmbDetalle.Visible = False
        End If
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        '****solo compruebo el combo cuando el formulario ya haya cargado
        If _lcontinua Then
            _filtroempresa = CStr(cmbEmpresa.SelectedValue)
        End If
    End Sub
End Class
End Namespace
