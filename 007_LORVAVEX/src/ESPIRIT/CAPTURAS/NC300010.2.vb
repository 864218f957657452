' Declares part of a form that holds three empty data tables and two flags, builds its designer
' controls on construction, and releases its component container when disposed.
Namespace ESPIRIT.CAPTURAS
Partial Public Class NC300010
    Inherits System.Windows.Forms.Form

    Private dtANUAL As New System.Data.DataTable()
    Private dtBIMESTRAL As New System.Data.DataTable()
    Private dtMENSUAL As New System.Data.DataTable()
    Private lContinua As Boolean = True
    Private lContinua2 As Boolean = False

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base disposal runs whether or not disposing is set, so the form's own resources are
        ' always released.
        MyBase.Dispose(disposing)
    End Sub

End Class
End Namespace
