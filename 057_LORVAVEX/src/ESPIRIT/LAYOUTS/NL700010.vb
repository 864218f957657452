' Builds a fixed-width payroll payment text file and then shows a report for the same selection of
' employees. Load fills the payroll-type list and hosts a prefilter control whose filter string
' drives both the file rows and the report's record selection. On accept, LayOut_ reads the data
' for the chosen payroll type and writes a header, one detail line per selected row, and a trailer
' with the count and total. The report viewer opens only after LayOut_ returns without rethrowing.
Imports LORVAVEX.LOGON
Imports System.IO
Namespace ESPIRIT.LAYOUTS
Public Class NL700010
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Created in Load and read by btnAceptar_Click and LayOut_, so both handlers depend on Load
    ''' having run first.
    ''' </summary>
    Private mPREFILTRO As CTRL_PREFILTRO


#Region " Código generado por el Diseñador de Windows Forms "


#End Region

#Region "Form"
    Private Sub NL700010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNomina
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        ' Selecting index 0 throws if the payroll-type catalog comes back empty.
        cmbNomina.SelectedIndex = 0
        mPREFILTRO = New CTRL_PREFILTRO
        Me.pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()
        ' Department selection is disabled and campoDepto is left empty, so the filter can
        ' restrict only company and branch.
        mPREFILTRO.Label3.Enabled = False
        mPREFILTRO.chklDeptos.Enabled = False
        mPREFILTRO.btnSeleccion2.Enabled = False

        ' These field references must match the strings LayOut_ replaces; otherwise the filter
        ' keeps report syntax and DataTable.Select fails.
        mPREFILTRO.campoCia = "{sp_LAY_SantanderPrepago_;1.CLAVE_COMPANIA}"
        mPREFILTRO.campoSuc = "{sp_LAY_SantanderPrepago_;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = ""

        dtpFechaAplicacion.Value = Date.Now

    End Sub
    Private Sub NL700010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If
    End Sub
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            If mPREFILTRO.validaListas Then
                btnAceptar.Enabled = False
                btnSalir.Enabled = False
                Cursor.Current = Cursors.WaitCursor
                ' The file is written before the report is built; if LayOut_ rethrows, the catch
                ' below shows the message and no report is shown.
                LayOut_()
                Dim myReport As New NL700010_R
                Dim f As New CR_VISOR
                f.ReporteLogon(myReport)
                ' The report receives the untranslated prefilter formula, while LayOut_ uses a
                ' translated copy of the same selection.
                myReport.RecordSelectionFormula = mPREFILTRO.Filtro
                myReport.SetParameterValue("@TIPONOMINA", cmbNomina.SelectedValue)
                Cursor.Current = Cursors.Default
                f.crvVisor.ReportSource = myReport
                f.ShowDialog()
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            ' Runs on success, failure or validation rejection, so the buttons are never left
            ' disabled.
            btnAceptar.Enabled = True
            btnSalir.Enabled = True
        End Try
    End Sub
    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Dispose(True)
    End Sub
    Private Sub btnExaminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExaminar.Click
        sfdDestino.FileName = "PAGNOM00.txt"
        sfdDestino.Filter = "txt Files (*.txt)|*.txt"
        sfdDestino.FilterIndex = 1
        sfdDestino.RestoreDirectory = True
        If sfdDestino.ShowDialog() = DialogResult.OK Then
            txtPath.Text = sfdDestino.FileName
        Else
            ' Cancelling the dialog replaces any path already typed with the default one.
            txtPath.Text = "C:\PAGNOM00.txt"
        End If
    End Sub
    ''' <summary>
    ''' One handler serves four controls and shows a status-bar hint chosen by which control took
    ''' focus.
    ''' </summary>
    Private Sub pnlPrefiltro_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlPrefiltro.GotFocus, btnAceptar.GotFocus, btnExaminar.GotFocus, txtPath.GotFocus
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
#End Region

