' Collects filter choices for a monthly report on extra hours, rest days worked and double shifts,
' then runs that report in a viewer dialog. On load the form embeds a prefilter control, points it
' at the report's company, branch, department, cost-center, position and worker-type fields, and
' fills three checked lists from the concept catalog with every item checked. On accept, the year
' and month are validated, each checked list becomes an SQL IN fragment plus a 0/1 flag, and
' these, with the prefilter's selection formula and grouping choices, are passed to the report.
' Helpers restrict year keystrokes, toggle whole lists and show focus hints.
Namespace ESPIRIT.REPORTES
Public Class NR100010

    Private da As PROCNASA.DataAccess.DataHelper
    Private dt As DataTable

#Region "PreFiltro"
    'creo el objeto PreFiltro
    Private mPREFILTRO As CTRL_PREFILTRO2
#End Region

    ''' <summary>
    ''' Runs only when the prefilter lists are valid and validaAno passes; otherwise nothing is
    ''' built, but the Finally block still restores the cursor and buttons and disposes only what
    ''' was created.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim eReporte As NR100011_R = Nothing
        Dim eVisor As CR_VISOR = Nothing
        Dim lsFiltroReporte As String = ""
        Try
            If mPREFILTRO.validaListas = True Then
                If validaAno() Then
                    Dim cadhoras As String = armaCadenaSQL(clbhorasextras, "AND (E.CLAVE_CONCEPTO")
                    Dim bandhorasextra As Integer
                    ' armaCadenaSQL returns a single space when the list is disabled or has
                    ' nothing checked, so the flag is 1 only when a real IN fragment was built;
                    ' the other two lists follow the same rule.
                    If cadhoras <> " " Then
                        bandhorasextra = 1
                    Else
                        bandhorasextra = 0
                    End If

                    Dim caddescanso As String = armaCadenaSQL(clbdescansos, "AND (E.CLAVE_CONCEPTO")
                    Dim banddescanso As Integer
                    If caddescanso <> " " Then
                        banddescanso = 1
                    Else
                        banddescanso = 0
                    End If

                    Dim cadturno As String = armaCadenaSQL(clbturnosdobles, "AND (E.CLAVE_CONCEPTO")
                    Dim bandturno As Integer
                    If cadturno <> " " Then
                        bandturno = 1
                    Else
                        bandturno = 0
                    End If

                    ' Buttons are disabled only after validation succeeds, and the Finally block
                    ' re-enables them whether the report ran, failed or was never built.
                    btnAceptar.Enabled = False
                    btnCancelar.Enabled = False
                    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

                    eReporte = New NR100011_R
                    eVisor = New CR_VISOR
                    eVisor.ReporteLogon(eReporte)

                    lsFiltroReporte = mPREFILTRO.Filtro

                    ' Index 0 keeps workers whose estatus_trab is 'SI' and index 1 those with
                    ' 'NO'; any other index adds no condition, leaving only the prefilter's
                    ' formula.
                    If cmbtrab.SelectedIndex = 0 Then
                        lsFiltroReporte += " AND {sp_RPT_ReporteTiemposExtras_;1.estatus_trab} = 'SI'"
                    ElseIf cmbtrab.SelectedIndex = 1 Then
                        lsFiltroReporte += " AND {sp_RPT_ReporteTiemposExtras_;1.estatus_trab} = 'NO'"
                    End If

                    eReporte.RecordSelectionFormula = lsFiltroReporte

                    eReporte.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada)
                    ' The month list is zero-based, so its first entry is sent as 1 and its
                    ' twelfth as 12.
                    eReporte.SetParameterValue("@mes", cmbMes.SelectedIndex + 1)
                    eReporte.SetParameterValue("@nombre_mes", cmbMes.Text.Trim)
                    eReporte.SetParameterValue("@anio", txtAno.Text)
                    eReporte.SetParameterValue("@horas_extras", cadhoras)
                    eReporte.SetParameterValue("@descansos_trabajados", caddescanso)
                    eReporte.SetParameterValue("@turnos_dobles", cadturno)
                    eReporte.SetParameterValue("@Detalle", cmbTipoRpt.Text.Trim)
                    eReporte.SetParameterValue("@CampoSucursal", mPREFILTRO.cmbNivelSeleccionado)
                    eReporte.SetParameterValue("@bandHE", bandhorasextra)
                    eReporte.SetParameterValue("@bandDT", banddescanso)
                    eReporte.SetParameterValue("@bandTD", bandturno)
                    eVisor.crvVisor.ReportSource = eReporte
                    eVisor.ShowDialog()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            System.Windows.Forms.Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
            If eVisor IsNot Nothing Then
                eVisor.Dispose()
            End If
            If eReporte IsNot Nothing Then
                eReporte.Close()
                eReporte.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Order matters here: the catalogs must be bound by SetCatalogosGenerales_ before CheckCLB_
    ''' runs, because checking walks the items that binding supplies.
    ''' </summary>
    Private Sub NR100010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cmbOpcionesSinSujeto As New ComboBox

        cmbTipoRpt.SelectedIndex = 0
        cmbtrab.SelectedIndex = 0
        ' Defaults the period to the current year and month, which validaAno accepts since neither
        ' is after today.
        txtAno.Text = Date.Now.Year
        cmbMes.SelectedIndex = (Date.Now.Month - 1)

