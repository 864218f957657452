' Lets the user choose a company, its employer registrations and its worker types, then opens
' NC550011 with those filters and two dates, and writes an audit record of the run. On load, the
' companies for the logged-in user fill the combo. If any exist, FiltraporEmpresa reloads both
' checked lists for the selected company and checks every item. The calculate button validates the
' choices and turns the checked values into quoted, parenthesized lists with armaCadenaSQL. It
' then shows NC550011 modally and logs the run through CLS_PARAMETROS. lcontinua stays False until
' the first load finishes, so the combo's change handler ignores events raised while the combo is
' being bound.
Namespace ZALBENO.IMSS
Public Class NC550010

    Inherits System.Windows.Forms.Form
    Dim mPERIODO As CLS_PERIODO
    Dim m_mes As Integer
    Dim m_bimestre As Integer
    Dim m_anio As Integer
    Dim dtCOMPANIAS As DataTable
    Dim FiltroEmpresa As String
    ''' <summary>
    ''' Gates cmbEmpresa_SelectedIndexChanged; set only after the initial binding and first filter
    ''' have run.
    ''' </summary>
    Dim lcontinua As Boolean = False
    ''' <summary>
    ''' Audit text built in btnCalculo_Click and consumed by CreaBitacora.
    ''' </summary>
    Dim _descripcion As String
#Region " Código generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

#End Region

    Private Sub NC420010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
      Handles MyBase.Load
        dtpFecDia.Value = Now.Date
        dtpAplicacion.Value = Now.Date

        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim())

        ' With no companies the inputs are disabled and lcontinua stays False, so company changes
        ' never trigger a reload.
        If (dtCOMPANIAS IsNot Nothing) AndAlso (dtCOMPANIAS.Rows.Count > 0) Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            HabilitaDesa(True)
            ' Called explicitly because change events fired while binding the combo were ignored.
            FiltraporEmpresa()
            lcontinua = True
        Else
            HabilitaDesa(False)
        End If
    End Sub

    Private Sub FiltraporEmpresa()
        ' Holds the CLAVE_COMPANIA value of the selected row, converted to String.
        FiltroEmpresa = cmbEmpresa.SelectedValue
        SetCatalogoRegistrosPatronales()
        SetCatalogoTiposTrabajador()
        ' Both lists start fully checked, so a run covers every registration and worker type
        ' unless the user unchecks some.
        CheckAllListItems_(lstRegistroPatronal)
        CheckAllListItems_(chkTipoTrabajador)
    End Sub

    Private Sub SetCatalogoRegistrosPatronales()
        lstRegistroPatronal.DataSource = CLS_IMSS.GetCatalogoRegistrosPatronalesPfl(gUSUARIO.Login.Trim(), FiltroEmpresa.Trim())
        lstRegistroPatronal.DisplayMember = "descripcion_registro"
        lstRegistroPatronal.ValueMember = "registro_patronal"
    End Sub

    Private Sub SetCatalogoTiposTrabajador()
        ' Unlike the registrations query, login and company are passed here without trimming.
        chkTipoTrabajador.DataSource = CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        chkTipoTrabajador.DisplayMember = "nombre_factor"
        chkTipoTrabajador.ValueMember = "CLAVE_FACTOR"
    End Sub



    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Dispose(True)
    End Sub

    Private Sub btnCalculo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCalculo.Click
        Dim VF As NC550011 = Nothing
        Try
            If validaDatos() Then
                btnCalculo.Enabled = False
                Dim qRegPat As String
                Dim qTipoTrab As String
                ' For example, checked values A1 and B2 give ('A1','B2').
                qRegPat = armaCadenaSQL(lstRegistroPatronal, "", "(", ")")
                qTipoTrab = armaCadenaSQL(chkTipoTrabajador, "", "(", ")")

                VF = New NC550011
                VF.CveEmpresa = FiltroEmpresa.Trim
                VF.NomEmp = cmbEmpresa.Text.Trim
                VF.FechaAplicacion = dtpAplicacion.Value
                VF.Fecha_dia = dtpFecDia.Value
                VF.regpat = qRegPat.Trim
                VF.TipoTrab = qTipoTrab.Trim
                ' Blocks until the dialog closes; the audit entry is written afterwards, whatever
                ' happened inside the dialog.
                VF.ShowDialog()
                _descripcion = "Calculo Salario Integrado : CALCULO"
                _descripcion &= ", Empresa: " & cmbEmpresa.SelectedValue.ToString.Trim
                _descripcion &= ", Registro Patronal: " & qRegPat.Trim
                _descripcion &= ", Tipo Trabajador: " & qTipoTrab.Trim
                _descripcion &= ", Dia Calculo : " & dtpFecDia.Value.ToShortDateString
                _descripcion &= ", Fecha Aplica : " & dtpAplicacion.Value.ToShortDateString
                CreaBitacora()
            End If
        Catch ex As Exception
            MessageBox.Show("btnCalculo_Click : " & ex.Message)
        Finally
            ' Runs on success, on exception and when validation fails, so the button is re-enabled
            ' in every case.
            If VF IsNot Nothing Then
                VF.Dispose()
            End If
            btnCalculo.Enabled = True
        End Try
    End Sub

    Private Sub CheckAllListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1

            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)

        Next i

    End Sub
    Private Sub UnChecAllkListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1

            chkList.SetItemCheckState(i, CheckState.Unchecked)
            chkList.SetItemChecked(i, False)

        Next i

    End Sub
    Private Sub selecdeselec(ByVal sender As Object, ByVal chkList As CheckedListBox, ByVal boton As Button, _
                             ByVal e As System.EventArgs, ByVal opcion As Integer)
        Dim senal As String
        ' The first letter of the caption picks the action. "Seleccionar" checks all and becomes
        ' "Deseleccionar" (every "S" becomes "Des"). "Deseleccionar" starts with "D", so it
        ' unchecks all and turns back into "Seleccionar". An empty selection is always checked in
        ' full, whatever the caption says.
        senal = Mid(boton.Text, 1, 1)

        If chkList.CheckedItems.Count = 0 Or senal = "S" Then
            CheckAllListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnChecAllkListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    ''' <summary>
    ''' Requires at least one checked item in each list; on failure it warns, focuses the offending
    ''' list and returns False.
    ''' </summary>
    Private Function validaDatos() As Boolean
        If lstRegistroPatronal.CheckedItems.Count = 0 Then
            MessageBox.Show("Seleccione Registro Patronal", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.lstRegistroPatronal.Focus()
            Return False
        End If

        If chkTipoTrabajador.CheckedItems.Count = 0 Then
            MessageBox.Show("Seleccione Tipo Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.chkTipoTrabajador.Focus()
            Return False
        End If


        Return True

    End Function


    ''' <summary>
    ''' Reads each checked item's ValueMember by making it the selected item, so the list's
    ''' selection moves as a side effect. Single quotes inside values are doubled, and the trailing
    ''' comma is cut with Mid before endChar is appended. With nothing checked the result is (' ').
    ''' </summary>
    Public Function armaCadenaSQL(ByVal chkList As CheckedListBox, ByVal campo As String, _
                                        ByVal startChar As String, ByVal endChar As String) As String
        Dim cadena As String
        Dim colChecked As CheckedListBox.CheckedItemCollection
        Dim i As Integer
        Dim surtirLog As Boolean = False
        cadena = ""
        colChecked = chkList.CheckedItems
        If colChecked.Count > 0 Then
            cadena = startChar
            For i = 0 To colChecked.Count - 1
                chkList.SelectedItem = colChecked(i)

                cadena &= "'" & chkList.SelectedValue.ToString.Trim.Replace("'", "''") & "',"
                surtirLog = True

            Next i
            If surtirLog Then
                cadena = Mid(cadena, 1, Len(cadena) - 1)
                cadena &= endChar
            Else
                cadena = startChar & "' '" & endChar
            End If

        Else
            cadena = startChar & "' '" & endChar
        End If

        Return cadena
    End Function


    ''' <summary>
    ''' One handler serves both selection buttons; the sender is compared by reference to pick the
    ''' list.
    ''' </summary>
    Private Sub btns_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles btnSeleccion1.Click, btnSeleccion3.Click

        If sender Is btnSeleccion1 Then
            selecdeselec(sender, Me.lstRegistroPatronal, Me.btnSeleccion1, e, 1)
        End If

        If sender Is btnSeleccion3 Then
            selecdeselec(sender, Me.chkTipoTrabajador, Me.btnSeleccion3, e, 1)
        End If
    End Sub

    ''' <summary>
    ''' Reloads both lists, checked in full, each time the company changes after load.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lcontinua Then
            FiltraporEmpresa()
        End If
    End Sub

    Private Sub CreaBitacora()
        Try
            Dim BI As CLS_PARAMETROS = New CLS_PARAMETROS()
            ' Keeps at most the first 4000 characters of the description.
            _descripcion = Mid(_descripcion, 1, 4000)

            With BI
                .Bita_Fecha = Now.Date
                ' The time is stored as 24-hour text, separate from the date-only value above.
                .Bita_Hora = Format(Date.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = _descripcion
                ' The machine name is read from the COMPUTERNAME environment variable.
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With

        Catch ex As Exception
            ' A logging failure is only shown; the calculation has already run and is not
            ' affected.
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Enables or disables the main inputs together; it is called from load, depending on whether
    ''' any companies were found.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        Me.cmbEmpresa.Enabled = Valor
        Me.dtpAplicacion.Enabled = Valor
        Me.btnSeleccion1.Enabled = Valor
        Me.btnCalculo.Enabled = Valor
    End Sub

End Class
End Namespace
