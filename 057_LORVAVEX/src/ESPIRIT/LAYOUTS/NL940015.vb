' A Windows form that lets the user pick a company, a set of branches, a payroll type and a
' period, then queries the matching worker records and shows them in a grid with a subtotal and a
' record count. Loading fills the company list, which cascades into branches, payroll types and
' periods through FiltraPorEmpresa and FiltraPeriodos. The query result is kept in dtSIVALE. The
' Excel export writes whatever that grid shows, and LayOut_ turns the same rows into a fixed-width
' text file. lContinua guards the company combo so that its change handler runs FiltraPorEmpresa
' only once the form is fully loaded.
Imports System.IO


Namespace ESPIRIT.LAYOUTS
Public Class NL940015

    Private dtCOMPANIAS As DataTable
    ''' <summary>
    ''' Latest query result from FiltraTrabajadores. It is bound to dgDatos and is the row source
    ''' for LayOut_; the Excel export reads the same table through the grid's DataSource.
    ''' </summary>
    Private dtSIVALE As DataTable
    Private dtSUCURSALES As DataTable
    Private dtTIPONOMINA As DataTable
    Private dtPERIODOS As DataTable
    Private IncReingresos As String
    Private NomArchivoTXT As String
    Private NomArchivoXLS As String
    Private FiltroEmpresa As String
    Private FiltroSucursales As String
    ''' <summary>
    ''' False while the catalogs are being bound, so the SelectedIndexChanged events raised by
    ''' setting DataSource and SelectedIndex do not trigger a second FiltraPorEmpresa.
    ''' </summary>
    Private lContinua As Boolean
    ''' <summary>
    ''' Shared row variable: FiltraTrabajadores uses it to read the first row, and LayOut_ reuses it
    ''' as its loop variable.
    ''' </summary>
    Private row As DataRow
    ''' <summary>
    ''' Taken from the SUBTOTAL column of the first result row and shown on screen; the Excel export
    ''' writes it again into the sheet's first row.
    ''' </summary>
    Private subtotal As Double




    Private Sub NL940015_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        SetTableStyle_()
        SetCatalogosGenerales_()
        ' Set only after the catalog setup, so later user changes of company refresh the dependent
        ' lists.
        lContinua = True

    End Sub

    Private Sub SetCatalogosGenerales_()

        ' Cleared first so binding cmbEmpresa below cannot re-enter FiltraPorEmpresa through the
        ' change event; the explicit call at the end of this block does that work once.
        lContinua = False
        ' Export stays disabled until a query returns rows.
        btnExcel.Enabled = False
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS Is Nothing Then
            If dtCOMPANIAS.Rows.Count > 0 Then
                cmbEmpresa.DataSource = dtCOMPANIAS
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                cmbEmpresa.SelectedIndex = 0
                ' Loads branches, payroll types and periods for the company now selected at index
                ' 0.
                FiltraPorEmpresa()
            End If
        End If

    End Sub

    Private Sub FiltraPorEmpresa()

        ' Company key taken from the ValueMember column CLAVE_COMPANIA; every later catalog and
        ' query call is filtered by this value.
        FiltroEmpresa = cmbEmpresa.SelectedValue

        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        ' With no branches the list is unbound, and both the select-all and accept buttons are
        ' disabled, so no query can be run for this company.
        If Not dtSUCURSALES Is Nothing AndAlso dtSUCURSALES.Rows.Count > 0 Then
            chkSucursales.Enabled = True
            btnSeleccion2.Enabled = True
            btnAceptar.Enabled = True
            infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")
            ' All branches start checked, so by default the query covers every branch of the
            ' company.
            CheckListItems_(chkSucursales)
        Else
            chkSucursales.DataSource = Nothing
            chkSucursales.Enabled = False
            btnSeleccion2.Enabled = False
            btnAceptar.Enabled = False
        End If

        dtTIPONOMINA = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        cmbNomina.DataSource = dtTIPONOMINA
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0

        ' Periods depend on both the payroll type chosen just above and the company.
        FiltraPeriodos()

    End Sub

    Private Sub FiltraPeriodos()

        dtPERIODOS = CLS_LAYOUTS.GetPeriodosByTipoNominaEmpresa(cmbNomina.SelectedValue, FiltroEmpresa.Trim)
        cmbPeriodos.DataSource = dtPERIODOS
        cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
        ' Guarded because setting SelectedIndex to 0 on an empty list throws.
        If cmbPeriodos.Items.Count > 0 Then cmbPeriodos.SelectedIndex = 0

    End Sub
    ''' <summary>
    ''' Binds a CheckedListBox to a table, naming the display column and the key column that
    ''' ArmaCadenaSucursales later reads through SelectedValue.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function
    Public Sub CheckListItems_(ByVal chkList As System.Windows.Forms.CheckedListBox)
        Dim index As Integer
        For index = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(index, CheckState.Checked)
            chkList.SetItemChecked(index, True)
        Next
    End Sub
    Private Sub btnSeleccion2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccion2.Click
        If sender Is btnSeleccion2 Then
            selecdeselec(chkSucursales, btnSeleccion2, 1)
        End If
    End Sub
    Private Sub selecdeselec(ByVal chkList As System.Windows.Forms.CheckedListBox, ByVal boton As System.Windows.Forms.Button, ByVal opcion As Integer)
        Dim seldes As String
        ' Only the caption's first letter decides the action.
        seldes = Mid(boton.Text, 1, 1)
        ' If nothing is checked, or the caption starts with S, everything is checked. Replace
        ' turns every capital S into Des, so the caption then starts with D and the next click
        ' takes the else branch, whose Replace undoes the swap.
        If chkList.CheckedItems.Count = 0 Or seldes = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub
    Public Sub UnCheckListItems_(ByVal chkList As System.Windows.Forms.CheckedListBox)
        Dim index As Integer
        For index = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(index, CheckState.Unchecked)
            chkList.SetItemChecked(index, False)
        Next
    End Sub

    Private Sub NL940015_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control, as Tab would.
            Me.ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        Try
            ' Runs the query first. If a path is typed, any existing file there is then deleted;
            ' File.Delete does not fail when the file is absent.
            FiltraTrabajadores()
            If txtPath.Text.Trim <> "" Then
                NomArchivoTXT = txtPath.Text.Trim
                File.Delete(NomArchivoTXT)
            End If
            btnAceptar.Enabled = False
            btnSalir.Enabled = False
            Cursor.Current = Cursors.WaitCursor
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            ' The Finally block runs on both success and error, so both buttons always end up
            ' enabled again.
            btnAceptar.Enabled = True
            btnSalir.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Builds a parenthesised, quoted list of the checked branch keys for the query. For example,
    ''' checked keys 01 and 02 give ('01','02'). With none checked it returns (''), so the list is
    ''' never empty.
    ''' </summary>
    Public Function ArmaCadenaSucursales() As String
        Dim strSql As String
        Dim strSelect As String = "CLAVE_SUCURSAL"
        Dim i As Integer
        Dim c As String
        Dim col As System.Windows.Forms.CheckedListBox.CheckedItemCollection
        col = chkSucursales.CheckedItems
        If col.Count > 0 Then
            strSql = "("
            For i = 0 To col.Count - 1
                ' The key is read by making each checked item the selected one and then reading
                ' SelectedValue; this moves the list's selection as a side effect.
                chkSucursales.SelectedItem = col.Item(i)
                c = chkSucursales.SelectedValue.ToString.Trim
                strSql = strSql & "'" & c & "'"
                If i < col.Count - 1 Then strSql = strSql & ","
            Next
            strSql = strSql & ")"
        Else
            strSql = "('')"
        End If
        Return strSql
    End Function

    Private Sub btnSalir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSalir.Click

        ' Disposing the form closes it.
        Me.Dispose(True)

    End Sub

    Private Sub LayOut_()

        ' The writer opens NomArchivoTXT, so that path must already be set, through btnExaminar or
        ' btnAceptar.
        Dim sw As StreamWriter = New StreamWriter(NomArchivoTXT)
        Dim i As Integer
        Dim Contador As Integer
        Dim LayOut As String = ""
        Dim EspaciosOuputs As String = "                                                  "
        Dim CeroOutputs As String = "00000000000000000000000000000000000000000000000000"
        Dim Referencia As String
        Dim Numcli As String
        Dim Consecutivo As String
        Dim Folio As String
        Dim Contador2 As String
        Dim NomFiscal As String
        Dim NumTar As String
        Dim Nombre As String
        Dim APaterno As String
        Dim AMaterno As String
        Dim NombreCompleto As String
        Dim RFC As String
        Dim CURP As String
        Dim IMSS As String
        Dim TelCelular As String
        Dim CorreoElect As String

        Try

            If dtSIVALE.Rows Is Nothing = False Then
                sw.WriteLine("STK.ASGTIT." & Referencia.Trim)

                Numcli = txtNumCliente.Text.Trim
                ' Left-pads the client number with zeros to 8 characters; for example, 123 becomes
                ' 00000123.
                Numcli = Mid(CeroOutputs, 1, 8 - Len(Numcli)) & Numcli

                Contador = dtSIVALE.Rows.Count
                Consecutivo = Contador.ToString
                ' The total row count, left-padded with zeros to 7 digits; for example, 42 rows
                ' give 0000042.
                Consecutivo = Mid(CeroOutputs, 1, 7 - Len(Consecutivo)) & Consecutivo

                LayOut = Mid(LayOut, 1, 19)
                sw.WriteLine(LayOut)

                i = 0
                For Each row In dtSIVALE.Rows
                    i += 1
                    Folio = Mid(CeroOutputs, 1, 5 - Len(Folio)) & Folio
                    Contador2 = i.ToString
                    ' Each record's sequence number, i, starts at 1 and is zero-padded to 7 digits
                    ' like the total above.
                    Contador2 = Mid(CeroOutputs, 1, 7 - Len(Contador2)) & Contador2

                    NomFiscal = If(Not IsDBNull(row("CLAVE_TRABAJADOR")), row("CLAVE_TRABAJADOR").trim, "")
                    ' Text fields are right-padded with the 50 spaces and then cut to their fixed
                    ' width, so a field shorter than its width is filled and a longer one is
                    ' truncated; here the width is 10.
                    NomFiscal = NomFiscal.Trim & EspaciosOuputs
                    NomFiscal = Mid(NomFiscal, 1, 10)

                    Nombre = If(Not IsDBNull(row("NOMBRE")), row("NOMBRE").trim, "")
                    APaterno = If(Not IsDBNull(row("AP_PATERNO")), row("AP_PATERNO").trim, "")
                    AMaterno = If(Not IsDBNull(row("AP_MATERNO")), row("AP_MATERNO").trim, "")


                    ' Accents and apostrophes are removed before the full name is built, so the
                    ' name parts and the combined name match.
                    Nombre = QuitaCaracteres(Nombre)
                    APaterno = QuitaCaracteres(APaterno)
                    AMaterno = QuitaCaracteres(AMaterno)

                    NombreCompleto = Nombre.Trim & " " & APaterno.Trim & " " & AMaterno.Trim
                    NombreCompleto = NombreCompleto.Trim & EspaciosOuputs
                    ' First name, paternal and maternal surname joined by single spaces, then
                    ' fitted to 24 characters.
                    NombreCompleto = Mid(NombreCompleto, 1, 24)

                    NumTar = If(Not IsDBNull(row("NUM_TARJETA")), row("NUM_TARJETA").trim, "")
                    NumTar = NumTar.Trim & EspaciosOuputs
                    NumTar = Mid(NumTar, 1, 16)

                    Nombre = Nombre.Trim & EspaciosOuputs
                    Nombre = Mid(Nombre, 1, 30)

                    APaterno = APaterno.Trim & EspaciosOuputs
                    APaterno = Mid(APaterno, 1, 30)


                    AMaterno = AMaterno.Trim & EspaciosOuputs
                    AMaterno = Mid(AMaterno, 1, 30)


                    RFC = If(Not IsDBNull(row("RFC")), row("RFC").trim, "")
                    RFC = RFC.Trim & EspaciosOuputs
                    RFC = Mid(RFC, 1, 13)

                    CURP = If(Not IsDBNull(row("CURP")), row("CURP").trim, "")
                    CURP = CURP.Trim & EspaciosOuputs
                    CURP = Mid(CURP, 1, 18)

                    IMSS = If(Not IsDBNull(row("IMSS")), row("IMSS").trim, "")
                    IMSS = IMSS.Trim & EspaciosOuputs
                    IMSS = Mid(IMSS, 1, 11)

                    TelCelular = If(Not IsDBNull(row("TEL_CELULAR")), row("TEL_CELULAR").trim, "")
                    ' The phone is padded on the right with zeros, not spaces; for example, 5512
                    ' becomes 5512000000.
                    TelCelular = TelCelular.Trim & CeroOutputs
                    TelCelular = Mid(TelCelular, 1, 10)

                    CorreoElect = If(Not IsDBNull(row("CORREO_ELECTRONICO")), row("CORREO_ELECTRONICO").trim, "")
                    CorreoElect = CorreoElect.Trim & EspaciosOuputs
                    CorreoElect = Mid(CorreoElect, 1, 50)


                    ' Fixed widths: 2 for the record type, 5, 7, 10, 24, 6 spaces, 16, 16 zeros,
                    ' 30, 30, 30, 13, 18, 11, 10, 50 and 16 zeros. These add up to 294, which the
                    ' Mid below keeps.
                    LayOut = "06" & Folio & Contador2 &
                        NomFiscal & NombreCompleto & Mid(EspaciosOuputs, 1, 6) & NumTar & Mid(CeroOutputs, 1, 16) &
                        Nombre & APaterno & AMaterno & RFC & CURP & IMSS & TelCelular & CorreoElect & Mid(CeroOutputs, 1, 16)

                    LayOut = Mid(LayOut, 1, 294)
                    sw.WriteLine(LayOut)

                Next
            End If

            sw.Close()


            MessageBox.Show("El archivo " & NomArchivoTXT & " se ha generado exitosamente.")

            ' Opens the generated file with whatever program the shell associates with its
            ' extension.
            System.Diagnostics.Process.Start(NomArchivoTXT)


        Catch ex As Exception
            MessageBox.Show("LayOut_ :" & ex.Message)
            ' Closes the writer on error too, so the file handle is not left open.
            sw.Close()
        End Try

    End Sub

    Private Sub SetTableStyle_()
        Dim ts As DataGridTableStyle
        Dim tscs As DataGridTextBoxColumn = New DataGridTextBoxColumn
        Try
            ' Adds the columns to the first table style already on dgDatos. The export reads these
            ' same styles, so their MappingName values must match columns of the query result.
            ts = dgDatos.TableStyles.Item(0)

            tscs = New DataGridTextBoxColumn
            tscs.MappingName = "CLIENTE"
            tscs.HeaderText = "XCLIENTE"
            tscs.Alignment = HorizontalAlignment.Left
            tscs.NullText = ""
            tscs.Width = 100
            ts.GridColumnStyles.Add(tscs)

            tscs = New DataGridTextBoxColumn
            tscs.MappingName = "TIPO"
            tscs.HeaderText = "XTIPOPEDIDO"
            tscs.Alignment = HorizontalAlignment.Left
            tscs.NullText = ""
            tscs.Width = 100
            ts.GridColumnStyles.Add(tscs)

            tscs = New DataGridTextBoxColumn
            tscs.MappingName = "NUMERO"
            tscs.HeaderText = "XNUMERO"
            tscs.Alignment = HorizontalAlignment.Left
            tscs.NullText = ""
            tscs.Width = 100
            ts.GridColumnStyles.Add(tscs)

            tscs = New DataGridTextBoxColumn
            tscs.MappingName = "IMPORTE"
            tscs.HeaderText = "XIMPORTE"
            tscs.Alignment = HorizontalAlignment.Left
            tscs.NullText = ""
            tscs.Width = 100
            ' Only IMPORTE has a number format, with thousands separators and two decimals.
            tscs.Format = "##,##0.00"
            ts.GridColumnStyles.Add(tscs)

            tscs = New DataGridTextBoxColumn
            tscs.MappingName = "COLONIA"
            tscs.HeaderText = "XCOLONIA"
            tscs.Alignment = HorizontalAlignment.Left
            tscs.NullText = ""
            tscs.Width = 100
            ts.GridColumnStyles.Add(tscs)

            tscs = New DataGridTextBoxColumn
            tscs.MappingName = "POSTAL"
            tscs.HeaderText = "XPOSTAL"
            tscs.Alignment = HorizontalAlignment.Left
            tscs.Width = 100
            tscs.NullText = ""
            ts.GridColumnStyles.Add(tscs)

            ' The grid is display-only, with no row headers.
            ts.ReadOnly = True
            ts.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try

    End Sub

    Private Sub btnExaminar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExaminar.Click

        sfdDestino.FileName = txtPath.Text
        ' Only .xls files are offered. The chosen path is used both as the Excel target and as
        ' NomArchivoTXT.
        sfdDestino.Filter = "xls Files (*.xls)|*.xls"
        sfdDestino.FilterIndex = 1
        sfdDestino.RestoreDirectory = True
        If sfdDestino.ShowDialog() = DialogResult.OK Then
            txtPath.Text = sfdDestino.FileName
            NomArchivoTXT = txtPath.Text
        Else
            ' On cancel, NomArchivoTXT still picks up whatever is typed in the path box.
            NomArchivoTXT = txtPath.Text
        End If

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged

        If lContinua = True Then
            FiltraPorEmpresa()
        End If

    End Sub

    Private Sub chkSucursales_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSucursales.LostFocus
        If lContinua = True Then
        End If
    End Sub

    Private Sub FiltraTrabajadores()


        Try

            ' The branch list is rebuilt from the current checks on every query.
            FiltroSucursales = ArmaCadenaSucursales()

            dtSIVALE = CLS_LAYOUTS.GetValesEfectivales_(FiltroEmpresa.Trim, FiltroSucursales.Trim, txtNumCliente.Text.Trim, cmbPeriodos.Text.Trim)
            If Not dtSIVALE Is Nothing AndAlso dtSIVALE.Rows.Count > 0 Then
                dgDatos.DataSource = dtSIVALE
                row = dtSIVALE.Rows(0)
                ' The subtotal is taken from the first row's SUBTOTAL column, not summed here.
                subtotal = row("SUBTOTAL")
                Label6.Text = "SubTotal: " & Format(subtotal, "#,##0.00")
                btnExcel.Enabled = True

            Else
                ' With no rows, the grid is cleared and export is disabled, so
                ' ExportaDataGridToExcel is not reached through the button with stale data.
                Label6.Text = "SubTotal: 0"
                dgDatos.DataSource = Nothing
                btnExcel.Enabled = False
            End If
            ' Shows 0 when the query returned Nothing, or otherwise the row count.
            Label7.Text = "Registros : " & If(dtSIVALE Is Nothing, 0, dtSIVALE.Rows.Count)


        Catch ex As Exception
            MessageBox.Show("FiltraTrabajadores : " & ex.Message)
        End Try

    End Sub

    Private Sub LimpiaConsulta()

        ' Drops both the grid binding and the stored result, so the layout and the export have
        ' nothing to write.
        dgDatos.DataSource = Nothing
        dtSIVALE = Nothing
        Label7.Text = "Registros : 0"

    End Sub

    ''' <summary>
    ''' Turns accented and umlauted vowels and Ñ into plain uppercase letters whatever their case,
    ''' replaces apostrophes with spaces and trims. For example, Peña becomes PeNa. Unaccented
    ''' letters keep their case.
    ''' </summary>
    Public Function QuitaCaracteres(ByVal Cadena As String) As String

        Cadena = Cadena.Replace("Ñ", "N")
        Cadena = Cadena.Replace("ñ", "N")
        Cadena = Cadena.Replace("ä", "A")
        Cadena = Cadena.Replace("Ä", "A")
        Cadena = Cadena.Replace("ë", "E")
        Cadena = Cadena.Replace("Ë", "E")
        Cadena = Cadena.Replace("ï", "I")
        Cadena = Cadena.Replace("Ï", "I")
        Cadena = Cadena.Replace("ö", "O")
        Cadena = Cadena.Replace("Ö", "O")
        Cadena = Cadena.Replace("ü", "U")
        Cadena = Cadena.Replace("Ü", "U")

        Cadena = Cadena.Replace("á", "A")
        Cadena = Cadena.Replace("Á", "A")
        Cadena = Cadena.Replace("é", "E")
        Cadena = Cadena.Replace("É", "E")
        Cadena = Cadena.Replace("í", "I")
        Cadena = Cadena.Replace("Í", "I")
        Cadena = Cadena.Replace("ó", "O")
        Cadena = Cadena.Replace("Ó", "O")
        Cadena = Cadena.Replace("ú", "U")
        Cadena = Cadena.Replace("Ú", "U")
        Cadena = Cadena.Replace("'", " ")

        Return Cadena.Trim

    End Function

    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)

        Dim objExcel As Object = Nothing
        Dim SalvarLibro As Long
        Dim strCelda As String
        Dim i As Integer
        Dim j As Integer
        Dim Fila As Integer = 1
        Dim Columna As Integer
        ' Fixed arrays indexed 0 to 99, so the table style can supply at most 100 columns.
        Dim ArregloCaptionGrid(99) As String
        Dim ArregloNombreCampo(99) As String
        Dim ColumnTmp As DataGridTableStyle
        Dim rowTmp As DataRow

        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' The value passed below as the FileFormat argument of SaveAs.
            SalvarLibro = -4143
            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Fila = 1
            Columna = 0
            i = 0
            ' Header texts and mapping names are collected in the grid's column order; i ends as
            ' the number of columns to write.
            If Datos.TableStyles.Item(0) Is Nothing = False Then
                ColumnTmp = Datos.TableStyles.Item(0)
                For Each dgColumns As DataGridColumnStyle In ColumnTmp.GridColumnStyles
                    ArregloCaptionGrid(i) = dgColumns.HeaderText
                    ArregloNombreCampo(i) = dgColumns.MappingName
                    i += 1
                Next
            End If

            ' Excel is reached by late binding through COM, so Excel must be installed on the
            ' machine.
            objExcel = CreateObject("Excel.Application")
            With objExcel
                .SheetsInNewWorkbook = 1
                .Workbooks.Add
                .Worksheets(1).Select
                ' Row 1 holds the subtotal, row 2 the column captions, and the data starts at row
                ' 3.
                .Cells(Fila, 1).Value = "XSUBTOTAL "
                .Cells(Fila, 2).Value = Format(subtotal, "#,##0.00")

                Fila += 1

                For Columna = 0 To i - 1
                    .Cells(Fila, Columna + 1).Value = ArregloCaptionGrid(Columna)
                Next
                Fila += 1
                For Each rowTmp In CType(Datos.DataSource, DataTable).Rows
                    Columna = 1
                    j = 0
                    For Columna = 0 To i - 1
                        ' DBNull cells become empty text, and every value goes through
                        ' QuitaCaracteres before it is written.
                        strCelda = If(IsDBNull(rowTmp.Item(ArregloNombreCampo(Columna))), "", rowTmp.Item(ArregloNombreCampo(Columna)))
                        strCelda = QuitaCaracteres(strCelda)
                        .Cells(Fila, Columna + 1).Value = "'" & strCelda 'para que no efectue un redondeo
                    Next
                    Fila += 1
                Next
                objExcel.Visible = True
                ' Saves to NomArchivoXLS, which btnExcel_Click sets from the path box just before
                ' the call.
                objExcel.ActiveWorkbook.SaveAs(Filename:=NomArchivoXLS, _
                                FileFormat:=SalvarLibro, Password:="", _
                                WriteResPassword:="", ReadOnlyRecommended:=False, _
                                CreateBackup:=False)
            End With
            MessageBox.Show("El archivo " & NomArchivoXLS & " se genero satisfactoriamente")
            ' On success Excel is left open and visible for the user; only this process's COM
            ' reference is released.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(objExcel)
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
            If Not objExcel Is Nothing Then
                Try
                    ' On failure, alerts are turned off so Quit does not stop on a save prompt.
                    ' Cleanup errors are ignored so the original message is the one shown.
                    objExcel.DisplayAlerts = False
                    objExcel.Quit()
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(objExcel)
                Catch
                End Try
            End If
        End Try

    End Sub

    Private Sub btnExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExcel.Click


        ' The export file name is taken from the path box at click time, so a path typed after
        ' browsing is honoured.
        Me.NomArchivoXLS = txtPath.Text.Trim
        ExportaDataGridToExcel(dgDatos)

    End Sub
End Class
End Namespace
