' A Windows form that writes a payroll accounting voucher as a text file and can then show it as a
' report. On load it fills the companies for the logged-in user. Each company choice reloads the
' branches, the payroll types and the periods. On Accept, LayOut copies the filter choices from
' the controls into fields, queries the voucher rows and writes them to the chosen file.
' GenerarReporte runs only after that and reads the same fields, so the call order matters.
' lContinua keeps the change handlers idle until the initial load has found companies.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.ZALBENO
Namespace ZALBENO.CONTABILIDAD
Public Class NI920010

#Region "Variables"
    Private da As DataHelper
    Private dt As DataTable
    Private row As DataRow
    Dim dtCOMPANIAS As DataTable
    Dim dtPERIODOS As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtPOLIZA As DataTable
    ''' <summary>
    ''' Stays False until the company catalog returns rows; the combo and list handlers check it so
    ''' events raised while binding data during setup do not run filtering early.
    ''' </summary>
    Dim lContinua As Boolean = False
    Dim FiltroEmpresa, FiltroFideicomiso, FiltroSucursales, FiltroCentrosCosto, FiltroNomina As String
    Dim chklcompapun As Int32
    Dim cargado As Boolean = False

    ''' <summary>
    ''' These fields are filled by LayOut and read again by GenerarReporte, so the report gets the
    ''' same filters as the file.
    ''' </summary>
    Dim NomArchivoTXT, CvePeriodo As String
    Dim EstadoFin As Integer
    Dim FecIni, FecFin As Date
    Dim AplicaCom As String
#End Region

    Private Sub NI920010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales_()

    End Sub

