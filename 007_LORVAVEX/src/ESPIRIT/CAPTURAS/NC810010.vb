' Edits one personnel requisition through controls generated from the Campos table. Values are
' copied between those controls and a CLS_RequisicionTrabajadorInfo by reflection. The constructor
' creates one labeled control per row, chosen by the property's type, and records it in Controles
' under the property name. Load copies the object into the controls, first creating a new active
' one dated today if none was given. Aceptar copies the controls back, saves, and returns OK. Each
' name in Campos must match a public property exactly, including case and accents, or GetProperty
' returns Nothing and construction fails.
Imports System.Reflection
Imports LORVAVEX.ESPIRIT.Layers.Business
Imports LORVAVEX.ESPIRIT.Layers.Entity

Namespace ESPIRIT.CAPTURAS
''' <summary>
''' Captura de una requisición de personal (la abren Agregar, sin requisición, y Editar,
''' con RequisicionInfo, de NC820010). Un campo por propiedad de CLS_RequisicionTrabajadorInfo; Aceptar la graba con
''' CLS_RequisicionTrabajadorBAL.Save (alta si su ID es 0).
''' </summary>
Public Class NC810010
    Inherits System.Windows.Forms.Form

    Public Property RequisicionInfo As CLS_RequisicionTrabajadorInfo

    ''' <summary>Propiedad de la requisición y su etiqueta, en el orden en que se capturan.</summary>
    Private Shared ReadOnly Campos(,) As String = {
        {"activo", "Activa"}, {"cve_Empresa", "Empresa"}, {"cve_Sucursal", "Sucursal"}, {"cve_Departamento", "Departamento"},
        {"cve_Puesto", "Puesto"}, {"tipo_Empleado", "Tipo Empleado"}, {"tipo_Contrato", "Tipo Contrato"},
        {"contrato_Por", "Contrato Por"}, {"fecha_Ingerso", "Fecha Ingreso"}, {"fecha_Vencimiento", "Fecha Vencimiento"},
        {"sustituye_A", "Sustituye a"}, {"sueldo_Mensual", "Sueldo Mensual"}, {"salario_Diario", "Salario Diario"},
        {"salario_Diario_Integrado", "Salario Integrado"}, {"cve_Trabajador", "Trabajador"},
        {"apellido_Paterno", "Apellido Paterno"}, {"apellido_Materno", "Apellido Materno"}, {"Nombres", "Nombres"},
        {"Fecha_Nacimiento", "Fecha Nacimiento"}, {"lugar_Nacimiento", "Lugar Nacimiento"}, {"edad", "Edad"},
        {"estado_Civil", "Estado Civil"}, {"sexo", "Sexo"}, {"nivel_Maximo_Estudios", "Nivel de Estudios"},
        {"documento_Probatorio", "Documento Probatorio"}, {"año_Emisión", "Año Emision"},
        {"institución_Educativa", "Institucion Educativa"}, {"nombre_Carrera", "Carrera"}, {"IMSS", "Afiliacion IMSS"},
        {"UMF", "UMF"}, {"RFC_y_Homoclave", "RFC"}, {"CURP", "CURP"}, {"credito_Infonavit", "Credito Infonavit"},
        {"numero_Credito_Infonavit", "Numero Infonavit"}, {"Credito_FONACOT", "Credito FONACOT"},
        {"numero_Credito_FONACOT", "Numero FONACOT"}, {"calle", "Calle"}, {"numero_Exterior", "Numero Exterior"},
        {"numero_interior", "Numero Interior"}, {"colonia", "Colonia"}, {"municipio", "Municipio"}, {"estado", "Estado"},
        {"codigo_Postal", "Codigo Postal"}, {"telefono", "Telefono"}, {"eMail", "Correo"}, {"cuenta_Banco", "Cuenta Banco"},
        {"nombre_Padre", "Nombre del Padre"}, {"nombre_Madre", "Nombre de la Madre"}, {"avisar_A", "Avisar a"},
        {"nombre_Conyugue", "Conyuge"}, {"nombre_Hijos1", "Hijo 1"}, {"fecha_Nacimiento_1", "Nacimiento Hijo 1"},
        {"nombre_Hijos_2", "Hijo 2"}, {"fecha_Nacimiento_2", "Nacimiento Hijo 2"}, {"nombre_Hijos_3", "Hijo 3"},
        {"fecha_Nacimiento_3", "Nacimiento Hijo 3"}, {"nombre_Hijos_4", "Hijo 4"}, {"fecha_Nacimiento_4", "Nacimiento Hijo 4"}}

    ''' <summary>
    ''' Maps each property name in Campos to its control and drives both Load and Aceptar. Names
    ''' must be unique, because Add throws on a duplicate key. Controls sit in two columns, 26
    ''' pixels per row: entry 5 goes in the right column, x = 392 + 140, y = 8 + 2 × 26 = 60.
    ''' </summary>
    Private ReadOnly Controles As New Dictionary(Of String, Control)
    Friend WithEvents Panel5 As Panel
    Friend WithEvents Label4 As Label
    Friend WithEvents pnlCampos As Panel
    Friend WithEvents btnAceptar As Button
    Friend WithEvents btnCancelar As Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.Panel5 = New Panel With {.BorderStyle = BorderStyle.FixedSingle, .Location = New Point(8, 8), .Size = New Size(776, 32), .BackColor = SystemColors.ActiveCaption}
        Me.Label4 = New Label With {.Dock = DockStyle.Fill, .Text = "REQUISICION DE TRABAJADOR", .TextAlign = ContentAlignment.MiddleCenter,
                                    .Font = New Font("Microsoft Sans Serif", 15.75!, FontStyle.Bold), .ForeColor = SystemColors.HighlightText}
        Me.Panel5.Controls.Add(Me.Label4)
        Me.pnlCampos = New Panel With {.Location = New Point(8, 48), .Size = New Size(776, 480), .AutoScroll = True, .BorderStyle = BorderStyle.FixedSingle}
        For i As Integer = 0 To Campos.GetUpperBound(0)
            Dim Tipo As Type = GetType(CLS_RequisicionTrabajadorInfo).GetProperty(Campos(i, 0)).PropertyType
            Dim x As Integer = If(i Mod 2 = 0, 8, 392), y As Integer = 8 + (i \ 2) * 26
            Dim Campo As Control
            If Tipo Is GetType(Boolean) Then
                Campo = New CheckBox With {.Text = ""}
            ElseIf Tipo Is GetType(Date) Then
                Campo = New DateTimePicker With {.Format = DateTimePickerFormat.Short}
            Else
                Campo = New TextBox
            End If
            Campo.Name = "txt" & Campos(i, 0)
            Campo.Location = New Point(x + 140, y)
            Campo.Size = New Size(220, 20)
            Me.pnlCampos.Controls.Add(New Label With {.Text = Campos(i, 1), .Location = New Point(x, y + 3), .Size = New Size(136, 16)})
            Me.pnlCampos.Controls.Add(Campo)
            Controles.Add(Campos(i, 0), Campo)
        Next
        Me.btnAceptar = New Button With {.Location = New Point(588, 536), .Size = New Size(92, 32), .Text = "&Aceptar"}
        Me.btnCancelar = New Button With {.Location = New Point(688, 536), .Size = New Size(92, 32), .Text = "&Cancelar"}
        Me.Controls.AddRange(New Control() {Me.Panel5, Me.pnlCampos, Me.btnAceptar, Me.btnCancelar})
        Me.ClientSize = New Size(792, 576)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Name = "NC810010"
        Me.Text = "NC810010"
    End Sub

    ''' <summary>Una requisición nueva empieza activa, con las fechas de hoy.</summary>
    Private Sub NC810010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If RequisicionInfo Is Nothing Then
                RequisicionInfo = New CLS_RequisicionTrabajadorInfo With {.activo = True}
                For Each Prop As PropertyInfo In GetType(CLS_RequisicionTrabajadorInfo).GetProperties()
                    ' Every Date property is set to today, including any that has no control.
                    If Prop.PropertyType Is GetType(Date) Then Prop.SetValue(RequisicionInfo, Date.Today)
                Next
            End If
            For Each Par As KeyValuePair(Of String, Control) In Controles
                Dim Valor As Object = GetType(CLS_RequisicionTrabajadorInfo).GetProperty(Par.Key).GetValue(RequisicionInfo)
                If TypeOf Par.Value Is CheckBox Then
                    CType(Par.Value, CheckBox).Checked = CBool(Valor)
                ElseIf TypeOf Par.Value Is DateTimePicker Then
                    Dim Fecha As Date = CDate(Valor)
                    ' A Date below the picker's minimum, such as the Date.MinValue of an unset
                    ' field, would make the picker throw, so today is shown instead.
                    CType(Par.Value, DateTimePicker).Value = If(Fecha < DateTimePicker.MinimumDateTime, Date.Today, Fecha)
                Else
                    ' Numbers and other values show their ToString text; Nothing shows as empty.
                    Par.Value.Text = If(Valor Is Nothing, "", Valor.ToString)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("NC810010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            ' The object passed in is changed in place, so an edited requisition keeps these
            ' values even if Save then fails.
            For Each Par As KeyValuePair(Of String, Control) In Controles
                Dim Prop As PropertyInfo = GetType(CLS_RequisicionTrabajadorInfo).GetProperty(Par.Key)
                If TypeOf Par.Value Is CheckBox Then
                    Prop.SetValue(RequisicionInfo, CType(Par.Value, CheckBox).Checked)
                ElseIf TypeOf Par.Value Is DateTimePicker Then
                    ' The time of day is dropped.
                    Prop.SetValue(RequisicionInfo, CType(Par.Value, DateTimePicker).Value.Date)
                ElseIf Prop.PropertyType Is GetType(String) Then
                    Prop.SetValue(RequisicionInfo, Par.Value.Text.Trim)
                Else
                    ' Non-string values go through Val, which stops at the first character it
                    ' can't read: "12,500" gives 12 and "abc" gives 0. ChangeType then rounds for
                    ' integer properties, so "3.7" becomes 4.
                    Prop.SetValue(RequisicionInfo, Convert.ChangeType(Val(Par.Value.Text), Prop.PropertyType))
                End If
            Next
            Dim Resultado As Integer = New CLS_RequisicionTrabajadorBAL().Save(RequisicionInfo)
            ' An ID of 0 marks a new record, which takes the value Save returns; existing records
            ' keep their ID.
            If RequisicionInfo.ID = 0 Then RequisicionInfo.ID = Resultado
            MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' ShowDialog therefore returns OK only after a save; Cancelar closes without setting
            ' DialogResult.
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Close()
    End Sub

End Class
End Namespace