#Region "PreFiltro"
        mPREFILTRO = New CTRL_PREFILTRO2
        pnlPrefiltro.Controls.Add(mPREFILTRO)

        'le hago referencia al control de prefiltro
        mPREFILTRO.CheckAllItems()
        mPREFILTRO.Panel3.Visible = True
        mPREFILTRO.Label3.Visible = True
        mPREFILTRO.cmbNivel.Visible = True

        'establezco los campos que voy a utilizar como filtro
        mPREFILTRO.campoCia = "{sp_RPT_ReporteTiemposExtras_;1.CLAVE_EMPRESA}"
        mPREFILTRO.campoSuc = "{sp_RPT_ReporteTiemposExtras_;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = "{sp_RPT_ReporteTiemposExtras_;1.CLAVE_DEPTO}"
        mPREFILTRO.campoCentroCosto = "{sp_RPT_ReporteTiemposExtras_;1.CLAVE_CENTROCOSTO}"
        mPREFILTRO.campoPuesto = "{sp_RPT_ReporteTiemposExtras_;1.CLAVE_PUESTOS}"
        mPREFILTRO.campoTipoTrabajador = "{sp_RPT_ReporteTiemposExtras_;1.CLAVE_TIPOTRAB}"

        'Indico cuales items quiero que aparezcan en el Prefiltro

        cmbOpcionesSinSujeto.Items.Add("Departamento")
        cmbOpcionesSinSujeto.Items.Add("Centro Costo")
        cmbOpcionesSinSujeto.Items.Add("Puesto")
        cmbOpcionesSinSujeto.Items.Add("Tipo Trabajador")

        ' Only these four options are offered to the prefilter for grouping; its value is later
        ' read back as cmbOpcionSeleccionada for @CampoAgrupacion.
        mPREFILTRO.cmbOpciones = cmbOpcionesSinSujeto

        mPREFILTRO.Label7.Visible = False
        mPREFILTRO.btnSeleccion3.Visible = False
        mPREFILTRO.chklTrabajadores.Enabled = False
        mPREFILTRO.setCoordenadaspnlAgrupacion()

