' A day cell for a grid that shows a date's day number and an incidence code in two labels, and
' keeps a numeric incidence id without displaying it. Clicking any part focuses the control, and
' focus tints it tan. Double-clicking any part raises MouseDobleClick with the control as sender.
' GotFocus stores the current background in old_color, and LostFocus puts it back.
Namespace CAPTURAS
Partial Public Class CTRL_DIA_2
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()
        _fecha = Now
        ' The date is stored directly here, so lblDia keeps its designer text until Fecha is
        ' assigned.
        _CLAVE_INSIDENCIA = ""
    End Sub

    Private _ID_INCIDENCIA As Integer
    Private _CLAVE_INSIDENCIA As String
    Private _fecha As DateTime
    Private old_color As Color

    Event MouseDobleClick(ByVal sender As Object, ByVal e As System.EventArgs)
    'Propiedades
    Public Property IdInsidencia() As Integer
        Get
            Return _ID_INCIDENCIA
        End Get
        Set(ByVal Value As Integer)
            _ID_INCIDENCIA = Value
        End Set
    End Property
    Public Property Fecha() As Date
        Get
            Return _fecha
        End Get
        Set(ByVal Value As Date)
            _fecha = Value
            ' A default Date (Nothing) blanks the label; otherwise only the day shows, so any 15th
            ' of a month displays 15.
            Me.lblDia.Text = IIf(_fecha = Nothing, "", _fecha.Day.ToString)
        End Set
    End Property
    Public Property Insidencia() As String
        Get
            Return _CLAVE_INSIDENCIA
        End Get
        Set(ByVal Value As String)
            _CLAVE_INSIDENCIA = Value
            Me.lblInsidencia.Text = _CLAVE_INSIDENCIA
        End Set
    End Property

    Private Sub CTRL_DIA_2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Load shows any code that was set before the control was first shown.
        If _CLAVE_INSIDENCIA Is Nothing Then _CLAVE_INSIDENCIA = ""
        lblInsidencia.Text = _CLAVE_INSIDENCIA
        Me.BackColor = Color.White
    End Sub

    Private Sub CTRL_DIA_2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
    End Sub
    Private Sub CTRL_DIA_2_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
    End Sub

    Private Sub CTRL_DIA_2_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus, lblDia.GotFocus, lblInsidencia.GotFocus, pnlDia.GotFocus
        ' Saving the color first lets LostFocus restore whatever was in place, which is White once
        ' Load has run.
        old_color = Me.BackColor
        Me.BackColor = Color.Tan
    End Sub

    Private Sub CTRL_DIA_2_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus
        Me.BackColor = old_color
    End Sub

    Private Sub CTRL_DIA_2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click, lblDia.Click, lblInsidencia.Click, pnlDia.Click
        'selecciona el objeto en la cuadricula
        Me.Focus()
    End Sub

    Private Sub CTRL_DIA_2_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick, lblDia.DoubleClick, lblInsidencia.DoubleClick, pnlDia.DoubleClick
        ' Double-clicks on the child labels and panel are reported with the control itself as
        ' sender.
        RaiseEvent MouseDobleClick(Me, New EventArgs())
    End Sub

    Private Sub lblInsidencia_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblInsidencia.TextChanged

    End Sub

End Class
End Namespace
