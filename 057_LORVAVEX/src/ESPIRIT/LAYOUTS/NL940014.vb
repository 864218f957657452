' A Windows form for picking a company and some of its branches, querying the matching workers for
' a date range, showing them in a grid, exporting the grid to Excel and writing a fixed-width text
' layout from them. On load it fills the company combo for the current user's login, and each
' company choice reloads that company's branches and checks them all. Accept turns the checked
' branches into a quoted list, runs the worker query into dtSIVALE and binds it to dgDatos. The
' grid's column styles, added once at load, also set the Excel column order and headers. LayOut_
' reads dtSIVALE and the product, client and place text boxes to write a header line, one
' 19-character 05 record and one 294-character 06 record per worker.
Imports LORVAVEX.ESPIRIT.CLS_CATALOGOS
Imports LORVAVEX.ESPIRIT.CLS_LAYOUTS
Imports System.IO
Namespace ESPIRIT.LAYOUTS
Public Class NL940014

    ''' <summary>
    ''' Companies the current login may use, bound to cmbEmpresa with CLAVE_COMPANIA as the value.
    ''' </summary>
    Private dtCOMPANIAS As DataTable
    ''' <summary>
    ''' Workers returned by the last FiltraTrabajadores query; the same table feeds the grid, the
    ''' Excel export and the rows LayOut_ writes.
    ''' </summary>
    Private dtSIVALE As DataTable
    ''' <summary>
    ''' Branches of the selected company, bound to chkSucursales with CLAVE_SUCURSAL as the value.
    ''' </summary>
    Private dtSUCURSALES As DataTable
    ''' <summary>
    ''' "SI" or "NO" from cbxReingresos, passed to the worker query.
    ''' </summary>
    Private IncReingresos As String
    ''' <summary>
    ''' Output path for LayOut_, taken from txtPath by the browse button or by Accept.
    ''' </summary>
    Private NomArchivoTXT As String
    Private NomArchivoXLS As String
    ''' <summary>
    ''' FiltroEmpresa holds the selected company key set by FiltraPorEmpresa; FiltroSucursales holds
    ''' the quoted list built by ArmaCadenaSucursales.
    ''' </summary>
    Private FiltroEmpresa, FiltroSucursales As String
    ''' <summary>
    ''' Guard for change handlers: it is False while SetCatalogosGenerales_ binds the combo, so
    ''' binding events don't run FiltraPorEmpresa a second time, and Load sets it True afterwards.
    ''' </summary>
    Private lContinua As Boolean
    ''' <summary>
    ''' Loop variable for LayOut_, kept as a field.
    ''' </summary>
    Private row As DataRow

    
    ''' <summary>
    ''' Column styles are added once here, and calling SetTableStyle_ again would append a second
    ''' set. lContinua turns True only after the first company and its branches are loaded.
    ''' </summary>
    Private Sub NL940014_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetTableStyle_()
        SetCatalogosGenerales_()
        lContinua = True
    End Sub

#Region "paso 1"

    ''' <summary>
    ''' Resets both date pickers to the current moment, disables Excel until a query returns rows,
    ''' and loads the companies. With no companies nothing is bound and FiltroEmpresa stays unset.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()
        lContinua = False

        dtpInicio.Value = Now
        dtpFinal.Value = Now

        btnExcel.Enabled = False

        dtCOMPANIAS = GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' Binding and selecting the first company raise SelectedIndexChanged, but lContinua is
            ' False here, so the handler skips and the branch load runs once, through the explicit
            ' call below.
            cmbEmpresa.SelectedIndex = 0
            FiltraPorEmpresa()
        End If
    End Sub

    ''' <summary>
    ''' Reads the company key, loads its branches and checks all of them, so by default a query
    ''' covers every branch. When the company has no branches, the list is unbound and both the
    ''' selection button and Accept are disabled.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        FiltroEmpresa = CType(cmbEmpresa.SelectedValue, String)
        dtSUCURSALES = GetCatalogoSucursalesPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)

        If Not dtSUCURSALES Is Nothing AndAlso dtSUCURSALES.Rows.Count > 0 Then

            Me.chkSucursales.Enabled = True
            Me.btnSeleccion2.Enabled = True
            btnAceptar.Enabled = True

            infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")
            CheckListItems_(chkSucursales)
        Else
            Me.chkSucursales.DataSource = Nothing
            Me.chkSucursales.Enabled = False
            Me.btnSeleccion2.Enabled = False
            btnAceptar.Enabled = False

        End If
    End Sub

    ''' <summary>
    ''' Binds a table to a checked list box using the given display and value columns; it returns
    ''' nothing.
    ''' </summary>
    Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function

    ''' <summary>
    ''' Checks every item; an empty list is left as it is.
    ''' </summary>
    Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim item As Integer
        For item = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(item, CheckState.Checked)
            chkList.SetItemChecked(item, True)
        Next
    End Sub

    Private Sub btnSeleccion2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccion2.Click
        If sender Is btnSeleccion2 Then
            selecdeselec(chkSucursales, btnSeleccion2, 1)
        End If
    End Sub

    ''' <summary>
    ''' Toggles every item and flips the button caption. It checks all items when none is checked or
    ''' when the caption starts with "S", and then replaces each capital S in the caption with
    ''' "Des"; otherwise it unchecks all and turns "Des" back into "S". Example: a caption
    ''' "Seleccionar" becomes "Deseleccionar" after checking, and "Seleccionar" again after
    ''' unchecking.
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim b As String
        b = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or b = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim item As Integer
        For item = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(item, CheckState.Unchecked)
            chkList.SetItemChecked(item, False)
        Next
    End Sub

    ''' <summary>
    ''' Enter moves focus to the next control in tab order, as Tab would.
    ''' </summary>
    Private Sub NL940014_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Runs the worker query first, then, when a path is entered, deletes any existing file there
    ''' so a later write starts empty. File.Delete does nothing if the file is absent but raises on
    ''' an invalid path, which the Catch reports. Finally re-enables both buttons whether or not an
    ''' error occurred.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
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
            btnAceptar.Enabled = True
            btnSalir.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Builds a SQL-style IN list by selecting each checked branch in turn and reading its value,
    ''' so the list box's selection ends on the last checked item. Example: checked keys "01" and
    ''' "07 " give "('01','07')". With nothing checked it returns "('')", a list holding only an
    ''' empty key.
    ''' </summary>
    Function ArmaCadenaSucursales() As String

        Dim filtro, valor As String
        Dim chkListElemento As CheckedListBox.CheckedItemCollection
        filtro = "CLAVE_SUCURSAL"
        chkListElemento = chkSucursales.CheckedItems
        If chkListElemento.Count > 0 Then

            valor = "("
            For i As Integer = 0 To chkListElemento.Count - 1
                chkSucursales.SelectedItem = chkListElemento(i)
                filtro = chkSucursales.SelectedValue.ToString.Trim
                valor += "'" & filtro & "'"
                If i < chkListElemento.Count - 1 Then valor += ","
            Next
            valor += ")"

        Else
            valor = "('')"
        End If

        Return valor

    End Function

    ''' <summary>
    ''' Dispose(True) closes the form and releases its controls.
    ''' </summary>
    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Writes the fixed-width text file to NomArchivoTXT, overwriting any existing file. A field is
    ''' padded either by appending 50 spaces or zeros and cutting to its width, or on the left with
    ''' zeros via Mid(ceros, 1, width - length). A value longer than its zero-padded width gives Mid
    ''' a negative length, which raises ArgumentException and ends the run in the Catch.
    ''' </summary>
    Private Sub LayOut_()

        Dim sw As New StreamWriter(NomArchivoTXT)

        Dim Llave As Integer
        Dim i As Integer

        Dim Renglon As String
        Dim comodin As String = "                                                  "
        Dim ceros As String = "00000000000000000000000000000000000000000000000000"
        Dim strProductoSiVale As String

        Dim LLaveCuenta As String
        Dim LlavePeriodo As String
        Dim LlaveClienteProducto As String
        Dim LlaveSubCliente As String

        Dim Nombre As String
        Dim TarjetaTitular As String
        Dim NombreDelEmpleado As String
        Dim Paterno As String
        Dim Materno As String
        Dim NombreEmpleado As String
        Dim RFC As String
        Dim CURP As String
        Dim SeguridadSocial As String
        Dim TelefonoCelular As String
        Dim CorreoElectronico As String

        Try
            If Not dtSIVALE.Rows Is Nothing Then

                ' Maps the product code in txtProducto to the three-letter code of the first line.
                ' Any other code leaves strProductoSiVale Nothing, so the Trim on the header line
                ' raises and the Catch shows the message, leaving an empty file.
                If txtProducto.Text.Trim = "48" Then '48 = SiModa
                    strProductoSiVale = "MIS"
                ElseIf txtProducto.Text.Trim = "53" Then 'Vacaciones SV
                    strProductoSiVale = "MVA"
                ElseIf txtProducto.Text.Trim = "54" Then
                    strProductoSiVale = "MCV" 'Comida SV
                ElseIf txtProducto.Text.Trim = "08" Then
                    strProductoSiVale = "MBN" 'bono navideno
                ElseIf txtProducto.Text.Trim = "95" Then
                    strProductoSiVale = "MCB" 'combustible
                End If
                sw.WriteLine("STK.ASGTIT." & strProductoSiVale.Trim)

                ' The 05 record is "05", the client number zero-padded to 8, the worker count
                ' zero-padded to 7 and the product code, 2+8+7+2 = 19 characters. Example: client
                ' "1234", 25 rows and product "54" give "0500001234000002554".
                LLaveCuenta = txtNumCliente.Text.Trim
                LLaveCuenta = Mid(ceros, 1, 8 - Len(LLaveCuenta)) & LLaveCuenta
                Llave = dtSIVALE.Rows.Count
                LlavePeriodo = Llave.ToString
                LlavePeriodo = Mid(ceros, 1, 7 - Len(LlavePeriodo)) & LlavePeriodo
                Renglon = "05" & LLaveCuenta & LlavePeriodo & txtProducto.Text.Trim
                ' A product code longer than two characters is cut off by the 19-character limit.
                Renglon = Mid(Renglon, 1, 19)
                sw.WriteLine(Renglon)

                ' i numbers the workers from 1 and becomes the 7-digit sub-client key of each 06
                ' record.
                i = 0
                For Each row In dtSIVALE.Rows

                    i += 1
                    LlaveClienteProducto = txtLugar.Text.Trim
                    LlaveClienteProducto = Mid(ceros, 1, 5 - Len(LlaveClienteProducto)) & LlaveClienteProducto

                    LlaveSubCliente = i.ToString
                    LlaveSubCliente = Mid(ceros, 1, 7 - Len(LlaveSubCliente)) & LlaveSubCliente

                    ' Each cell is trimmed through late binding on the cell value, and DBNull
                    ' becomes an empty string. This field is then padded with spaces and cut to 10
                    ' characters.
                    NombreDelEmpleado = If(Not IsDBNull(row("CLAVE_TRABAJADOR")), row("CLAVE_TRABAJADOR").trim, "")
                    NombreDelEmpleado = NombreDelEmpleado.Trim & comodin
                    NombreDelEmpleado = Mid(NombreDelEmpleado, 1, 10)

                    Nombre = If(Not IsDBNull(row("NOMBRE")), row("NOMBRE").trim, "")
                    Paterno = If(Not IsDBNull(row("AP_PATERNO")), row("AP_PATERNO").trim, "")
                    Materno = If(Not IsDBNull(row("AP_MATERNO")), row("AP_MATERNO").trim, "")

                    Nombre = QuitaCaracteres(Nombre)
                    Paterno = QuitaCaracteres(Paterno)
                    Materno = QuitaCaracteres(Materno)

                    ' Names are cleaned by QuitaCaracteres before joining, and only the ends of
                    ' the joined text are trimmed. An empty surname therefore leaves two spaces
                    ' inside: "JUAN", "" and "LOPEZ" give "JUAN  LOPEZ", padded to 24.
                    NombreEmpleado = Nombre.Trim & " " & Paterno.Trim & " " & Materno.Trim
                    NombreEmpleado = NombreEmpleado.Trim & comodin
                    NombreEmpleado = Mid(NombreEmpleado, 1, 24)

                    TarjetaTitular = If(Not IsDBNull(row("NUM_TARJETA")), row("NUM_TARJETA").trim, "") '*** En DB vUbicacionRepartoAsignaTarjeta = NUM_TARJETA TITULAR.
                    TarjetaTitular = TarjetaTitular.Trim & comodin
                    TarjetaTitular = Mid(TarjetaTitular, 1, 16)

                    Nombre = Nombre.Trim & comodin
                    Nombre = Mid(Nombre, 1, 30)

                    Paterno = Paterno.Trim & comodin
                    Paterno = Mid(Paterno, 1, 30)

                    Materno = Materno.Trim & comodin
                    Materno = Mid(Materno, 1, 30)

                    RFC = If(Not IsDBNull(row("RFC")), row("RFC").trim, "")
                    RFC = RFC.Trim & comodin
                    RFC = Mid(RFC, 1, 13)

                    CURP = If(Not IsDBNull(row("CURP")), row("CURP").trim, "")
                    CURP = CURP.Trim & comodin
                    CURP = Mid(CURP, 1, 18)

                    SeguridadSocial = If(Not IsDBNull(row("IMSS")), row("IMSS").trim, "")
                    SeguridadSocial = SeguridadSocial.Trim & comodin
                    SeguridadSocial = Mid(SeguridadSocial, 1, 11)

                    TelefonoCelular = If(Not IsDBNull(row("TEL_CELULAR")), row("TEL_CELULAR").trim, "")
                    ' The phone is padded on the right with zeros, not spaces, to 10 digits:
                    ' "5512" becomes "5512000000".
                    TelefonoCelular = TelefonoCelular.Trim & ceros
                    TelefonoCelular = Mid(TelefonoCelular, 1, 10)

                    CorreoElectronico = If(Not IsDBNull(row("CORREO_ELECTRONICO")), row("CORREO_ELECTRONICO").trim, "")
                    CorreoElectronico = CorreoElectronico.Trim & comodin
                    CorreoElectronico = Mid(CorreoElectronico, 1, 50)

                    ' Field widths are 2, 5, 7, 10, 24, 6 blanks, 16, 16 zeros, 30, 30, 30, 13,
                    ' 18, 11, 10, 50 and 16 zeros, which add up to exactly 294, so the cut below
                    ' leaves the line unchanged.
                    Renglon = "06" & LlaveClienteProducto & LlaveSubCliente & NombreDelEmpleado & NombreEmpleado & Mid(comodin, 1, 6) & TarjetaTitular & Mid(ceros, 1, 16) & Nombre & Paterno & Materno & RFC & CURP & SeguridadSocial & TelefonoCelular & CorreoElectronico & Mid(ceros, 1, 16)
                    Renglon = Mid(Renglon, 1, 294)
                    sw.WriteLine(Renglon)

                Next

            End If

            ' Closing flushes the buffered text before Process.Start opens the file with the
            ' program associated with its extension. The second Close in Finally has no further
            ' effect on a closed writer.
            sw.Close()
            MessageBox.Show("El archivo " & NomArchivoTXT & " se ha generado exitosamente.")


            Process.Start(NomArchivoTXT)

        Catch ex As Exception
            MessageBox.Show("LayOut_ :" & ex.Message)
        Finally
            sw.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Appends 14 column styles to the grid's first table style, and each MappingName must match a
    ''' column of the worker table for its values to show. This order and these headers are also
    ''' what ExportaDataGridToExcel writes as Excel columns. The style is made read-only with no row
    ''' headers.
    ''' </summary>
    Private Sub SetTableStyle_()
        Dim ColumnTextBox As New DataGridTextBoxColumn
        Try
            Dim TS As DataGridTableStyle = dgDatos.TableStyles(0)

            ColumnTextBox = New DataGridTextBoxColumn
            With ColumnTextBox
                .MappingName = "LUGAR_ENTREGA"
                .HeaderText = "LUGAR_ENTREGA"
                .Alignment = HorizontalAlignment.Left
                .NullText = ""
                .Width = 50
            End With
            TS.GridColumnStyles.Add(ColumnTextBox)

            ' CLAVE_TRABAJADOR is shown as REFERENCIA here and is also the 10-character key in the
            ' text layout.
            ColumnTextBox = New DataGridTextBoxColumn
            With ColumnTextBox
                .MappingName = "CLAVE_TRABAJADOR"
                .HeaderText = "REFERENCIA"
                .Alignment = HorizontalAlignment.Left
                .NullText = ""
                .Width = 100
            End With
            TS.GridColumnStyles.Add(ColumnTextBox)

            ColumnTextBox = New DataGridTextBoxColumn
            With ColumnTextBox
                .MappingName = "NOMBRE_CORTO"
                .HeaderText = "NOMBRE_DEL_EMPLEADO"
                .Alignment = HorizontalAlignment.Left
                .NullText = ""
                .Width = 130
            End With
            TS.GridColumnStyles.Add(ColumnTextBox)

            ColumnTextBox = New DataGridTextBoxColumn
            With ColumnTextBox
                .MappingName = "NUM_TARJETA"
                .HeaderText = "NUMERO_TARJETA_TITULAR"
                .Alignment = HorizontalAlignment.Left
                .NullText = ""
                .Width = 120
            End With
            TS.GridColumnStyles.Add(ColumnTextBox)

            ColumnTextBox = New DataGridTextBoxColumn
            With ColumnTextBox
                .MappingName = "TARJETA_ADICIONAL"
                .HeaderText = "NUMERO_TARJETA_ADICIONAL"
                .Alignment = HorizontalAlignment.Left
                .NullText = ""
                .Width = 120
            End With
            TS.GridColumnStyles.Add(ColumnTextBox)

            ColumnTextBox = New DataGridTextBoxColumn
            With ColumnTextBox
                .MappingName = "NOMBRE"
                .HeaderText = "NOMBRE_EMPLEADO"
                .Alignment = HorizontalAlignment.Left
                .NullText = ""
                .Width = 130
            End With
            TS.GridColumnStyles.Add(ColumnTextBox)

            ColumnTextBox = New DataGridTextBoxColumn
            With ColumnTextBox
                .MappingName = "AP_PATERNO"
                .HeaderText = "APELLIDO_PATERNO"
                .Alignment = HorizontalAlignment.Left
                .Width = 120
                .NullText = ""
            End With
            TS.GridColumnStyles.Add(ColumnTextBox)

            ColumnTextBox = New DataGridTextBoxColumn
            With ColumnTextBox
                .MappingName = "AP_MATERNO"
                .HeaderText = "APELLIDO_MATERNO"
                .Alignment = HorizontalAlignment.Left
                .Width = 120
                .NullText = ""
            End With
            TS.GridColumnStyles.Add(ColumnTextBox)

            ColumnTextBox = New DataGridTextBoxColumn
            With ColumnTextBox
                .MappingName = "RFC"
                .HeaderText = "RFC"
                .Alignment = HorizontalAlignment.Left
                .NullText = ""
                .Width = 120
            End With
            TS.GridColumnStyles.Add(ColumnTextBox)

            ColumnTextBox = New DataGridTextBoxColumn
            With ColumnTextBox
                .MappingName = "CURP"
                .HeaderText = "CURP"
                .Alignment = HorizontalAlignment.Left
                .NullText = ""
                .Width = 120
            End With
            TS.GridColumnStyles.Add(ColumnTextBox)

            ColumnTextBox = New DataGridTextBoxColumn
            With ColumnTextBox
                .MappingName = "IMSS"
                .HeaderText = "NUMERO_SEGURIDAD_SOCIAL"
                .Alignment = HorizontalAlignment.Left
                .NullText = ""
                .Width = 120
            End With
            TS.GridColumnStyles.Add(ColumnTextBox)

            ColumnTextBox = New DataGridTextBoxColumn
            With ColumnTextBox
                .MappingName = "TEL_CELULAR"
                .HeaderText = "TELEFONO_CELULAR"
                .Alignment = HorizontalAlignment.Left
                .NullText = ""
                .Width = 120
            End With
            TS.GridColumnStyles.Add(ColumnTextBox)

            ColumnTextBox = New DataGridTextBoxColumn
            With ColumnTextBox
                .MappingName = "CORREO_ELECTRONICO"
                .HeaderText = "CORREO_ELECTRONICO"
                .Alignment = HorizontalAlignment.Left
                .NullText = ""
                .Width = 200
            End With
            TS.GridColumnStyles.Add(ColumnTextBox)

            ColumnTextBox = New DataGridTextBoxColumn
            With ColumnTextBox
                .MappingName = "TARJETA_PENSIONADO"
                .HeaderText = "NUMERO_TARJETA_PENSIONADO"
                .Alignment = HorizontalAlignment.Left
                .NullText = ""
                .Width = 120
            End With
            TS.GridColumnStyles.Add(ColumnTextBox)

            TS.ReadOnly = True
            TS.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens a save dialog starting from the current path. On OK the chosen name becomes both
    ''' txtPath and the layout path; on cancel the layout path is still set from whatever txtPath
    ''' holds.
    ''' </summary>
    Private Sub btnExaminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExaminar.Click

        sfdDestino.FileName = txtPath.Text
        sfdDestino.Filter = "xls Files (*.xls)|*.xls"
        sfdDestino.FilterIndex = 1
        sfdDestino.RestoreDirectory = True


        If sfdDestino.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtPath.Text = sfdDestino.FileName
            NomArchivoTXT = txtPath.Text
        Else
            NomArchivoTXT = txtPath.Text
        End If

    End Sub

    ''' <summary>
    ''' A company change reloads the branches only after Load has finished.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then FiltraPorEmpresa()
    End Sub

    Private Sub chkSucursales_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSucursales.LostFocus
        If lContinua Then
        End If
    End Sub

    Private Sub dtpInicio_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpInicio.ValueChanged, dtpFinal.ValueChanged
        If lContinua Then
        End If
    End Sub

    Private Sub cbxReingresos_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxReingresos.CheckedChanged
        If lContinua Then
        End If
    End Sub

    ''' <summary>
    ''' Builds the branch list and the reingresos flag, then queries workers for the selected
    ''' company, branches, date range and the place in txtLugar. FiltroEmpresa comes from the last
    ''' FiltraPorEmpresa call, so if no company was loaded it is Nothing and its Trim raises into
    ''' the Catch. With rows, the grid is bound and Excel enabled; with no rows or Nothing, the grid
    ''' is cleared and Excel disabled.
    ''' </summary>
    Private Sub FiltraTrabajadores()

        Try
            FiltroSucursales = ArmaCadenaSucursales()
            IncReingresos = IIf(cbxReingresos.Checked, "SI", "NO")
            dtSIVALE = GetTrabajadoresSIVALEAltas_(FiltroEmpresa.Trim, FiltroSucursales.Trim, IncReingresos, dtpInicio.Value, dtpFinal.Value, txtLugar.Text.Trim)

            If Not dtSIVALE Is Nothing AndAlso dtSIVALE.Rows.Count > 0 Then
                dgDatos.DataSource = dtSIVALE
                btnExcel.Enabled = True
            Else
                dgDatos.DataSource = Nothing
                btnExcel.Enabled = False
            End If

            ' The count reads 0 when the query returned Nothing.
            Label7.Text = "Registros : " & If(dtSIVALE Is Nothing, 0, dtSIVALE.Rows.Count)
        Catch ex As Exception
            MessageBox.Show("FiltraTrabajadores : " & ex.Message)
        End Try
    End Sub
