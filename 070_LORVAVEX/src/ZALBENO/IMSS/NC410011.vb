' Collects the parameters for a bimonthly variability calculation for one company and opens
' NC420010 as a modal dialog to run it. On load the company combo is filled from a per-user
' catalog. Each company choice reloads the exercise years, the employer registrations, the absence
' types and the default bimester, then checks every list entry. Changing the bimester or the year
' recomputes the start, end and application dates. Calculate validates the input, builds SQL IN
' fragments from the checked lists and writes an audit record before showing the calculation form.
Imports System.ComponentModel
Imports LORVAVEX.ZALBENO.BaseDeDatos.Declaraciones
Namespace ZALBENO.IMSS
Public Class NC410011
    Dim mPERIODO As CLS_PERIODO
    ''' <summary>
    ''' Month, bimester and year of the current date, set by SetFechasDeBismestre_; m_bimestre picks
    ''' the bimester selected by default.
    ''' </summary>
    Dim m_mes As Integer
    Dim m_bimestre As Integer
    Dim m_anio As Integer
    Private dtCOMPANIAS As DataTable
    ''' <summary>
    ''' Key of the selected company, set in FiltraporEmpresa; it filters the catalogs and is passed
    ''' to the calculation form.
    ''' </summary>
    Private FiltroEmpresa As String

    ''' <summary>
    ''' Stays False until load has finished the first company load, so the SelectedIndexChanged
    ''' events raised by binding cmbEmpresa do not reload anything early; it also stays False when
    ''' the user has no companies.
    ''' </summary>
    Private lcontinua As Boolean = False
    ''' <summary>
    ''' Audit text built in btnCalculo_Click and written by CreaBitacora.
    ''' </summary>
    Private _descripcion As String

    Private dtTIPAUSENTISMOS As DataTable

    Private Sub NC420010_Load(sender As Object, e As EventArgs) Handles MyBase.Load


        ' Only companies from the user's profile are offered; FiltraporEmpresa is then called
        ' explicitly because lcontinua blocks the event-driven reload.
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If ((Not dtCOMPANIAS Is Nothing) AndAlso (dtCOMPANIAS.Rows.Count > 0)) Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0

            HabilitaDesa(True)

            FiltraporEmpresa()
            lcontinua = True
        Else
            ' With no companies, every input and button is disabled and the company handler stays
            ' inert.
            HabilitaDesa(False)
        End If
    End Sub

    Private Sub NC420010_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown


    End Sub

    Private Sub NC420010_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Dispose(True)
    End Sub

    Private Sub btnCalculo_Click(sender As Object, e As EventArgs) Handles btnCalculo.Click
        Dim frm As NC420010 = Nothing
        Try
            If validaDatos() Then
                btnCalculo.Enabled = False


                ' The bimester number is the combo index plus one, so the combo must list
                ' bimesters 1 to 6 in order.
                Dim l_bimestre As Integer = cmbBimestre.SelectedIndex + 1

                Dim dtValidaPeriodos As DataTable
                dtValidaPeriodos = CLS_IMSS.GetValidaPeriodosBimestrales(CInt(cmbEjercicios.Text), l_bimestre, FiltroEmpresa)

                'validando que solo se afecten ausentismos del mismo bimestre
                Dim rowslbPeriodos As DataRow() = dtValidaPeriodos.Select("APLICA = 'SI'")

                ' Aplica becomes "SI" only when the period check for the year, bimester and
                ' company returns a row marked APLICA = 'SI'; otherwise it stays "NO".
                Dim lAplica As String = "NO"
                If rowslbPeriodos.Length > 0 Then
                    If rowslbPeriodos(0).Item("APLICA") = "SI" Then
                        lAplica = "SI"
                    End If
                End If

                Dim l_Bajas As String = If(rbSi.Checked, "SI", "NO")
                ' Mode "T" takes every checked registration, mode "A" every checked absence key
                ' except "I", and mode "I" only the key "I". This splits one absence list into an
                ' absences filter and an incapacities filter.
                Dim l_regpat As String = armaCadenaSQL(lstRegistroPatronal, "s.txt163", "(", ")", "T")
                Dim l_auseaplicar As String = armaCadenaSQL(lstAusentismos, "D.cve147", "(", ")", "A")
                Dim l_incaaplicar As String = armaCadenaSQL(lstAusentismos, "D.cve147", "(", ")", "I")

                '---------------------------------------------------------------------
                _descripcion = "VARIABILIDAD Operacion : " & "Calculo"
                _descripcion += ", Empresa: " & cmbEmpresa.SelectedValue
                _descripcion += ", Registro Patronal: " & l_regpat.Trim
                _descripcion += ", Ausentismos : " & l_auseaplicar
                _descripcion += ", Ejercicio : " & cmbEjercicios.Text.Trim
                _descripcion += ", Bimestre : " & cmbBimestre.Text.Trim
                _descripcion += ", FInicio : " & dtpFechaInicio.Value.ToString.Trim
                _descripcion += ", FFinal : " & dtpFechaFinal.Value.ToString.Trim
                _descripcion += ", FAplica : " & dtpAplicacion.Value.ToString.Trim
                _descripcion += ", Inclcuye Baja : " & IIf(rbSi.Checked, "SI", "NO")
                _descripcion += ", Base Dias : " & cmbBaseDias.Text.Trim
                _descripcion += ", Aplica : " & lAplica.Trim
                ' The audit entry is written before the calculation form opens, so it is recorded
                ' even if the dialog is closed without calculating.
                CreaBitacora()

                '------------------------------------------------------------------------
                frm = New NC420010
                frm.FechaInicial = dtpFechaInicio.Value
                frm.FechaFinal = dtpFechaFinal.Value
                frm.FechaAplicacion = dtpAplicacion.Value
                frm.Bimestre = l_bimestre
                frm.Bajas = l_Bajas
                frm.regpat = l_regpat
                frm.AuseAPlica = l_auseaplicar
                frm.IncaAPlica = l_incaaplicar
                frm.Ejercicio = CInt(cmbEjercicios.Text)
                frm.Aplica = lAplica
                frm.CveEmpresa = FiltroEmpresa.Trim
                ' The form receives the combo index of the day base, not its text.
                frm.BaseDias = cmbBaseDias.SelectedIndex
                frm.NomEmp = FiltroEmpresa.Trim & " - " & cmbEmpresa.Text.Trim

                ' The dialog is modal, so the button is enabled again only after the calculation
                ' form closes.
                frm.ShowDialog()
                btnCalculo.Enabled = True
            End If
        Catch ex As Exception
            MessageBox.Show("btnCalculo_Click : " & ex.Message)
        Finally
            ' The calculation form is disposed on both the success path and the error path.
            If frm IsNot Nothing Then frm.Dispose()
        End Try

    End Sub

    Private Sub cmbBimestre_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbBimestre.SelectedIndexChanged
        CalculaFechas()
    End Sub

    ''' <summary>
    ''' Lists the current year and the four years before it, newest first; for current year Y the
    ''' items are Y, Y-1, Y-2, Y-3 and Y-4. Selecting index 0 raises SelectedIndexChanged, which
    ''' recomputes the dates.
    ''' </summary>
    Private Sub CargaEjercicios()
        cmbEjercicios.Items.Clear()
        Dim anio As Integer = DateTime.Now.Year
        For i As Integer = 1 To 5
            cmbEjercicios.Items.Add(anio)
            anio -= 1
        Next
        cmbEjercicios.SelectedIndex = 0
    End Sub

    Private Sub SetCatalogoRegistrosPatronales()


        lstRegistroPatronal.DataSource = CLS_IMSS.GetCatalogoRegistrosPatronalesPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        lstRegistroPatronal.DisplayMember = "descripcion_registro"
        lstRegistroPatronal.ValueMember = "registro_patronal"

    End Sub
    ''' <summary>
    ''' Without configured absence types the calculation cannot run, so calculate and the absence
    ''' select button are disabled.
    ''' </summary>
    Private Sub SetCatalogoAusentismosAplicar()
        dtTIPAUSENTISMOS = CLS_CATALOGOS.GetCatalogoTipoAusentismosEmpresaByVariable(FiltroEmpresa.Trim)
        If ((Not dtTIPAUSENTISMOS Is Nothing) AndAlso (dtTIPAUSENTISMOS.Rows.Count > 0)) Then
            lstAusentismos.DataSource = dtTIPAUSENTISMOS
            lstAusentismos.DisplayMember = "CLAVE_DESCRIPCION"
            lstAusentismos.ValueMember = "CLAVE_AUSENTISMO"

            btnCalculo.Enabled = True
            btnSeleccion2.Enabled = True
        Else


            lstAusentismos.DataSource = Nothing
            btnCalculo.Enabled = False
            btnSeleccion2.Enabled = False
            MessageBox.Show("Debe Configurar Ausentismos Aplicar en Variabilidad.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)


        End If


    End Sub
    ''' <summary>
    ''' Maps the current month m to bimester (m+1)\2; for example, month 7 gives bimester 4 and
    ''' combo index 3. Setting SelectedIndex triggers CalculaFechas.
    ''' </summary>
    Private Sub SetFechasDeBismestre_()
        cmbBaseDias.SelectedIndex = 0
        m_mes = DateTime.Now.Month
        m_anio = DateTime.Now.Year
        Select Case m_mes
            Case 1 To 2
                m_bimestre = 1
            Case 3 To 4
                m_bimestre = 2
            Case 5 To 6
                m_bimestre = 3
            Case 7 To 8
                m_bimestre = 4
            Case 9 To 10
                m_bimestre = 5
            Case 11 To 12
                m_bimestre = 6
        End Select
        cmbBimestre.SelectedIndex = m_bimestre - 1
    End Sub

    ''' <summary>
    ''' Marks every item as checked; an empty list does nothing.
    ''' </summary>
    Private Sub CheckAllListItems_(ByVal chkList As CheckedListBox)
        For index As Integer = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(index, CheckState.Checked)
            chkList.SetItemChecked(index, True)
        Next
    End Sub
    Private Sub UnChecAllkListItems_(ByVal chkList As CheckedListBox)
        For index As Integer = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(index, CheckState.Unchecked)
            chkList.SetItemChecked(index, False)
        Next
    End Sub
    ''' <summary>
    ''' The first letter of the button text chooses the action. If it is "S", or nothing is checked,
    ''' all items are checked and each "S" becomes "Des", so "Sel" turns into "Desel". Otherwise all
    ''' items are unchecked and "Des" becomes "S" again.
    ''' </summary>
    Private Sub selecdeselec(ByVal sender As Object, chkList As CheckedListBox, boton As Button, ByVal e As EventArgs, ByVal opcion As Integer)
        Dim l_valor As String = Mid(boton.Text, 1, 1)
        If (chkList.CheckedItems.Count = 0) Or (l_valor = "S") Then
            CheckAllListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnChecAllkListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    ''' <summary>
    ''' Only the employer registrations are required; an empty absence list still passes and
    ''' produces a blank IN filter.
    ''' </summary>
    Private Function validaDatos() As Boolean
        If lstRegistroPatronal.CheckedItems.Count = 0 Then
            MessageBox.Show("Seleccione Registro Patronal", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            lstRegistroPatronal.Focus()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Keeps rbSi and rbNo mutually exclusive by hand.
    ''' </summary>
    Private Sub rbSi_CheckedChanged(sender As Object, e As EventArgs) Handles rbSi.CheckedChanged
        If rbSi.Checked Then
            rbNo.Checked = False
        End If
    End Sub

    Private Sub rbNo_CheckedChanged(sender As Object, e As EventArgs) Handles rbNo.CheckedChanged
        If rbNo.Checked Then
            rbSi.Checked = False
        End If
    End Sub

    Private Sub cmbEjercicios_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEjercicios.SelectedIndexChanged
        CalculaFechas()
    End Sub

    ''' <summary>
    ''' Builds year-month-day strings from the year text and converts them to dates; bimester 1 ends
    ''' on Feb 29 or Feb 28, depending on Comprobar.
    ''' </summary>
    Private Sub CalculaFechas()
        Select Case cmbBimestre.SelectedIndex + 1
            Case 1
                dtpFechaInicio.Value = CType(cmbEjercicios.Text & "-01-01 00:00:00.000", Date)
                If Comprobar(cmbEjercicios.Text.Trim) Then
                    dtpFechaFinal.Value = CType(cmbEjercicios.Text & "-02-29 00:00:00.000", Date)
                Else
                    dtpFechaFinal.Value = CType(cmbEjercicios.Text & "-02-28 00:00:00.000", Date)
                End If
            Case 2
                dtpFechaInicio.Value = CType(cmbEjercicios.Text & "-03-01 00:00:00.000", Date)
                dtpFechaFinal.Value = CType(cmbEjercicios.Text & "-04-30 00:00:00.000", Date)
            Case 3
                dtpFechaInicio.Value = CType(cmbEjercicios.Text & "-05-01 00:00:00.000", Date)
                dtpFechaFinal.Value = CType(cmbEjercicios.Text & "-06-30 00:00:00.000", Date)
            Case 4
                dtpFechaInicio.Value = CType(cmbEjercicios.Text & "-07-01 00:00:00.000", Date)
                dtpFechaFinal.Value = CType(cmbEjercicios.Text & "-08-31 00:00:00.000", Date)
            Case 5
                dtpFechaInicio.Value = CType(cmbEjercicios.Text & "-09-01 00:00:00.000", Date)
                dtpFechaFinal.Value = CType(cmbEjercicios.Text & "-10-31 00:00:00.000", Date)
            Case 6
                dtpFechaInicio.Value = CType(cmbEjercicios.Text & "-11-01 00:00:00.000", Date)
                dtpFechaFinal.Value = CType(cmbEjercicios.Text & "-12-31 00:00:00.000", Date)
        End Select
        '----------------------------------------------calculo de la fecha de aplicacion-------------------------------------
        Dim lsanio As String = IIf(dtpFechaFinal.Value.Month < 12, dtpFechaFinal.Value.Year.ToString, CStr(dtpFechaFinal.Value.Year + 1)) &
          "-" & IIf(dtpFechaFinal.Value.Month < 12, CStr(dtpFechaFinal.Value.Month + 1), "1") &
          "-01 00:00:00.000"
        ' The application date is the first day of the month after the end date. Bimester 4 ends
        ' on 08-31, which gives 09-01; bimester 6 ends on 12-31, which rolls over to January 1 of
        ' the next year.
        Dim ldFechaAplica As Date = CType(lsanio, Date)
        dtpAplicacion.Value = ldFechaAplica


    End Sub

    ''' <summary>
    ''' Detects a leap year by trying to convert Feb 29 of that year. A failed conversion, including
    ''' one caused by non-numeric text, returns False.
    ''' </summary>
    Function Comprobar(ByVal Anio As String) As Boolean
        Dim valido As Boolean = True
        Dim d As Date
        Try
            d = CType(Anio & "-02-29 00:00:00.000", Date)
        Catch ex As Exception
            valido = False
        End Try
        Comprobar = valido
    End Function

    ''' <summary>
    ''' Returns a fragment such as " AND (s.txt163 in ('R1','R2'))". Single quotes inside values are
    ''' doubled. When nothing qualifies, the fragment is an IN over a single blank value, "' '", so
    ''' the SQL stays well formed.
    ''' </summary>
    Public Function armaCadenaSQL(ByVal chkList As CheckedListBox, ByVal campo As String, startChar As String, endChar As String, ByVal operacion As String) As String
        Dim l_algoSeleccinado = False
        Dim listaCadena As String = ""
        Dim selItems As CheckedListBox.CheckedItemCollection = chkList.CheckedItems
        If selItems.Count > 0 Then
            listaCadena = " AND (" & campo & " in " & startChar

            For index As Integer = 0 To selItems.Count - 1

                If operacion = "T" Then
                    ' Selecting the checked item makes SelectedValue return its ValueMember
                    ' column; the last qualifying item stays selected in the list afterward.
                    chkList.SelectedItem = selItems(index)
                    listaCadena += "'" & (chkList.SelectedValue.ToString.Trim.Replace("'", "''")) & "',"
                    l_algoSeleccinado = True
                End If
                If operacion = "A" Then
                    chkList.SelectedItem = selItems(index)
                    If (chkList.SelectedValue.ToString.Trim <> "I") Then
                        listaCadena += "'" & (chkList.SelectedValue.ToString.Trim.Replace("'", "''")) & "',"
                        l_algoSeleccinado = True
                    End If
                End If
                If operacion = "I" Then
                    chkList.SelectedItem = selItems(index)
                    If (chkList.SelectedValue.ToString.Trim = "I") Then
                        listaCadena += "'" & (chkList.SelectedValue.ToString.Trim.Replace("'", "''")) & "',"
                        l_algoSeleccinado = True
                    End If
                End If

            Next
            If l_algoSeleccinado Then
                ' Removes the trailing comma left by the loop before closing the parentheses.
                listaCadena = Mid(listaCadena, 1, Len(listaCadena) - 1)
                listaCadena += endChar & ")"
            Else
                listaCadena = " AND (" & campo & " in " & startChar & "' '" & endChar & ")"
            End If
        Else
            listaCadena = " AND (" & campo & " in " & startChar & "' '" & endChar & ")"
        End If
        Return listaCadena
    End Function

    ''' <summary>
    ''' One handler serves both select buttons; the sender decides which list is toggled.
    ''' </summary>
    Private Sub btns_Click(sender As Object, e As EventArgs) Handles btnSeleccion2.Click, btnSeleccion1.Click

        If sender Is btnSeleccion1 Then
            selecdeselec(sender, lstRegistroPatronal, btnSeleccion1, e, 1)
        End If
        If sender Is btnSeleccion2 Then
            selecdeselec(sender, lstAusentismos, btnSeleccion2, e, 0)
        End If

    End Sub

    ''' <summary>
    ''' Order matters: the years are loaded before SetFechasDeBismestre_, because CalculaFechas
    ''' reads the year text. The catalogs are bound before the check-all calls, so those calls act
    ''' on the new items.
    ''' </summary>
    Private Sub FiltraporEmpresa()
        FiltroEmpresa = cmbEmpresa.SelectedValue
        CargaEjercicios()
        SetCatalogoRegistrosPatronales()
        SetCatalogoAusentismosAplicar()
        SetFechasDeBismestre_()
        CheckAllListItems_(lstRegistroPatronal)
        CheckAllListItems_(lstAusentismos)
    End Sub
    Private Sub cmbEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Ignores the changes raised while load binds the combo; afterwards each company change
        ' reloads everything.
        If lcontinua Then
            FiltraporEmpresa()
        End If

    End Sub

    ''' <summary>
    ''' Truncates the description to 4000 characters before the insert. Errors are shown and not
    ''' rethrown, so the calculation still opens when logging fails.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim bitacora As New CLS_PARAMETROS
            _descripcion = Mid(_descripcion, 1, 4000)
            With bitacora
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(Date.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Name
                .Bita_Descripcion = _descripcion
                ' Machine name taken from the COMPUTERNAME environment variable.
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Turns all inputs and action buttons on or off together; only load calls it.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        cmbEjercicios.Enabled = Valor
        cmbBimestre.Enabled = Valor
        cmbBaseDias.Enabled = Valor
        dtpFechaInicio.Enabled = Valor
        dtpFechaFinal.Enabled = Valor
        dtpAplicacion.Enabled = Valor
        rbSi.Enabled = Valor
        rbNo.Enabled = Valor
        btnSeleccion1.Enabled = Valor
        btnSeleccion2.Enabled = Valor
        btnCalculo.Enabled = Valor

    End Sub

End Class
End Namespace
