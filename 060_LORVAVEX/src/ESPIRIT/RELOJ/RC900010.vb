Option Compare Text

Namespace ESPIRIT.RELOJ
Partial Public NotInheritable Class RC900010

    Private Sub RC900010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Establece los diálogos en tiempo de ejecución
        If My.Application.Info.Title <> "" Then
            ApplicationTitle.Text = My.Application.Info.Title
        Else
            ' With no title set, the assembly name is used instead.
            ApplicationTitle.Text = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
        ' The label's own text is the format string, so "{0}.{1}" with version 2.3 becomes "2.3".
        Version.Text = System.String.Format(Version.Text, My.Application.Info.Version.Major, My.Application.Info.Version.Minor)
        Copyright.Text = My.Application.Info.Copyright
        Application.DoEvents()
    End Sub

End Class
End Namespace