#End Region


#Region "FUNCIONES DE APOYO"
    ''' <summary>
    ''' Clears the grid, drops the worker table and resets the counter label.
    ''' </summary>
    Private Sub LimpiaConsulta()
        dgDatos.DataSource = Nothing
        dtSIVALE = Nothing
        Label7.Text = "Registros : 0"
    End Sub


    ''' <summary>
    ''' Ñ, ñ and accented or umlauted vowels become unaccented capitals, apostrophes become
    ''' spaces, and the result is trimmed. Only the replaced letters change case: "José" becomes
    ''' "JosE".
    ''' </summary>
    Public Function QuitaCaracteres(ByVal Cadena As String) As String
        ' String.Replace compares ordinally and by case, so each lower- and upper-case letter
        ' needs its own call. A Nothing argument raises, and callers turn DBNull into "" before
        ' calling.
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

#End Region

#Region "EXPORTAR"

    ''' <summary>
    ''' Copies the grid into a new Excel workbook through late-bound COM automation, so Excel must
    ''' be installed. Headers and column names come from the grid's first table style rather than
    ''' from the DataTable, so only styled columns are exported, in the style's order. The arrays
    ''' hold at most 100 of them.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)

        Dim i As Integer
        Dim r As DataRow
        Dim c As DataColumn
        Dim j As Integer
        Dim TS As DataGridTableStyle
        Dim Col As DataGridColumnStyle
        Dim arr(99) As String
        Dim arr2(99) As String
        Dim ArcExcel As Object

        Dim x As Integer
        Dim xx As Long
        Dim Valor As String

        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            xx = -4143
            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
            i = 1
            j = 0
            x = 0

            If Not Datos.TableStyles(0) Is Nothing Then
                TS = Datos.TableStyles(0)

                ' x counts the styled columns and bounds both loops below.
                For Each Col In TS.GridColumnStyles
                    arr(x) = Col.HeaderText
                    arr2(x) = Col.MappingName
                    x = x + 1
                Next

            End If


            ' Excel cells are 1-based: row 1 holds the headers, data starts at row 2, and grid
            ' column j goes to Excel column j + 1.
            ArcExcel = CreateObject("Excel.Application")
            With ArcExcel
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

                For j = 0 To x - 1
                    .Cells(i, j + 1).Value = arr(j)
                Next
                i = i + 1

                ' DataSource must be a DataTable for this cast; FiltraTrabajadores binds dtSIVALE
                ' here.
                For Each r In CType(Datos.DataSource, DataTable).Rows

                    j = 1
                    For j = 0 To x - 1

                        ' Each value is cleaned as in the text layout and prefixed with an
                        ' apostrophe, so Excel stores it as text and keeps leading zeros: "00123"
                        ' stays "00123" instead of becoming 123.
                        Valor = IIf(IsDBNull(r.Item(arr2(j))), "", r.Item(arr2(j)))
                        Valor = QuitaCaracteres(Valor)

                        .Cells(i, j + 1).Value = "'" & Valor

                    Next

                    i = i + 1

                Next

                ' The workbook is left open and visible for the user; ReleaseComObject below drops
                ' this form's reference without closing Excel.
                ArcExcel.Visible = True
            End With
            MessageBox.Show("El archivo " & NomArchivoXLS & " se genero satisfactoriamente")

            System.Runtime.InteropServices.Marshal.ReleaseComObject(ArcExcel)

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Exports the grid as currently bound; NomArchivoXLS is taken from txtPath and appears in the
    ''' closing message.
    ''' </summary>
    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        NomArchivoXLS = txtPath.Text.Trim
        ExportaDataGridToExcel(dgDatos)
    End Sub

#End Region


End Class
End Namespace
