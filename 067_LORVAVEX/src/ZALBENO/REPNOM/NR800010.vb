' Lets the user pick a company, a payroll type and a period in three linked combo boxes, then
' shows the NR800010_R Crystal report for that choice in a CR_VISOR dialog. On load the company
' list is filled for the logged-in user. Each fill selects the first row and then refills the next
' combo, so company drives payroll types and payroll type drives periods. The chosen company and
' payroll keys are kept in fields and passed, trimmed, as report parameters.
Imports Alrenia.CLS_CONEXIONES
Imports System.Data.SqlClient
Imports Procnasa.CLS_FORMATOS
Imports Alrenia
Imports Procnasa
Imports CrystalDecisions.CrystalReports.Engine
Imports Alrenia.CR_VISOR
Imports System.Data

Namespace ZALBENO.REPNOM

Public Class NR800010

    Private dtCOMPANIAS As DataTable
    Private filtroempresa As String
    Private filtrotiponomina As String
    Private dtTIPOSNOMINA As DataTable
    Private dtPERIODOS As DataTable
    ''' <summary>
    ''' Stays False during the first fill, so the SelectedIndexChanged handlers ignore the changes
    ''' raised by setting DataSource and SelectedIndex. It turns True only after
    ''' SetCatalogosGenerales returns.
    ''' </summary>
    Private lcontinua As Boolean = False

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

#Region "BOTONES"
    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            ' The periods combo uses CLAVE_PERIODO as its value, so this is the period key.
            ' Company and payroll keys come from the fields set by the filter methods.
            Dim plPERIODO As String = cmbPeriodos.SelectedValue
            Dim rpt As New NR800010_R
            Dim frm As New CR_VISOR
            ' The report gets its logon before its parameters are set and before it becomes the
            ' viewer's source.
            frm.ReporteLogon(rpt)
            rpt.SetParameterValue("@CVEEMPRESA", filtroempresa.Trim)
            rpt.SetParameterValue("@TIPONOMINA", filtrotiponomina.Trim)
            rpt.SetParameterValue("@CVEPERIODO", plPERIODO.Trim)

            frm.crvVisor.ReportSource = rpt
            ' ShowDialog blocks until the viewer closes, so the viewer and the report are released
            ' only after the user is done.
            frm.ShowDialog()
            frm.Dispose()
            rpt.Close()
            rpt.Dispose()

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            ' Runs whether or not the report opened, putting the buttons and cursor back to
            ' normal.
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

#End Region

#Region "FUNCIONES"
    Private Sub NR800010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            SetCatalogosGenerales()
            lcontinua = True
        Catch ex As Exception
            MessageBox.Show("NR800010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub SetCatalogosGenerales()
        Try
            ' Companies are limited to the trimmed login of gUSUARIO. FiltraPorEmpresa is called
            ' directly here because the handler ignores changes while lcontinua is False.
            dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            FiltraPorEmpresa()


        Catch ex As Exception
            MessageBox.Show("SetCatalogosGenerales : " & ex.Message)
        End Try
    End Sub

    Private Sub FiltraPorEmpresa()
        Try
            ' Kept in a field so FiltraPeriodos and btnAceptar_Click reuse it. It must be set
            ' before FiltraPeriodos runs.
            filtroempresa = cmbEmpresa.SelectedValue
            dtTIPOSNOMINA = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim, filtroempresa.Trim)
            cmbTipoNomina.DataSource = dtTIPOSNOMINA
            cmbTipoNomina.DisplayMember = "descripcion"
            cmbTipoNomina.ValueMember = "CLAVE_NOMINA"
            cmbTipoNomina.SelectedIndex = 0
            FiltraPeriodos()

        Catch ex As Exception
            MessageBox.Show("FiltraPorEmpresa : " & ex.Message)
        End Try
    End Sub

    Private Sub FiltraPeriodos()
        Try
            filtrotiponomina = cmbTipoNomina.SelectedValue
            ' Periods depend on both the payroll type and the company key stored by
            ' FiltraPorEmpresa.
            dtPERIODOS = CLS_PERIODO.GetPeriodosByTipoNominaEmpresa(filtrotiponomina.Trim, filtroempresa.Trim)
            cmbPeriodos.DataSource = dtPERIODOS
            cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
            cmbPeriodos.ValueMember = "CLAVE_PERIODO"
            cmbPeriodos.SelectedIndex = 0


        Catch ex As Exception
            MessageBox.Show("FiltraPeriodos : " & ex.Message)
        End Try
    End Sub

#End Region

    Private Sub NR800010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter behaves like Tab and moves focus to the next control.
        If e.KeyCode = Keys.Return Then '<enter>
            ProcessTabKey(True)
        End If
    End Sub

    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
    pnlPrefiltro.GotFocus, _
    btnAceptar.GotFocus

        If sender Is pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las Opciones del Prefiltro"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' After load, a new company reloads payroll types and, through them, periods.
        If lcontinua Then FiltraPorEmpresa()
    End Sub
    Private Sub cmbTipoNomina_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTipoNomina.SelectedIndexChanged
        If lcontinua Then FiltraPeriodos()
    End Sub
End Class
End Namespace
