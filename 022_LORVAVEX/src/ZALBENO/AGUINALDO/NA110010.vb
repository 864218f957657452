' Collects the inputs for a yearly calculation and opens an NA220010 form modally with them. The
' inputs are a year, a cut-off date, minimum days, an income threshold, projection days, three
' combo choices and a with/without option. The caller must set CveEmpresa before the form loads,
' because Load trims it to fetch catalogs. The four SP_ names must be set before the button is
' pressed, because they are forwarded and two are trimmed there. KeyPress filters limit the year
' and numeric boxes to digits, so validaCampos only has to check for empty or short fields.
Imports System.Data.OleDb
Imports System.Data.OleDb.OleDbConnection
Imports LORVAVEX.ZALBENO.MINETRA

Namespace ZALBENO.AGUINALDO
Public Class NA110010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The four SP_ values are never used by this form; btnAjuste_Click forwards them to NA220010.
    ''' </summary>
    Private _sp_ausentismos As String
    Private _sp_ramasimss As String
    Private _sp_tiponomina As String
    Private _sp_sucursales As String
    Private _CveEmpresa As String
    ''' <summary>
    ''' Filled once in Load by SetCatalogosGenerales_ using the company key.
    ''' </summary>
    Private dtAUSENTISMOS As DataTable
    Private dtRAMASIMSS As DataTable
    Private lSeleccionado As Boolean = True

    ''' <summary>
    ''' Must be non-Nothing before Load runs, since SetCatalogosGenerales_ and btnAjuste_Click call
    ''' Trim on it.
    ''' </summary>
    Public Property CveEmpresa() As String
        Get
            Return _CveEmpresa
        End Get
        Set(ByVal Value As String)
            _CveEmpresa = Value
        End Set
    End Property
    Public Property SP_Ausentismos() As String
        Get
            Return _sp_ausentismos
        End Get
        Set(ByVal Value As String)
            _sp_ausentismos = Value
        End Set
    End Property
    Public Property SP_RamasIMSS() As String
        Get
            Return _sp_ramasimss
        End Get
        Set(ByVal Value As String)
            _sp_ramasimss = Value
        End Set
    End Property
    Public Property SP_TipoNomina_aguinaldo() As String
        Get
            Return _sp_tiponomina
        End Get
        Set(ByVal Value As String)
            _sp_tiponomina = Value
        End Set
    End Property
    Public Property SP_Sucursales_aguinaldo() As String
        Get
            Return _sp_sucursales
        End Get
        Set(ByVal Value As String)
            _sp_sucursales = Value
        End Set
    End Property
#Region " Código generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()
        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' Catalogs load first because they need CveEmpresa. Setting txtAnio here fires TextChanged
    ''' while cargado is still False, so the date is not rebuilt; the date is then set to 1 January
    ''' of the current year. cargado is raised last so that later year edits move the date.
    ''' </summary>
    Private Sub NA110010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales_()
        Me.txtAnio.Text = Now.Year
        dtpFechaMayor.Value = Date.Parse("01/01/" & Now.Year)
        cmbPrevision.SelectedIndex = 0
        cmbDevolverISPT.SelectedIndex = 0
        cmbAplicaCred.SelectedIndex = 0
        cargado = True
    End Sub

    ''' <summary>
    ''' Enter behaves like Tab and moves focus to the next control in tab order.
    ''' </summary>
    Private Sub NA110010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If
    End Sub

