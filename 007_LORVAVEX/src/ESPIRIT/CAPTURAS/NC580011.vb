' Adds or edits one branch record of a company in a Windows form. The caller sets Operacion,
' CveEmpresa, CveSucursal and usuario before the form loads. Load fills the three product combos
' and the employer-registration combo. Only when Operacion is "E" does it read the stored branch
' into the controls, with the key box locked. Accept validates the inputs, copies every control
' into a new CLS_GENERAL and saves through ActualizaSucursales. Opening an edit and a successful
' save each build text in _descripcionBITA and pass it to CreaBitacora, which writes an audit row.
Namespace ESPIRIT.CAPTURAS
Public Class NC580011

    ''' <summary>
    ''' dtSUCURSALES holds the branch loaded for editing. ValidaExiste fills dtSUCURSALES2 on its
    ''' own, so the duplicate check never replaces the loaded data.
    ''' </summary>
    Dim dtSUCURSALES As New DataTable
    Dim dtSUCURSALES2 As New DataTable
    Dim dtREGPATRONAL As New DataTable

    Private _operacion As String
    Private _usuario As String
    Private _cveempresa As String
    Private _cvesucursal As String

    ''' <summary>
    ''' A new instance is created on every accept click, so no values carry over from an earlier
    ''' save.
    ''' </summary>
    Dim mSUCURSAL As CLS_GENERAL

    Dim dtRECIBONET As New DataTable
    Dim dtAUDITANET As New DataTable
    Dim dtGUARDATA As New DataTable

    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property

    Public Property Operacion() As String
        Get
            Return _operacion
        End Get
        Set(ByVal Value As String)
            _operacion = Value
        End Set
    End Property

    Public Property CveEmpresa() As String
        Get
            Return _cveempresa
        End Get
        Set(ByVal Value As String)
            _cveempresa = Value
        End Set
    End Property

    Public Property CveSucursal() As String
        Get
            Return _cvesucursal
        End Get
        Set(ByVal Value As String)
            _cvesucursal = Value
        End Set
    End Property

    ''' <summary>
    ''' Shared buffer that TomaDatos and btnAceptar_Click fill just before each call to
    ''' CreaBitacora, which reads it and cuts it to 2000 characters.
    ''' </summary>
    Private _descripcionBITA As String

    ''' <summary>
    ''' Operacion and the two keys must already be set here, because SetCatalogosGenerales uses them
    ''' to decide whether to load an existing branch. Any failure is shown in a message box and the
    ''' form stays open.
    ''' </summary>
    Private Sub NC580011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            Dim Copyright = My.Application.Info.Copyright.ToString.Trim
            Dim Version = "19.12.10.1418"
            sbpMensaje.Text = Version.Trim()
            ' The form becomes visible before the catalog queries run.
            Me.Show()
            SetCatalogosGenerales()
            txtCveSucursal.Focus()
        Catch ex As Exception
            MessageBox.Show("NC580011_Load : " & ex.Message)
        End Try

    End Sub

    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' The ID and commission boxes are set to "0" first, so they keep that value in add mode. In
    ''' edit mode TomaDatos overwrites them with stored values.
    ''' </summary>
    Private Sub SetCatalogosGenerales()

        txtIDProyRn.Text = "0"
        txtComMan.Text = "0"

        dtRECIBONET = CLS_CATALOGOS.GetSatelitesByProductoId("R", 0)
        dtAUDITANET = CLS_CATALOGOS.GetSatelitesByProductoId("A", 0)
        dtGUARDATA = CLS_CATALOGOS.GetSatelitesByProductoId("G", 0)

        cmbReciboNet.DataSource = dtRECIBONET
        cmbReciboNet.DisplayMember = "REFERENCIA"
        cmbReciboNet.ValueMember = "ID"
        ' Index 0 selects the first catalog row, so a combo always has a selection even when
        ' nothing is loaded afterwards.
        cmbReciboNet.SelectedIndex = 0

        cmbAuditaNet.DataSource = dtAUDITANET
        cmbAuditaNet.DisplayMember = "REFERENCIA"
        cmbAuditaNet.ValueMember = "ID"
        cmbAuditaNet.SelectedIndex = 0

        cmbGuardata.DataSource = dtGUARDATA
        cmbGuardata.DisplayMember = "REFERENCIA"
        cmbGuardata.ValueMember = "ID"
        cmbGuardata.SelectedIndex = 0

        dtREGPATRONAL = CLS_GENERAL.GetCatRegPatronalSuc()
        cmbRegPatronal.DataSource = dtREGPATRONAL
        cmbRegPatronal.DisplayMember = "descripcion"
        cmbRegPatronal.ValueMember = "cve13"
        cmbRegPatronal.SelectedIndex = 0

        ' Only "E" loads an existing record. Any other value leaves the form blank for a new
        ' branch.
        If Operacion = "E" Then
            TomaDatos()
        End If

    End Sub

    ''' <summary>
    ''' The key box is disabled first, so an edited branch cannot be renamed. The key sent to the
    ''' query is upper-cased and trimmed.
    ''' </summary>
    Private Sub TomaDatos()

        Dim r As DataRow
        Dim Drs() As DataRow

        txtCveSucursal.Enabled = False

        dtSUCURSALES = CLS_GENERAL.GetCatSucursales(_cveempresa.ToUpper.Trim(), _cvesucursal.ToUpper.Trim())

        ' Doubling single quotes keeps a key such as O'X from breaking the DataTable.Select
        ' filter. Only the first matching row is used.
        Drs = dtSUCURSALES.Select("cve16 = '" & _cvesucursal.ToUpper.Trim().Replace("'", "''") & "'")

        r = Drs(0)

        ' The stored value is matched against the cve13 ValueMember of the registration catalog. A
        ' blank field selects nothing.
        cmbRegPatronal.SelectedValue = IIf(Not IsDBNull(r("txt163")), Trim(r("txt163")), "")
        txtCveSucursal.Text = IIf(Not IsDBNull(r("cve16")), Trim(r("cve16")), "")
        txtDescripcion.Text = IIf(Not IsDBNull(r("txt12")), Trim(r("txt12")), "")
        txtCalle.Text = IIf(Not IsDBNull(r("txt318")), Trim(r("txt318")), "")
        txtNumero.Text = IIf(Not IsDBNull(r("txt389")), Trim(r("txt389")), "")
        txtColonia.Text = IIf(Not IsDBNull(r("txt317")), Trim(r("txt317")), "")
        txtPoblacion.Text = IIf(Not IsDBNull(r("txt316")), Trim(r("txt316")), "")
        txtMunicipio.Text = IIf(Not IsDBNull(r("txt315")), Trim(r("txt315")), "")
        txtEstado.Text = IIf(Not IsDBNull(r("txt314")), Trim(r("txt314")), "")
        txtCp.Text = IIf(Not IsDBNull(r("num148")), Trim(r("num148")), "")
        txtTelefono1.Text = IIf(Not IsDBNull(r("num149")), Trim(r("num149")), "")
        txtTelefono2.Text = IIf(Not IsDBNull(r("num150")), Trim(r("num150")), "")
        txtTelefono3.Text = IIf(Not IsDBNull(r("num151")), Trim(r("num151")), "")

        txtNomComercial.Text = IIf(Not IsDBNull(r("nomcomercial")), Trim(r("nomcomercial")), "")
        txtGerente.Text = IIf(Not IsDBNull(r("txt13")), Trim(r("txt13")), "")
        txtRepresentante.Text = IIf(Not IsDBNull(r("representante1")), Trim(r("representante1")), "")
        txtOcupacion.Text = IIf(Not IsDBNull(r("ocupacion1")), Trim(r("ocupacion1")), "")
        txtRepresentante2.Text = IIf(Not IsDBNull(r("representante2")), Trim(r("representante2")), "")
        txtOcupacion2.Text = IIf(Not IsDBNull(r("ocupacion2")), Trim(r("ocupacion2")), "")
        txtCuenta.Text = IIf(Not IsDBNull(r("num146")), Trim(r("num146")), "")
        txtSubClave.Text = IIf(Not IsDBNull(r("subclave")), Trim(r("subclave")), "")
        txtSerieTimbrado.Text = IIf(Not IsDBNull(r("SERIE_TIMBRADO")), Trim(r("SERIE_TIMBRADO")), "")
        txtIDProyRn.Text = IIf(Not IsDBNull(r("ID_RECIBONET")), Trim(r("ID_RECIBONET")), "0")
        txtClaveStps.Text = IIf(Not IsDBNull(r("CLAVE_STPS")), Trim(r("CLAVE_STPS")), "")

        ' These three stored values are used as combo positions, not IDs. On save,
        ' btnAceptar_Click writes SelectedIndex back, so the same position round-trips. A null
        ' gives position 0.
        cmbReciboNet.SelectedIndex = IIf(Not IsDBNull(r("RECIBONET")), Trim(r("RECIBONET")), 0)
        cmbAuditaNet.SelectedIndex = IIf(Not IsDBNull(r("AUDITANET")), Trim(r("AUDITANET")), 0)
        cmbGuardata.SelectedIndex = IIf(Not IsDBNull(r("GUARDATA")), Trim(r("GUARDATA")), 0)
        txtComMan.Text = IIf(Not IsDBNull(r("COMMAN")), Trim(r("COMMAN")), "0")

        ' TomaDatos only runs when Operacion is "E", so this text always reads EDITAR. Opening a
        ' branch for editing is audited even if nothing is saved.
        Me._descripcionBITA = "CATALOGO SUCURSALES, Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
        _descripcionBITA &= ", Empresa: " & CveEmpresa.Trim
        _descripcionBITA &= ", Sucursal: " & txtCveSucursal.Text.Trim & "-" & txtDescripcion.Text.Trim()
        _descripcionBITA &= ", Comision: " & txtComMan.Text.Trim()
        CreaBitacora()

    End Sub

    ''' <summary>
    ''' Only a successful validation reaches the save. Any exception in the save is caught and shown
    ''' with the handler name.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        mSUCURSAL = New CLS_GENERAL

        ' A blank project ID becomes "0" before validation and before it is copied into IdProyRn.
        If txtIDProyRn.Text.Trim() = String.Empty Then txtIDProyRn.Text = "0"

        If Me.ValidaCapturas() = True Then
            Try

                With mSUCURSAL
                    .CveSucursal = txtCveSucursal.Text.Trim
                    .CveEmpresa = _cveempresa.Trim

                    .Descripcion = txtDescripcion.Text.Trim
                    .Calle = txtCalle.Text.Trim
                    .Colonia = txtColonia.Text.Trim
                    .Poblacion = txtPoblacion.Text.Trim
                    .Municipio = txtMunicipio.Text.Trim
                    .Estado = txtEstado.Text.Trim
                    .Cp = txtCp.Text.Trim
                    .Telefono1 = txtTelefono1.Text.Trim
                    .Telefono2 = txtTelefono2.Text.Trim
                    .Telefono3 = txtTelefono3.Text.Trim
                    .Representante = txtRepresentante.Text.Trim
                    .Ocupacion = txtOcupacion.Text.Trim
                    .Representante2 = txtRepresentante2.Text.Trim
                    .Ocupacion2 = txtOcupacion2.Text.Trim
                    .Numero = txtNumero.Text.Trim
                    .NomComercial = txtNomComercial.Text.Trim
                    .Gerente = txtGerente.Text.Trim
                    .Cuenta = txtCuenta.Text.Trim
                    ' This saves the cve13 value of the selected registration row, not its
                    ' description.
                    .CveRegPatronal = cmbRegPatronal.SelectedValue
                    .Usuario = _usuario.Trim
                    .SubCveEmresa = txtSubClave.Text.Trim
                    .Serie_Timbrado = txtSerieTimbrado.Text.Trim
                    .IdProyRn = txtIDProyRn.Text.Trim()
                    .CveSTPS = txtClaveStps.Text.Trim()
                    ' Positions in the combos, matching how TomaDatos restores them.
                    .IdReciboNet = cmbReciboNet.SelectedIndex
                    .IdAuditaNet = cmbAuditaNet.SelectedIndex
                    .IdGuardata = cmbGuardata.SelectedIndex
                    .ComMan = txtComMan.Text.Trim()

                End With

                ' A nonzero result ends the handler, so neither the save audit nor the
                ' confirmation message appears.
                If mSUCURSAL.ActualizaSucursales() <> 0 Then Exit Sub


                ' This audit entry is written only after ActualizaSucursales returns 0. A failed
                ' save shows its message, returns -1 and leaves with no audit record.
                Me._descripcionBITA = "CATALOGO SUCURSALES, GRABAR Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
                _descripcionBITA &= ", Empresa: " & CveEmpresa.Trim
                _descripcionBITA &= ", Sucursal: " & txtCveSucursal.Text.Trim & "-" & txtDescripcion.Text.Trim()
                _descripcionBITA &= ", Comision: " & txtComMan.Text.Trim()
                _descripcionBITA &= ", ReciboNet: " & cmbReciboNet.Text.Trim()
                _descripcionBITA &= ", AuditaNet: " & cmbAuditaNet.Text.Trim()
                _descripcionBITA &= ", Guardata: " & cmbGuardata.Text.Trim()
                CreaBitacora()
                MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " & ex.Message)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Looks up the typed key for the form's company. If a row with that exact cve16 exists, it
    ''' warns, clears the box and returns focus to it, so a duplicate key is never left in place.
    ''' </summary>
    Private Sub ValidaExiste()

        Dim Edo As String
        Edo = txtCveSucursal.Text.Trim
        dtSUCURSALES2 = CLS_GENERAL.GetCatSucursales(_cveempresa.ToUpper.Trim(), txtCveSucursal.Text.Trim)
        Dim Dr() As DataRow = dtSUCURSALES2.Select("cve16='" & txtCveSucursal.Text.Trim().Replace("'", "''") & "'")

        If Dr.Length > 0 Then
            MessageBox.Show("La sucursal ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtCveSucursal.Text = ""
            txtCveSucursal.Focus()
        End If
    End Sub

    ''' <summary>
    ''' The checks run in order and stop at the first failure. Each failure shows one message and
    ''' focuses its box. The result stays True only if all checks pass.
    ''' </summary>
    Private Function ValidaCapturas() As Boolean
        Dim com As Double
        ValidaCapturas = True
        If txtCveSucursal.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtCveSucursal.Focus()
        ElseIf txtDescripcion.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtDescripcion.Focus()
        ElseIf txtComMan.Text.Trim <> String.Empty AndAlso (Not Double.TryParse(txtComMan.Text.Trim, com) OrElse com < 0 OrElse com > 100) Then
            ValidaCapturas = False
            MessageBox.Show("Comision fuera de rango.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtComMan.Focus()
        End If

    End Function

    ''' <summary>
    ''' Runs the duplicate check each time the key box loses focus, before Accept is pressed.
    ''' </summary>
    Private Sub txtCveSucursal_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCveSucursal.LostFocus
        ValidaExiste()
    End Sub

    ''' <summary>
    ''' Errors are shown but not rethrown. A failed audit write therefore does not stop
    ''' btnAceptar_Click from showing its success message.
    ''' </summary>
    Private Sub CreaBitacora()

        Try
            Dim bita As New CLS_PARAMETROS
            ' Mid keeps at most the first 2000 characters. A shorter text is kept whole.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            With bita
                .Bita_Fecha = Now.Date
                ' Time of day in 24-hour form, stored apart from the date set on the line above.
                .Bita_Hora = Format(Date.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim()
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = _descripcionBITA
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the logo form modally with the keys passed into this form, not the text typed in the
    ''' key box. It is disposed explicitly because a form shown with ShowDialog is only hidden when
    ''' closed.
    ''' </summary>
    Private Sub btnLogo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogo.Click

        Dim frm As New NC440011 ' Logos

        With frm
            .CveEmpresa = _cveempresa.Trim
            .CveSucursal = _cvesucursal.Trim
            .Operacion = "S" ' Solo  sucursales
            .ShowDialog()
            .Dispose()
        End With

    End Sub

    ''' <summary>
    ''' SoloNumeros returns 0 for a rejected key, and that value is compared with Keys.None, whose
    ''' value is also 0.
    ''' </summary>
    Private Sub txtIDProyRn_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtIDProyRn.KeyPress

        ' Solo numeros y punto
        Dim iChar As Short = CShort(Asc(e.KeyChar))
        iChar = Me.SoloNumeros(iChar, DirectCast(sender, TextBox).Text)

        ' Setting Handled to True drops the character, so it never reaches the text box.
        If iChar = Keys.None Then
            e.Handled = True
        Else
            e.Handled = False
        End If

    End Sub

    Private Sub txtComMan_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtComMan.KeyPress

        ' Solo numeros y punto
        Dim iChar As Short = CShort(Asc(e.KeyChar))
        iChar = Me.SoloNumeros(iChar, DirectCast(sender, TextBox).Text)

        If iChar = Keys.None Then
            e.Handled = True
        Else
            e.Handled = False
        End If

    End Sub

    ''' <summary>
    ''' Returns the key code when the character is a digit or a period and 0 otherwise. Backspace
    ''' (8) is let through afterwards. For example, "7" (55) returns 55, "a" (97) returns 0, and 8
    ''' is first set to 0 and then back to 8.
    ''' </summary>
    Public Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short

        If InStr("1234567890.", Chr(Keyascii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = Keyascii
        End If

        If Keyascii = 8 Then
            SoloNumeros = Keyascii
        End If

    End Function

    ''' <summary>
    ''' An empty box is reset to "0". An out-of-range value only triggers a warning and is left as
    ''' typed, so ValidaCapturas checks it again on save.
    ''' </summary>
    Private Sub txtComMan_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtComMan.LostFocus
        If txtComMan.Text.Trim = String.Empty Then txtComMan.Text = "0"
        Dim com As Double
        If Not Double.TryParse(txtComMan.Text.Trim, com) OrElse com < 0 OrElse com > 100 Then MessageBox.Show("Comision fuera de rango.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

End Class
End Namespace
