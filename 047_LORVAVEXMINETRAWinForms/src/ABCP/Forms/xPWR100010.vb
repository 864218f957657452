' Shows a list of message records in a grid bound through FlagsBindingSource and lets the user
' inspect and act on the focused one. A focus change fills the title and date labels. A double
' click or the flag hyperlink opens a modal detail dialog that shares the same binding source, and
' the schedule hyperlink opens the linked agenda activity. The handlers share bEnableEvents as a
' reentrancy guard: each clears it while working, then restores it with the cursor and status
' message in Finally.
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.CommonTypes

Namespace ABCP.Forms
Public Class xPWR100010

    ''' <summary>
    ''' Reads and writes the binding source's DataSource directly, so assigning a list rebinds the
    ''' grid; the getter's CType throws if DataSource holds a different type.
    ''' </summary>
    Public Property Flags As List(Of CoreFoundation.ABCP.EntityObjects.CLS_MessageInfo)
        Get
            Return CType(Me.FlagsBindingSource.DataSource, List(Of CoreFoundation.ABCP.EntityObjects.CLS_MessageInfo))
        End Get
        Set(value As List(Of CoreFoundation.ABCP.EntityObjects.CLS_MessageInfo))
            Me.FlagsBindingSource.DataSource = value
        End Set
    End Property

    Private Sub xPWR100010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' bStart lets the setup below run on the first Load only; later Load events leave here.
        If Not Me.bStart Then Exit Sub
        Me.bStart = False
        Me.Cursor = Cursors.WaitCursor
        Me.FormNameBarStaticItem.Caption = Me.Name

        If Me.bEnableEvents = False Then Exit Sub

        Me.bEnableEvents = False
        Try
            Me.SetProgramMessage("Cargando los avisos...")

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Me.SetProgramMessage("")
            Me.Cursor = Cursors.Default
            Me.bEnableEvents = True
        End Try

    End Sub

    Private Sub FlagsGridView_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles FlagsGridView.FocusedRowChanged
        ' Only a handler that found the guard open on entry resets the cursor, message and flag in
        ' Finally, so a focus change raised while another handler holds the guard leaves that
        ' handler's state untouched.
        Dim xOwnsGuard = Me.bEnableEvents
        Try
            Dim row = CType(Me.FlagsGridView.GetFocusedRow, CoreFoundation.ABCP.EntityObjects.CLS_MessageInfo)
            If Not row Is Nothing Then
                Me.TitleLabelControl.Text = row.Asunto
                ' The label shows the hour, a comma and a space, then the long date in the current
                ' culture.
                Me.DateLabelControl.Text = String.Format("{0}, {1}", row.CreationHour, row.InitialDate.ToLongDateString)
            Else
                Me.TitleLabelControl.Text = ""
                Me.DateLabelControl.Text = ""
            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            If xOwnsGuard Then
                Me.SetProgramMessage("")
                Me.Cursor = Cursors.Default
                Me.bEnableEvents = True
            End If
        End Try
    End Sub

    Private Sub FlagsGridControl_DoubleClick(sender As Object, e As EventArgs) Handles FlagsGridControl.DoubleClick
        If Me.bEnableEvents = False Then Exit Sub

        Me.bEnableEvents = False
        Try
            Me.SetProgramMessage("Abriendo el detalle del aviso...")
            ' The dialog gets this form's binding source, so it works on the same list and current
            ' position; Using disposes it once ShowDialog returns.
            Using p As New xPWC210010 With {.FlagsBindingSource = Me.FlagsBindingSource}
                p.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Me.SetProgramMessage("")
            Me.Cursor = Cursors.Default
            Me.bEnableEvents = True
        End Try
    End Sub

    Private Sub FlagHipelinkRepositoryItemHyperLinkEdit_Click(sender As Object, e As EventArgs) Handles FlagHipelinkRepositoryItemHyperLinkEdit.Click
        ' Reuses the double-click path, so the same guard and dialog apply.
        Me.FlagsGridControl_DoubleClick(sender, New EventArgs)
    End Sub

    Private Sub ScheduleConfigRepositoryItemHyperLinkEdit_Click(sender As Object, e As EventArgs) Handles ScheduleCodeRepositoryItemHyperLinkEdit.Click
        If Not Me.bEnableEvents Then Exit Sub
        Me.bEnableEvents = False

        Try
            Me.SetProgramMessage("Abriendo la actividad de la agenda...")
            Dim xScheduleCode = CType(Me.FlagsGridView.GetFocusedRowCellValue(Me.ScheduleCodeGridColumn), String)
            Dim xMaxActivityId = CType(Me.FlagsGridView.GetFocusedRowCellValue(Me.ActivityIdGridColumn), String)

            ' Exit Sub inside Try still runs Finally, so the guard and cursor come back even when
            ' a cell is empty.
            If String.IsNullOrEmpty(xScheduleCode) OrElse String.IsNullOrEmpty(xMaxActivityId) Then Exit Sub

            Dim xAgendaBAL As New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_ScheduleConfigBAL
            Dim xEnt = xAgendaBAL.GetScheduleConfig(xScheduleCode)
            If Not xEnt Is Nothing AndAlso xEnt.Id > 0 Then
                ' CInt turns "42" into activity 42; non-numeric text throws, and the Catch shows
                ' that message.
                If WinForms.Schedule.Classes.CLS_Schedule.OpenActivity(CInt(xMaxActivityId), Now, xEnt) Then
                End If
            Else
                MessageBox.Show(String.Format("No encontré la configuración de la agenda [{0}]", xScheduleCode))
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Me.SetProgramMessage("")
            Me.Cursor = Cursors.Default
            Me.bEnableEvents = True
        End Try
    End Sub
End Class
End Namespace
