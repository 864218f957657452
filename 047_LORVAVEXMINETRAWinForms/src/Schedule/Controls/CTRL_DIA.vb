' Shows one day of a schedule as a user control: a list of activities whose item Tags are
' "&"-separated records, with the activity id in the first field, a time in the fourth and a code
' in the fifth. The host sets Fecha, DiaDeMes and ScheduleConfigInfo, which Load reads to pick
' between a day-number label and a long-date header. Dragging items between day lists,
' double-clicking, and the move menu all take the id from the Tag and report through events, so
' the host does the rescheduling and refreshing. The move menu stores that id in the public id
' field for the host to read when DateChangeRequest or DateChanged fires.
Option Strict Off
Option Explicit On
Imports LORVAVEX.MINETRA.WinForms.Schedule.Classes
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace Schedule.Controls
Public Class CTRL_DIA
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Day this control shows; it is read at Load and for every activity opened or moved, so it
    ''' must be set before the control loads.
    ''' </summary>
    Dim vFecha As Date
    ''' <summary>
    ''' True gives the compact layout with only the day number; False shows the full long date as a
    ''' header.
    ''' </summary>
    Dim vDiaDeMes As Boolean
    Public id As String
    Public Xcoord As Integer = 0
    Public Ycoord As Integer = 0

    Public Event ItemActualiza(ByVal sender As System.Object, ByVal Id As Integer)
    Public Event RefrescadoDeVista(ByVal newDate As Date)
    Public Event DateChanged(ByVal sender As System.Object, ByVal newDate As Date)
    Public Event DateChangeRequest(ByVal sender As Object)

#Region " Código generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()
    End Sub

#End Region

    Private m_ScheduleConfigInfo As CLS_ScheduleConfigInfo
    Public Property ScheduleConfigInfo() As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_ScheduleConfigInfo
        Get
            Return m_ScheduleConfigInfo
        End Get
        Set(ByVal value As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_ScheduleConfigInfo)
            m_ScheduleConfigInfo = value
        End Set
    End Property

    Public Property Fecha() As Date
        Get
            Fecha = vFecha
        End Get
        Set(ByVal value As Date)
            vFecha = value
        End Set
    End Property

    Public Property DiaDeMes() As Boolean
        Get
            DiaDeMes = vDiaDeMes
        End Get
        Set(ByVal value As Boolean)
            vDiaDeMes = value
        End Set
    End Property

    Private Sub ActualizaFecha_(ByVal sender As Object, ByVal lvItem As ListViewItem)


        Dim campos As String()
        Dim idActividad As Integer
        ' The Tag's first field is the activity id, converted to Integer implicitly because Option
        ' Strict is Off.
        campos = Split(lvItem.Tag, "&")
        idActividad = campos(0)

        RaiseEvent ItemActualiza(sender, idActividad)
    End Sub

    Private Sub ListViewItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles lvActividades.ItemDrag

        Dim lvItem As ListViewItem
        Dim campos As String()
        lvItem = lvActividades.SelectedItems(0)

        campos = Split(lvItem.Tag, "&")

        ' Compares as text, not as numbers, so a fifth field of "2" lets the drag start while "3"
        ' or "4" blocks it.
        If campos(4) < "3" Then
            Me.DoDragDrop(e.Item, DragDropEffects.Move)
        End If


    End Sub

    Private Sub ListViewDragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lvActividades.DragEnter
        e.Effect = DragDropEffects.Move
    End Sub

    Private Sub ListViewDragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lvActividades.DragDrop
        Dim li1 As ListViewItem
        Dim li2, Item As ListViewItem
        Dim lvItemhere As ListView
        lvItemhere = CType(sender, ListView)
        Dim pointX As Integer
        Dim pointY As Integer
        ' Drop coordinates arrive in screen space and must be converted to client space before
        ' GetItemAt can find the target item.
        pointX = lvItemhere.PointToClient(New Point(e.X, e.Y)).X
        pointY = lvItemhere.PointToClient(New Point(e.X, e.Y)).Y
        If e.Data.GetDataPresent("System.Windows.Forms.ListViewItem", False) Then
            ' Get the item that is being dragged.
            li1 = e.Data.GetData("System.Windows.Forms.ListViewItem")
            ' See if there is an item at the target location.
            li2 = CType(sender, ListView).GetItemAt(pointX, pointY)
            ' Make a copy of the dragged item.
            Item = li1.Clone
            ' Add it in the correct location.
            If li2 Is Nothing Then ' add it to the end 
                lvItemhere.Items.Insert(lvItemhere.Items.Count, Item)
            Else
                lvItemhere.Items.Insert(li2.Index, Item)
            End If
            ' Sorting after the insert means the final position follows the sort order, not the
            ' drop point.
            lvItemhere.Sorting = SortOrder.Ascending
            lvItemhere.Sort()
            ' The original is removed only after its clone is in place, so the item leaves the
            ' source day's list.
            li1.Remove()
            ' Passes this control's date as the event sender, so handlers of ItemActualiza receive
            ' the target day rather than a control.
            ActualizaFecha_(Fecha, Item)
        End If
    End Sub

    Private Sub CTRL_DIA_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Setting Height to 0 hides the unused label, leaving only one heading visible.
        If vDiaDeMes Then
            lblEncabezado.Height = 0
            lblNumeroDia.Text = vFecha.Day
        Else
            lblNumeroDia.Height = 0

            lblEncabezado.Text = vFecha.ToLongDateString
        End If
    End Sub

    Private Sub lvActividades_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvActividades.DoubleClick

        Try
            Dim NewActividad As ListViewItem
            Dim campos, horaStr As String()
            Dim idActividad As Integer

            If lvActividades.Items.Count = 0 Then Exit Sub
            ' With no selection, the first item is opened instead.
            If lvActividades.SelectedItems.Count = 0 Then lvActividades.Items(0).Selected = True
            NewActividad = lvActividades.SelectedItems(0)
            If NewActividad Is Nothing Then Exit Sub

            campos = Split(NewActividad.Tag, "&")
            idActividad = campos(0)
            Dim h As String
            ' Keeps only the first five characters of the time field, so "09:30:00" gives "09:30",
            ' which is then split into hour 9 and minute 30.
            h = Mid(campos(3), 1, 5)
            horaStr = Split(h, ":")

            'Abre la actividad correspondiente al contenedor seleccionado
            If CLS_Schedule.OpenActivity(idActividad, New Date(vFecha.Year, vFecha.Month, vFecha.Day, Val(horaStr(0).ToString.Trim), Val(horaStr(1).ToString.Trim), 0), Me.ScheduleConfigInfo) Then
                RaiseEvent RefrescadoDeVista(vFecha)
            End If

        Catch ex As Exception
            ' Any failure, such as a Tag with fewer than four fields, is shown to the user instead
            ' of being raised.
            MessageBox.Show(String.Format("lvActividades_DoubleClick: {0}", ex.Message))
        End Try
    End Sub

    Private Sub lvActividades_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvActividades.MouseMove
        Dim lvItem As ListViewItem
        Dim campos As String()
        ' Uses the current mouse position rather than the event coordinates, converted to list
        ' coordinates, to find the item under the cursor.
        lvItem = lvActividades.GetItemAt(lvActividades.PointToClient(Control.MousePosition).X, lvActividades.PointToClient(Control.MousePosition).Y)
        If lvItem Is Nothing Then Exit Sub
        campos = Split(lvItem.Tag, "&")
        ' The tooltip shows the item's trimmed time field.
        ToolTip1.SetToolTip(lvActividades, campos(3).Trim)
    End Sub