#End Region

        SetCatalogosGenerales_()
        CheckCLB_(clbhorasextras)
        CheckCLB_(clbdescansos)
        CheckCLB_(clbturnosdobles)
        cmbtrab.SelectedIndex = 0

    End Sub

    Private Sub NR100010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control as Tab would.
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Shows a hint in the status bar for whichever control got focus; the accept button clears it.
    ''' </summary>
    Private Sub pnlPrefiltro_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlPrefiltro.GotFocus, cmbtrab.GotFocus, txtAno.GotFocus, cmbMes.GotFocus, cmbTipoRpt.GotFocus, btnAceptar.GotFocus
        If sender Is pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las opciones del Prefiltro"
        ElseIf sender Is cmbTipoRpt Then
            sbpMensaje.Text = "Seleccione el tipo de Reporte que desea Consultar"
        ElseIf sender Is cmbtrab Then
            sbpMensaje.Text = "Seleccione el tipo de trabajador que desea consultar"
        ElseIf sender Is txtAno Then
            sbpMensaje.Text = "Capture el Año a Consultar"
        ElseIf sender Is cmbMes Then
            sbpMensaje.Text = "Seleccione el Mes a Consultar"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Allows only digits that can form a year from 1970 to 2099: first 1 or 2, then 9 after 1 or 0
    ''' after 2, then 7–9 after 19 or any digit after 20, then any digit. Backspace always passes.
    ''' </summary>
    Private Sub txtAno_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAno.KeyPress
        Dim texto As String
        Dim intChar As Short
        Select Case txtAno.Text.Length
            Case 0
                texto = "12"
            Case 1
                If txtAno.Text = "1" Then
                    texto = "9"
                ElseIf txtAno.Text = "2" Then
                    texto = "0"
                End If
            Case 2
                If txtAno.Text = "19" Then
                    texto = "789"
                ElseIf txtAno.Text.Length = 2 And txtAno.Text = "20" Then
                    texto = "1234567890"
                End If
            Case 3
                texto = "1234567890"
        End Select
        ' When the box already holds four characters texto is never assigned, so InStr finds
        ' nothing and every key except backspace is rejected.
        intChar = Asc(e.KeyChar)
        intChar = SoloNumeros(intChar, CType(sender, TextBox).Text, texto)
        If intChar = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    ''' <summary>
    ''' Returns the key code when it is backspace (8) or appears in the allowed set ano, and 0
    ''' otherwise; the caller treats 0 as a rejected key.
    ''' </summary>
    Function SoloNumeros(ByVal KeyAscii As Short, ByVal texto As String, ByVal ano As String) As Short
        If KeyAscii = 8 Then
            SoloNumeros = KeyAscii
        Else
            If InStr(ano, Chr(KeyAscii)) = 0 Then
                SoloNumeros = 0
            Else
                SoloNumeros = KeyAscii
            End If
        End If
    End Function

    ''' <summary>
    ''' Rejects a year shorter than four characters, any later year, and a month after the current
    ''' one in the current year; for example, in month 5 choosing index 5 (month 6) of this year is
    ''' refused.
    ''' </summary>
    Public Function validaAno() As Boolean
        If txtAno.Text.Length < 4 Then
            MessageBox.Show("El año se encuentra mal capturado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        ElseIf txtAno.Text > Date.Now.Year Or ((cmbMes.SelectedIndex + 1) > Date.Now.Month And txtAno.Text = Date.Now.Year) Then
            MessageBox.Show("La fecha no puede ser posterior a la actual", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        Else
            Return True
        End If
    End Function


    ''' <summary>
    ''' Example: with two checked items whose values are 101 and 205 the result is "AND
    ''' (E.CLAVE_CONCEPTO IN ('101','205'))"; the campo prefix opens one parenthesis and the closing
    ''' "))" closes both.
    ''' </summary>
    Private Function armaCadenaSQL(ByVal clb As CheckedListBox, ByVal campo As String) As String

        'Recorre el SelectedItems del CheckedListbox para crear la cadena de tipo IN() que se
        'utiliza en el WHERE de SQL
        Dim cadena As String = " "
        Dim x As Integer
        Dim itens As CheckedListBox.CheckedItemCollection
        If clb.CheckedItems.Count > 0 And clb.Enabled = True Then
            cadena = campo & " IN ("
            itens = clb.CheckedItems
            For x = 0 To itens.Count - 1
                ' Selecting each checked item makes SelectedValue return its CLAVE_CONCEPTO, the
                ' ValueMember set in SetCatalogosGenerales_; as a result the list is left
                ' selecting its last checked item.
                clb.SelectedItem = itens.Item(x)
                cadena = cadena & "'" & clb.SelectedValue.ToString.Trim & "',"
            Next x
            ' Drops the trailing comma left after the last value.
            cadena = Mid$(cadena, 1, Len(cadena) - 1)
            cadena = cadena & "))"
        End If
        Return cadena

    End Function

    ''' <summary>
    ''' Each list is bound to its own freshly fetched catalog table, showing clave_nombre and
    ''' exposing CLAVE_CONCEPTO as the value that armaCadenaSQL reads.
    ''' </summary>
    Private Function SetCatalogosGenerales_()

        Dim dt As DataTable

        dt = ZALBENO.REPORTES.CLS_CATALOGOS.GetCatalogoConceptosCompleto()
        clbhorasextras.DataSource = dt
        clbhorasextras.DisplayMember = "clave_nombre"
        clbhorasextras.ValueMember = "CLAVE_CONCEPTO"

        dt = ZALBENO.REPORTES.CLS_CATALOGOS.GetCatalogoConceptosCompleto()
        clbdescansos.DataSource = dt
        clbdescansos.DisplayMember = "clave_nombre"
        clbdescansos.ValueMember = "CLAVE_CONCEPTO"

        dt = ZALBENO.REPORTES.CLS_CATALOGOS.GetCatalogoConceptosCompleto()
        clbturnosdobles.DataSource = dt
        clbturnosdobles.DisplayMember = "clave_nombre"
        clbturnosdobles.ValueMember = "CLAVE_CONCEPTO"

    End Function

    ''' <summary>
    ''' Routes each select button to the checked list it controls.
    ''' </summary>
    Private Sub btns_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionar1.Click, btnSeleccionar2.Click, btnSeleccionar3.Click
        If sender Is btnSeleccionar1 Then
            selecdeselec(sender, clbhorasextras, btnSeleccionar1, e, 0)
        ElseIf sender Is btnSeleccionar2 Then
            selecdeselec(sender, clbdescansos, btnSeleccionar2, e, 0)
        ElseIf sender Is btnSeleccionar3 Then
            selecdeselec(sender, clbturnosdobles, btnSeleccionar3, e, 0)
        End If
    End Sub

    ''' <summary>
    ''' Checks every item when the list has none checked or the caption starts with "S", otherwise
    ''' unchecks all; the caption swaps between forms, such as "Seleccionar" becoming
    ''' "Deseleccionar" and back. Replace changes every capital S, so a caption with more than one
    ''' would change at each S.
    ''' </summary>
    Private Sub selecdeselec(ByVal sender As System.Object, ByVal clb As System.Windows.Forms.CheckedListBox, ByVal boton As System.Windows.Forms.Button, ByVal e As System.EventArgs, ByVal opcion As Integer)
        Dim x1 As String
        x1 = Microsoft.VisualBasic.Mid(boton.Text, 1, 1)
        If clb.CheckedItems.Count = 0 Or x1 = "S" Then
            CheckCLB_(clb)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckCLB_(clb)
            boton.Text = boton.Text.Replace("Des", "S")
        End If

    End Sub

    ''' <summary>
    ''' Marks every current item of the list as checked; an empty list is left unchanged.
    ''' </summary>
    Private Sub CheckCLB_(ByVal clb As System.Windows.Forms.CheckedListBox)
        Dim i As Integer
        For i = 0 To clb.Items.Count - 1
            clb.SetItemCheckState(i, CheckState.Checked)
            clb.SetItemChecked(i, True)
        Next
    End Sub

    ''' <summary>
    ''' Clears the check from every current item of the list.
    ''' </summary>
    Private Sub UnCheckCLB_(ByVal clb As System.Windows.Forms.CheckedListBox)
        Dim i As Integer
        For i = 0 To clb.Items.Count - 1
            clb.SetItemCheckState(i, CheckState.Unchecked)
            clb.SetItemChecked(i, False)
        Next
    End Sub

End Class
End Namespace