#Region "Funciones para Validar"
    ''' <summary>
    ''' The allowed next character depends only on the current text length, not on the caret
    ''' position. The steps are: empty allows 1 or 2, "1" allows 9, "2" allows 0, "19" allows 7 to
    ''' 9, "20" allows 0 or 1, and a fourth position allows any digit. This accepts 1970 to 2019;
    ''' for example, typing 2 after "20" is rejected. Other states leave cadena Nothing, so InStr
    ''' finds nothing and only backspace gets through.
    ''' </summary>
    Private Sub txtAnio_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAnio.KeyPress
        Dim cadena As String
        Select Case txtAnio.Text.Length
            Case 0 : cadena = "12"
            Case 1
                If txtAnio.Text = "1" Then
                    cadena = "9"
                ElseIf txtAnio.Text = "2" Then
                    cadena = "0"
                End If
            Case 2
                If txtAnio.Text = "19" Then
                    cadena = "789"
                ElseIf txtAnio.Text.Length = 2 And txtAnio.Text = "20" Then
                    cadena = "10"
                End If
            Case 3 : cadena = "1234567890"
        End Select
        Dim tecla As Short
        tecla = Asc(e.KeyChar)
        tecla = NumerosAnios(tecla, CType(sender, TextBox).Text, cadena)
        ' A zero result marks the key as handled, which drops it from the TextBox.
        If tecla = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Stays False until Load finishes, so TextChanged ignores the default year written during
    ''' Load.
    ''' </summary>
    Private cargado As Boolean = False
    Private Sub txtAnio_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtAnio.TextChanged
        ' Only a complete four-digit year rebuilds the date, keeping its day and month. For
        ' example, day 1, month 1 and year 2015 give "1/1/2015", parsed under the current culture.
        If Me.txtAnio.Text.Length = 4 And cargado Then
            Me.dtpFechaMayor.Value = Date.Parse(dtpFechaMayor.Value.Day.ToString & "/" & dtpFechaMayor.Value.Month.ToString & "/" & txtAnio.Text.Trim)
        End If

    End Sub

    Private Sub btnAjuste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAjuste.Click
        Dim frmResultado As NA220010
        Try
            ' Nothing is built unless every required field passes; validaCampos focuses and
            ' reports the first failure.
            If validaCampos() Then
                ' The form is disabled while the modal result form runs. Finally re-enables it and
                ' disposes the result form even if a property assignment throws.
                Me.Enabled = False
                frmResultado = New NA220010

                frmResultado.Anio = txtAnio.Text.Trim
                frmResultado.FechaIngresoMayor = dtpFechaMayor.Value
                frmResultado.DiasMayor = txtDiasMayor.Text.Trim
                frmResultado.IngresoMayor = txtIngresoMayor.Text.Trim
                frmResultado.PrevicionSocial = IIf(cmbPrevision.SelectedIndex = 0, True, False)
                frmResultado.ProyeccionDias = txtDiasProyeccion.Text.Trim
                frmResultado.Aguinaldo = IIf(Me.rbConAguinaldo.Checked, True, False)

                frmResultado.SP_Ausentismos = _sp_ausentismos
                frmResultado.SP_RamasIMSS = _sp_ramasimss
                ' Trim on an unset SP_ property throws here; the Catch shows the message prefixed
                ' with the method name.
                frmResultado.SP_TipoNomina_aguinaldo = _sp_tiponomina.Trim
                frmResultado.SP_Sucursales_aguinaldo = _sp_sucursales.Trim
                frmResultado.DevolverISPT = Me.cmbDevolverISPT.Text.Trim


                frmResultado.CveEmpresa = _CveEmpresa.Trim
                frmResultado.AplicaCred = Me.cmbAplicaCred.Text.Trim
                frmResultado.ShowDialog()
            End If
        Catch exc As Exception
            MessageBox.Show("btnAjuste_Click : " & exc.Message)
        Finally
            Me.Enabled = True
            If Not (frmResultado Is Nothing) Then
                frmResultado.Dispose()
            End If
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Disposing the form closes it without passing anything on.
        Dispose(True)
    End Sub

    Private Sub txts_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtIngresoMayor.KeyPress, txtDiasMayor.KeyPress, txtDiasProyeccion.KeyPress
        Dim tecla As Short
        tecla = Asc(e.KeyChar)
        ' One handler serves all three boxes; only txtIngresoMayor may take a decimal point.
        If sender Is txtIngresoMayor Then
            tecla = NumerosMonto(tecla, CType(sender, TextBox).Text, True)
        Else
            tecla = NumerosMonto(tecla, CType(sender, TextBox).Text, False)
        End If
        If tecla = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

#Region " Catálogos generales "
    Private Function SetCatalogosGenerales_()

        dtAUSENTISMOS = CLS_CATALOGOS.GetCatalogoTipoAusentismosEmpresa(Me._CveEmpresa.Trim)
        dtRAMASIMSS = CLS_CATALOGOS.GetCatalogoRamaImss()

    End Function
#End Region

#Region " Funciones para CheckedListBox "
    ''' <summary>
    ''' Returns a single space when nothing is checked or the list is disabled. Otherwise each
    ''' checked item is selected in turn so that SelectedValue yields its value, single quotes are
    ''' doubled, and Mid drops the trailing comma. For example, field X with values A and O'B gives
    ''' "X IN ('A','O''B'))". The last checked item is left selected.
    ''' </summary>
    Private Function armaCadenaSQL(ByVal clb As CheckedListBox, ByVal campo As String) As String
        Dim c As Integer
        Dim condicion As String = " "
        If clb.CheckedItems.Count > 0 And clb.Enabled = True Then
            condicion = campo & " IN ("
            With clb.CheckedItems
                For c = 0 To .Count - 1
                    clb.SelectedItem = .Item(c)
                    condicion += "'" & clb.SelectedValue.ToString.Trim.Replace("'", "''") & "',"
                Next c
                condicion = Mid(condicion, 1, Len(condicion) - 1)
                condicion = condicion & "))"
            End With
        End If
        Return (condicion)
    End Function

    ''' <summary>
    ''' Sets both the check state and the checked flag for every item, in index order.
    ''' </summary>
    Private Sub CheckCLB_(ByVal clb As CheckedListBox)
        Dim c As Integer
        For c = 0 To clb.Items.Count - 1
            clb.SetItemCheckState(c, CheckState.Checked)
            clb.SetItemChecked(c, True)
        Next c
    End Sub

    Private Sub UnCheckCLB_(ByVal clb As CheckedListBox)
        Dim c As Integer
        For c = 0 To clb.Items.Count - 1
            clb.SetItemCheckState(c, CheckState.Unchecked)
            clb.SetItemChecked(c, False)
        Next c
    End Sub

    ''' <summary>
    ''' A caption starting with S, or an empty check set, checks every item; otherwise every item is
    ''' unchecked. Replace acts on every matching substring, so the caption flips between an S
    ''' prefix and a Des prefix.
    ''' </summary>
    Private Sub selecdeselec(ByVal sender As System.Object, ByVal clb As CheckedListBox, ByVal boton As Button, ByVal e As System.EventArgs, ByVal opcion As Integer)
        Dim pre_opcion As String = Mid(boton.Text, 1, 1)
        If clb.CheckedItems.Count = 0 Or pre_opcion = "S" Then
            CheckCLB_(clb)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckCLB_(clb)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Fields are checked in screen order, and the first failure returns False. Since the year
    ''' filter only admits digits, the length test catches years of fewer than four digits.
    ''' </summary>
    Public Function validaCampos() As Boolean
        If txtAnio.Text = String.Empty Then
            txtAnio.Focus()
            MessageBox.Show("Necesita capturar el año a Calcular", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf txtAnio.Text.Length < 4 Then
            txtAnio.Focus()
            MessageBox.Show("El año se encuentra mal capturado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf txtDiasMayor.Text = String.Empty Then
            txtDiasMayor.Focus()
            MessageBox.Show("Se necesita capturar el Mínimo de Días a considerar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf txtIngresoMayor.Text = String.Empty Then
            txtIngresoMayor.Focus()
            MessageBox.Show("Se necesita capturar el Ingreso Mayor a considerar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf txtDiasProyeccion.Text = String.Empty Then
            txtDiasProyeccion.Focus()
            MessageBox.Show("Se necesita capturar la cantidad de Días a Proyectar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Backspace (8) always passes. Any other key passes only if its character occurs in the
    ''' allowed string. False converts to the Short 0, which the callers treat as rejection.
    ''' </summary>
    Public Function NumerosAnios(ByVal KeyAscii As Short, ByVal texto As String, ByVal anio As String) As Short
        If KeyAscii = 8 Then
            Return KeyAscii
        End If

        If InStr(anio, Chr(KeyAscii)) = 0 Then
            Return False
        End If
        Return KeyAscii
    End Function

    ''' <summary>
    ''' Digits and backspace pass. When Punto is set, a period (46) is accepted only while texto has
    ''' none; for example, "12.5" rejects a second period. The result is returned through the
    ''' function name.
    ''' </summary>
    Public Function NumerosMonto(ByVal Keyascii As Short, ByVal texto As String, ByVal Punto As Boolean) As Short
        If Keyascii = 8 Then
            NumerosMonto = Keyascii
        Else
            If InStr("1234567890", Chr(Keyascii)) = 0 Then
                NumerosMonto = 0
            Else
                NumerosMonto = Keyascii
            End If
            If Punto Then 'Si se permite el punto
                Select Case Keyascii
                    Case 46
                        If InStr(texto, ".") = 0 Then
                            NumerosMonto = Keyascii
                        End If
                End Select
            End If
        End If
    End Function


    End Class
End Namespace
