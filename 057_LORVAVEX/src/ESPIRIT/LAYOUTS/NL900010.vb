' A Windows form that gathers options for an annual text-file export: a prefilter control, a
' payroll type key, a start and end date, a worker type and an output path. Accept runs three
' checks in order, each only if the one before it passed: the prefilter lists, then whether the
' payroll type key exists in the database, then the date range. The payroll type key can be picked
' from a catalog help dialog, opened with F4 or a double-click, which fills both the key and its
' description label. Focus changes on the inputs update a status-bar hint. The shared fields dt
' and row hold the latest query result and are overwritten by both the help routine and the key
' check.
Imports LORVAVEX.ESPIRIT.LAYOUTS.MOD_GLOBAL
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess


Namespace ESPIRIT.LAYOUTS
Public Class NL900010
     Dim da As DataHelper
    Dim dt As DataTable
    Dim row As DataRow
    ''' <summary>
    ''' Created and placed in pnlPrefiltro during Load, so it exists before btnAceptar_Click calls
    ''' validaListas on it.
    ''' </summary>
    Dim mPREFILTRO As CTRL_PREFILTRO
    '---------------------------------
    ' ACEPTAR
    '---------------------------------
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim Layout As CR_VISOR
        Try
            If mPREFILTRO.validaListas Then
                ' The key check and the date check show their own warnings and return False on
                ' failure, so nothing more is needed here on a failed check.
                If txtTipoNomComprueba() Then 'si existe el tipo de nomina
                    If ValidaFechas_() Then
                        btnAceptar.Enabled = False
                        btnCancelar.Enabled = False
                        Cursor.Current = Cursors.WaitCursor
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            ' The Finally block runs on every path, including after an exception, so both buttons
            ' always end up enabled again.
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub NL900010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cmbTipoTrabajador.SelectedIndex = 0
        mPREFILTRO = New CTRL_PREFILTRO
        pnlPrefiltro.Controls.Add(mPREFILTRO)
        ' After all items are checked, the department list and its selection button are disabled
        ' and the three field names are set to empty strings.
        mPREFILTRO.CheckAllItems()
        mPREFILTRO.Label3.Enabled = False
        mPREFILTRO.chklDeptos.Enabled = False
        mPREFILTRO.btnSeleccion2.Enabled = False
        mPREFILTRO.campoCia = ""
        mPREFILTRO.campoSuc = ""
        mPREFILTRO.campoDepto = ""
    End Sub

    Private Sub txtTipoNom_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTipoNom.KeyDown
        If e.KeyCode = Keys.F4 Then
            Ayuda()
        End If
    End Sub

    Private Sub txtTipoNom_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipoNom.DoubleClick
        Ayuda()
    End Sub

    Private Sub btnExaminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExaminar.Click
        sfdDestino.FileName = "AnualSAT.txt"
        sfdDestino.Filter = "txt Files (*.txt)|*.txt"
        sfdDestino.FilterIndex = 1
        sfdDestino.RestoreDirectory = True

        If (sfdDestino.ShowDialog() = DialogResult.OK) Then
            txtPath.Text = sfdDestino.FileName
        Else
            ' If the dialog is cancelled, the path is replaced with a fixed default rather than
            ' kept as it was.
            txtPath.Text = "C:\AnualSAT.txt"
        End If

    End Sub

    Private Sub pnlPrefiltro_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlPrefiltro.GotFocus, txtPath.GotFocus, txtTipoNom.GotFocus, dtpFechaIni.GotFocus, dtpFechaFin.GotFocus, cmbTipoTrabajador.GotFocus, btnAceptar.GotFocus
        'solo referencio los tipos de controles implicados para no meter los botones
        If sender Is pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las Opciones del Prefiltro"
        ElseIf sender Is txtPath Then
            sbpMensaje.Text = "Capture la ruta donde se guardara el archivo"
        ElseIf sender Is txtTipoNom Then
            sbpMensaje.Text = "<F4> Ayuda de Tipo de Nómina"
        ElseIf sender Is dtpFechaIni Then
            ' Moving focus to the start date re-runs the payroll type check, so a missing or
            ' unknown key raises its warning as soon as the user moves on.
            txtTipoNomComprueba()
            sbpMensaje.Text = "Seleccione la fecha Inicial"
        ElseIf sender Is dtpFechaFin Then
            sbpMensaje.Text = "Seleccione la fecha Final"
        ElseIf sender Is cmbTipoTrabajador Then
            sbpMensaje.Text = "Seleccione el Tipo de Trabajador"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If
    End Sub

#Region "AYUDAS"
    Public Function Ayuda()
        dt = CLS_CATALOGOS.GetCatalogoTiposNomina()
        row = ayudaF4x_(dt, txtTipoNom.Text, "Ayuda de Tipos de Nómina", "CLAVE_NOMINA", "Clave de Nómina", "descripcion", "Tipo de Nómina", "", "", "", "")
        ' If the help returns Nothing, the key text and its label keep their previous values.
        If Not row Is Nothing Then
            txtTipoNom.Text = row.Item("CLAVE_NOMINA").trim
            lblTipoNom.Text = row.Item("descripcion").trim
        End If
    End Function
#End Region

#Region "COMPROBACIONES"
    Public Function txtTipoNomComprueba() As Boolean
        'comprueba si existe el la clave de nomina
        If txtTipoNom.Text = "" Then
            lblTipoNom.Text = ""
            txtTipoNom.Focus()
            MessageBox.Show("Se necesita capturar el Tipo de Nómina", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' Single quotes are doubled before the key is concatenated into the SQL, so a key of A'B
        ' is sent as 'A''B'.
        dt = SqlHelper.ExecuteDatatable("select cve63, txt60 FROM dbenc46 where cve63 = '" & txtTipoNom.Text.Replace("'", "''") & "'", gCONFIG.CONN_STRING_BOOK)
        If dt.Rows.Count = 0 Then
            lblTipoNom.Text = ""
            txtTipoNom.Focus()
            MessageBox.Show("El Tipo de Nómina no se encuentra Registrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' An unknown key is also cleared from the text box, so the user has to enter it again.
            txtTipoNom.Text = ""
            Return False
        End If

        ' Column 1 of the result is the description, which is trimmed and shown next to the key.
        lblTipoNom.Text = dt.Rows(0)(1).trim
        Return True
    End Function

    Public Function ValidaFechas_() As Boolean

        ' Only an end date strictly earlier than the start is rejected; in that case both pickers
        ' are reset to the current time. Equal dates pass.
        If dtpFechaFin.Value < dtpFechaIni.Value Then
            dtpFechaIni.Value = Now
            dtpFechaFin.Value = Now
            MessageBox.Show("La Fecha Inicial no puede ser posterior a Fecha Final", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Return True
    End Function
#End Region

#Region "NOMINA SAT ANUAL SAT"
    Public Function SetRFCEmpresa(ByVal compania As String)
    End Function

#End Region

End Class
End Namespace
