' Builds a fixed-width payroll payment text file from company- and branch-filtered rows, then
' shows a Crystal report that uses the same filter. Load sets up the prefilter control with the
' report's field names. Accept validates the prefilter, calls LayOut_ to write the file, and then
' opens the report viewer with the prefilter's selection formula. LayOut_ reads the data table
' twice: the first pass gathers totals and a row count for the header records, and the second
' writes one detail record per row and then a trailer. The output path comes from txtPath, which
' is typed in or set by the browse button.
Imports CrystalDecisions.ReportSource
Imports System
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.IO

Namespace ESPIRIT.LAYOUTS
Public Class NL9H0010
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Created on Load. Its Filtro string serves both as the report's selection formula and, after
    ''' rewriting in LayOut_, as a DataTable filter.
    ''' </summary>
    Private mPREFILTRO As CTRL_PREFILTRO

#End Region


    Private Sub NL9H0010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mPREFILTRO = New CTRL_PREFILTRO
        Me.pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()
        mPREFILTRO.Label3.Enabled = False
        mPREFILTRO.chklDeptos.Enabled = False
        mPREFILTRO.btnSeleccion2.Enabled = False
        ' LayOut_ replaces these exact field strings with plain column names, so any change here
        ' must be matched in its Replace calls. Department filtering is turned off by the empty
        ' campoDepto and the disabled controls above.
        mPREFILTRO.campoCia = "{sp_LAY_BanamexD_;1.CLAVE_COMPANIA}"
        mPREFILTRO.campoSuc = "{sp_LAY_BanamexD_;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = ""
        dtpFechaAplicacion.Value = System.DateTime.Now
    End Sub

    Private Sub NL9H0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control, as Tab would.
            SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            If mPREFILTRO.validaListas Then
                ' The buttons stay disabled while the file and report are produced, and Finally
                ' re-enables them on every path. LayOut_ catches its own exceptions, so the report
                ' still opens after a failed file write.
                Me.btnAceptar.Enabled = False
                Me.btnSalir.Enabled = False
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                LayOut_()
                Dim mReporte As New NL9H0010_R
                Dim mVisor As New CR_VISOR
                mVisor.ReporteLogon(mReporte)

                mReporte.RecordSelectionFormula = mPREFILTRO.Filtro
                System.Windows.Forms.Cursor.Current = Cursors.Default
                mVisor.crvVisor.ReportSource = mReporte
                mVisor.ShowDialog()
            End If

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " + ex.Message)
        Finally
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
        If (sfdDestino.ShowDialog() = DialogResult.OK) Then
            txtPath.Text = sfdDestino.FileName
        Else
            ' Cancelling the dialog does not keep the previous path; it resets it to the default
            ' file name on C:.
            txtPath.Text = "C:\PAGNOM00.txt"
        End If
    End Sub

    ''' <summary>
    ''' A single focus handler for four controls shows a hint in the status bar for whichever
    ''' control gained focus.
    ''' </summary>
    Private Sub pnlPrefiltro_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.GotFocus, pnlPrefiltro.GotFocus, txtPath.GotFocus, btnExaminar.GotFocus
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
        ' The writer is created outside the Try block, so an invalid path throws to
        ' btnAceptar_Click's handler. An existing file at the path is overwritten.
        Dim sw As New StreamWriter(txtPath.Text)
        Dim dtbLy As DataTable
        Dim drwTitulo As DataRow
        Dim mNombreTitulo, mCuenta, ImporteTotal, ImporteDetalle, IdTrabajador As String
        Dim ImporteTotalDetalle As Double
        Dim NumeroComp As Integer
        Dim sFiltro As String = ""
        Dim Linea As String
        Dim Fecha As Date
        Try
            dtbLy = CLS_LAYOUTS.GetDataBanamexD_

            NumeroComp = 0
            sFiltro = mPREFILTRO.Filtro
            ' This turns the Crystal formula into DataTable.Select syntax. The field names become
            ' bare column names and square-bracket lists become parenthesised lists. For example,
            ' a formula part "{sp_LAY_BanamexD_;1.CLAVE_COMPANIA} in [1,2]" becomes
            ' "CLAVE_COMPANIA in (1,2)".
            sFiltro = sFiltro.Replace("{sp_LAY_BanamexD_;1.CLAVE_COMPANIA}", "CLAVE_COMPANIA")
            sFiltro = sFiltro.Replace("{sp_LAY_BanamexD_;1.CLAVE_SUCURSAL}", "CLAVE_SUCURSAL")
            sFiltro = sFiltro.Replace("[", "(")
            sFiltro = sFiltro.Replace("]", ")")

            If Not dtbLy.Rows Is Nothing Then
                ' In the first pass, the company name comes from the first row and Fecha ends as
                ' the last row's period end date. Null totals count as 0, and NumeroComp ends as
                ' the row count.
                For Each drwTitulo In dtbLy.Select(sFiltro)
                    Fecha = drwTitulo.Item("fecha_fin_periodo")
                    If NumeroComp = 0 Then
                        mNombreTitulo = If(Not IsDBNull(drwTitulo.Item("nombre_compania")), drwTitulo.Item("nombre_compania").trim, "")
                    End If
                    ImporteTotalDetalle = ImporteTotalDetalle + IIf(Not IsDBNull(drwTitulo.Item("total")), drwTitulo.Item("total"), 0.0)
                    NumeroComp = NumeroComp + 1
                Next
            End If

            ' The name is padded with spaces and then cut, so it is exactly 36 characters. Longer
            ' names are truncated, and with no rows it is all spaces.
            mNombreTitulo = mNombreTitulo + "                                    "
            mNombreTitulo = Mid(mNombreTitulo, 1, 36)

            Dim iglesia As String
            iglesia = CLS_LAYOUTS.InsertaCerosEnCaracter(txtCliente.Text.Trim, 12, 0, "0")
            ' The header record is "1", the client number at width 12, the application date as
            ' yyMMdd, "0001", the 36-character name, and the period end as ddMMyy, cut to 84
            ' characters.
            Linea = "1" + iglesia + Format(dtpFechaAplicacion.Value, "yyMMdd") + "0001" + mNombreTitulo + "NOMINA DEL " + Format(Fecha, "ddMMyy") + "   15D01"
            Linea = Mid(Linea, 1, 84)
            sw.WriteLine(Linea)

            ' Amounts are written without a decimal point, in hundredths; for example, 1234.56
            ' becomes 123456 before formatting to width 18.
            ImporteTotalDetalle = ImporteTotalDetalle * 100
            ImporteTotal = CLS_LAYOUTS.InsertaCerosEnNumero(ImporteTotalDetalle, 18, 0)


            Dim Sucursal, Cuenta, TotalComp As String
            Sucursal = CLS_LAYOUTS.InsertaCerosEnCaracter(txtSucursal.Text.Trim, 4, 0, "0")
            Cuenta = CLS_LAYOUTS.InsertaCerosEnCaracter(txtCuenta.Text.Trim, 20, 0, "0")
            TotalComp = CLS_LAYOUTS.InsertaCerosEnNumero(NumeroComp, 6, 0)
            ' The second record holds the grand total, the account at width 20 and the row count
            ' at width 6. With those widths, 5+18+2+20+6 = 51, which matches the cut below.
            Linea = "21001" + ImporteTotal + "01" + Cuenta + TotalComp

            Linea = Mid(Linea, 1, 51)
            sw.WriteLine(Linea)
            ' The counter restarts at 1 and ends at rows+1, which is why the trailer uses
            ' NumeroComp - 1.
            NumeroComp = 1
            'cuentas empleados
            If Not dtbLy.Rows Is Nothing Then
                For Each drwTitulo In dtbLy.Select(sFiltro)

                    ImporteTotalDetalle = IIf(Not IsDBNull(drwTitulo.Item("total")), drwTitulo.Item("total"), 0.0)
                    ImporteTotalDetalle = ImporteTotalDetalle * 100
                    ImporteDetalle = CLS_LAYOUTS.InsertaCerosEnNumero(ImporteTotalDetalle, 18, 0)


                    mCuenta = If(Not IsDBNull(drwTitulo.Item("cuenta")), drwTitulo.Item("cuenta").trim, "")
                    mCuenta = CLS_LAYOUTS.InsertaCerosEnCaracter(mCuenta, 20, 0, "0")


                    IdTrabajador = If(Not IsDBNull(drwTitulo.Item("CLAVE_TRABAJADOR")), drwTitulo.Item("CLAVE_TRABAJADOR").trim, "")
                    ' A null or non-numeric worker key makes CDbl throw. Because the assignment
                    ' does not complete, the error message then shows that row's raw key.
                    IdTrabajador = CLS_LAYOUTS.InsertaCerosEnNumero(CDbl(IdTrabajador), 10, 0)
                    'se obtiene nombre y se le quita la letra ñ y se le quita el simbolo #
                    Dim nombreaux, nombre, paterno, materno As String
                    nombre = If(Not IsDBNull(drwTitulo.Item("nombre")), drwTitulo.Item("nombre").trim, "")
                    paterno = If(Not IsDBNull(drwTitulo.Item("paterno")), drwTitulo.Item("paterno").trim, "")
                    materno = If(Not IsDBNull(drwTitulo.Item("materno")), drwTitulo.Item("materno").trim, "")
                    ' The name is written as "nombre,paterno/materno". Ñ and # become N, and the
                    ' result is padded or cut to exactly 55 characters.
                    nombreaux = nombre + "," + paterno + "/" + materno

                    nombreaux = nombreaux.Replace("Ñ", "N")
                    nombreaux = nombreaux.Replace("#", "N")
                    nombreaux = nombreaux + "                                                       "
                    nombreaux = Mid(nombreaux, 1, 55)
                    Dim RefLoteOriginal, DomDestinoGen, InfoAddd, NomSideDerecho, NumSideDerecho As String

                    RefLoteOriginal = "                                   "
                    DomDestinoGen = "                                   "
                    InfoAddd = "                                   "
                    NomSideDerecho = "                                   "
                    NumSideDerecho = "              "

                    Dim Caracteres As String
                    Caracteres = "                                                                                "
                    Dim CaractereNomi As String
                    CaractereNomi = "                                                  "


                    ' Each detail record joins fixed codes, the amount, the account and the name
                    ' with blank filler fields, and is cut to 419 characters.
                    Linea = "30001" + "01" + "001" + ImporteDetalle + "03" + mCuenta + "16" + "              " + nombreaux + RefLoteOriginal + DomDestinoGen + InfoAddd + NomSideDerecho + "000000" + NumSideDerecho + "        " + Caracteres + CaractereNomi

                    Linea = Mid(Linea, 1, 419)
                    sw.WriteLine(Linea)
                    NumeroComp = NumeroComp + 1
                Next
            End If
            TotalComp = CLS_LAYOUTS.InsertaCerosEnNumero((NumeroComp - 1), 6, 0)
            ' The trailer holds the detail count and the grand total, which appears twice with
            ' "000001" between the two copies.
            sw.WriteLine("4001" + TotalComp + ImporteTotal + "000001" + ImporteTotal)
            sw.Close()
            MessageBox.Show("El archivo se ha generado exitosamente.")
            ' The finished file is opened with the system's default program for .txt files.
            System.Diagnostics.Process.Start(txtPath.Text)
        Catch ex As Exception
            ' Closing here releases the file handle; any lines already written stay in the file.
            sw.Close()
            MessageBox.Show("LayOut_ :" + ex.Message + "            " + IdTrabajador)
        End Try

    End Sub


End Class
End Namespace
