' Builds the payroll period calendar for one pay frequency between two dates and saves it. Load
' shows the payroll data and sets the fiscal year, which fills the dates with that whole year, and
' proposes the days per period from the category. Generar checks the inputs, loads a fresh
' CLS_CALENDARIOS with every parameter and shows the periods it proposes. Aplicar then saves
' through that same instance, so what gets stored is the set from the last Generar. Aplicar is
' enabled only after a Generar that returned rows.
Namespace ESPIRIT.CAPTURAS
''' <summary>
''' Genera el calendario de periodos de una frecuencia de pago (lo abre el botón Generar
''' Calendario de NC520011 con la nómina, su categoría y sus banderas). Propone los periodos entre dos fechas
''' (CLS_CALENDARIOS.GenerarCalendariosNomina), los muestra y, con Aplicar, los graba en la nómina de la empresa
''' (CLS_CALENDARIOS.InsertCalendariosNomina).
''' </summary>
Public Class NC450011
    Inherits System.Windows.Forms.Form

    Public Property TipoNomina As String = ""
    Public Property Descripcion As String = ""
    Public Property Categoria As String = ""
    Public Property usuario As String = ""
    Public Property CveEmpresa As String = ""
    Public Property AplicaSepD As Boolean
    Public Property AplicaMesN As Boolean

    ''' <summary>
    ''' Set by each Generar and used by Aplicar. It is Nothing until the first Generar, which is why
    ''' Aplicar starts disabled.
    ''' </summary>
    Private mCALENDARIO As CLS_CALENDARIOS
    Friend WithEvents Panel5 As Panel
    Friend WithEvents Label4 As Label
    Friend WithEvents lblNomina As Label
    Friend WithEvents nudEjercicio As NumericUpDown
    Friend WithEvents dtpFechaInicial As DateTimePicker
    Friend WithEvents dtpFechaFinal As DateTimePicker
    Friend WithEvents txtDiasPeriodo As TextBox
    Friend WithEvents dgCalendario As DataGridView
    Friend WithEvents btnGenerar As Button
    Friend WithEvents btnAplicar As Button
    Friend WithEvents btnCerrar As Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.Panel5 = New Panel With {.BorderStyle = BorderStyle.FixedSingle, .Location = New Point(8, 8), .Size = New Size(776, 32), .BackColor = SystemColors.ActiveCaption}
        Me.Label4 = New Label With {.Dock = DockStyle.Fill, .Text = "GENERAR CALENDARIO DE NOMINA", .TextAlign = ContentAlignment.MiddleCenter,
                                    .Font = New Font("Microsoft Sans Serif", 15.75!, FontStyle.Bold), .ForeColor = SystemColors.HighlightText}
        Me.Panel5.Controls.Add(Me.Label4)
        Me.lblNomina = New Label With {.Location = New Point(8, 48), .Size = New Size(776, 20)}
        Me.nudEjercicio = New NumericUpDown With {.Location = New Point(80, 76), .Size = New Size(70, 20), .Minimum = 2000, .Maximum = 2100}
        Me.dtpFechaInicial = New DateTimePicker With {.Location = New Point(250, 76), .Size = New Size(110, 20), .Format = DateTimePickerFormat.Short}
        Me.dtpFechaFinal = New DateTimePicker With {.Location = New Point(450, 76), .Size = New Size(110, 20), .Format = DateTimePickerFormat.Short}
        Me.txtDiasPeriodo = New TextBox With {.Location = New Point(690, 76), .Size = New Size(40, 20)}
        Dim Etiquetas() As Label = {New Label With {.Text = "Ejercicio", .Location = New Point(8, 78), .AutoSize = True},
                                    New Label With {.Text = "Fecha Inicial", .Location = New Point(170, 78), .AutoSize = True},
                                    New Label With {.Text = "Fecha Final", .Location = New Point(375, 78), .AutoSize = True},
                                    New Label With {.Text = "Dias por Periodo", .Location = New Point(580, 78), .AutoSize = True}}
        Me.dgCalendario = New DataGridView With {.Location = New Point(8, 106), .Size = New Size(776, 330), .ReadOnly = True, .AllowUserToAddRows = False}
        Me.btnGenerar = New Button With {.Location = New Point(488, 444), .Size = New Size(92, 32), .Text = "&Generar"}
        Me.btnAplicar = New Button With {.Location = New Point(588, 444), .Size = New Size(92, 32), .Text = "&Aplicar", .Enabled = False}
        Me.btnCerrar = New Button With {.Location = New Point(688, 444), .Size = New Size(92, 32), .Text = "&Cerrar"}
        Me.Controls.AddRange(Etiquetas)
        Me.Controls.AddRange(New Control() {Me.Panel5, Me.lblNomina, Me.nudEjercicio, Me.dtpFechaInicial, Me.dtpFechaFinal,
                                            Me.txtDiasPeriodo, Me.dgCalendario, Me.btnGenerar, Me.btnAplicar, Me.btnCerrar})
        Me.ClientSize = New Size(792, 484)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Name = "NC450011"
        Me.Text = "NC450011"
    End Sub

    Private Sub NC450011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblNomina.Text = "Empresa: " & CveEmpresa.Trim & "   Nomina: " & TipoNomina.Trim & " - " & Descripcion.Trim & "   Categoria: " & Categoria.Trim
        ' Raises ValueChanged whenever the year differs from the picker's value, which is 2000
        ' after construction. That handler sets both dates to cover the whole year.
        nudEjercicio.Value = Now.Year
        txtDiasPeriodo.Text = DiasPorPeriodo(Categoria.Trim).ToString
    End Sub

    ''' <summary>Días de un periodo de la categoría, los mismos que toma NC520011.</summary>
    Private Shared Function DiasPorPeriodo(ByVal Categoria As String) As Integer
        ' The match is exact and case-sensitive. "QUINCENAL" gives 15, while "quincenal" or any
        ' unlisted category falls to 30.
        Select Case Categoria
            Case "SEMANAL" : Return 7
            Case "DECENAL" : Return 10
            Case "CATORCENAL" : Return 14
            Case "QUINCENAL" : Return 15
            Case Else : Return 30
        End Select
    End Function

    ''' <summary>El año completo del ejercicio escogido.</summary>
    Private Sub nudEjercicio_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudEjercicio.ValueChanged
        dtpFechaInicial.Value = New Date(CInt(nudEjercicio.Value), 1, 1)
        dtpFechaFinal.Value = New Date(CInt(nudEjercicio.Value), 12, 31)
    End Sub

    Private Sub btnGenerar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGenerar.Click
        Try
            ' Equal dates pass, giving a one-day range.
            If dtpFechaFinal.Value.Date < dtpFechaInicial.Value.Date Then
                MessageBox.Show("La Fecha Inicial no puede ser posterior a Fecha Final", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            ' Val reads the leading number, so "14 dias" gives 14 and text with no number gives 0,
            ' which is rejected. "7.5" passes, and CInt later rounds it to 8.
            If Val(txtDiasPeriodo.Text) <= 0 Then
                MessageBox.Show("Indique los Dias por Periodo", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            mCALENDARIO = New CLS_CALENDARIOS
            With mCALENDARIO
                .CveEmpresa = CveEmpresa.Trim
                ' TipoNomina must be numeric; otherwise CInt throws and the catch below reports
                ' the error.
                .tipo_nomina = CInt(TipoNomina.Trim)
                .ejercicio = CInt(nudEjercicio.Value)
                .FechaInicial = dtpFechaInicial.Value.Date
                .FechaFinal = dtpFechaFinal.Value.Date
                .Dias = CInt(Val(txtDiasPeriodo.Text))
                .Categoria = Categoria.Trim
                .usuario = usuario
                ' The leap year is judged from the fiscal year, not from the chosen dates: 2024
                ' gives "SI" whatever range is picked.
                .IsBisiesto = IIf(Date.IsLeapYear(CInt(nudEjercicio.Value)), "SI", "NO")
                .ESPECIAL_1 = "NO"
                .ESPECIAL_2 = "NO"
                .AplicaSepD = AplicaSepD
                .AplicaMesN = AplicaMesN
            End With
            dgCalendario.DataSource = mCALENDARIO.GenerarCalendariosNomina()
            ' An empty result leaves Aplicar disabled.
            btnAplicar.Enabled = dgCalendario.RowCount > 0
        Catch ex As Exception
            MessageBox.Show("btnGenerar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnAplicar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAplicar.Click
        Try
            ' Saves the instance prepared by the last Generar. Changing the dates or days
            ' afterwards without generating again does not change what is saved.
            mCALENDARIO.InsertCalendariosNomina()
            ' Kept disabled so the same calendar is not inserted twice; a new Generar enables it
            ' again.
            btnAplicar.Enabled = False
            MessageBox.Show("Calendarios de Nomina Guardados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("btnAplicar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Close()
    End Sub

End Class
End Namespace
