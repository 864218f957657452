' A form that launches a payroll comparison report between the current period and an earlier
' closed period. On load it reads the current period, keeps only the closed periods from the
' period catalog and proposes a prior period for comparison. The user can keep that period, type
' another key, or pick one from the F4 or double-click help. Leaving the box validates the key
' against the closed periods and reloads mPERIODO_ANT and the labels. Accept passes both period
' keys, the grouping text, the payroll type and the cancellation filter to the report and shows it
' in a modal viewer.
Namespace ESPIRIT.REPORTES
Public Class NR7A0010

    ''' <summary>
    ''' Order matters here: mPERIODO_ACT must be read before SetPeriodoAnterior_ uses its fields,
    ''' and dtPERIODOS must be filled before the help or LostFocus lookups use it.
    ''' </summary>
    Private Sub NR7A0010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        cmbAgrupacion.SelectedIndex = 2

        cmbTipoNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNomina()
        cmbTipoNomina.DisplayMember = "descripcion"
        cmbTipoNomina.ValueMember = "CLAVE_NOMINA"
        cmbTipoNomina.SelectedIndex = 0

        '------Periodo actual
        mPERIODO_ACT = REP_BRISAVAN.ZALBENO.REP_BRISAVAN.CLS_PERIODO.GetPeriodoActualFromBook_()
        '------Catálogo de periodos cerrados
        SetCatalogoPeriodosCerrados_()
        '------Establecer periodo anterior
        SetPeriodoAnterior_()

        txtPeriodo.Focus()
        cmbNomina.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Enter moves focus forward the way Tab would.
    ''' </summary>
    Private Sub NR7A0010_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    Private Sub NR7A0010_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
    End Sub

    ''' <summary>
    ''' Works only from the form state: txtPeriodo must hold text, and mPERIODO_ANT and mPERIODO_ACT
    ''' must already be loaded. Any exception is shown as a message.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim Reporte As NR7A0010_R
        Dim Visor As CR_VISOR
        Try
            If txtPeriodo.Text.Trim = String.Empty Then
                MessageBox.Show("Indique periodo a comparar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtPeriodo.Focus()
                Exit Sub
            End If

            Cursor.Current = Cursors.WaitCursor
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False

            ' cmbNomina index 0 sends an empty filter, index 1 sends "C", and any other index
            ' sends "T".
            Dim lsFiltroCancelado As String
            If cmbNomina.SelectedIndex = 0 Then
                lsFiltroCancelado = ""
            ElseIf cmbNomina.SelectedIndex = 1 Then
                lsFiltroCancelado = "C"
            Else
                lsFiltroCancelado = "T"
            End If

            Reporte = New NR7A0010_R()
            Visor = New CR_VISOR()
            Visor.ReporteLogon(Reporte)
            ' Keeps only report rows whose TipoNomina equals the selected payroll type key,
            ' trimmed.
            Reporte.RecordSelectionFormula = "{sp_R_AmarreDeNomina_;1.TipoNomina} = '" + cmbTipoNomina.SelectedValue.ToString().Trim() + "'"
            Reporte.SetParameterValue("@PERIODO_ANTERIOR", mPERIODO_ANT.Clave.Trim)
            Reporte.SetParameterValue("@PERIODO_ACTUAL", mPERIODO_ACT.Clave.Trim)
            Reporte.SetParameterValue("@CampoAgrupacion", cmbAgrupacion.Text)
            Reporte.SetParameterValue("@FILTRO_CANCELADO", lsFiltroCancelado)
            Visor.crvVisor.ReportSource = Reporte
            Visor.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " + ex.Message)
        Finally
            ' Runs on success or error so the report and viewer are released and both buttons are
            ' enabled again.
            If Not Reporte Is Nothing Then Reporte.Dispose()
            If Not Visor Is Nothing Then Visor.Dispose()
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub txtPeriodo_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPeriodo.GotFocus
        sbpMensaje.Text = "<F4> Ayuda de periodos"
    End Sub
    ''' <summary>
    ''' lContinua is cleared while the help runs, so the LostFocus lookup is skipped when focus
    ''' moves to the help window.
    ''' </summary>
    Private Sub txtPeriodo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPeriodo.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaPeriodos_()
            lContinua = True
        End If
    End Sub
    Private Sub txtPeriodo_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPeriodo.DoubleClick
        lContinua = False
        ayudaPeriodos_()
        lContinua = True
    End Sub
    ''' <summary>
    ''' Finds the typed key among the closed periods only. The first match is loaded. With no match,
    ''' a message is shown and focus returns to the box. An empty box is not checked.
    ''' </summary>
    Private Sub txtPeriodo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPeriodo.LostFocus
        Try
            If lContinua Then
                If txtPeriodo.Text.Trim <> String.Empty Then
                    ' Single quotes are doubled so the key stays a valid literal in the
                    ' DataTable.Select expression.
                    Dim ldrDatos() As DataRow = dtPERIODOS.Select("CLAVE_PERIODO='" + txtPeriodo.Text.Replace("'", "''") + "'")
                    If ldrDatos.Length > 0 Then
                        Dim lsClavePeriodo As Object = ldrDatos(0).Item("CLAVE_PERIODO")
                        'CARGAR DATOS --------------------
                        SetPeriodoAnterior_(lsClavePeriodo)
                    Else
                        MessageBox.Show("Clave de periodo no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        txtPeriodo.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtPeriodo_LostFocus : " + ex.Message)
        End Try
    End Sub

#Region "AYUDAS"
    ''' <summary>
    ''' Opens the help over dtPERIODOS, starting from the current text. If the user picks a row, its
    ''' trimmed key is written to txtPeriodo. The box is not validated here.
    ''' </summary>
    Private Sub ayudaPeriodos_()
        Try
            Dim drDatos As DataRow
            drDatos = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtPERIODOS, txtPeriodo.Text, "Catálogo de periodos", "CLAVE_PERIODO", "Clave", "fecha_inicial", "Inicio", "fecha_final", "Fin", "", "")
            If Not drDatos Is Nothing Then
                txtPeriodo.Text = Trim(drDatos.Item("CLAVE_PERIODO"))
            End If

        Catch ex As Exception
            MessageBox.Show("ayudaPeriodos_ : " + ex.Message)
        End Try
    End Sub
