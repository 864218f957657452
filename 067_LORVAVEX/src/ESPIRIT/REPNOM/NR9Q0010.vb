' This form collects a period, a sort order and a detail choice, then opens a report filtered by
' the embedded prefilter control's criteria and that period. The prefilter is created and
' configured only in the Load handler, so every other handler depends on Load having run first.
' The period can be typed, restricted to digits and backspace, or picked from a lookup of the
' distinct cve313 values in dbENC196. Accept validates the prefilter lists, then checks that the
' period exists in the database. Only then does it build the report's selection formula and
' parameters and show the report modally. The fields dt and row are shared scratch results that
' both the lookup and the validation overwrite.
Namespace ESPIRIT.REPNOM
Public Class NR9Q0010
    ''' <summary>
    ''' Shared query and lookup results; each call to Ayuda or validaPeriodo replaces the previous
    ''' contents.
    ''' </summary>
    Dim da As PROCNASA.DataAccess.DataHelper
    Dim dt As DataTable
    Dim row As DataRow

    Private mPREFILTRO As CTRL_PREFILTRO2

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim mSentido As String = ""
        Try
            ' Lists are checked before the period, so the database query in validaPeriodo runs
            ' only when the prefilter is valid.
            If mPREFILTRO.validaListas() = True Then
                If validaPeriodo() = True Then
                    ' Buttons are disabled while the report is built and shown; the Finally block
                    ' re-enables them on every path, including when validation fails.
                    btnAceptar.Enabled = False
                    btnCancelar.Enabled = False
                    Cursor.Current = Cursors.WaitCursor

                    Dim oRep As New NR9Q0010_R
                    Dim oVisor As New CR_VISOR
                    oVisor.ReporteLogon(oRep)
                    ' The period is appended to the prefilter formula; for period 12 this adds "
                    ' AND {dbENC196.cve313} = '12'" after the prefilter's own text.
                    mSentido = mPREFILTRO.Filtro & " AND {dbENC196.cve313} = '" & txtPeriodo.Text.Trim & "'"
                    oRep.RecordSelectionFormula = mSentido

                    ' Index 0 selects numeric ordering; any other index selects alphabetical.
                    If Me.cmbTipoOrden.SelectedIndex = 0 Then
                        oRep.SetParameterValue("@Orden", "Numerico")
                    Else
                        oRep.SetParameterValue("@Orden", "Alfabetico")
                    End If

                    'PARÁMETROS PARA EL TITULO DEL REPORTE :
                    oRep.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada)
                    oRep.SetParameterValue("@PERIODO", Me.txtPeriodo.Text.Trim)
                    oRep.SetParameterValue("@Detalle", Me.cmbDetalle.Text.Trim)
                    oRep.SetParameterValue("@CampoSucursal", mPREFILTRO.cmbNivelSeleccionado)


                    oVisor.crvVisor.ReportSource = oRep
                    ' ShowDialog blocks until the viewer closes, so the viewer and the report are
                    ' disposed only after the user finishes viewing.
                    oVisor.ShowDialog()
                    oVisor.Dispose()
                    oRep.Dispose()
                End If

            End If
        Catch ex As Exception
            ' The handler name is prefixed to the message so the failing step can be identified.
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try


    End Sub

    Private Sub NR9Q0010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cmbSalida As New ComboBox
        ' Setting index 0 requires both combos to already hold items.
        Me.cmbTipoOrden.SelectedIndex = 0
        Me.cmbDetalle.SelectedIndex = 0

        mPREFILTRO = New CTRL_PREFILTRO2
        Me.pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()
        mPREFILTRO.Panel3.Visible = True
        mPREFILTRO.Label3.Visible = True
        mPREFILTRO.cmbNivel.Visible = True
        ' These formula field references tell the prefilter which dbENC77 columns each of its
        ' criteria applies to.
        mPREFILTRO.campoCia = "{dbENC77.cve340}"
        mPREFILTRO.campoSuc = "{dbENC77.cve111}"
        mPREFILTRO.campoDepto = "{dbENC77.cve109}"
        mPREFILTRO.campoCentroCosto = "{dbENC77.cve342}"
        mPREFILTRO.campoPuesto = "{dbENC77.cve110}"
        mPREFILTRO.campoTipoTrabajador = "{dbENC77.cve329}"
        ' The value 4 matches the zero-based position of "Sucursal" in the option list added
        ' below.
        mPREFILTRO.indiceSucursal = 4

        cmbSalida.Items.Add("Departamento")
        cmbSalida.Items.Add("Centro Costo")
        cmbSalida.Items.Add("Puesto")
        cmbSalida.Items.Add("Tipo Trabajador")
        cmbSalida.Items.Add("Sucursal")
        cmbSalida.Items.Add("General")

        mPREFILTRO.cmbOpciones = cmbSalida

    End Sub

    Private Sub NR9Q0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter moves focus to the next control, as Tab would.
        If e.KeyCode = Keys.Enter Then ProcessTabKey(True)
    End Sub

    Private Sub txtPeriodo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPeriodo.KeyDown
        If e.KeyCode = Keys.F4 Then
            Ayuda()
        End If
    End Sub

    Private Sub txtPeriodo_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPeriodo.DoubleClick
        Ayuda()
    End Sub

    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlPrefiltro.GotFocus, _
  txtPeriodo.GotFocus, _
  cmbTipoOrden.GotFocus, _
  cmbDetalle.GotFocus, _
  btnAceptar.GotFocus

        If sender Is Me.pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las opciones del Prefiltro"
        ElseIf sender Is Me.txtPeriodo Then
            sbpMensaje.Text = "Seleccione el Periodo que desea consultar"
        ElseIf sender Is Me.cmbTipoOrden Then
            ' Entering the order combo re-validates the period, which may show a message and send
            ' focus back to the period box.
            validaPeriodo()
            sbpMensaje.Text = "Seleccione el tipo de Orden"
        ElseIf sender Is Me.cmbDetalle Then
            sbpMensaje.Text = "Seleccione el tipo de reporte"
        ElseIf sender Is Me.btnAceptar Then
            sbpMensaje.Text = ""
        End If


    End Sub

    Private Sub txtPeriodo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPeriodo.KeyPress
        Dim nkey As Short = CShort(Asc(e.KeyChar))
        nkey = SoloNumeros(nkey, CType(sender, TextBox).Text)
        If nkey = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    ''' <summary>
    ''' Backspace (8) and digits return their code unchanged; anything else returns 0, which the
    ''' KeyPress handler treats as a suppressed key, so typing "a" inserts nothing.
    ''' </summary>
    Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short

        If Keyascii = 8 Then Return Keyascii
        If InStr("1234567890", Chr(Keyascii)) = 0 Then
            Return 0
        Else
            Return Keyascii
        End If

    End Function

    Function Ayuda() As Object
        ' GROUP BY with ORDER BY yields each period once, in ascending order, for the lookup.
        Dim sSql As String = "SELECT cve313 FROM dbENC196 GROUP BY cve313 ORDER BY cve313"
        dt = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sSql, MOD_GLOBAL.gCONFIG.CONN_STRING_BOOK)
        row = PROCNASA.Funciones.ayudaF4x_(dt, Me.txtPeriodo.Text, "Ayuda de Períodos", _
                                           "cve313", "Clave Período", _
                                           "", "", "", "", "", "")
        ' The text box is filled, and focus moved on, only when the lookup returns a row.
        If row Is Nothing = False Then
            Me.txtPeriodo.Text = row("cve313").TRIM
            Me.cmbTipoOrden.Focus()
        End If
    End Function

    Function validaPeriodo() As Boolean
        If Me.txtPeriodo.Text = "" Then
            Me.txtPeriodo.Focus()
            MessageBox.Show("Se necesita capturar el Periodo", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        ' Single quotes in the input are doubled before embedding; GROUP BY collapses duplicate
        ' rows, so the result has zero or one row.
        Dim sSql As String = "SELECT cve313 FROM dbENC196 WHERE cve313 =" & "'" & Replace(Me.txtPeriodo.Text, "'", "''") & "'" & " GROUP BY cve313"
        dt = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sSql, MOD_GLOBAL.gCONFIG.CONN_STRING_BOOK)

        If dt.Rows.Count = 0 Then
            Me.txtPeriodo.Focus()
            MessageBox.Show("El Periodo no esta disponible para consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' An unknown period is cleared so the user must enter it again.
            Me.txtPeriodo.Text = ""
            Return False
        Else
            Me.sbpMensaje.Text = ""
            Return True
        End If

    End Function

End Class
End Namespace
