' Edits one schedule activity in a modal form. The constructor loads the activity through
' CLS_ScheduleConfigBAL.GetActivity by schedule id and activity id, or builds a new one for the
' given schedule and date when none comes back, and copies its fields into the controls. Grabar
' checks the subject, copies the controls back into that same object, saves it with SaveActivity
' and sets DialogResult to OK. Setting OK ends ShowDialog, so OpenActivity reports that the
' activity was saved.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace Schedule.Forms

    ''' <summary>
    ''' Una actividad de la agenda (CLS_Schedule.OpenActivity): asunto, fecha y hora, estado y notas. Grabar la
    ''' guarda en dbSCHEDULE_ACTIVITIES y cierra con OK.
    ''' </summary>
    Public Class ActividadEditForm
        Inherits eBookGeneralRibbonForm

        ''' <summary>
        ''' Loaded or built in the constructor. Grabar writes into this same object, so a new
        ''' activity is saved with its ScheduleId.
        ''' </summary>
        Private ReadOnly Actividad As CLS_ScheduleActivityInfo

        Private ReadOnly TextoAsunto As New TextBox With {.Location = New Point(90, 12), .Width = 300}
        Private ReadOnly FechaHora As New DateTimePicker With {.Location = New Point(90, 40), .Width = 200, .Format = DateTimePickerFormat.Custom, .CustomFormat = "dd/MM/yyyy HH:mm"}
        Private ReadOnly ComboEstado As New ComboBox With {.Location = New Point(90, 68), .Width = 200, .DropDownStyle = ComboBoxStyle.DropDownList}
        Private ReadOnly TextoNotas As New TextBox With {.Location = New Point(90, 96), .Size = New Size(300, 90), .Multiline = True, .ScrollBars = ScrollBars.Vertical}
        Private WithEvents BotonGrabar As New Button With {.Text = "Grabar", .Location = New Point(214, 196), .Width = 85}
        Private WithEvents BotonCerrar As New Button With {.Text = "Cerrar", .Location = New Point(305, 196), .Width = 85, .DialogResult = DialogResult.Cancel}

        Public Sub New(ByVal ActivityId As Integer, ByVal Fecha As Date, ByVal ScheduleConfigInfo As CLS_ScheduleConfigInfo)
            MyBase.New()
            Name = "ActividadEditForm"
            ' ScheduleConfigInfo is dereferenced here and below, so it must not be Nothing.
            Text = "Actividad - " & ScheduleConfigInfo.Description
            FormNameBarStaticItem.Caption = Name
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(410, 280)
            ' The item order defines the stored Estado: 0 Pendiente, 1 En proceso, 2 Pospuesta, 3
            ' Terminada.
            ComboEstado.Items.AddRange(New Object() {"Pendiente", "En proceso", "Pospuesta", "Terminada"})
            ClientPanel.Controls.AddRange(New Control() {New Label With {.Text = "Asunto", .Location = New Point(12, 15), .Width = 75}, TextoAsunto,
                                                         New Label With {.Text = "Fecha", .Location = New Point(12, 43), .Width = 75}, FechaHora,
                                                         New Label With {.Text = "Estado", .Location = New Point(12, 71), .Width = 75}, ComboEstado,
                                                         New Label With {.Text = "Notas", .Location = New Point(12, 99), .Width = 75}, TextoNotas,
                                                         BotonGrabar, BotonCerrar})
            CancelButton = BotonCerrar
            Actividad = New CLS_ScheduleConfigBAL().GetActivity(ScheduleConfigInfo.Id, ActivityId)
            ' When no stored activity comes back, the new one keeps the schedule id and the date
            ' and time passed in.
            If Actividad Is Nothing Then Actividad = New CLS_ScheduleActivityInfo With {.ScheduleId = ScheduleConfigInfo.Id, .Fecha = Fecha}
            TextoAsunto.Text = Actividad.Asunto
            FechaHora.Value = Actividad.Fecha
            ' Clamps Estado to the four items, so 7 shows as Terminada and -1 as Pendiente,
            ' instead of setting an out-of-range SelectedIndex.
            ComboEstado.SelectedIndex = Math.Min(Math.Max(Actividad.Estado, 0), 3)
            TextoNotas.Text = Actividad.Notas
        End Sub

        Private Sub BotonGrabar_Click(sender As Object, e As EventArgs) Handles BotonGrabar.Click
            Try
                ' The subject is checked before any field is copied, so a rejected save leaves
                ' Actividad unchanged.
                If TextoAsunto.Text.Trim = "" Then
                    MessageBox.Show("El asunto es obligatorio", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                Actividad.Asunto = TextoAsunto.Text.Trim
                Actividad.Fecha = FechaHora.Value
                ' The combo is a drop-down list preselected in the constructor, so the index
                ' stored here is always between 0 and 3.
                Actividad.Estado = ComboEstado.SelectedIndex
                Actividad.Notas = TextoNotas.Text
                ' If saving throws, the message box below shows the error and the form stays open
                ' without OK, while Actividad already holds the edited values.
                Call New CLS_ScheduleConfigBAL().SaveActivity(Actividad)
                DialogResult = DialogResult.OK
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub

    End Class

End Namespace