#Region "Funciones"

    Private Sub SetCatalogosGenerales_()

        ' Defaults to producing the report after the file unless the user clears it.
        chkGenerar.Checked = True

        txtComision.Enabled = chkAplicaCom.Checked
        Label4.Enabled = chkAplicaCom.Checked

        cmbTipoPoliza.SelectedIndex = 0

        ' Setting SelectedIndex below fires cmbEmpresa_SelectedIndexChanged while lContinua is
        ' still False, so FiltraPorEmpresa runs once, from the explicit call.
        dtCOMPANIAS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not (dtCOMPANIAS Is Nothing) AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            HabilitaDesa(True)
            FiltraPorEmpresa()
            lContinua = True
        Else
            ' With no companies the inputs are disabled and lContinua stays False, so every
            ' guarded handler does nothing.
            HabilitaDesa(False)
        End If

    End Sub

    Private Sub FiltraPorEmpresa()
        Dim dr As DataRow

        FiltroEmpresa = cmbEmpresa.SelectedValue
        cargado = False

        ' Each company change resets the finiquito status combo to index 1 and both dates to
        ' today.
        cmbEstadoFin.SelectedIndex = 1
        dtpFechaIni.Value = Now.Date
        dtpFechaFin.Value = Now.Date


        dtSUCURSALES = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        If Not (dtSUCURSALES Is Nothing) AndAlso dtSUCURSALES.Rows.Count > 0 Then
            chkSucursales.Enabled = True
            btnSeleccion2.Enabled = True
            btnAceptar.Enabled = True
            ' Branches are bound and then all checked, which keeps Accept enabled by default.
            infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")
            CheckListItems_(chkSucursales)
        Else
            ' With no branches the list is cleared and both selection and Accept are disabled.
            chkSucursales.DataSource = Nothing
            chkSucursales.Enabled = False
            btnSeleccion2.Enabled = False
            btnAceptar.Enabled = False
        End If
        cmbNomina.DataSource = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposNominaFideicomisosPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        ' This fires cmbNomina_SelectedIndexChanged, which calls FiltraPeriodos only when
        ' lContinua is True; the explicit call below covers the first load.
        cmbNomina.SelectedIndex = 0

        FiltraPeriodos()

        ValidaChecadas(chkSucursales, btnAceptar)
    End Sub

    ''' <summary>
    ''' Builds a parenthesised, quoted list of the checked branch keys. For example, keys 01 and O'X
    ''' give ('01','O''X'), and no checked items give ('').
    ''' </summary>
    Public Function ArmaCadenaSucursales() As String

        Dim value As String
        Dim CampoLlave1 As String = ""
        Dim sCadena As String
        Dim checkeditemcollection As CheckedListBox.CheckedItemCollection
        Dim dr As DataRowView
        Dim SWFlag1 As Boolean
        Dim i As Integer
        Dim drUnico As DataRow
        Dim strValorUnico As String


        CampoLlave1 = "CLAVE_SUCURSAL"

        checkeditemcollection = chkSucursales.CheckedItems
        If checkeditemcollection.Count > 0 Then
            sCadena = "("
            For i = 0 To checkeditemcollection.Count - 1
                ' The value is read by selecting each checked item, so the list's current
                ' selection moves as a side effect.
                chkSucursales.SelectedItem = checkeditemcollection.Item(i)
                strValorUnico = chkSucursales.SelectedValue.ToString.Trim
                ' Single quotes inside a key are doubled, so the text stays one quoted literal.
                sCadena = sCadena + "'" + strValorUnico.Replace("'", "''") + "'"
                If i < (checkeditemcollection.Count - 1) Then
                    sCadena = sCadena + ","
                End If
            Next

            sCadena = sCadena + ")"
        Else
            sCadena = "('')"
        End If

        ArmaCadenaSucursales = sCadena


    End Function

    Private Sub FiltraPeriodos()

        Dim TipoNomina As String
        TipoNomina = cmbNomina.SelectedValue
        ' Type "F" shows the finiquitos panel (status and date range) instead of reloading
        ' periods; other types load periods for that type and company.
        If TipoNomina.Trim <> "F" Then
            PnlFiniquitos.Visible = False
            dtPERIODOS = CLS_CONTABILIDAD.GetPeriodosByTipoNominaEmpresa(cmbNomina.SelectedValue, FiltroEmpresa.Trim)
            cmbPeriodos.DataSource = dtPERIODOS
            cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
            If Not (dtPERIODOS Is Nothing) AndAlso dtPERIODOS.Rows.Count > 0 Then cmbPeriodos.SelectedIndex = 0
        Else
            PnlFiniquitos.Visible = True
        End If

    End Sub

    Private Sub NI920010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control, the same way Tab does.
            ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try

            ' An existing file at the path is removed first; when the box is blank, NomArchivoTXT
            ' keeps whatever value it already had.
            If txtPath.Text.Trim <> "" Then
                NomArchivoTXT = txtPath.Text.Trim
                System.IO.File.Delete(NomArchivoTXT)
            End If

            Dim generada As Boolean = LayOut()

            ' The report depends on the filter fields that LayOut sets, so it runs only when
            ' LayOut returns True.
            If chkGenerar.Checked AndAlso generada Then
                GenerarReporte()
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        End Try

    End Sub


    Private Sub GenerarReporte()
        Dim RPT As RPT_INTERFASE_GARVEREX
        Dim frmVisor As CR_VISOR
        Try
            RPT = New RPT_INTERFASE_GARVEREX
            RPT.SetParameterValue("@CLAVE_EMPRESA", FiltroEmpresa.Trim)
            RPT.SetParameterValue("@filtroSucursales", FiltroSucursales.Trim)
            RPT.SetParameterValue("@cveNomina", FiltroNomina.Trim)
            RPT.SetParameterValue("@cvePeriodo", CvePeriodo.Trim)
            RPT.SetParameterValue("@EdoFiniquito", EstadoFin)
            RPT.SetParameterValue("@FecIni", FecIni)
            RPT.SetParameterValue("@FecFin", FecFin)

            RPT.SetParameterValue("@Comision", txtComision.Text.Trim)
            ' @Operacion is fixed at 2, while @tipopoliza receives the combo index rather than its
            ' text, matching the query call in LayOut.
            RPT.SetParameterValue("@Operacion", 2)
            RPT.SetParameterValue("@aplicacom", AplicaCom.Trim)
            RPT.SetParameterValue("@tipopoliza", cmbTipoPoliza.SelectedIndex)

            frmVisor = New CR_VISOR
            frmVisor.ReporteLogon(RPT)
            frmVisor.crvVisor.ReportSource = RPT
            frmVisor.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("GenerarReporte : " & ex.Message)
        Finally
            ' Finally disposes the report and viewer even when logon or display throws.
            If Not (RPT Is Nothing) Then RPT.Dispose()
            If Not (frmVisor Is Nothing) Then frmVisor.Dispose()
        End Try

    End Sub

    Private Function LayOut() As Boolean

        Dim strLinea As String
        ' The writer is created before the Try, so a failure to open the file is caught by
        ' btnAceptar_Click_1 instead of here.
        Dim objWriter As New System.IO.StreamWriter(NomArchivoTXT)

        Try

            FiltroSucursales = ArmaCadenaSucursales()
            FiltroNomina = cmbNomina.SelectedValue
            CvePeriodo = cmbPeriodos.Text.Trim
            ' EstadoFin holds the combo's index, not its text.
            EstadoFin = cmbEstadoFin.SelectedIndex
            FecIni = dtpFechaIni.Value.Date
            FecFin = dtpFechaFin.Value.Date
            AplicaCom = IIf(chkAplicaCom.Checked, "SI", "NO")
            ' If CDbl cannot parse the commission text, it throws; the exception is caught below
            ' and LayOut returns False, so no report follows.
            dtPOLIZA = CLS_CONTABILIDAD.GetPolizaNominaGARVEREX(FiltroEmpresa.Trim, FiltroSucursales.Trim, FiltroNomina.Trim, _
                                                           CvePeriodo.Trim, EstadoFin, FecIni, FecFin, CDbl(txtComision.Text.Trim), AplicaCom.Trim, cmbTipoPoliza.SelectedIndex)
            If Not (dtPOLIZA.Rows Is Nothing) Then
                For Each row In dtPOLIZA.Rows
                    ' A null REGISTRO writes an empty line. Other values are trimmed and cut to
                    ' their first 77 characters, so a 90-character record writes characters 1 to
                    ' 77.
                    strLinea = If(Not IsDBNull(row("REGISTRO")), row("REGISTRO").trim, "")
                    strLinea = Mid(strLinea, 1, 77)
                    objWriter.WriteLine(strLinea)
                Next
            End If

            ' Closing here flushes the file before Process.Start opens it; the Finally close runs
            ' again afterwards.
            objWriter.Close()
            LayOut = True

            MessageBox.Show("La poliza se genero correctamente", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Opens the file with the program the system associates with its extension.
            System.Diagnostics.Process.Start(NomArchivoTXT)

        Catch ex As Exception
            ' On error the function result stays at its default, False.
            MessageBox.Show("LayOut  : " & ex.Message)
        Finally
            objWriter.Close()
        End Try

    End Function

    Public Event clb_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Binds the table to the checked list, using the given display and value columns; nothing is
    ''' returned.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As System.Windows.Forms.CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value

    End Function

    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        If lContinua Then
            FiltraPeriodos()
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion2.Click
        If sender Is Me.btnSeleccion2 Then
            selecdeselec(chkSucursales, btnSeleccion2, 1)
        End If
        ValidaChecadas(chkSucursales, Me.btnAceptar())
    End Sub

    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim palabra As String
        ' The first letter of the button text picks the action. If it is "S", or nothing is
        ' checked, every item is checked and "Seleccionar" becomes "Deseleccionar". Otherwise
        ' every item is unchecked and the text goes back.
        palabra = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or palabra = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub
    Private Sub ValidaChecadas(ByVal chkList1 As CheckedListBox, ByVal botonAceptar As Button)

        Dim chko1 As Integer
        chko1 = chkList1.CheckedItems.Count
        ' Accept is enabled only while at least one branch is checked.
        botonAceptar.Enabled = True
        If chko1 = 0 Then

            botonAceptar.Enabled = False
        End If
    End Sub
    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer

        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next
    End Sub
    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer

        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Unchecked)
            chkList.SetItemChecked(i, False)
        Next

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then
            FiltraPorEmpresa()
        End If
    End Sub

    ''' <summary>
    ''' Toggles company, status, dates, payroll type, periods, the select button and Accept; the
    ''' branch list and the commission box are not touched.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        cmbEstadoFin.Enabled = Valor
        dtpFechaIni.Enabled = Valor
        dtpFechaFin.Enabled = Valor
        cmbNomina.Enabled = Valor
        cmbPeriodos.Enabled = Valor


        btnSeleccion2.Enabled = Valor
        btnAceptar.Enabled = Valor
    End Sub

    Private Sub chkSucursales_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSucursales.LostFocus
        If lContinua Then
            ' Re-checks Accept when focus leaves the branch list, so toggling single items updates
            ' it.
            ValidaChecadas(chkSucursales, btnAceptar)
        End If
    End Sub

#End Region


    Private Sub btnExaminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExaminar.Click
        ' The dialog starts from the current path. On cancel, NomArchivoTXT still takes the text
        ' box value.
        sfdDestino.FileName = txtPath.Text
        sfdDestino.Filter = "txt Files (*.txt)|*.txt"
        sfdDestino.FilterIndex = 1
        sfdDestino.RestoreDirectory = True

        If sfdDestino.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtPath.Text = sfdDestino.FileName
            NomArchivoTXT = txtPath.Text
        Else
            NomArchivoTXT = txtPath.Text
            Exit Sub
        End If
    End Sub

    Private Sub txtComision_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtComision.KeyPress
        Dim KeyAscii As Short
        KeyAscii = Asc(e.KeyChar)

        ' SoloNumeros returns 0 to reject a key, and setting Handled then stops the character.
        KeyAscii = SoloNumeros(KeyAscii, CType(sender, TextBox).Text)

        If KeyAscii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    Function SoloNumeros(ByVal KeyAscii As Short, ByVal texto As String) As Short

        ' Backspace always passes so the user can edit.
        If KeyAscii = System.Windows.Forms.Keys.Back Then
            Return KeyAscii
        End If
        ' Only digits and the dot are accepted; for example "a" gives 0 and is blocked.
        If InStr("1234567890.", Chr(KeyAscii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = KeyAscii
        End If
    End Function

    Private Sub txtComision_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtComision.LostFocus
        ' A blank commission becomes "0", so the CDbl call in LayOut gets a number.
        If txtComision.Text.Trim = String.Empty Then
            txtComision.Text = "0"
        End If
    End Sub

    Private Sub chkAplicaCom_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAplicaCom.CheckedChanged
        ' Keeps the commission box and its label enabled only while the commission applies.
        txtComision.Enabled = chkAplicaCom.Checked
        Label4.Enabled = chkAplicaCom.Checked

    End Sub
End Class
End Namespace
