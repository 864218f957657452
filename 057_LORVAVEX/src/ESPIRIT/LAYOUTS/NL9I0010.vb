' Builds payroll bank files from a form where the user picks a company, branches, payroll type,
' bank, product and dates. Loading the form fills the catalogs in a fixed order: companies, then
' payment forms, then per-company banks, branches and payroll types. While loading, the lcontinua
' flag stays False so the change handlers that fire during data binding do no work. The accept
' button reads the bank setup text boxes and the filters. Its first operation fetches payment
' rows, passes them to the layout routine for the chosen bank key and then shows a report. Its
' second operation fetches enrollment rows and passes them to the enrollment layout routine for
' that bank.
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms
Imports System.Data
Imports LORVAVEX.ESPIRIT.CLS_CATALOGOS
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports SR = System.IO


Namespace ESPIRIT.LAYOUTS
Partial Public Class NL9I0010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Catalog and result tables for the form. The catalog tables are bound as DataSource to the
    ''' combos and the branch list. dtDETALLESNOM and dtAFILIACION hold the rows fetched by the
    ''' accept button, and each is replaced on every run.
    ''' </summary>
    Dim dtCOMPANIAS As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtTIPONOMINA As DataTable
    Dim dtBANCOS As DataTable
    Dim dtDETALLESNOM As DataTable
    Dim dtAFILIACION As DataTable
    Dim dtFORMAPAGO As DataTable
    '---------------------------------
    ' CONFIGURACION
    '---------------------------------
    Private _CveProducto As String
    ''' <summary>
    ''' Set from the product combo index on each payment run. The value FONDO sends the rows to the
    ''' savings-fund bank dispatch instead of the selected-bank dispatch.
    ''' </summary>
    Private _Operacion As String
    '-------------------------
    ' Filtros de Catalogos 
    '-------------------------
    Private lcontinua As Boolean
    ''' <summary>
    ''' FiltroEmpresa is the selected company key. CveTipoNomina is the selected payroll type key,
    ''' refreshed whenever that combo changes. FiltroSucursales is rebuilt from the checked branches
    ''' each time the accept button runs.
    ''' </summary>
    Private FiltroEmpresa As String
    Private CveTipoNomina As String
    Private FiltroSucursales As String
    '--------------------------------
    ' Filtros Para Archivos
    '-------------------------------
    Private fileName As String
    ''' <summary>
    ''' Filter string handed to the save dialog. The dialog shows whatever filter is stored here.
    ''' </summary>
    Private FiltroFiles As String
    Private _PeriodoActual As String    ' PERIODO DE PAGO VIGENTE

    ''' <summary>
    ''' The selected index of cmbEstadoFin, cmbImpDispersar and cmbFrecuenciasPago is passed to the
    ''' data query as a plain number, not as text. Reordering the items of these combos therefore
    ''' changes which rows are fetched.
    ''' </summary>
    Friend WithEvents cmbEstadoFin As System.Windows.Forms.ComboBox
    Friend WithEvents txtClaveBanco As System.Windows.Forms.TextBox
    Friend WithEvents txtContrato As System.Windows.Forms.TextBox
    Friend WithEvents txtCtaCargo As System.Windows.Forms.TextBox
    Friend WithEvents txtProdVales As System.Windows.Forms.TextBox
    Friend WithEvents txtSucursalKit As System.Windows.Forms.TextBox
    Friend WithEvents txtSucursal As System.Windows.Forms.TextBox
    Friend WithEvents txtCliente As System.Windows.Forms.TextBox
    Friend WithEvents txtGestora As System.Windows.Forms.TextBox
    Friend WithEvents txtProdNomina As System.Windows.Forms.TextBox
    Friend WithEvents cmbImpDispersar As System.Windows.Forms.ComboBox
    Friend WithEvents txtPath As System.Windows.Forms.TextBox
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents sfdDestino As System.Windows.Forms.SaveFileDialog
    Friend WithEvents cmbProducto As System.Windows.Forms.ComboBox
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
    Friend WithEvents chklSucursales As System.Windows.Forms.CheckedListBox
    Friend WithEvents cmbOperacion As System.Windows.Forms.ComboBox
    Friend WithEvents cmbTipoNomina As System.Windows.Forms.ComboBox
    Friend WithEvents dtpFechaAplica As System.Windows.Forms.DateTimePicker
    Friend WithEvents txtConsecutivo As System.Windows.Forms.TextBox
    Friend WithEvents cmbBancos As System.Windows.Forms.ComboBox
    Friend WithEvents cmbFormaPago As System.Windows.Forms.ComboBox
    Friend WithEvents dtpDel As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpAl As System.Windows.Forms.DateTimePicker
    Friend WithEvents txtlote As System.Windows.Forms.TextBox
    Friend WithEvents cmbFrecuenciasPago As System.Windows.Forms.ComboBox
    Friend WithEvents cmbCategorias As System.Windows.Forms.ComboBox


    '----------------------------------------------------------------------
    Private Sub NL9I0010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The startup defaults below include cmbEstadoFin at index 2. HabilitaDesabilita runs
        ' before the catalogs load. lcontinua is set True only after SetCatalogosGenerales_ has
        ' finished binding every combo.
        Dim lCopyRigth As String = My.Application.Info.Copyright.ToString.Trim
        Dim Version As String = "21.06.29.1028"
        sbpMensaje.Text = Version.Trim
        cmbProducto.SelectedIndex = 0
        cmbOperacion.SelectedIndex = 0
        cmbFrecuenciasPago.SelectedIndex = 0
        cmbEstadoFin.SelectedIndex = 2
        cmbImpDispersar.SelectedIndex = 0
        cmbTipoNomina.Visible = True
        cmbCategorias.Visible = False
        HabilitaDesabilita()
        SetCatalogosGenerales_()
        lcontinua = True
    End Sub
    Private Sub NL9I0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Pressing Enter moves focus to the next control in tab order, the same as pressing Tab.
        If e.KeyCode = Keys.Enter Then ProcessTabKey(True)
    End Sub
    '--------------------------------------------------------------------------
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' The report and viewer are created only on the payment path, and only after a layout has
        ' been dispatched.
        Dim Visor As CR_VISOR
        Dim Rpt As LORVAVEX.NL9I0010_R
        Dim cCuenta As String
        Try
            btnAceptar.Enabled = False
            btnSalir.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            ' Joins every bank setup text box. The result is used only to test whether at least
            ' one of them has text; when all are blank, either operation stops with a warning.
            cCuenta = txtClaveBanco.Text.Trim + txtSucursal.Text.Trim + txtContrato.Text.Trim + txtCliente.Text.Trim + txtCtaCargo.Text.Trim + txtProdVales.Text.Trim + txtProdNomina.Text.Trim
            ' Built before the operation check so both the payment and enrollment paths use the
            ' same branch filter. armaCadenaSQL receives the checked list, the column name and the
            ' opening and closing delimiters.
            FiltroSucursales = armaCadenaSQL(chklSucursales, "kdx.cve111", "(", ")")
            ' Index 0 is the payment layout operation and index 1 is the enrollment operation. A
            ' combo has one selected index, so at most one of the two blocks runs.
            If cmbOperacion.SelectedIndex = 0 Then
                If Len(cCuenta.Trim) > 0 Then
                    If chklSucursales.CheckedItems.Count > 0 Then
                        ' Product index 0 gives the first key and any other index gives the
                        ' second. IIf evaluates both branches, which is harmless here because they
                        ' are constant strings.
                        _CveProducto = IIf(cmbProducto.SelectedIndex = 0, "0230", "0246")
                        ' Each product index from 0 to 4 maps to one operation name. If the index
                        ' is outside 0 to 4, _Operacion keeps the value from the previous run.
                        If cmbProducto.SelectedIndex = 0 Then _Operacion = "NOMINA"
                        If cmbProducto.SelectedIndex = 1 Then _Operacion = "VALES"
                        If cmbProducto.SelectedIndex = 2 Then _Operacion = "FINIQUITOS"
                        If cmbProducto.SelectedIndex = 3 Then _Operacion = "FONDO"
                        If cmbProducto.SelectedIndex = 4 Then _Operacion = "SPTI"

                        ' BUSCA EL PERIODO QUE CONTIENE LA FECHA MANDADA DEL PERIODO VIGENTE
                        AfectaFechaAplicacionPeriodo(FiltroEmpresa.Trim, CveTipoNomina.Trim, _PeriodoActual.Trim, dtpFechaAplica.Value)

                        ' Runs after the application date has been tied to the current period. The
                        ' query receives the payroll type, company and branch filter, the bank key
                        ' and the product and payment-form texts. It also receives the date range
                        ' and the three combo indexes as numbers.
                        dtDETALLESNOM = GetDatosToBancosGeneral(cmbTipoNomina.SelectedValue.ToString,
                                                                 FiltroEmpresa.Trim,
                                                                 FiltroSucursales.Trim,
                                                                 cmbBancos.SelectedValue,
                                                                 cmbProducto.Text.Trim,
                                                                 cmbFormaPago.Text.Trim,
                                                                 txtProdVales.Text.Trim,
                                                                 txtProdNomina.Text.Trim,
                                                                 cmbFrecuenciasPago.SelectedIndex,
                                                                 cmbCategorias.Text.Trim,
                                                                 dtpDel.Value,
                                                                 dtpAl.Value,
                                                                 cmbEstadoFin.SelectedIndex,
                                                                 cmbImpDispersar.SelectedIndex)
                        ' A Nothing result and an empty table are treated the same way: a warning
                        ' is shown and no file or report is produced.
                        If dtDETALLESNOM IsNot Nothing AndAlso dtDETALLESNOM.Rows.Count > 0 Then

                            ' One case skips the general dispatch and the report viewer. It
                            ' applies only to product index 4 together with cmbImpDispersar index
                            ' 5 and bank key 15, and all three must match. With product index 3
                            ' and the same bank, for example, the normal key-15 routine runs
                            ' instead.
                            If cmbProducto.SelectedIndex = 4 And cmbImpDispersar.SelectedIndex = 5 And cmbBancos.SelectedValue = "15" Then
                                LayOut_BanregioSOBRE(dtDETALLESNOM)
                            Else
                                Dim Row As DataRow
                                Row = dtDETALLESNOM.Rows(0)
                                ' The savings-fund bank key is read only from the first row, so
                                ' the code relies on every fetched row carrying the same BANCO_FA.
                                ' A table without that column throws here and ends in the Catch
                                ' message.
                                Dim BancoFondoAhorro As String = Microsoft.VisualBasic.Trim(Row.Item("BANCO_FA"))

                                ' Every routine below receives the same rows, output path, bank
                                ' setup fields, sequence number, application date, debit account
                                ' and payment form. A bank key that matches no Case writes
                                ' nothing, but the report is still shown afterward.
                                If _Operacion <> "FONDO" Then

                                    Select Case cmbBancos.SelectedValue
                                        Case "01"
                                            Layout_Banorte(dtDETALLESNOM, txtPath.Text.Trim, txtClaveBanco.Text.Trim, txtSucursal.Text.Trim, txtContrato.Text.Trim, txtCliente.Text.Trim, _
                                                           txtConsecutivo.Text.Trim, dtpFechaAplica.Value, txtCtaCargo.Text.Trim, cmbFormaPago.Text.Trim)

                                        Case "02"
                                            LayOut_BanamexTefB(dtDETALLESNOM, txtPath.Text.Trim, txtClaveBanco.Text.Trim, txtSucursal.Text.Trim, txtContrato.Text.Trim, txtCliente.Text.Trim, _
                                                               txtConsecutivo.Text.Trim, dtpFechaAplica.Value, txtCtaCargo.Text.Trim, cmbFormaPago.Text.Trim)

                                        Case "03"
                                            LayOut_BanamexTefC(dtDETALLESNOM, txtPath.Text.Trim, txtClaveBanco.Text.Trim, txtSucursal.Text.Trim, txtContrato.Text.Trim, txtCliente.Text.Trim, _
                                                               txtConsecutivo.Text.Trim, dtpFechaAplica.Value, txtCtaCargo.Text.Trim, cmbFormaPago.Text.Trim)

                                        Case "04"
                                            LayOut_BanamexTefD(dtDETALLESNOM, txtPath.Text.Trim, txtClaveBanco.Text.Trim, txtSucursal.Text.Trim, txtContrato.Text.Trim, txtCliente.Text.Trim, _
                                                               txtConsecutivo.Text.Trim, dtpFechaAplica.Value, txtCtaCargo.Text.Trim, cmbFormaPago.Text.Trim)

                                        Case "04A"
                                            LayOut_BanamexTefD_Altalix(dtDETALLESNOM, txtPath.Text.Trim, txtClaveBanco.Text.Trim, txtSucursal.Text.Trim, txtContrato.Text.Trim, txtCliente.Text.Trim, _
                                                               txtConsecutivo.Text.Trim, dtpFechaAplica.Value, txtCtaCargo.Text.Trim, cmbFormaPago.Text.Trim)

                                        Case "04B"
                                            LayOut_BanamexTefD_Dalmemex(dtDETALLESNOM, txtPath.Text.Trim, txtClaveBanco.Text.Trim, txtSucursal.Text.Trim, txtContrato.Text.Trim, txtCliente.Text.Trim, _
                                                               txtConsecutivo.Text.Trim, dtpFechaAplica.Value, txtCtaCargo.Text.Trim, cmbFormaPago.Text.Trim)

                                        Case "04C"
                                            LayOut_BanamexTefD_Promotora(dtDETALLESNOM, txtPath.Text.Trim, txtClaveBanco.Text.Trim, txtSucursal.Text.Trim, txtContrato.Text.Trim, txtCliente.Text.Trim, _
                                                               txtConsecutivo.Text.Trim, dtpFechaAplica.Value, txtCtaCargo.Text.Trim, cmbFormaPago.Text.Trim)

                                        Case "05"
                                            LayOut_Santander(dtDETALLESNOM, txtPath.Text.Trim, txtClaveBanco.Text.Trim, txtSucursal.Text.Trim, txtContrato.Text.Trim, txtCliente.Text.Trim, _
                                                               txtConsecutivo.Text.Trim, dtpFechaAplica.Value, txtCtaCargo.Text.Trim, cmbFormaPago.Text.Trim)
                                        Case "06"
                                            LayOut_Bancomer(dtDETALLESNOM, txtPath.Text.Trim, txtClaveBanco.Text.Trim, txtSucursal.Text.Trim, txtContrato.Text.Trim, txtCliente.Text.Trim, _
                                                             txtConsecutivo.Text.Trim, dtpFechaAplica.Value, txtCtaCargo.Text.Trim, cmbFormaPago.Text.Trim)
                                        Case "07"
                                            LayOut_Bancomer_I(dtDETALLESNOM, txtPath.Text.Trim, txtClaveBanco.Text.Trim, txtSucursal.Text.Trim, txtContrato.Text.Trim, txtCliente.Text.Trim, _
                                                             txtConsecutivo.Text.Trim, dtpFechaAplica.Value, txtCtaCargo.Text.Trim, cmbFormaPago.Text.Trim)
                                        Case "08"
                                            LayOut_Bancomer_II(dtDETALLESNOM, txtPath.Text.Trim, txtClaveBanco.Text.Trim, txtSucursal.Text.Trim, txtContrato.Text.Trim, txtCliente.Text.Trim, _
                                                              txtConsecutivo.Text.Trim, dtpFechaAplica.Value, txtCtaCargo.Text.Trim, cmbFormaPago.Text.Trim)

                                        Case "09"
                                            LayOut_Bancomer_III(dtDETALLESNOM, txtPath.Text.Trim, txtClaveBanco.Text.Trim, txtSucursal.Text.Trim, txtContrato.Text.Trim, txtCliente.Text.Trim, _
                                                               txtConsecutivo.Text.Trim, dtpFechaAplica.Value, txtCtaCargo.Text.Trim, cmbFormaPago.Text.Trim)
                                        Case "10"
                                            LayOut_Scotiabank(dtDETALLESNOM, txtPath.Text.Trim, txtClaveBanco.Text.Trim, txtSucursal.Text.Trim, txtContrato.Text.Trim, txtCliente.Text.Trim, _
                                                              txtConsecutivo.Text.Trim, dtpFechaAplica.Value, txtCtaCargo.Text.Trim, cmbFormaPago.Text.Trim)

                                        ' Keys 11, 12, 15 and 22 also receive the product text, so
                                        ' their routines can vary the output by product.
                                        Case "11"
                                            LayOut_Bancomer_Net_Cash(dtDETALLESNOM, txtPath.Text.Trim, txtClaveBanco.Text.Trim, txtSucursal.Text.Trim, txtContrato.Text.Trim, txtCliente.Text.Trim, _
                                                              txtConsecutivo.Text.Trim, dtpFechaAplica.Value, txtCtaCargo.Text.Trim, cmbFormaPago.Text.Trim, cmbProducto.Text.Trim)
                                        Case "12"
                                            LayOut_Bancomer_Net_Cash_232POS(dtDETALLESNOM, txtPath.Text.Trim, txtClaveBanco.Text.Trim, txtSucursal.Text.Trim, txtContrato.Text.Trim, txtCliente.Text.Trim, _
                                                              txtConsecutivo.Text.Trim, dtpFechaAplica.Value, txtCtaCargo.Text.Trim, cmbFormaPago.Text.Trim, cmbProducto.Text.Trim)
                                        Case "13"
                                            Layout_Hsbc(dtDETALLESNOM, txtPath.Text.Trim, txtClaveBanco.Text.Trim, txtSucursal.Text.Trim, txtContrato.Text.Trim, txtCliente.Text.Trim,
                                                        txtConsecutivo.Text.Trim, dtpFechaAplica.Value, txtCtaCargo.Text.Trim, cmbFormaPago.Text.Trim)

                                        ' Key 14 calls the same routine as key 04, so both keys
                                        ' produce the same layout format.
                                        Case "14"
                                            LayOut_BanamexTefD(dtDETALLESNOM, txtPath.Text.Trim, txtClaveBanco.Text.Trim, txtSucursal.Text.Trim, txtContrato.Text.Trim, txtCliente.Text.Trim,
                                                        txtConsecutivo.Text.Trim, dtpFechaAplica.Value, txtCtaCargo.Text.Trim, cmbFormaPago.Text.Trim)

                                        Case "15" ' Layout Banregio
                                            LayOut_Banregio(dtDETALLESNOM, txtPath.Text.Trim, txtClaveBanco.Text.Trim, txtSucursal.Text.Trim, txtContrato.Text.Trim, txtCliente.Text.Trim,
                                                           txtConsecutivo.Text.Trim, dtpFechaAplica.Value, txtCtaCargo.Text.Trim, cmbFormaPago.Text.Trim, cmbProducto.Text.Trim)

                                        Case "22" ' Layout Excel
                                            LayOut_BanregioExcel(dtDETALLESNOM, txtPath.Text.Trim, txtClaveBanco.Text.Trim, txtSucursal.Text.Trim, txtContrato.Text.Trim, txtCliente.Text.Trim,
                                                                 txtConsecutivo.Text.Trim, dtpFechaAplica.Value, txtCtaCargo.Text.Trim, cmbFormaPago.Text.Trim, cmbProducto.Text.Trim)
                                    End Select
                                End If

                                ' For the fund operation, the bank comes from the data row and not
                                ' from the bank combo. Only key 01 has a routine. Any key not
                                ' listed among the Cases shows the warning, and the report still
                                ' opens afterward.
                                If _Operacion = "FONDO" Then

                                    Select Case BancoFondoAhorro.Trim
                                        Case "01"
                                            Layout_FA_Banorte(dtDETALLESNOM, txtPath.Text.Trim, txtClaveBanco.Text.Trim, txtSucursal.Text.Trim, txtContrato.Text.Trim, txtCliente.Text.Trim,
                                                           txtConsecutivo.Text.Trim, dtpFechaAplica.Value, txtCtaCargo.Text.Trim, cmbFormaPago.Text.Trim)
                                        Case "02"

                                        Case "03"

                                        Case "04"
                                        Case "04A"
                                        Case "04B"
                                        Case "04C"
                                        Case "05"

                                        Case "06"

                                        Case "07"

                                        Case "08"

                                        Case "09"

                                        Case "10"

                                        Case "11"

                                        Case "12"

                                        Case Else
                                            MessageBox.Show("No hay Banco para Fondo de Ahorro asignado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    End Select
                                End If

                                ' The report opens after the layout for every branch of the Else
                                ' above, including when no routine matched. ReporteLogon must run
                                ' before the report becomes the viewer source.
                                Rpt = New NL9I0010_R
                                Visor = New CR_VISOR
                                Visor.ReporteLogon(Rpt)
                                ' The cursor is reset before the modal viewer opens; otherwise the
                                ' wait cursor would stay up while the user reads the report.
                                Cursor.Current = Cursors.Default
                                Visor.crvVisor.ReportSource = Rpt
                                Visor.ShowDialog()
                            End If
                        Else
                            MessageBox.Show("No hay informacion a dispersar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End If
                    Else
                        MessageBox.Show("Debe seleccionar Sucursal", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                Else
                    MessageBox.Show("No existen datos del banco", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
            '-------------------------------------------
            ' ALTAS DE BANCO OPERADORA - 20071028
            '-------------------------------------------
            If cmbOperacion.SelectedIndex = 1 Then
                ' The enrollment path applies the same two guards as the payment path: some bank
                ' setup text must be present and at least one branch must be checked.
                If Len(cCuenta.Trim) > 0 Then
                    If chklSucursales.CheckedItems.Count > 0 Then
                        ' PreparaTrab runs before the enrollment rows are fetched. The fetch uses
                        ' the company and branch filters, the bank key, the date range and the
                        ' product fields, but not the payroll type.
                        PreparaTrab()
                        dtAFILIACION = GetDatosAltasGeneral(FiltroEmpresa.Trim, FiltroSucursales.Trim, cmbBancos.SelectedValue, dtpDel.Value, dtpAl.Value, cmbProducto.Text.Trim, txtProdVales.Text.Trim, txtProdNomina.Text.Trim)
                        ' Checks the Rows collection and its count, but not the table itself. A
                        ' Nothing result from GetDatosAltasGeneral throws here and reaches the
                        ' Catch.
                        If dtAFILIACION.Rows IsNot Nothing AndAlso dtAFILIACION.Rows.Count > 0 Then
                            ' Only keys 01 and 11 have an enrollment routine. The listed keys 02
                            ' to 10 do nothing, and any other key also falls through without a
                            ' message.
                            Select Case cmbBancos.SelectedValue

                                Case "01"
                                    LayOut_Altas_Banorte(dtAFILIACION, txtPath.Text.Trim, txtClaveBanco.Text.Trim, txtSucursal.Text.Trim, txtContrato.Text.Trim, txtCliente.Text.Trim, _
                                                   txtConsecutivo.Text.Trim, dtpFechaAplica.Value, txtGestora.Text.Trim, txtlote.Text.Trim, cmbProducto.Text.Trim, txtProdVales.Text.Trim, txtProdNomina.Text.Trim, txtSucursalKit.Text.Trim)
                                Case "02", "03", "04", "04A", "04B", "04C", "05", "06", "07", "08", "09", "10"

                                Case "11"
                                    LayOut_Altas_Bancomer_Net_Cash(dtAFILIACION, txtPath.Text.Trim, txtClaveBanco.Text.Trim, txtSucursal.Text.Trim, txtContrato.Text.Trim, txtCliente.Text.Trim, _
                                                  txtConsecutivo.Text.Trim, dtpFechaAplica.Value, txtGestora.Text.Trim, txtlote.Text.Trim, cmbProducto.Text.Trim, txtProdVales.Text.Trim, txtProdNomina.Text.Trim, txtSucursalKit.Text.Trim)


                            End Select
                        Else
                            MessageBox.Show("No hay informacion para afiliacion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End If
                    Else
                        MessageBox.Show("Debe seleccionar Sucursal", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                Else
                    MessageBox.Show("No existen datos del banco", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        Catch ex As Exception
            ' Any error from the queries or the layout routines is shown with the method name as a
            ' prefix, and the click ends there.
            MessageBox.Show("btnAceptar_Click : " + ex.Message)
        Finally
            ' Runs on every exit, including errors and early warnings, so the buttons never stay
            ' disabled. The cursor is not restored here.
            btnAceptar.Enabled = True
            btnSalir.Enabled = True
        End Try
    End Sub
    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Disposing the form closes it.
        Dispose(True)
    End Sub
    '-----------------------------------------------------------------------------
    ' Abre el Explorador para seleccionar el archivo que contiene el layout
    '-----------------------------------------------------------------------------
    Private Sub btnExaminar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExaminar.Click
        ' The dialog starts in the user's documents folder, suggests the last chosen name and uses
        ' the filter stored in FiltroFiles.
        sfdDestino.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        sfdDestino.FileName = fileName.Trim
        sfdDestino.Filter = FiltroFiles
        sfdDestino.FilterIndex = 1
        sfdDestino.RestoreDirectory = True
        ' On Cancel, fileName keeps its previous value. The path box is refreshed in either case,
        ' so it always shows the stored name.
        If sfdDestino.ShowDialog = DialogResult.OK Then fileName = sfdDestino.FileName
        txtPath.Text = fileName.Trim
    End Sub
    Private Sub SetCatalogosGenerales_()
        ' Companies are limited to those available to the logged-in user. With no rows, the form
        ' is disabled and no other catalog is loaded, so the bank, branch and payroll lists stay
        ' empty.
        dtCOMPANIAS = GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If dtCOMPANIAS IsNot Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            ' Controls are enabled before the dependent catalogs load.
            HabilitaDesa(True)

            ' CARGA FORMAS DE PAGO
            dtFORMAPAGO = GetCatFormaPagos()
            ' The payment form text is both shown and stored, and the accept button reads the
            ' displayed text rather than a separate value.
            cmbFormaPago.DataSource = dtFORMAPAGO
            cmbFormaPago.DisplayMember = "forma"
            cmbFormaPago.ValueMember = "forma"
            cmbFormaPago.SelectedIndex = 0

            FiltraPorEmpresa()
            MuestraPropiedades()
        Else
            ' No companies for this user leaves the form disabled.
            HabilitaDesa(False)
        End If
    End Sub
    '----------------------------------------------
    ' Filtra Tipos de Nomina por Empresa
    '----------------------------------------------
    Private Sub FiltraPorEmpresa()
        ' Also called directly during load, while lcontinua is still False. It must therefore set
        ' every dependent filter itself instead of relying on the change handlers.
        FiltroEmpresa = cmbEmpresa.SelectedValue
        dtBANCOS = GetCatBancosEmpresa(FiltroEmpresa)

        ' ALIMENTO A LA LISTA DE BANCOS
        cmbBancos.DataSource = dtBANCOS
        cmbBancos.DisplayMember = "nombre"
        cmbBancos.ValueMember = "CLAVE"
        cmbBancos.SelectedIndex = 0
        ' A company with exactly one bank locks the combo on that bank; two or more leave it open.
        ' An empty table would make SelectedIndex 0 throw.
        cmbBancos.Enabled = IIf(dtBANCOS.Rows.Count = 1, False, True)

        '----------------------------------------------
        ' Carga las Sucursales con Filtros de Compañia
        '----------------------------------------------
        dtSUCURSALES = GetCatalogoSucursalesPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        ' The branch list is rebound for each company. The accept button reads its checked items
        ' to build the branch filter.
        chklSucursales.DataSource = dtSUCURSALES
        chklSucursales.DisplayMember = "nombre_sucursal"
        chklSucursales.ValueMember = "CLAVE_SUCURSAL"
        ' -----------------------------------------------------------------------------
        dtTIPONOMINA = GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        cmbTipoNomina.DataSource = dtTIPONOMINA
        cmbTipoNomina.DisplayMember = "descripcion"
        cmbTipoNomina.ValueMember = "CLAVE_NOMINA"
        cmbTipoNomina.SelectedIndex = 0
        ' Set explicitly because the payroll type change handler is skipped during load.
        ' MuestraPeriodo then works with this key.
        CveTipoNomina = cmbTipoNomina.SelectedValue
        MuestraPeriodo()
    End Sub
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Only user changes made after load reload the dependent catalogs; the guard blocks the
        ' repeated events raised while binding.
        If lcontinua Then FiltraPorEmpresa()
    End Sub
    Private Sub cmbTipoNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoNomina.SelectedIndexChanged
        ' Stores the new payroll type key and refreshes the period shown. Like the other handlers,
        ' it waits until load has finished.
        If lcontinua = True Then
            ' ACTUALIZA EL TIPO DE NOMINA SELECCIONADO
            CveTipoNomina = cmbTipoNomina.SelectedValue
            MuestraPeriodo()
        End If
    End Sub
    Private Sub cmbBancos_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbBancos.SelectedIndexChanged
        ' A bank change refreshes the bank properties only after load; during load
        ' MuestraPropiedades is called once, directly, after the company filter has been applied.
        If lcontinua = True Then MuestraPropiedades()
    End Sub


End Class
End Namespace
