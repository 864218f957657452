' Code-behind for a Windows Forms screen that prepares bank payroll dispersal files. It reads bank
' and payroll-period data from in-memory catalog tables, fills the bank detail text boxes and
' builds the output file path from the selected bank code. The operation combo switches between
' payroll mode (index 0) and transfer mode (index 1). In transfer mode, checked branches and a
' date range filter the employee list through SelEmpleados. Several handlers rebuild the output
' path whenever one of its inputs changes. Shared padding helpers format fixed-width fields, and
' two stored-procedure wrappers return DataTables.
Imports System.Data.SqlClient

Imports LORVAVEX.ZALBENO.LAYOUTS.CLSCFDI33

Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.BandedGrid


Imports LORVAVEX.ZALBENO.LAYOUTS.MOD_GLOBAL

Namespace ESPIRIT.LAYOUTS
Partial Public Class NL9I0010
    Inherits System.Windows.Forms.Form

#Region " OPERACIONES EN LA BASE DE DATOS"
    'Modificado 27-Sep-2016
    Private Sub MuestraPeriodo()
        ' Catalogos (Sistema de Tablas)
        Dim dRowNomina As DataRow

        ' The period is only looked up when the first pay-frequency entry is selected; any other
        ' frequency blanks the label and leaves _PeriodoActual at its previous value.
        If cmbFrecuenciasPago.SelectedIndex = 0 Then
            With dRowNomina
                ' Looks up the payroll type by its trimmed, upper-cased key; the first match is
                ' used, so a key with no row in dtTIPONOMINA makes the index on the next line
                ' throw.
                Dim rowsTipoNom As DataRow() = dtTIPONOMINA.Select("CLAVE_NOMINA = '" & CveTipoNomina.ToUpper.Trim & "'")
                dRowNomina = rowsTipoNom(0)
                ' _PeriodoActual keeps the bare period key for later use, while the label below
                ' shows it as "period ( start al end )", with DBNull parts shown as empty text.
                _PeriodoActual = IIf(Not IsDBNull(dRowNomina.Item("periodo_actual")), Trim(dRowNomina.Item("periodo_actual")), "")
                lblPeriodo.Text = IIf(Not IsDBNull(dRowNomina.Item("periodo_actual")), Trim(dRowNomina.Item("periodo_actual")), "") & " ( " & _
                                        IIf(Not IsDBNull(dRowNomina.Item("fecha_inicial")), Trim(dRowNomina.Item("fecha_inicial")), "") & " al " & _
                                        IIf(Not IsDBNull(dRowNomina.Item("fecha_final")), Trim(dRowNomina.Item("fecha_final")), "") & " )"
            End With
        Else
            lblPeriodo.Text = ""
        End If
    End Sub

    Private Sub MuestraPropiedades()
        ' Catalogos (Sistema de Tablas)
        Dim dRowBanco As DataRow

        With dRowBanco
            ' The bank row is found by the combo's SelectedValue; the value must exist in
            ' dtBANCOS, because an empty result makes rowsTipoNom(0) throw.
            Dim rowsTipoNom As DataRow() = dtBANCOS.Select("CLAVE = '" & cmbBancos.SelectedValue.ToString() & "'")
            dRowBanco = rowsTipoNom(0)
            ' Every bank field is trimmed and DBNull becomes an empty string, so the text boxes
            ' never hold a null.
            txtClaveBanco.Text = IIf(Not IsDBNull(dRowBanco.Item("clave_banco")), Trim(dRowBanco.Item("clave_banco")), "")
            txtSucursal.Text = IIf(Not IsDBNull(dRowBanco.Item("clave_sucursal")), Trim(dRowBanco.Item("clave_sucursal")), "")
            txtContrato.Text = IIf(Not IsDBNull(dRowBanco.Item("numero_contrato")), Trim(dRowBanco.Item("numero_contrato")), "")
            txtCliente.Text = IIf(Not IsDBNull(dRowBanco.Item("numero_cliente")), Trim(dRowBanco.Item("numero_cliente")), "")
            txtCtaCargo.Text = IIf(Not IsDBNull(dRowBanco.Item("cuenta_cargo")), Trim(dRowBanco.Item("cuenta_cargo")), "")
            txtGestora.Text = IIf(Not IsDBNull(dRowBanco.Item("clave_gestora")), Trim(dRowBanco.Item("clave_gestora")), "")

            txtProdVales.Text = IIf(Not IsDBNull(dRowBanco.Item("clave_prod_vales")), Trim(dRowBanco.Item("clave_prod_vales")), "")
            txtProdNomina.Text = IIf(Not IsDBNull(dRowBanco.Item("clave_prod_nomina")), Trim(dRowBanco.Item("clave_prod_nomina")), "")
            txtSucursalKit.Text = IIf(Not IsDBNull(dRowBanco.Item("sucursal_kit")), Trim(dRowBanco.Item("sucursal_kit")), "")
        End With

        ' The output path is rebuilt here because the file name for bank code 01 is built from
        ' txtCliente, which was just refilled.
        CreaArchivoTXT()
    End Sub

    '*SOLO APLICAN PARA EL BANCO BBVA
    Private Sub btnSucursales_Click(sender As Object, e As EventArgs) Handles btnSucursales.Click, btnSelEmp.Click
        ' One handler serves both buttons, and sender tells them apart. Only the branch toggle
        ' refilters employees, because the employee list depends on the checked branches.
        If sender Is btnSucursales Then
            selecdeselec(sender, chklSucursales, btnSucursales, e, 1)

            FiltraEmpleados()
        ElseIf sender Is btnSelEmp Then
            selecdeselec(sender, ckbEmpleados, btnSelEmp, e, 1)
        End If
    End Sub

    '*Crea el nombre del archivo de salida
    Private Sub CreaArchivoTXT()
        ' The base folder is the user's Documents folder (SpecialFolder.Personal), so every
        ' generated path lands there unless the user changes txtPath.
        Dim vathide As String
        vathide = Environment.GetFolderPath(Environment.SpecialFolder.Personal)

        ' Each bank code maps to a fixed file name and a file-dialog filter string in
        ' "description|pattern" form. A code not listed leaves fileName and FiltroFiles at their
        ' previous values, and txtPath still receives that old name.
        Select Case cmbBancos.SelectedValue
            Case "01"
                ' Code 01 is the only bank whose name holds user data. For example, with client
                ' "1234" and sequence "05", operation 0 gives "<Documents>\NI123405.PAG" and any
                ' other operation gives the same name with ".ALT".
                If (cmbOperacion.SelectedIndex = 0) Then
                    fileName = vathide.Trim & "\NI" & txtCliente.Text.Trim & _
                               txtConsecutivo.Text.Trim & ".PAG"
                    FiltroFiles = "PAG Files (*.pag)|*.pag"
                Else
                    fileName = vathide.Trim & "\NI" & txtCliente.Text.Trim & _
                                                 txtConsecutivo.Text.Trim & ".ALT"
                    FiltroFiles = "PAG Files (*.alt)|*.alt"
                End If
            Case "02"
                fileName = vathide.Trim & "\pagnom00.txt"
                FiltroFiles = "TXT Files (*.txt)|*.txt"
            Case "03"
                fileName = vathide.Trim & "\banamexC.txt"
                FiltroFiles = "TXT Files (*.txt)|*.txt"
            Case "04"
                fileName = vathide.Trim & "\banamexD.txt"
                FiltroFiles = "TXT Files (*.txt)|*.txt"
            Case "04A"
                fileName = vathide.Trim & "\banamex_altalix.txt"
                FiltroFiles = "TXT Files (*.txt)|*.txt"
            Case "04B"
                fileName = vathide.Trim & "\banamex_dalmemex.txt"
                FiltroFiles = "TXT Files (*.txt)|*.txt"
            Case "04C"
                fileName = vathide.Trim & "\banamex_promotora.txt"
                FiltroFiles = "TXT Files (*.txt)|*.txt"
            Case "05"
                fileName = vathide.Trim & "\pagnom00.txt"
                FiltroFiles = "TXT Files (*.txt)|*.txt"
            Case "06"
                fileName = vathide.Trim & "\bancomer.txt"
                FiltroFiles = "TXT Files (*.txt)|*.txt"
            Case "07" ' Bancomer
                fileName = vathide.Trim & "\bancomer.txt"
                FiltroFiles = "TXT Files (*.txt)|*.txt"
            Case "08" ' Bancomer
                fileName = vathide.Trim & "\bancomer.txt"
                FiltroFiles = "TXT Files (*.txt)|*.txt"
            Case "09" ' BBVA Bancomer
                fileName = vathide.Trim & "\bancomer.txt"
                FiltroFiles = "TXT Files (*.txt)|*.txt"
            Case "10" ' BANORTE
                fileName = vathide.Trim & "\pagnom00.txt"
                FiltroFiles = "TXT Files (*.txt)|*.txt"
            Case "11" ' BBVA Bancomer
                fileName = vathide.Trim & "\bancomer.txt"
                FiltroFiles = "TXT Files (*.txt)|*.txt"
            Case "12" ' BBVA Bancomer
                fileName = vathide.Trim & "\bancomer.txt"
                FiltroFiles = "TXT Files (*.txt)|*.txt"
            Case "13" ' Hsbc
                fileName = vathide.Trim & "\hsbc.xls"
                FiltroFiles = "XLS Files (*.xls)|*.xls"
            Case "15" ' Banregio TXT
                fileName = vathide.Trim & "\banregio.txt"
                FiltroFiles = "TXT Files (*.txt)|*.txt"
            Case "22" ' Banregio EXCEL
                fileName = vathide.Trim & "\Banregio.xls"
                FiltroFiles = "XLS Files (*.xls)|*.xls"
        End Select

        ' fileName is a class field, so the path built here is shared with the code that later
        ' writes the file.
        txtPath.Text = fileName
    End Sub

    Private Sub txtConsecutivo_LostFocus(sender As Object, e As EventArgs) Handles txtConsecutivo.LostFocus
        ' The sequence number is part of the bank 01 file name, so the path is refreshed once the
        ' user leaves the box.
        CreaArchivoTXT()
    End Sub

    Private Sub txtConsecutivo_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtConsecutivo.KeyPress
        ' SoloNumeros returns 0 for any key that is neither a digit nor backspace, and marking the
        ' event Handled drops that keystroke from the text box.
        Dim data As Short = Asc(e.KeyChar)
        data = SoloNumeros(data, CType(sender, TextBox).Text)
        If Not data = 0 Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    Private Sub cmbOperacion_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbOperacion.SelectedIndexChanged
        ' The enable state is set first, and the path is rebuilt after it because the bank 01
        ' extension depends on the same operation index.
        HabilitaDesabilita()
        CreaArchivoTXT()
    End Sub

    Private Sub HabilitaDesabilita()
        ' Operation index 0 enables the payment-form and payroll-type controls and disables the
        ' date range, lot and employee selection; any other index reverses all of these.
        cmbFormaPago.Enabled = IIf(cmbOperacion.SelectedIndex = 0, True, False)
        Label17.Enabled = IIf(cmbOperacion.SelectedIndex = 0, True, False)
        cmbTipoNomina.Enabled = IIf(cmbOperacion.SelectedIndex = 0, True, False)
        Label7.Enabled = IIf(cmbOperacion.SelectedIndex = 0, True, False)

        Label18.Enabled = IIf(cmbOperacion.SelectedIndex = 0, False, True)
        Label19.Enabled = IIf(cmbOperacion.SelectedIndex = 0, False, True)
        dtpDel.Enabled = IIf(cmbOperacion.SelectedIndex = 0, False, True)
        dtpAl.Enabled = IIf(cmbOperacion.SelectedIndex = 0, False, True)
        Label21.Enabled = IIf(cmbOperacion.SelectedIndex = 0, False, True)
        txtlote.Enabled = IIf(cmbOperacion.SelectedIndex = 0, False, True)
        ckbEmpleados.Enabled = IIf(cmbOperacion.SelectedIndex = 0, False, True)
        btnSelEmp.Enabled = IIf(cmbOperacion.SelectedIndex = 0, False, True)
    End Sub

    '**
    '* Filtra empleados para el detalle
    '* para transferencias
    Private Sub FiltraEmpleados()
        ' Only transfer mode (operation index 1) filters employees; in any other mode the call
        ' does nothing.
        If cmbOperacion.SelectedIndex = 1 Then

            If chklSucursales.CheckedItems.Count > 0 Then
                ' Builds an IN clause over the checked branches; for example, values "01" and "02"
                ' give "kdx.cve111 in ('01','02')".
                FiltroSucursales = armaCadenaSQL(chklSucursales, "kdx.cve111", "(", ")")
                ' The employee query uses the shared company filter, the branch clause, the
                ' selected bank and the inclusive date range taken from the two pickers.
                dtEmpleados = SelEmpleados(FiltroEmpresa.Trim, FiltroSucursales.Trim, CType(cmbBancos.SelectedValue, String), dtpDel.Value, dtpAl.Value)
                If Not IsNothing(dtEmpleados.Rows) Then
                    ckbEmpleados.DataSource = dtEmpleados
                    ckbEmpleados.DisplayMember = "NOMBRE"
                    ckbEmpleados.ValueMember = "CLAVE"
                Else
                    ckbEmpleados.DataSource = Nothing
                End If
            Else
                ckbEmpleados.DataSource = Nothing

                ' With no branch checked, the employee list is unbound before the warning so no
                ' stale employees stay selectable.
                MessageBox.Show("Debe seleccionar Sucursal", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            ' The employee list and its toggle button are enabled only while the list is bound.
            ckbEmpleados.Enabled = IIf(ckbEmpleados.DataSource IsNot Nothing, True, False)
            btnSelEmp.Enabled = IIf(ckbEmpleados.DataSource IsNot Nothing, True, False)
        End If
    End Sub

    Private Sub dtpDel_ValueChanged(sender As Object, e As EventArgs) Handles dtpDel.ValueChanged
        ' Keeps the start date on or before the end date by pulling the end date forward. That
        ' assignment raises dtpAl_ValueChanged, which refilters as well, so the filter can run
        ' twice for one edit.
        If (dtpDel.Value > dtpAl.Value) Then
            dtpAl.Value = dtpDel.Value
        End If
        FiltraEmpleados()
    End Sub

    Private Sub dtpAl_ValueChanged(sender As Object, e As EventArgs) Handles dtpAl.ValueChanged
        ' Mirror of the start-date rule: an end date earlier than the start drags the start back,
        ' which again triggers the other handler's refilter.
        If (dtpAl.Value < dtpDel.Value) Then
            dtpDel.Value = dtpAl.Value
        End If
        FiltraEmpleados()
    End Sub

    Private Sub chklSucursales_LostFocus(sender As Object, e As EventArgs) Handles chklSucursales.LostFocus
        ' Refilters when the user leaves the branch list, so checking boxes does not requery on
        ' every click.
        FiltraEmpleados()
    End Sub

    Private Sub PreparaTrab()
        Try
            ' CargaTrab is called with "B" and an empty key before the loop, and then with "I"
            ' once for each checked employee key.
            CargaTrab("B", "")

            Dim i As Integer
            Dim j As Integer
            Dim Prepara As String

            ' Each checked index is selected in turn so that SelectedValue yields the ValueMember
            ' key (CLAVE). As a side effect, the last checked employee is left selected.
            With ckbEmpleados.CheckedIndices
                For i = 0 To .Count - 1
                    ckbEmpleados.SelectedIndex = .Item(i)
                    Prepara = ckbEmpleados.SelectedValue
                    CargaTrab("I", Prepara.Trim())
                    j = 0
                    Do
                        Prepara = ""
                        j += 1
                    Loop While (j <= 2000)
                Next
            End With
        Catch ex As Exception
            ' Any failure stops the remaining employees and is only reported in a message box, so
            ' the caller is not told that the preparation was partial.
            MessageBox.Show("PreparaTrab : " & ex.Message)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Valor enables or disables every input together. The bank detail boxes and period label are
    ''' cleared in both cases, so re-enabling shows empty fields until MuestraPropiedades and
    ''' MuestraPeriodo run again.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        cmbOperacion.Enabled = Valor
        cmbProducto.Enabled = Valor
        cmbBancos.Enabled = Valor
        cmbFormaPago.Enabled = Valor
        cmbTipoNomina.Enabled = Valor
        dtpFechaAplica.Enabled = Valor
        txtConsecutivo.Enabled = Valor
        btnSucursales.Enabled = Valor
        txtlote.Enabled = Valor
        txtPath.Enabled = Valor
        btnExaminar.Enabled = Valor
        btnSelEmp.Enabled = Valor
        btnAceptar.Enabled = Valor
        cmbImpDispersar.Enabled = Valor
        cmbFrecuenciasPago.Enabled = Valor

        txtClaveBanco.Enabled = Valor
        txtSucursal.Enabled = Valor
        txtContrato.Enabled = Valor
        txtCliente.Enabled = Valor
        txtCtaCargo.Enabled = Valor
        txtGestora.Enabled = Valor
        txtProdVales.Enabled = Valor
        txtProdNomina.Enabled = Valor
        txtSucursalKit.Enabled = Valor
        lblPeriodo.Enabled = Valor

        txtClaveBanco.Text = ""
        txtSucursal.Text = ""
        txtContrato.Text = ""
        txtCliente.Text = ""
        txtCtaCargo.Text = ""
        txtGestora.Text = ""
        txtProdVales.Text = ""
        txtProdNomina.Text = ""
        txtSucursalKit.Text = ""
        lblPeriodo.Text = ""
    End Sub

#Region "FUNCIONES"
    '* ===================================================================================== *
    '* Name      : SoloNumeros				  	                        					         *
    '* Objetivo  : Valida que los carácteres de captura sean números  	                     *
    '*============================================================================================ *
    Function SoloNumeros(ByVal KeyAscii As Short, ByVal texto As String) As Short
        ' Backspace (ASCII 8) is passed through first so the user can still delete characters.
        If KeyAscii = 8 Then
            SoloNumeros = KeyAscii
            Exit Function
        End If

        ' InStr returns 0 when the character is not a digit, and 0 tells the KeyPress handler to
        ' reject the key; the texto argument does not affect the result.
        If InStr("1234567890", Chr(KeyAscii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = KeyAscii
        End If
    End Function

    ' ======================================================================================== *
    ' Name      : InsertaCaracterEnNumero				                        *
    ' Objetivo  : Ayuda a construir el archivo de texto a partir de los datos *
    '           : de la nómina.                                               *
    ' ======================================================================================== *
    Public Shared Function InsertaCaracterEnNumero(ByVal Numero As Double, ByVal Longitud As Integer, ByVal Lado As Integer, ByVal Caracter As String) As String
        Dim I As Integer
        Dim NumeroCaracteres As Integer
        Dim CadenaSalida As String = ""

        ' Only the first character of Caracter is used as padding.
        Caracter = Mid(Caracter, 1, 1)

        ' Lado 0 pads on the left and any other value pads on the right. Length is measured on
        ' CStr(Numero), so the culture's decimal separator counts as a character.
        If (Lado = 0) Then
            ' Worked example: Numero 123.5, Longitud 8, Lado 0, Caracter "0" gives CStr "123.5" (5
            ' chars), 3 pad characters and "000123.5". A number longer than Longitud gets no
            ' padding and is not cut.
            NumeroCaracteres = Longitud - Len(CStr(Numero))

            For I = 0 To NumeroCaracteres - 1
                CadenaSalida &= Caracter
            Next

            CadenaSalida &= Numero

        Else
            NumeroCaracteres = Longitud - Len(CStr(Numero))

            For I = 0 To NumeroCaracteres - 1
                CadenaSalida &= Caracter
            Next

            CadenaSalida = Numero & CadenaSalida

        End If

        InsertaCaracterEnNumero = CadenaSalida
    End Function


    ' ======================================================================================== *
    ' Name      : InsertaCaracterEnCadena				                        *
    ' Objetivo  : Ayuda a construir el archivo de texto a partir de los datos *
    '           : de la nómina.                                               *
    ' ======================================================================================== *
    Public Shared Function InsertaCaracterEnCadena(Cadena As String, ByVal Longitud As Integer, ByVal Lado As Integer, ByVal Caracter As String) As String
        Dim I As Integer
        Dim NumeroCaracteres As Integer
        Dim CadenaSalida As String = ""

        Caracter = Mid(Caracter, 1, 1)
        ' The text is trimmed before measuring, so surrounding spaces never count toward the
        ' width; for example, "ABC ", 6, Lado 1, " " gives "ABC   ".
        Cadena = Cadena.Trim

        If (Lado = 0) Then
            NumeroCaracteres = Longitud - Len(Cadena)

            For I = 0 To NumeroCaracteres - 1
                CadenaSalida &= Caracter
            Next

            CadenaSalida &= Cadena

        Else
            ' When the trimmed text is already Longitud or longer, the loop runs zero times and
            ' the text is returned whole, not truncated.
            NumeroCaracteres = Longitud - Len(Cadena)

            For I = 0 To NumeroCaracteres - 1
                CadenaSalida &= Caracter
            Next

            CadenaSalida = Cadena & CadenaSalida

        End If

        InsertaCaracterEnCadena = CadenaSalida
    End Function

    Private Sub selecdeselec(ByVal sender As Object, ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal e As System.EventArgs, ByVal opcion As Integer)
        ' The toggle is decided by whether anything is checked: with none checked it checks all;
        ' with some or all checked it unchecks all. The button caption is swapped between
        ' "Seleccionar" and "Deseleccionar" to match.
        If chkList.CheckedItems.Count = 0 Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Seleccionar", "Deseleccionar")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Deseleccionar", "Seleccionar")
        End If
    End Sub

    Private Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim Item As Integer
        For Item = 0 To chkList.Items.Count - 1
            ' Both the check state and the checked flag are set for each item, so every item ends
            ' up fully checked.
            chkList.SetItemCheckState(Item, CheckState.Checked)
            chkList.SetItemChecked(Item, True)
        Next
    End Sub

    Private Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim Item As Integer
        For Item = 0 To chkList.Items.Count - 1
            ' Same pattern as CheckListItems_, leaving every item fully unchecked.
            chkList.SetItemCheckState(Item, CheckState.Unchecked)
            chkList.SetItemChecked(Item, False)
        Next
    End Sub
    ''' <summary>
    ''' Construye el filtro de valores
    ''' </summary>
    Public Function armaCadenaSQL(chkList As CheckedListBox, campo As String, startChar As String, endChar As String) As String
        ' The result has the form "campo in " + startChar + quoted values + endChar.
        ' FiltraEmpleados calls it only when at least one item is checked, so the final character
        ' stripped below is always a trailing comma.
        Dim filtro As String = campo + " in " & startChar
        Dim IndexOfItemsChecked As CheckedListBox.CheckedItemCollection = chkList.CheckedItems

        With IndexOfItemsChecked
            For Item As Integer = 0 To .Count - 1
                ' Selecting each checked item makes SelectedValue return its ValueMember value
                ' instead of its display text; this moves the list's selection as a side effect.
                chkList.SelectedItem = .Item(Item)
                filtro += "'" + chkList.SelectedValue.ToString.Trim + "',"
            Next Item

            ' Mid removes the last character, which is the comma after the final quoted value,
            ' before the closing character is appended.
            filtro = Mid(filtro, 1, Len(filtro) - 1)
            filtro += endChar
        End With

        Return filtro
    End Function
    '------------------------------------------
    'Procedimientos para el Layout GENERAL de carga a Excel
    '------------------------------------------  
    Private Function AfectaFechaAplicacionPeriodo(ByVal Empresa As String, ByVal Nomina As String, ByVal Periodo As String, ByVal Fecha As Date) As DataTable
        Dim dataS As DataTable = New DataTable
        Dim connection As SqlConnection
        Dim command As SqlCommand
        Dim adapter As SqlDataAdapter
        Try
            connection = New SqlConnection(MOD_GLOBAL.gCONFIG.SystemConnectionString)
            connection.Open()

            command = New SqlCommand()
            command.Connection = connection
            ' CommandTimeout is measured in seconds, so long-running procedures are allowed to
            ' finish.
            command.CommandTimeout = 30000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_LAY_AfectaFechaAplicacionPeriodo_"

            ' The four values are passed as stored-procedure parameters, with the string keys
            ' trimmed first.
            command.Parameters.Add("@CLAVE_EMPRESA", Empresa.Trim)
            command.Parameters.Add("@CLAVE_NOMINA", Nomina.Trim)
            command.Parameters.Add("@CLAVE_PERIODO", Periodo.Trim)
            command.Parameters.Add("@FECHA", Fecha)

            adapter = New SqlDataAdapter(command)
            adapter.Fill(dataS)

            ' The return value is set only after Fill succeeds. After an exception the message box
            ' is shown and the function returns Nothing, so callers must check for it.
            AfectaFechaAplicacionPeriodo = dataS
        Catch ex As Exception
            MessageBox.Show("AfectaFechaAplicacionPeriodo : " & ex.Message)
        Finally
            ' Disposing in Finally closes the connection on both success and failure; Fill leaves
            ' an already opened connection open, so this is the only place it is released.
            If connection IsNot Nothing Then connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same open, call and fill pattern as AfectaFechaAplicacionPeriodo, with a larger parameter
    ''' set. String filters are trimmed, while the frequency, status, amount option and dates are
    ''' passed unchanged.
    ''' </summary>
    Private Function GetDatosToBancosGeneral(ByVal ClaveNomina As String, ByVal FiltroCompania As String, ByVal FiltroSucursal As String, ByVal Banco As String, ByVal Producto As String _
                                             , ByVal FormaPago As String _
                                             , ByVal ProdVales As String, ByVal ProdNomina As String _
                                             , ByVal TipoFrecuencia As Integer _
                                             , ByVal CategoriaNom As String _
                                             , ByVal FechaDel As Date, ByVal FechaAl As Date _
                                             , ByVal EstadoFin As Integer, ByVal ImpDispersar As Integer) As DataTable

        Dim data As DataTable = New DataTable
        Dim connection As SqlConnection
        Dim command As SqlCommand
        Dim adapter As SqlDataAdapter
        Try

            connection = New SqlConnection(MOD_GLOBAL.gCONFIG.SystemConnectionString)
            connection.Open()

            command = New SqlCommand()
            command.Connection = connection
            command.CommandTimeout = 30000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CLS_LAYOUT_GetDatosToTransferenciaGeneral_"

            command.Parameters.Add("@CLAVE_NOMINA", ClaveNomina.Trim)
            command.Parameters.Add("@CLAVE_EMPRESA", FiltroCompania.Trim)
            ' FiltroSucursal carries a prebuilt clause text such as the output of armaCadenaSQL,
            ' not a single branch key.
            command.Parameters.Add("@FiltroSucursal", FiltroSucursal.Trim)

            command.Parameters.Add("@BANCO", Banco.Trim)
            command.Parameters.Add("@PRODUCTO", Producto.Trim)
            command.Parameters.Add("@FORMAPAGO", FormaPago.Trim)
            command.Parameters.Add("@PRODVALES", ProdVales.Trim)
            command.Parameters.Add("@PRODNOMINA", ProdNomina.Trim)
            command.Parameters.Add("@FRECUENCIA", TipoFrecuencia)
            command.Parameters.Add("@CATEGORIA", CategoriaNom.Trim)
            command.Parameters.Add("@FECDEL", FechaDel)
            command.Parameters.Add("@FECAL", FechaAl)
            command.Parameters.Add("@ESTADOFIN", EstadoFin)
            command.Parameters.Add("@IMPDISPERSAR", ImpDispersar)

            adapter = New SqlDataAdapter(command)
            adapter.Fill(data)

            ' As in AfectaFechaAplicacionPeriodo, the table is returned only on success, and a
            ' failure yields Nothing after the error message.
            GetDatosToBancosGeneral = data
        Catch ex As Exception
            MessageBox.Show("GetDatosToTransferBancos : " & ex.Message)
        Finally
            If connection IsNot Nothing Then connection.Dispose()
        End Try
    End Function
#End Region

End Class
End Namespace
