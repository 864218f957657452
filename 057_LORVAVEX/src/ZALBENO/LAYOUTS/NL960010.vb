' Builds a fixed-width text payroll deposit file from the rows returned by GetDataBanamex_,
' keeping only the rows chosen in an embedded CTRL_PREFILTRO. The form places that control in a
' panel and gives it report-style company and branch field names; LayOut_ later rewrites its
' filter into DataTable.Select syntax. LayOut_ reads the same filtered rows twice. The first pass
' takes the company name and the sum of totals for the two opening records, and the second writes
' one detail line per worker, followed by a trailer with the line count. btnAceptar_Click runs
' this only when the prefilter lists validate.
Imports System.IO
Imports LORVAVEX.ZALBENO.LAYOUTS.CLS_LAYOUTS
Imports MinetraPresentation.Proceso

Namespace ZALBENO.LAYOUTS
Public Class NL960010

    Private mPREFILTRO As CTRL_PREFILTRO

    Private Sub NL960010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mPREFILTRO = New CTRL_PREFILTRO
        pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()
        ' Department selection is disabled and its field name is left empty below, so as set up
        ' here only company and branch feed the filter.
        mPREFILTRO.Label3.Enabled = False
        mPREFILTRO.chklDeptos.Enabled = False
        mPREFILTRO.btnSeleccion2.Enabled = False

        ' These bracketed names are what the control's Filtro returns, and LayOut_ swaps them for
        ' the plain column names CLAVE_COMPANIA and CLAVE_SUCURSAL.
        mPREFILTRO.campoCia = "{sp_LAY_Banamex_;1.CLAVE_COMPANIA}"
        mPREFILTRO.campoSuc = "{sp_LAY_Banamex_;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = ""
        dtpFechaAplicacion.Value = Date.Now

    End Sub

    Private Sub NL960010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter moves focus to the next control, as Tab does.
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try

            If mPREFILTRO.validaListas = True Then

                ' Both buttons stay disabled while the file is built, and the Finally block turns
                ' them back on even if validation fails or LayOut_ throws.
                btnAceptar.Enabled = False
                btnSalir.Enabled = False
                Cursor.Current = Cursors.WaitCursor
                ' NOMINA DE EMPLEADOS
                Call LayOut_()

                Cursor.Current = Cursors.Default

            End If 'validaListas = True 

        Catch ex As Exception

            MessageBox.Show("btnAceptar_Click : " & ex.Message)

        Finally

            btnAceptar.Enabled = True
            btnSalir.Enabled = True

        End Try
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Dispose(True)
    End Sub

    Private Sub btnExaminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExaminar.Click

        sfdDestino.FileName = "PAGNOM00.txt"
        sfdDestino.Filter = "txt Files (*.txt)|*.txt"
        sfdDestino.FilterIndex = 1
        sfdDestino.RestoreDirectory = True

        ' If the dialog is cancelled, any path already typed is replaced by a fixed file at the
        ' root of drive C.
        If sfdDestino.ShowDialog = DialogResult.OK Then

            txtPath.Text = sfdDestino.FileName

        Else

            txtPath.Text = "C:\PAGNOM00.txt"

        End If

    End Sub

    Private Sub pnlPrefiltro_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlPrefiltro.GotFocus, btnAceptar.GotFocus, btnExaminar.GotFocus, txtPath.GotFocus

        ' A single handler shows a status-bar hint that depends on which control gained focus.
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

        ' The file is opened before any data is read, so an existing file at this path is
        ' overwritten.
        Dim archivoLayOut As StreamWriter = New StreamWriter(txtPath.Text)
        Dim dtLayOut As DataTable
        Dim drLayOut As DataRow
        Dim CLAVE_COMPANIA, nom, ape_mat As String
        Dim ape_pat As String
        Dim nombre_completo As String
        Dim total As Double
        Dim tot_depositos As String
        Dim num_cta As String
        Dim movimiento As String
        Dim contador_reg As String
        Dim contador_total As String
        Dim i As Integer
        Dim filtro As String = ""

        Try

            dtLayOut = GetDataBanamex_()

            'preparación del header
            i = 1
            filtro = mPREFILTRO.Filtro
            ' After the swaps, brackets become parentheses so that DataTable.Select can evaluate
            ' the expression.
            filtro = filtro.Replace("{sp_LAY_Banamex_;1.CLAVE_COMPANIA}", "CLAVE_COMPANIA")
            filtro = filtro.Replace("{sp_LAY_Banamex_;1.CLAVE_SUCURSAL}", "CLAVE_SUCURSAL")

            filtro = filtro.Replace("[", "(")
            filtro = filtro.Replace("]", ")")

            If (dtLayOut.Rows IsNot Nothing) Then

                For Each drLayOut In dtLayOut.Select(filtro)

                    ' The company name comes from the first matching row only, while the totals of
                    ' all matching rows are summed and a null total counts as 0.
                    If i = 1 Then
                        CLAVE_COMPANIA = If(Not IsDBNull(drLayOut.Item("nombre_compania")), drLayOut.Item("nombre_compania").trim, "")
                    End If

                    total += IIf(Not IsDBNull(drLayOut.Item("total")), drLayOut.Item("total"), 0)

                    i += 1

                Next
            End If

            'resuelve el nombre de la compañia

            CLAVE_COMPANIA = CLAVE_COMPANIA + "                                    "
            ' Padding with 36 spaces and then cutting keeps the name exactly 36 characters wide;
            ' "ACME" becomes "ACME" followed by 32 spaces.
            CLAVE_COMPANIA = Mid(CLAVE_COMPANIA, 1, 36)

            archivoLayOut.WriteLine("1000028184351" & Format(dtpFechaAplicacion.Value, "ddMMyy") & "0001" & CLAVE_COMPANIA & "NOMINA DEL " & Format(dtpFechaAplicacion.Value, "ddMMyy") & "   05                                        B00 ")

            'totales
            total = total * 100 'más el factor de conversión

            tot_depositos = InsertaCerosEnNumero(total, 18, 0)

            archivoLayOut.WriteLine("21001" & tot_depositos & "01098400000000000000023807                     ")

            ' The counter is reset so that after the second pass i - 1 equals the number of detail
            ' lines written.
            i = 1

            If (dtLayOut.Rows IsNot Nothing) Then

                For Each drLayOut In dtLayOut.Select(filtro)

                    total = IIf(Not IsDBNull(drLayOut.Item("total")), drLayOut.Item("total"), 0)

                    total = total * 100 'más el factor de conversión
                    movimiento = InsertaCerosEnNumero(total, 18, 0)
                    '----cuenta deposito
                    num_cta = If(Not IsDBNull(drLayOut.Item("cuenta")), drLayOut.Item("cuenta").trim, "")

                    num_cta = num_cta + "                "
                    ' The account is padded or truncated to exactly 16 characters.
                    num_cta = Mid(num_cta, 1, 16)

                    contador_reg = If(Not IsDBNull(drLayOut.Item("CLAVE_TRABAJADOR")), drLayOut.Item("CLAVE_TRABAJADOR").trim, "")
                    contador_reg = InsertaCerosEnNumero(contador_reg, 10, 0)
                    'resuelve el nombre del trabajador
                    nom = If(Not IsDBNull(drLayOut.Item("nombre")), drLayOut.Item("nombre").trim, "")
                    ape_pat = If(Not IsDBNull(drLayOut.Item("paterno")), drLayOut.Item("paterno").trim, "")
                    ape_mat = If(Not IsDBNull(drLayOut.Item("materno")), drLayOut.Item("materno").trim, "")

                    'Quitamos la ñ
                    nombre_completo = nom + "," + ape_pat + "/" + ape_mat
                    ' The name takes the form "nombre,paterno/materno" with Ñ and # replaced by N.
                    ' For example, JUAN, PEÑA and RUIZ give "JUAN,PENA/RUIZ", which is then padded
                    ' to 55 characters.
                    nombre_completo = nombre_completo.Replace("Ñ", "N")
                    nombre_completo = nombre_completo.Replace("#", "N")
                    nombre_completo = nombre_completo + "                                                       "
                    nombre_completo = Mid(nombre_completo, 1, 55)

                    archivoLayOut.WriteLine("30001" & movimiento & "0309840000" & num_cta & contador_reg & "                              " & nombre_completo & "                                                                0000000000 ")

                    ' fin del detalle
                    i += 1
                Next

            End If

            ' The trailer repeats the detail count in 6 positions and the same 18-position total
            ' that appeared in the second record.
            contador_total = InsertaCerosEnNumero(i - 1, 6, 0)
            archivoLayOut.WriteLine("4001" & contador_total & tot_depositos & "000001" & tot_depositos & " ")
            archivoLayOut.Close()

            MessageBox.Show("El archivo se ha generado exitosamente.")

            ' The finished file is opened with the program the shell associates with .txt files.
            Process.Start(txtPath.Text)

        Catch ex As Exception

            ' contador_reg still holds the last formatted worker key, so the message shows which
            ' row was reached before the error.
            MessageBox.Show("LayOut_ :" & ex.Message & "            " & contador_reg)
            archivoLayOut.Close()

        End Try

    End Sub

End Class
End Namespace
