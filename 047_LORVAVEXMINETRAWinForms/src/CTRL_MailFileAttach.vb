''' <summary>
''' Shows one attachment as a label with a delete button; a click raises Delete with the stored
''' name, so the parent's handler runs before the tile disposes itself.
''' </summary>
Public Class CTRL_MailFileAttach

    Private m_FileName As String

    Public Event Delete(ByVal sender As Object, ByVal e As System.EventArgs, ByVal FileName As String)

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
    End Sub

    Public Sub New(ByVal Name As String)
        InitializeComponent()
        m_FileName = Name
        Name = Name.Split("\"c, "/"c).Last
        LabelControl1.ToolTip = Name
        ' Names of 11 or more characters show their first 10 plus "...", e.g.
        ' "quarterly_report.pdf" becomes "quarterly_..."; the tooltip keeps the whole bare name.
        If Name.Length >= 11 Then
            Name = Name.Substring(0, 10)
            Name = String.Format("{0}...", Name)
        End If
        LabelControl1.Text = Name
    End Sub


    Public Property FileName() As String
        Get
            Return m_FileName
        End Get
        Set(ByVal Value As String)
            m_FileName = Value
        End Set
    End Property

    Private Sub SimpleButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton1.Click
        RaiseEvent Delete(sender, e, m_FileName)
        MyBase.Dispose()
    End Sub
End Class