#Region " Metodos de la semana "
    Private Sub lblNumeroDia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblNumeroDia.Click
        Dim newDay As String = lblNumeroDia.Text
        Dim today As Integer = vFecha.Day
        ' Shifts the date by the difference between the label's number and the current day; for
        ' example, a label reading 15 on the 12th adds 3 days before the view refresh is
        ' requested.
        vFecha = vFecha.AddDays(newDay - today)
        RaiseEvent RefrescadoDeVista(vFecha)
    End Sub

#End Region

#Region " Metodos del dia "
    Private Sub lblEncabezado_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblEncabezado.Click
        Dim newDay As String = lblEncabezado.Text
        Dim today As Integer = vFecha.Day
        ' Only requests a refresh for the current date; the date itself is not changed here.
        RaiseEvent RefrescadoDeVista(vFecha)
    End Sub

    Private Sub lblNumeroDia_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblNumeroDia.MouseHover
        Me.Cursor = Cursors.Hand
    End Sub

    Private Sub lblNumeroDia_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblNumeroDia.MouseLeave
        Me.Cursor = Cursors.Default
    End Sub

#End Region

    Private Sub lvActividades_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvActividades.MouseDown
        If e.Button = MouseButtons.Right Then
            ' The move menu is enabled on right-click only when an item is selected, which
            ' MenuItem1_Click relies on when it reads SelectedItems(0).
            If lvActividades.SelectedIndices.Count = 0 Then
                MenuItem1.Enabled = False
            Else
                MenuItem1.Enabled = True
            End If
        End If
    End Sub

    Private Sub MenuItem1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        Dim lvItem As ListViewItem
        Dim campos As String()
        ' Controls narrower than 100 pixels hand the date choice to the host through
        ' DateChangeRequest; wider ones show their own date picker.
        If Me.Width < 100 Then
            lvItem = lvActividades.SelectedItems(0)
            campos = Split(lvItem.Tag, "&")
            id = campos(0)
            RaiseEvent DateChangeRequest(Me)
        Else
            ' The picker is placed 100 pixels from the left edge of this control.
            Me.dtpMoveItem.Top = 0
            Me.dtpMoveItem.Left = 100
            Me.dtpMoveItem.Visible = True
            lvItem = lvActividades.SelectedItems(0)
            campos = Split(lvItem.Tag, "&")
            id = campos(0)
        End If

    End Sub

    Private Sub lvActividades_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvActividades.Click
        ' Any click in the list closes an open move picker without raising DateChanged.
        Me.dtpMoveItem.Visible = False
    End Sub

    Private Sub dtpMoveItem_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpMoveItem.ValueChanged
        Dim nD As Date = Me.dtpMoveItem.Value
        ' The picker is hidden before DateChanged is raised, so each chosen date closes it.
        Me.dtpMoveItem.Visible = False
        RaiseEvent DateChanged(Me, nD)
    End Sub
End Class
End Namespace
