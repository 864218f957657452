''' <summary>
''' Modal date chooser. Fecha_ shows the form and waits until the dialog ends, for example when
''' Enter in the calendar disposes it. It then copies the calendar's selected start date into an
''' optional caller control and returns that date.
''' </summary>
Public Class Calendario
    Inherits System.Windows.Forms.Form
    Private bAceptar As Boolean = False

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub


#End Region


    Public Function Fecha_(Optional ByVal obj As Object = Nothing) As Date
        Dim txt As New TextBox
        Dim dtp As New DateTimePicker

        ShowDialog()
        If Not obj Is Nothing Then
            ' The temporary TextBox and DateTimePicker only supply types for an exact match, so a
            ' control derived from either is left unchanged.
            If obj.GetType Is txt.GetType Then
                obj.text = calCalendario.SelectionStart.ToShortDateString.ToString
            ElseIf obj.GetType Is dtp.GetType Then
                obj.value = calCalendario.SelectionStart
            End If
        End If

        txt.Dispose()
        dtp.Dispose()
        Return calCalendario.SelectionStart
    End Function

    Private Sub calCalendario_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles calCalendario.KeyPress
        ' Chr(13) is Enter; disposing the form ends ShowDialog in Fecha_.
        If e.KeyChar = Chr(13) Then
            bAceptar = True
            Me.Dispose(True)
        End If
    End Sub

    Private Sub calCalendario_DateChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles calCalendario.DateChanged

    End Sub
End Class
