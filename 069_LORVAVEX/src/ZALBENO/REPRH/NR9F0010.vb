' A form lets the user pick one of their companies and one of thirteen catalog reports, then shows
' that Crystal Reports document in a viewer dialog with the company key as a parameter. On load,
' the company list is fetched for the current user's login. If that list is empty, the selectors
' and accept button are disabled, so no report can be requested. A link label looks up a help
' video URL by executable and form name and opens it in a browser.
Imports LORVAVEX.ZALBENO
Imports System.Windows.Forms
Imports Procnasa

Namespace ZALBENO.REPRH
Public Class NR9F0010
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Holds the companies bound to cmbEmpresa, so its SelectedValue is that row's CLAVE_COMPANIA.
    ''' </summary>
    Dim dtCOMPANIAS As DataTable

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim oReporte As CrystalDecisions.CrystalReports.Engine.ReportDocument = Nothing
        Dim VisorCR As CR_VISOR = Nothing

        Dim strParEmpresa As String

        Try
            ' The company key comes from the ValueMember set in TomaCatalogo.
            strParEmpresa = CStr(cmbEmpresa.SelectedValue)

            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            ' The selected index picks the report class in combo order; for example, index 2
            ' creates NR7D0010_CAT.
            Select Case cmbCatalogos.SelectedIndex
                Case 0
                    oReporte = New NR7B0010_CAT()
                Case 1
                    oReporte = New NR7C0010_CAT()
                Case 2
                    oReporte = New NR7D0010_CAT()
                Case 3
                    oReporte = New NR7E0010_CAT()
                Case 4
                    oReporte = New NR7F0010_CAT()
                Case 5
                    oReporte = New NR7G0010_CAT()
                Case 6
                    oReporte = New NR7H0010_CAT()
                Case 7
                    oReporte = New NR7I0010_CAT()
                Case 8
                    oReporte = New NR7J0010_CAT()
                Case 9
                    oReporte = New NR7K0010_CAT()
                Case 10
                    oReporte = New NR7L0010_CAT()
                Case 11
                    oReporte = New NR7M0010_CAT()
                Case 12
                    oReporte = New NR7N0010_CAT()
            End Select

            VisorCR = New CR_VISOR()

            Call VisorCR.ReporteLogon(oReporte)
            ' The trimmed company key is passed as the report's @cveempresa parameter.
            oReporte.SetParameterValue("@cveempresa", strParEmpresa.Trim())
            VisorCR.crvVisor.ReportSource = oReporte

            ' ShowDialog blocks until the viewer closes, so the cleanup in Finally runs only after
            ' the user finishes viewing.
            VisorCR.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click :" & ex.Message)
        Finally
            ' Runs on success or error: releases the viewer, closes the report before disposing
            ' it, restores the cursor and re-enables both buttons disabled above.
            If Not VisorCR Is Nothing Then VisorCR.Dispose()
            If Not oReporte Is Nothing Then
                oReporte.Close()
                oReporte.Dispose()
            End If
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub NR9F0010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call TomaCatalogo()
    End Sub

    Private Sub TomaCatalogo()
        ' Companies are looked up by the trimmed login of the global user.
        dtCOMPANIAS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

        ' A Nothing or empty result disables the selectors and accept button, leaving the form
        ' unable to run a report.
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.Enabled = True

            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' Selecting the first entry in each combo gives defaults, so accept works without any
            ' choice by the user.
            cmbEmpresa.SelectedIndex = 0

            cmbCatalogos.Enabled = True
            cmbCatalogos.SelectedIndex = 0
            btnAceptar.Enabled = True
        Else
            cmbEmpresa.Enabled = False
            cmbCatalogos.Enabled = False
            btnAceptar.Enabled = False
        End If
    End Sub

    Private Sub NR9F0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus forward as Tab would.
        If e.KeyCode = Keys.Enter Then ProcessTabKey(True)
    End Sub

    ''' <summary>
    ''' Only the catalog combo shows a hint in the status panel; the accept button clears it.
    ''' </summary>
    Private Sub Campos_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.GotFocus, cmbCatalogos.GotFocus
        If sender Is cmbCatalogos Then
            sbpMensaje.Text = "Seleccione el Catálogo que desea consultar"

        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If
    End Sub

    Private Sub LinkLabel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles LinkLabel1.Click
        Ejecuta_Link_Video(0)
    End Sub

    Private Sub Ejecuta_Link_Video(ByVal Secuencia As Int32)
        Try
            Dim NombreForma As String
            Dim NombreExe As String
            Dim urlVideo As String

            NombreForma = Me.Name.Trim()
            NombreExe = System.IO.Path.GetFileName(Application.ExecutablePath)
            ' Drops the last four characters, the extension, so "App.exe" becomes "App".
            NombreExe = Mid(NombreExe.Trim, 1, Len(NombreExe.Trim) - 4)
            urlVideo = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetLinkURLVideo(NombreExe.Trim, NombreForma.Trim, Secuencia)

            ' A non-blank URL opens in Iexplore.exe; a blank one shows a warning that this form
            ' has no help video.
            If urlVideo.Trim() <> String.Empty Then
                Process.Start("Iexplore.exe", urlVideo.Trim)
            Else
                MessageBox.Show("La Pantalla " & NombreForma.Trim() & " no Cuenta con Video de Ayuda.", "", _
                                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            ' Any failure in the lookup or the launch shows this generic message, without the
            ' exception's own text.
            MessageBox.Show("ERROR al cargar video.", "", _
                                        MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
End Namespace
