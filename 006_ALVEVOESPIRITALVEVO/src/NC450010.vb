' A form that collects a payroll type, a start and end date and a number of days per period,
' checks them, and passes them to a NC460011 dialog. Load fills the payroll-type catalog, clears
' the text fields and attaches the digit-only key filter. The payroll type can be picked with F4
' or a double-click lookup, or typed and then checked against the catalog when the box loses
' focus. lContinua switches that check off while the lookup runs. Generate runs ValidaCampos and
' then validaFechas, and opens the dialog only if both pass.
Imports CP = ALVEVO.ESPIRIT.ALVEVO
Imports ESP = LORVAVEX.ESPIRIT
Imports PROC = LORVAVEX.PROCNASA
Imports DAT = LORVAVEX.ESPDATOS
Imports System.Data.SqlClient


Public Class NC450010
    Inherits System.Windows.Forms.Form

#Region "Variables locales"
    Private mPERIODO As CP.CLS_CALENDARIOS

    Private dsCATALOGOS As DataSet
    Private dtEXTRA As DataTable
    ''' <summary>
    ''' Payroll-type catalog loaded once in Load. Both the lookup and the LostFocus check read its
    ''' CLAVE_NOMINA column.
    ''' </summary>
    Private dtCATALOGO_TIPO_NOMINA As DataTable

    ''' <summary>
    ''' Set to False around each lookup call, so any LostFocus raised while the lookup runs skips
    ''' the catalog check.
    ''' </summary>
    Dim lContinua As Boolean = True
#End Region

    Private Sub NC450010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.dtpFechaInicial.Value = Date.Now
            Me.dtpFechaFinal.Value = Date.Now
            ' The catalog must be loaded before anything reads it. The key handlers are added only
            ' here, so each is attached once.
            SetCatalogosGenerales()
            LimpiaCampos_()
            SetValidDataEntryEvents()
        Catch ex As Exception
            MessageBox.Show("NC450010_Load : " & ex.Message)
        End Try
    End Sub


    Private Sub NC450010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then SendKeys.Send("{TAB}")
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)
    End Sub

#Region "Set de catalogos"
    Private Sub SetCatalogosGenerales()
        ' Fetched once per form instance, so catalog changes made later are not seen until the
        ' form is reopened.
        Me.dtCATALOGO_TIPO_NOMINA = ESP.CLS_CATALOGOS.GetCatalogoTiposNomina()
    End Sub

#End Region

#Region "Acciones de formaa"
    Private Sub LimpiaCampos_()
        Me.txtTipoNomina.Text = ""
        Me.txtDiasPeriodo.Text = ""
    End Sub

    Private Function validaDatos() As Boolean
        Return True
    End Function
#End Region

    'Ayuda
