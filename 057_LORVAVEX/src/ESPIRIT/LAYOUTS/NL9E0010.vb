' Builds a fixed-width text file from payroll or voucher data and then shows a report over the
' same data. On Load the form embeds a prefilter control. On Accept the form copies the product
' choice and prefilter keys into the private fields, calls LayOut_ to write the file, then passes
' the same fields and the prefilter formula to the report. The date pickers matter only when the
' third product entry is chosen.
Option Explicit On
Imports System.io
Imports System.text
Imports System.Data.SqlClient

Namespace ESPIRIT.LAYOUTS
Public Class NL9E0010

    ''' <summary>
    ''' Created in Load. Supplies list validation, the selection formula, and the company and
    ''' payroll-type keys read in btnAceptar_Click.
    ''' </summary>
    Private mPREFILTRO As CTRL_PREFILTROEMP_TN
    ''' <summary>
    ''' These four fields are filled in btnAceptar_Click just before LayOut_ runs, and LayOut_ reads
    ''' them, so that assignment has to come first.
    ''' </summary>
    Private _CveProducto As String
    Private _CveEmpresa As String
    Private _CveTipoNomina As String
    Private _Operacion As String

    Private Sub NL9E0010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mPREFILTRO = New CTRL_PREFILTROEMP_TN()
        pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()
        ' These field strings must match the Replace calls in LayOut_ exactly; otherwise the
        ' rewritten filter keeps names the DataTable lacks, and Select throws.
        mPREFILTRO.campoCia = "{sp_LAY_BancomerDep_;1.CLAVE_COMPANIA}"
        mPREFILTRO.campoSuc = "{sp_LAY_BancomerDep_;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = ""
        ' Setting index 0 raises SelectedIndexChanged, which starts the form with the date pickers
        ' disabled.
        cmbProducto.SelectedIndex = 0
    End Sub

    Private Sub NL9E0010_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            ' Makes Enter move focus forward the way Tab does.
            Me.ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            ' If validation fails nothing runs, but Finally still re-enables both buttons.
            If mPREFILTRO.validaListas() = True Then

                btnAceptar.Enabled = False
                btnSalir.Enabled = False

                Cursor.Current = Cursors.WaitCursor

                'seleccion de parametros-------------------------------------
                _CveProducto = CStr(IIf(cmbProducto.SelectedIndex = 0, "0230", "0246"))
                ' Index 0 gives "0230"/"NOMINA". Every other index, including 2 (the one that
                ' enables the dates), gives "0246"/"VALES".
                _Operacion = CStr(IIf(cmbProducto.SelectedIndex = 0, "NOMINA", "VALES"))
                _CveEmpresa = mPREFILTRO.campoCveEmpresa.Trim
                _CveTipoNomina = mPREFILTRO.campoCveTipoNomina.Trim
                ' The file is written before the report is built. Errors inside LayOut_'s own Try
                ' are shown there, and the report still opens. The StreamWriter is opened before
                ' that Try, though, so a bad path lands in this handler's Catch and no report is
                ' shown.
                LayOut_()

                Dim rptDocument As New NL9E0010_R
                Dim ventanaReporte As New CR_VISOR
                ventanaReporte.ReporteLogon(rptDocument)

                ' The report gets the formula in its original field syntax; LayOut_ rewrites only
                ' its own copy.
                rptDocument.RecordSelectionFormula = mPREFILTRO.Filtro

                rptDocument.SetParameterValue("@CVEPRODUCTO", _CveProducto.Trim)
                rptDocument.SetParameterValue("@CVEEMPRESA", _CveEmpresa.Trim)
                rptDocument.SetParameterValue("@CVETIPONOMINA", _CveTipoNomina.Trim)
                rptDocument.SetParameterValue("@OPERACION", _Operacion.Trim)

                ' ORIGEN receives the raw combo index, not a product code.
                rptDocument.SetParameterValue("@ORIGEN", cmbProducto.SelectedIndex)
                rptDocument.SetParameterValue("@FECHAI", dtpDel.Value)
                rptDocument.SetParameterValue("@FECHAF", dtpAl.Value)

                Cursor.Current = Cursors.Default

                'visualizamos el reporte
                ventanaReporte.crvVisor.ReportSource = rptDocument
                ventanaReporte.ShowDialog()

            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            btnAceptar.Enabled = True
            btnSalir.Enabled = True
        End Try
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Disposing the form closes it.
        Me.Dispose(True)
    End Sub

    Private Sub btnExaminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExaminar.Click
        sfdDestino.FileName = "bancomer.txt"
        sfdDestino.Filter = "txt Files (*.txt)|*.txt"
        sfdDestino.FilterIndex = 1
        sfdDestino.RestoreDirectory = True
        If sfdDestino.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtPath.Text = sfdDestino.FileName
        Else
            ' On cancel, any path the user typed is replaced by this fixed default.
            txtPath.Text = "c:\bancomer.txt"
        End If
    End Sub

    ''' <summary>
    ''' One handler serves four controls and tells them apart by reference comparison of sender.
    ''' </summary>
    Private Sub pnlPrefiltro_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.GotFocus, btnExaminar.GotFocus, pnlPrefiltro.GotFocus, txtPath.GotFocus
        If sender Is pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las Opciones del Prefiltro"
        ElseIf sender Is txtPath Then
            sbpMensaje.Text = "Capture la ruta donde se guardara el archivo"
        ElseIf sender Is btnExaminar Then
            sbpMensaje.Text = "Seleccione la ruta donde se guardara el archivo"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If
    End Sub

    Private Sub LayOut_()

        ' Opened outside the Try, so a failure here reaches the caller. From this point until
        ' Close, the file stays open.
        Dim series As New StreamWriter(Me.txtPath.Text)
        Dim dtTable As DataTable
        Dim dtrRow As DataRow
        Dim loteGral As Integer
        Dim filtro As String = ""

        Dim qSubProducto As String

        Dim Espacios As String = "                                                  "
        Dim lote, vbeneficiario, vpatafi, vmatafi, vnombre As String
        Dim vimporte As Double
        Dim Linea As String
        Dim loteimporte As String
        loteGral = 0

        Try

            'obtenemos los datos para el layout
            dtTable = CLS_LAYOUTS.GetDataBancomerDep_(Me._CveProducto.Trim, Me._CveEmpresa.Trim, Me._CveTipoNomina.Trim, Me._Operacion.Trim, Me.cmbProducto.SelectedIndex, Me.dtpDel.Value, Me.dtpAl.Value)

            'filtramos por el prefiltro
            filtro = mPREFILTRO.Filtro
            ' Turns the report-style field references and square brackets into column names and
            ' parentheses, so DataTable.Select can parse the formula.
            filtro = filtro.Replace("{sp_LAY_BancomerDep_;1.CLAVE_COMPANIA}", "CLAVE_COMPANIA")
            filtro = filtro.Replace("{sp_LAY_BancomerDep_;1.CLAVE_SUCURSAL}", "CLAVE_SUCURSAL")
            filtro = filtro.Replace("[", "(")
            filtro = filtro.Replace("]", ")")

            If Not dtTable.Rows Is Nothing Then

                ' An empty filter string selects every row. Each selected row produces one detail
                ' line, and loteGral numbers those lines from 1.
                For Each dtrRow In dtTable.Select(filtro)

                    loteGral = loteGral + 1

                    'linea del detalle-----------------------------------------------------------------------------------------
                    lote = CLS_LAYOUTS.InsertaCerosEnNumero(loteGral, 9, 0)
                    ' A null card number becomes empty. Appending 50 spaces and taking Mid(…,1,20)
                    ' pads or truncates to exactly 20 characters, e.g. "1234" becomes "1234"
                    ' followed by 16 spaces.
                    vbeneficiario = If(Not (IsDBNull(dtrRow.Item("NUMERO_TARJETA"))), dtrRow.Item("NUMERO_TARJETA").trim, "")
                    vbeneficiario = vbeneficiario & Espacios
                    vbeneficiario = Mid(vbeneficiario, 1, 20)
                    ' A null total counts as 0. For example, 1523.5 becomes 152350 before it goes
                    ' to InsertaCerosEnNumero.
                    vimporte = CDbl(IIf(Not IsDBNull(dtrRow.Item("total")), dtrRow.Item("total"), 0.0))
                    vimporte = vimporte * 100 'convertir a centavos
                    loteimporte = CLS_LAYOUTS.InsertaCerosEnNumero(vimporte, 15, 0)
                    vpatafi = If(Not IsDBNull(dtrRow.Item("NOMBRE_EMP")), dtrRow.Item("NOMBRE_EMP").trim, "")
                    ' Only the uppercase Ñ is replaced.
                    vpatafi = vpatafi.Replace("Ñ", "N")
                    vmatafi = If(Not IsDBNull(dtrRow.Item("PATERNO_EMP")), dtrRow.Item("PATERNO_EMP").trim, "")
                    vmatafi = vmatafi.Replace("Ñ", "N")
                    vnombre = If(Not IsDBNull(dtrRow.Item("MATERNO_EMP")), dtrRow.Item("MATERNO_EMP").trim, "")
                    vnombre = vnombre.Replace("Ñ", "N")
                    ' Joins NOMBRE_EMP, PATERNO_EMP and MATERNO_EMP with single spaces, so empty
                    ' parts leave doubled spaces, then pads or truncates to 40 characters.
                    vnombre = vpatafi & " " & vmatafi & " " & vnombre
                    vnombre = vnombre & Espacios
                    vnombre = Mid(vnombre, 1, 40)
                    qSubProducto = If(Not IsDBNull(dtrRow.Item("SUBPRODUCTO")), dtrRow.Item("SUBPRODUCTO").trim, "")
                    ' Only an exact "0230" maps to "99"; any other value, a missing one included,
                    ' maps to "97".
                    If (qSubProducto.Trim = "0230") Then
                        qSubProducto = "99"
                    Else
                        qSubProducto = "97"
                    End If
                    ' Line order: sequence number, 16 spaces, two-character subproduct code,
                    ' 20-character beneficiary, amount, 40-character name, then the constant
                    ' "001001".
                    Linea = lote & "                " & qSubProducto.Trim & vbeneficiario & loteimporte & vnombre & "001001"

                    series.WriteLine(Linea)
                Next
            End If

            'finalizamos y cerramos el archivo
            series.Close()
            MessageBox.Show("El archivo se ha generado exitosamente.")

            'ejecutamos el archivo
            Process.Start(txtPath.Text)

        Catch ex As Exception
            ' Closing here releases the file handle even when a row fails part-way; lines already
            ' written stay in the file.
            series.Close()
            MessageBox.Show("LayOut_ :" & ex.Message)
        End Try

    End Sub

    Private Sub cmbProducto_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbProducto.SelectedIndexChanged
        ' Only index 2 enables the date range; every other index disables it.
        If cmbProducto.SelectedIndex = 2 Then
            Label3.Enabled = True
            Label5.Enabled = True
            dtpDel.Enabled = True
            dtpAl.Enabled = True
        Else
            Label3.Enabled = False
            Label5.Enabled = False
            dtpDel.Enabled = False
            dtpAl.Enabled = False
        End If
    End Sub

End Class
End Namespace
