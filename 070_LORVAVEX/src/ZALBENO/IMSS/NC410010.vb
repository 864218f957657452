' Collects the parameters for a bimonthly calculation and hands them to the NC420010 form, which
' is shown modally. On load it fills a checked list from the CLS_IMSS employer-registration
' catalogue. It also preselects the bimester before the current period and then checks every list
' entry. Choosing a bimester sets the start and end dates and puts the application date on the
' first day of the following month. The calculate button requires at least one checked entry, then
' passes the dates, the bimester number and a "SI"/"NO" flag from the radio buttons.
Imports ZALBENO.CLS_General
Imports ZALBENO.CLS_IMSS
Imports ZALBENO.Businessimss
Imports System.Data.SqlClient
Imports System.ComponentModel

Namespace ZALBENO.IMSS
Public Class NC410010
    Dim mPERIODO As CLS_PERIODO
    ''' <summary>
    ''' Month, bimester and year of the current period, filled only by SetFechasDeBismestre_.
    ''' </summary>
    Dim m_mes, m_bimestre, m_anio As Integer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The catalogue must be bound before the items can be checked. The bimester is set in between,
    ''' and that step fires cmbBimestre_SelectedIndexChanged to fill all three dates.
    ''' </summary>
    Private Sub NC420010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call SetCatalogoRegistrosPatronales()
        Call SetFechasDeBismestre_()
        Call CheckAllListItems_(lstRegistroPatronal)
    End Sub

    Private Sub NC420010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
    End Sub

    Private Sub NC420010_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Releases the form, which closes it.
        Dispose(True)
    End Sub

    Private Sub btnCalculo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalculo.Click
        Dim btm As Integer
        Dim conbajas As String
        Dim frmCalculo As NC420010 = Nothing
        Try
            If validaDatos() Then
                ' The combo index is zero-based, so index 0 becomes bimester 1 and index 5 becomes
                ' bimester 6.
                btm = cmbBimestre.SelectedIndex + 1
                If rbSi.Checked = True Then
                    conbajas = "SI"
                Else
                    conbajas = "NO"
                End If
                frmCalculo = New NC420010
                With frmCalculo
                    .FechaInicial = dtpFechaInicio.Value
                    .FechaFinal = dtpFechaFinal.Value
                    .FechaAplicacion = dtpAplicacion.Value
                    .Bimestre = btm
                    .Bajas = conbajas
                    .ShowDialog()
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("btnCalculo_Click : " & ex.Message)
        Finally
            ' Runs whether or not ShowDialog threw, so the dialog is always released.
            If frmCalculo IsNot Nothing Then frmCalculo.Dispose()
        End Try

    End Sub

    Private Sub cmbBimestre_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbBimestre.SelectedIndexChanged
        Dim dteFechaAplicacion As Date
        Dim b As String
        ' Dates are built as strings in the current calendar year and converted implicitly to
        ' Date. Case 1 asks DaysInMonth for February's length, so a leap year such as 2024 ends on
        ' the 29th instead of the 28th.
        Select Case cmbBimestre.SelectedIndex + 1
            Case 1
                dtpFechaInicio.Value = Date.Now.Year.ToString & "-01-01 00:00:00.000"
                dtpFechaFinal.Value = Date.Now.Year.ToString & "-02-" & Date.DaysInMonth(Date.Now.Year, 2).ToString & " 00:00:00.000"
            Case 2
                dtpFechaInicio.Value = Date.Now.Year.ToString & "-03-01 00:00:00.000"
                dtpFechaFinal.Value = Date.Now.Year.ToString & "-04-30 00:00:00.000"
            Case 3
                dtpFechaInicio.Value = Date.Now.Year.ToString & "-05-01 00:00:00.000"
                dtpFechaFinal.Value = Date.Now.Year.ToString & "-06-30 00:00:00.000"
            Case 4
                dtpFechaInicio.Value = Date.Now.Year.ToString & "-07-01 00:00:00.000"
                dtpFechaFinal.Value = Date.Now.Year.ToString & "-08-31 00:00:00.000"
            Case 5
                dtpFechaInicio.Value = Date.Now.Year.ToString & "-09-01 00:00:00.000"
                dtpFechaFinal.Value = Date.Now.Year.ToString & "-10-31 00:00:00.000"
            Case 6
                dtpFechaInicio.Value = Date.Now.Year.ToString & "-11-01 00:00:00.000"
                dtpFechaFinal.Value = Date.Now.Year.ToString & "-12-31 00:00:00.000"
        End Select
        ' Finds the month after the end date. For example, an end of 2024-04-30 gives "2024-5-01",
        ' while a December end rolls over to January 1 of the next year.
        b = IIf(dtpFechaFinal.Value.Month < 12, dtpFechaFinal.Value.Year.ToString, CStr(dtpFechaFinal.Value.Year + 1)) & "-" & _
            IIf(dtpFechaFinal.Value.Month < 12, CStr(dtpFechaFinal.Value.Month + 1), "1") & "-01 00:00:00.000"
        dteFechaAplicacion = CDate(b)
        dtpAplicacion.Value = dteFechaAplicacion
    End Sub


    Private Sub SetCatalogoRegistrosPatronales()
        lstRegistroPatronal.DataSource = CLS_IMSS.GetCatalogoRegistrosPatronales
        lstRegistroPatronal.DisplayMember = "nombre_registro"
        lstRegistroPatronal.ValueMember = "CLAVE_REGISTRO"
    End Sub

    Private Sub SetFechasDeBismestre_()
        ' A null result leaves the fields unset and takes the fallback branch below.
        mPERIODO = CLS_PERIODO.GetPeriodoActual("2")
        If mPERIODO IsNot Nothing Then
            m_mes = mPERIODO.FechaInicial.Month
            m_anio = mPERIODO.FechaInicial.Year

            ' Maps the period's starting month to its bimester; for example, month 7 gives
            ' bimester 4.
            Select Case m_mes
                Case 1 To 2
                    m_bimestre = 1
                Case 3 To 4
                    m_bimestre = 2
                Case 5 To 6
                    m_bimestre = 3
                Case 7 To 8
                    m_bimestre = 4
                Case 9 To 10
                    m_bimestre = 5
                Case 11 To 12
                    m_bimestre = 6
            End Select
            ' Index m_bimestre-1 selects the bimester before the current one. Bimester 1 wraps to
            ' index 5 (Nov–Dec), and the selection change rewrites the dates in the current year.
            cmbBimestre.SelectedIndex = IIf(m_bimestre = 1, 5, (m_bimestre - 1))
            ' NOV. - DIC. selected from bimester 1 belongs to the previous year.
            If m_bimestre = 1 Then
                dtpFechaInicio.Value = dtpFechaInicio.Value.AddYears(-1)
                dtpFechaFinal.Value = dtpFechaFinal.Value.AddYears(-1)
                dtpAplicacion.Value = dtpAplicacion.Value.AddYears(-1)
            End If
        Else
            ' With no current period, the first bimester is selected, which also sets its dates
            ' through the change handler.
            cmbBimestre.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Marks every entry in the list as checked; this runs on load, so all registrations start out
    ''' selected.
    ''' </summary>
    Private Sub CheckAllListItems_(ByVal chkList As CheckedListBox)
        Dim n As Integer
        For n = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(n, CheckState.Checked)
            chkList.SetItemChecked(n, True)
        Next
    End Sub

    Private Sub UnChecAllkListItems_(ByVal chkList As CheckedListBox)
        Dim n As Integer
        For n = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(n, CheckState.Unchecked)
            chkList.SetItemChecked(n, False)
        Next
    End Sub


    ''' <summary>
    ''' Succeeds only when at least one registration is checked. Otherwise it warns the user, puts
    ''' focus back on the list and returns False, which stops the calculation.
    ''' </summary>
    Private Function validaDatos() As Boolean
        If lstRegistroPatronal.CheckedItems.Count = 0 Then
            MessageBox.Show("Seleccione Registro Patronal", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            lstRegistroPatronal.Focus()
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Keeps the two radio buttons mutually exclusive, so exactly one "SI"/"NO" value reaches the
    ''' calculation.
    ''' </summary>
    Private Sub rbSi_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSi.CheckedChanged
        If rbSi.Checked = True Then
            rbNo.Checked = False
        End If
    End Sub

    Private Sub rbNo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbNo.CheckedChanged
        If rbNo.Checked = True Then
            rbSi.Checked = False
        End If
    End Sub

End Class
End Namespace