#Region "Tipos de nomina"
    Private Sub ayudaTiposNomina_()
        Try
            Dim aDataRow As DataRow
            ' Returns Nothing when no row is chosen, and the text box then keeps its current
            ' value.
            aDataRow = PROC.Funciones.ayudaF4x_(Me.dtCATALOGO_TIPO_NOMINA, "", "Catálogo de Nominas", "descripcion", "Descripcion", "CLAVE_NOMINA", "Clave", "", "", "", "")
            If Not aDataRow Is Nothing Then
                Me.txtTipoNomina.Text = Trim(aDataRow("CLAVE_NOMINA"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTiposNomina_ : " & ex.Message)
        End Try
    End Sub

    Private Sub txtTipoNomina_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipoNomina.DoubleClick
        lContinua = False
        ' ayudaTiposNomina_ catches its own exceptions, so the flag is always restored after it.
        ayudaTiposNomina_()
        lContinua = True
    End Sub


    Private Sub txtTipoNomina_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipoNomina.GotFocus
        sbpMensaje.Text = "<F4>Ayuda Tipo De Nominas"
    End Sub

    Private Sub txtTipoNomina_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTipoNomina.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaTiposNomina_()
            lContinua = True
        End If
    End Sub

#End Region

#Region "Validaciones y eventos"

    Private Sub SetValidDataEntryEvents()
        ' The same filter serves both boxes. Only keystrokes are filtered.
        AddHandler txtTipoNomina.KeyPress, AddressOf ValidaNumerosEnteros
        AddHandler txtDiasPeriodo.KeyPress, AddressOf ValidaNumerosEnteros
    End Sub

    Private Sub ValidaNumerosEnteros(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim aTheTextBox As TextBox = CType(sender, TextBox)
        Try
            ' Control characters such as Backspace pass. A letter such as "a" is marked handled
            ' and never reaches the box.
            If Not Char.IsNumber(e.KeyChar) And Not Char.IsControl(e.KeyChar) Then
                e.Handled = True
            End If
        Catch ex As Exception
            MessageBox.Show("ValidaNumerosEnteros : " & ex.Message)
        End Try
    End Sub

    Private Sub txtTipoNomina_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipoNomina.LostFocus
        Try
            If lContinua Then
                If txtTipoNomina.Text.Trim <> String.Empty Then
                    sbpMensaje.Text = ""
                    Dim aDataRow As DataRow()
                    ' The trimmed key goes into a filter expression, so "2" becomes
                    ' CLAVE_NOMINA='2'. No match means the key is unknown.
                    aDataRow = dtCATALOGO_TIPO_NOMINA.Select("CLAVE_NOMINA='" & txtTipoNomina.Text.Trim & "'")
                    If aDataRow.Length > 0 Then
                        Me.Label6.Text = aDataRow(0).Item("descripcion").trim
                    Else
                        MessageBox.Show("Clave de Nomina no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ' Clearing the box and refocusing it makes the user re-enter a key. An
                        ' empty box is then skipped by the check above.
                        Me.txtTipoNomina.Text = ""
                        Me.txtTipoNomina.Focus()
                        Me.Label6.Text = ""
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("txtTipoNomina_LostFocus : " & ex.Message)
        End Try
        ' The status text is cleared on every path, including after an exception.
        sbpMensaje.Text = ""
    End Sub

    Private Sub btnGenerar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGenerar.Click
        Dim fnNC460011 As NC460011

        Try
            ' AndAlso short-circuits, so validaFechas runs, and may show its own message,
            ' only after ValidaCampos has passed.
            If ValidaCampos() AndAlso validaFechas() Then
                ' Finally re-enables the form whether validation failed, the dialog closed or an
                ' exception was thrown.
                Me.Enabled = False
                fnNC460011 = New NC460011
                ' After ValidaCampos both text fields are known to be non-empty. They are
                ' converted to integers and passed with the dates before the dialog is shown.
                fnNC460011.tiponomina = CInt(Me.txtTipoNomina.Text)
                fnNC460011.fechainicial = Me.dtpFechaInicial.Value
                fnNC460011.fechafinal = Me.dtpFechaFinal.Value
                fnNC460011.dias = CInt(Me.txtDiasPeriodo.Text)

                fnNC460011.ShowDialog()
                ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
                ' here.
                fnNC460011.Dispose()
            End If
        Catch ex As Exception
            MessageBox.Show("btnGenerar_Click : " & ex.Message)
        Finally
            Me.Enabled = True
        End Try
    End Sub

    Private Function ValidaCampos() As Boolean
        'VALIDA QUE EXISTAN TODOS LOS DATOS INDICADOS
        If Me.txtTipoNomina.Text.Trim = String.Empty Then
            MessageBox.Show("Indique el Tipo de Nomina", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.txtTipoNomina.Focus()
            Return False
        ElseIf Me.txtDiasPeriodo.Text.Trim.Trim = String.Empty Then
            MessageBox.Show("Indique los Dias por Periodo", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.txtDiasPeriodo.Focus()
            Return False
        Else
            ' The type is compared as text, so only an exact "2" gets the semi-monthly checks. The
            ' end day is checked when the start day is 1 or 16.
            If txtTipoNomina.Text = "2" And (dtpFechaInicial.Value.Day <> 1) Then
                If dtpFechaInicial.Value.Day <> 16 Then
                    MessageBox.Show("EN NOMINA QUINCENAL la FECHA de INICIO el DIA debe ser 1 'o' 16", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Me.dtpFechaInicial.Focus()
                    Return False
                End If
            End If
            ' For type "2", the end day must be 15, 28, 29, 30 or 31. For example, a start on the
            ' 16th with an end on the 31st passes, while an end on the 20th fails.
            If txtTipoNomina.Text = "2" And (dtpFechaFinal.Value.Day <> 15) Then
                If dtpFechaFinal.Value.Day <> 31 Then
                    If dtpFechaFinal.Value.Day <> 28 Then
                        If dtpFechaFinal.Value.Day <> 29 Then
                            If dtpFechaFinal.Value.Day <> 30 Then
                                MessageBox.Show("FECHA FINAL INCORRECTA", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Me.dtpFechaFinal.Focus()
                                Return False
                            End If
                        End If
                    End If
                End If
            End If
            Return True
        End If
    End Function

    Function validaFechas() As Boolean
        ' If the end date is before the start date, the end date is reset to now before the
        ' message is shown. For example, a start on the 10th and an end on the 5th returns False.
        If Me.dtpFechaFinal.Value < Me.dtpFechaInicial.Value Then
            Me.dtpFechaFinal.Focus()
            Me.dtpFechaFinal.Value = Date.Now
            MessageBox.Show("La Fecha Inicial no puede ser posterior a Fecha Final", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        Return True
    End Function

#End Region

End Class