#Region "Procedimientos"
    Private Sub LayOut_()
        ' Opened before the Try, so an invalid path throws straight to btnAceptar_Click; an
        ' existing file is overwritten.
        Dim sw As New StreamWriter(txtPath.Text)
        Dim dtConsulta As DataTable
        Dim drDatos As DataRow
        Dim nombre As String
        Dim paterno As String
        Dim materno As String
        Dim cuenta As String
        Dim Monto As String
        Dim strrenglon As String
        Dim strTrabajador As String
        Dim strRenglon1 As String
        Dim strRenglon2 As String

        Dim Importe As Double
        Dim Contador As Integer
        Dim Total As Double
        Dim TotalReg As Integer
        Dim Filtro As String = ""
        Dim Renglon1 As String = ""
        Dim Renglon2 As String = ""
        Dim Renglon3 As String = ""
        Dim escrito As Boolean = False

        Try
            dtConsulta = CLS_LAYOUTS.GetDataSantanderPrepago_(cmbNomina.SelectedValue)

            Filtro = mPREFILTRO.Filtro
            ' Turns report field references into column names and brackets into parentheses, so a
            ' fragment like "{sp_LAY_SantanderPrepago_;1.CLAVE_SUCURSAL} in [3]" becomes
            ' "CLAVE_SUCURSAL in (3)" for DataTable.Select.
            Filtro = Filtro.Replace("{sp_LAY_SantanderPrepago_;1.CLAVE_COMPANIA}", "CLAVE_COMPANIA")
            Filtro = Filtro.Replace("{sp_LAY_SantanderPrepago_;1.CLAVE_SUCURSAL}", "CLAVE_SUCURSAL")
            Filtro = Filtro.Replace("[", "(")
            Filtro = Filtro.Replace("]", ")")

            ' A first pass over the rows is needed because the trailer's count and total are known
            ' only after all rows are read; TotalReg starts at 1 for the header line.
            Contador = 0
            TotalReg = 1
            Total = 0
            If dtConsulta.Rows IsNot Nothing Then
                For Each drDatos In dtConsulta.Select(Filtro)
                    ' A null total adds 0 but the row is still counted.
                    Total += IIf(IsDBNull(drDatos.Item("total")) = False, drDatos.Item("total"), 0.0)
                    Contador += 1
                Next
            End If

            'escribimos cada renglon
            'HEADER
            Renglon1 = "1"
            ' The header fields add up to 1+5+1+8+16+8 = 39 characters; the trailing spaces and
            ' Mid keep the line at exactly that width.
            Renglon1 = Renglon1 + CLS_LAYOUTxp.InsertaCaracterEnCadena(TotalReg.ToString(), 5, 0, "0")
            Renglon1 = Renglon1 + "E"
            Renglon1 = Renglon1 + Format(dtpFechaAplicacion.Value, "MMddyyyy")
            Renglon1 = Renglon1 + CLS_LAYOUTxp.InsertaCaracterEnCadena(txtCtaCargo.Text.Trim(), 16, 1, " ")
            Renglon1 = Renglon1 + Format(dtpFechaAplicacion.Value, "MMddyyyy")
            Renglon1 = Renglon1 + "                                           "
            Renglon1 = Mid(Renglon1, 1, 39)
            sw.WriteLine(Renglon1)

            'Traemos los empleados
            If dtConsulta.Rows IsNot Nothing Then
                ' Repeating the same Select yields the same rows as the first pass, so the detail
                ' lines match Contador.
                For Each drDatos In dtConsulta.Select(Filtro)
                    ' Incremented before writing, so the first detail line gets sequence 2.
                    TotalReg += 1

                    strTrabajador = If(IsDBNull(drDatos.Item("CLAVE_TRABAJADOR")) = False, drDatos.Item("CLAVE_TRABAJADOR").trim(), "")
                    strTrabajador = CLS_LAYOUTxp.InsertaCaracterEnCadena(strTrabajador.Trim(), 7, 1, " ")

                    nombre = If(IsDBNull(drDatos.Item("nombre")) = False, drDatos.Item("nombre").trim(), "")
                    nombre = CLS_LAYOUTxp.InsertaCaracterEnCadena(nombre.Trim(), 30, 1, " ")
                    ' Replacing Ñ after padding swaps one character for one, leaving the field
                    ' width unchanged.
                    nombre = nombre.Replace("Ñ", "N")

                    paterno = If(IsDBNull(drDatos.Item("paterno")) = False, drDatos.Item("paterno").trim(), "")
                    paterno = CLS_LAYOUTxp.InsertaCaracterEnCadena(paterno.Trim(), 30, 1, " ")
                    paterno = paterno.Replace("Ñ", "N")

                    materno = If(IsDBNull(drDatos.Item("materno")) = False, drDatos.Item("materno").trim(), "")
                    materno = CLS_LAYOUTxp.InsertaCaracterEnCadena(materno.Trim(), 20, 1, " ")
                    materno = materno.Replace("Ñ", "N")

                    cuenta = If(IsDBNull(drDatos.Item("cuenta")) = False, drDatos.Item("cuenta").trim(), "")
                    cuenta = CLS_LAYOUTxp.InsertaCaracterEnCadena(cuenta.Trim(), 16, 1, " ")

                    Importe = IIf(IsDBNull(drDatos.Item("total")) = False, drDatos.Item("total"), 0.0)
                    ' The amount is written in cents: 1234.56 becomes 123456, then zero-filled to
                    ' 18 digits.
                    Importe = Importe * 100
                    Monto = CLS_LAYOUTS.InsertaCerosEnNumero(Importe, 18, 0)

                    Renglon2 = "2"

                    Renglon2 = Renglon2 + CLS_LAYOUTxp.InsertaCaracterEnCadena(TotalReg.ToString(), 5, 0, "0")
                    ' Surname fields come before the first name; the widths 1+5+7+30+20+30+16+18
                    ' sum to the 127 characters kept by Mid.
                    Renglon2 = Renglon2 + strTrabajador + paterno + materno + nombre + cuenta + Monto
                    Renglon2 = Renglon2 + "                                           "
                    Renglon2 = Mid(Renglon2, 1, 127)
                    sw.WriteLine(Renglon2)

                Next
            End If

            ' With three employees the header is 1, the details are 2 to 4, and the trailer gets 5
            ' with a count of 00003.
            TotalReg += 1
            'TRAILER
            Renglon3 = "3"
            Renglon3 = Renglon3 + CLS_LAYOUTxp.InsertaCaracterEnCadena(TotalReg.ToString(), 5, 0, "0")
            Renglon3 = Renglon3 + CLS_LAYOUTxp.InsertaCaracterEnCadena(Contador.ToString(), 5, 0, "0")
            Total = Total * 100
            Monto = CLS_LAYOUTS.InsertaCerosEnNumero(Total, 18, 0)
            Renglon3 = Renglon3 + Monto
            Renglon3 = Renglon3 + "                                           "
            ' The trailer fields add up to 1+5+5+18 = 29 characters.
            Renglon3 = Mid(Renglon3, 1, 29)
            sw.WriteLine(Renglon3)

            sw.Close()
            ' Set only after the file is fully closed; the catch checks this flag to decide
            ' whether to rethrow.
            escrito = True
            MessageBox.Show("El archivo se ha generado exitosamente.")
            ' Opens the finished file with the program associated with .txt.
            Process.Start(txtPath.Text)

        Catch ex As Exception
            ' strTrabajador holds the key of the last employee processed, which points to the row
            ' being handled when the failure happened.
            MessageBox.Show("LayOut_ :" & ex.Message & "            " & strTrabajador)
            ' Only a file left unfinished stops the caller's report; a failure to open the
            ' finished file does not.
            If Not escrito Then Throw
        Finally
            ' Closes the file on the failure paths too; closing an already closed StreamWriter has
            ' no further effect.
            sw.Close()
        End Try
    End Sub
#End Region
End Class
End Namespace
