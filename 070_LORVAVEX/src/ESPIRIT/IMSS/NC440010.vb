' Windows form where the user picks a company, a year, a two-month period and a set of employer
' registrations, then opens NC440020 as a modal dialog with those choices. On load, the company
' catalogue for the logged-in user fills the company combo. Picking a company reloads the years
' and the registration list, selects the current bimester and checks every registration. Changing
' the year or the bimester recomputes the start, end and application date pickers. The calculation
' button needs at least one checked registration and turns the checked values into a quoted list.
Imports System.Data.SqlClient
Imports LORVAVEX.Datos
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.Interaction
Imports Microsoft.VisualBasic.FileIO.FileSystem
Namespace ESPIRIT.IMSS
Public Class NC440010
    Private mPERIODO As CLS_PERIODO
    Private m_mes As Integer
    Private m_bimestre As Integer
    Private m_anio As Integer
    Private dtCOMPANIAS As DataTable
    ''' <summary>
    ''' Company key taken from the combo's SelectedValue; FiltraporEmpresa sets it, the registration
    ''' catalogue is filtered by it, and it is passed trimmed to NC440020.
    ''' </summary>
    Private FiltroEmpresa As String
    ''' <summary>
    ''' Binding the company combo and setting its index fires SelectedIndexChanged during load; this
    ''' flag stays False until load has run FiltraporEmpresa itself, so that early event does not
    ''' reload anything.
    ''' </summary>
    Private lcontinua As Boolean = False
    Private Sub NC420010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

        ' With no catalogue rows, the controls are disabled and lcontinua stays False, so company
        ' changes never trigger a reload.
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            Call HabilitaDesa(True)
            FiltraporEmpresa()
            lcontinua = True
        Else
            Call HabilitaDesa(False)
        End If

    End Sub

    Private Sub NC420010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

    End Sub

    Private Sub NC420010_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

    End Sub
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Dispose(True)
    End Sub
    Private Sub btnCalculo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalculo.Click
        Dim Bim As Integer
        Dim pform As NC440020
        Dim Cve_Empresa As String
        Dim Reg_Patr As String
        Try
            If validaDatos() Then
                ' Bimester numbers are one-based, so combo index 0 gives bimester 1.
                Bim = cmbBimestre.SelectedIndex + 1
                ' Mode "T" takes every checked registration; two checked values A1 and B2 give
                ' ('A1','B2').
                Reg_Patr = armaCadenaSQL(lstRegistroPatronal, "s.txt163", "(", ")", "T")
                pform = New NC440020
                pform.CveEmpresa = FiltroEmpresa.Trim
                pform.regpat = Reg_Patr
                pform.Bimestre = Bim
                pform.Ejercicio = CInt(cmbEjercicios.Text)
                pform.ShowDialog()
            End If
        Catch ex As Exception
            MessageBox.Show("btnCalculo_Click : " & ex.Message)
        Finally
            ' pform is still Nothing when validation fails, so the check keeps the Finally block
            ' from disposing nothing.
            If Not pform Is Nothing Then
                pform.Dispose()
            End If
        End Try

    End Sub


    Private Sub cmbBimestre_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbBimestre.SelectedIndexChanged
        CalculaFechas()
    End Sub
    ''' <summary>
    ''' Lists the current year and the four before it, newest first; selecting index 0 raises the
    ''' year change event, which runs CalculaFechas.
    ''' </summary>
    Private Sub CargaEjercicios()
        Dim Anio As Integer
        Dim i As Integer
        Dim eje As String
        cmbEjercicios.Items.Clear()
        Anio = DateTime.Now.Year
        For i = 1 To 5
            cmbEjercicios.Items.Add(Anio)
            Anio = Anio - 1
        Next
        cmbEjercicios.SelectedIndex = 0
    End Sub
    Private Sub SetCatalogoRegistrosPatronales()

        lstRegistroPatronal.DataSource = CLS_CATALOGOS.GetCatalogoRegistrosPatronalesPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        lstRegistroPatronal.DisplayMember = "descripcion_registro"
        lstRegistroPatronal.ValueMember = "registro_patronal"

    End Sub
    ''' <summary>
    ''' Maps the current month to its bimester in pairs, so month 7 gives bimester 4 and combo index
    ''' 3; setting the index runs CalculaFechas through the change event.
    ''' </summary>
    Private Sub SetFechasDeBismestre_()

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
    ''' Checks every item in the list; FiltraporEmpresa uses it so that all registrations start
    ''' selected.
    ''' </summary>
    Private Sub CheckAllListItems_(ByVal chkList As CheckedListBox)

        Dim i As Integer

        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next

    End Sub
    Private Sub UnChecAllkListItems_(ByVal chkList As CheckedListBox)

        Dim i As Integer

        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Unchecked)
            chkList.SetItemChecked(i, False)
        Next

    End Sub
    ''' <summary>
    ''' Toggles the whole list from the button caption: if nothing is checked or the caption starts
    ''' with "S", all items are checked and each "S" in the caption becomes "Des"; otherwise all are
    ''' unchecked and "Des" goes back to "S".
    ''' </summary>
    Private Sub selecdeselec(ByVal sender As Object, ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal e As System.EventArgs, ByVal opcion As Integer)
        Dim val As String

        val = Mid(boton.Text, 1, 1)
        If (chkList.CheckedItems.Count = 0) Or (val = "S") Then
            CheckAllListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnChecAllkListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If

    End Sub

    ''' <summary>
    ''' The only rule enforced is that at least one registration is checked; on failure the list
    ''' gets focus and False is returned.
    ''' </summary>
    Private Function validaDatos() As Boolean

        If lstRegistroPatronal.CheckedItems.Count = 0 Then
            MessageBox.Show("Seleccione Registro Patronal", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            lstRegistroPatronal.Focus()
            Return False
        End If
        Return True
    End Function


    Private Sub cmbEjercicios_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEjercicios.SelectedIndexChanged
        CalculaFechas()
    End Sub
    ''' <summary>
    ''' Builds each date as a year-month-day string from the year text and parses it with CDate;
    ''' with no bimester selected no case matches and the pickers keep their earlier values.
    ''' </summary>
    Private Sub CalculaFechas()
        Dim Bim As Integer
        Dim Cadena As String
        Bim = cmbBimestre.SelectedIndex + 1
        Select Case Bim
            Case 1
                dtpFechaInicio.Value = CDate(cmbEjercicios.Text & "-01-01 00:00:00.000")
                ' February ends on the 29th only when Comprobar finds that date valid for the
                ' chosen year.
                If Comprobar(cmbEjercicios.Text.Trim) Then
                    dtpFechaFinal.Value = CDate(cmbEjercicios.Text & "-02-29 00:00:00.000")
                Else
                    dtpFechaFinal.Value = CDate(cmbEjercicios.Text & "-02-28 00:00:00.000")
                End If
            Case 2
                dtpFechaInicio.Value = CDate(cmbEjercicios.Text & "-03-01 00:00:00.000")
                dtpFechaFinal.Value = CDate(cmbEjercicios.Text & "-04-30 00:00:00.000")
            Case 3
                dtpFechaInicio.Value = CDate(cmbEjercicios.Text & "-05-01 00:00:00.000")
                dtpFechaFinal.Value = CDate(cmbEjercicios.Text & "-06-30 00:00:00.000")
            Case 4
                dtpFechaInicio.Value = CDate(cmbEjercicios.Text & "-07-01 00:00:00.000")
                dtpFechaFinal.Value = CDate(cmbEjercicios.Text & "-08-31 00:00:00.000")
            Case 5
                dtpFechaInicio.Value = CDate(cmbEjercicios.Text & "-09-01 00:00:00.000")
                dtpFechaFinal.Value = CDate(cmbEjercicios.Text & "-10-31 00:00:00.000")
            Case 6
                dtpFechaInicio.Value = CDate(cmbEjercicios.Text & "-11-01 00:00:00.000")
                dtpFechaFinal.Value = CDate(cmbEjercicios.Text & "-12-31 00:00:00.000")
        End Select
        ' The application date is the first day of the month after the period end: an end of April
        ' 30 gives May 1 of the same year, and an end of December 31 rolls over to January 1 of
        ' the next year.
        Cadena = IIf(dtpFechaFinal.Value.Month < 12, dtpFechaFinal.Value.Year.ToString, CStr(dtpFechaFinal.Value.Year + 1)) & "-" & IIf(dtpFechaFinal.Value.Month < 12, CStr(dtpFechaFinal.Value.Month + 1), "1") & "-01 00:00:00.000"
        Dim fecha_Aplicacion As DateTime = CDate(Cadena)
        dtpAplicacion.Value = fecha_Aplicacion

    End Sub

    ''' <summary>
    ''' Tests for a leap year by trying to parse February 29 of the given year; any parse failure,
    ''' including non-numeric text, returns False.
    ''' </summary>
    Public Function Comprobar(ByVal Anio As String) As Boolean
        Dim retorno As Boolean = True
        Try
            Dim var As Date = CDate(Anio & "-02-29 00:00:00.000")
        Catch ex As Exception
            retorno = False
        End Try
        Return retorno
    End Function


    ''' <summary>
    ''' Returns a parenthesised list of quoted values from the checked items. Mode "T" takes all of
    ''' them, "A" skips the value "I", and "I" keeps only "I". When no value qualifies, it returns a
    ''' whole AND fragment instead of a list.
    ''' </summary>
    Public Function armaCadenaSQL(ByVal chkList As CheckedListBox, ByVal campo As String, ByVal startChar As String, ByVal endChar As String, ByVal operacion As String) As String

        Dim checkedListCollection As CheckedListBox.CheckedItemCollection
        Dim i As Integer
        Dim Operador As Boolean


        Operador = False
        armaCadenaSQL = ""
        checkedListCollection = chkList.CheckedItems

        If checkedListCollection.Count > 0 Then
            armaCadenaSQL = "("
            For i = 0 To checkedListCollection.Count - 1
                If operacion = "T" Then
                    ' Each checked item is made the selected item so that SelectedValue gives its
                    ' ValueMember field; this leaves the last checked item selected.
                    chkList.SelectedItem = checkedListCollection.Item(i)
                    armaCadenaSQL = armaCadenaSQL & "'" & chkList.SelectedValue.ToString.Trim & "',"
                    Operador = True
                End If
                If operacion = "A" Then
                    chkList.SelectedItem = checkedListCollection.Item(i)
                    If chkList.SelectedValue.ToString.Trim <> "I" Then
                        armaCadenaSQL = armaCadenaSQL & "'" & chkList.SelectedValue.ToString.Trim & "',"
                        Operador = True
                    End If
                End If
                If operacion = "I" Then
                    chkList.SelectedItem = checkedListCollection.Item(i)
                    If chkList.SelectedValue.ToString.Trim = "I" Then
                        armaCadenaSQL = armaCadenaSQL & "'" & chkList.SelectedValue.ToString.Trim & "',"
                        Operador = True
                    End If
                End If
            Next i
            If Operador Then
                ' Drops the trailing comma before the closing character is added.
                armaCadenaSQL = Mid(armaCadenaSQL, 1, Len(armaCadenaSQL) - 1)
                armaCadenaSQL = armaCadenaSQL & endChar
            Else
                ' With campo "s.txt163" and the parentheses used by btnCalculo_Click, this gives "
                ' AND (s.txt163 in (' '))".
                armaCadenaSQL = " AND (" & campo & " in " & startChar & "' '" & endChar & ")"
            End If
        Else
            armaCadenaSQL = " AND (" & campo & " in " & startChar & "' '" & endChar & ")"
        End If
    End Function
    Private Sub btns_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion1.Click
        If sender Is btnSeleccion1 Then
            selecdeselec(sender, lstRegistroPatronal, btnSeleccion1, e, 1)
        End If
    End Sub
    ''' <summary>
    ''' Order matters: FiltroEmpresa must be set before the registration catalogue is queried, and
    ''' the years must be loaded before the bimester is set, so CalculaFechas has a year to read.
    ''' The list is checked after it is rebound, so the new items start checked.
    ''' </summary>
    Private Sub FiltraporEmpresa()
        FiltroEmpresa = CStr(cmbEmpresa.SelectedValue)
        Call CargaEjercicios()
        Call SetCatalogoRegistrosPatronales()
        Call SetFechasDeBismestre_()
        Call CheckAllListItems_(lstRegistroPatronal)

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lcontinua Then
            Call FiltraporEmpresa()
        End If

    End Sub
#Region "Bitacora"
    Private _descripcion As String
    ''' <summary>
    ''' Writes one log record with the date, time, user, executable path plus form name, machine
    ''' name and the description cut to 4000 characters; errors are shown in a message box and not
    ''' rethrown.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim pBitacora As New CLS_PARAMETROS
            _descripcion = Mid(_descripcion, 1, 4000)

            With pBitacora
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = _descripcion
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Turns the selection and calculation controls on or off together; btnCancelar is left alone,
    ''' so the form can always be closed.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        cmbEjercicios.Enabled = Valor
        cmbBimestre.Enabled = Valor
        btnSeleccion1.Enabled = Valor
        btnCalculo.Enabled = Valor
    End Sub

End Class
End Namespace