#End Region

#Region "PROCEDIMIENTOS"
    Private Sub SetCatalogoPeriodosCerrados_()
        Try
            Dim ldtCatalogo As DataTable = REP_BRISAVAN.ZALBENO.REP_BRISAVAN.CLS_PERIODO.GetCatalogoPeriodosFromBook_()
            ' Copy then Clear keeps the catalog's columns with no rows, so the matching rows can
            ' be imported into the same schema.
            dtPERIODOS = ldtCatalogo.Copy
            dtPERIODOS.Clear()
            ' Keeps only rows whose estado starts with CERRAD.
            Dim drPeriodos() As DataRow = ldtCatalogo.Select("estado LIKE 'CERRAD%'")
            For Each dr As DataRow In drPeriodos
                dtPERIODOS.ImportRow(dr)
            Next
        Catch ex As Exception
            MessageBox.Show("SetCatalogoPeriodosCerrados_ : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Works out the key of the period before the current one and loads it as the comparison
    ''' period.
    ''' </summary>
    Private Sub SetPeriodoAnterior_()

        Dim lsPeriodoSiguiente As String
        Dim lsSecuencialDiferente As String
        Dim lsDiferencialAnt As String

        If mPERIODO_ACT.AnioInicio Then

            'Sacar secuencial anterior
            lsSecuencialDiferente = CInt(Mid(mPERIODO_ACT.Clave.Trim, 2, 1))
            ' A sequence digit of 0 wraps to 9, and any other digit is reduced by one.
            lsSecuencialDiferente = IIf(lsSecuencialDiferente = 0, 9, lsSecuencialDiferente - 1)

            'Diferencial 
            Select Case mPERIODO_ACT.TipoNomina
                Case 1 : lsDiferencialAnt = 52
                Case 2 : lsDiferencialAnt = 24
                Case 3 : lsDiferencialAnt = 24
                Case 4 : lsDiferencialAnt = 12
            End Select

            ' Example: TipoNomina 2 with key "2301" takes the second character "3", gives 2 and
            ' diferencial 24, so the result is "2224". For a TipoNomina outside 1 to 4,
            ' lsDiferencialAnt stays unset.
            lsPeriodoSiguiente = mPERIODO_ACT.TipoNomina.ToString.Trim + lsSecuencialDiferente.ToString + lsDiferencialAnt.ToString

        Else

            ' Otherwise the key is treated as a number, so "2305" gives 2304.
            lsPeriodoSiguiente = Val(mPERIODO_ACT.Clave) - 1

        End If

        SetPeriodoAnterior_(lsPeriodoSiguiente)

    End Sub
    ''' <summary>
    ''' When the lookup returns Nothing, mPERIODO_ANT becomes Nothing and the box and labels keep
    ''' their earlier values.
    ''' </summary>
    Private Sub SetPeriodoAnterior_(ByVal ClavePeriodo As String)
        Try
            mPERIODO_ANT = REP_BRISAVAN.ZALBENO.REP_BRISAVAN.CLS_PERIODO.GetPeriodoByClaveFromBook_(ClavePeriodo)
            If Not mPERIODO_ANT Is Nothing Then
                With mPERIODO_ANT
                    txtPeriodo.Text = mPERIODO_ANT.Clave.Trim
                    lblPeriodo.Text = mPERIODO_ANT.Clave
                    lblFechaI.Text = mPERIODO_ANT.FechaInicial.ToShortDateString
                    lblFechaF.Text = mPERIODO_ANT.FechaFinal.ToShortDateString
                    ' The state is set to CERRADO without reading it from the period.
                    lblEstado.Text = "CERRADO"
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("SetPeriodoAnterior_ : " + ex.Message)
        End Try
    End Sub
#End Region

#Region "DECLARACIONES"

    Dim dtPERIODOS As DataTable
    Dim mPERIODO_ANT As REP_BRISAVAN.ZALBENO.REP_BRISAVAN.CLS_PERIODO
    Dim mPERIODO_ACT As REP_BRISAVAN.ZALBENO.REP_BRISAVAN.CLS_PERIODO
    ''' <summary>
    ''' Starts True so LostFocus validation runs unless a help call is in progress.
    ''' </summary>
    Dim lContinua As Boolean = True

#End Region

End Class
End Namespace
