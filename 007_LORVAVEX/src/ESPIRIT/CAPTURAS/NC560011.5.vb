' Checks, when the commission box loses focus, that its value lies between 0 and 100, setting
' blank input to zero first.
Imports Espirit.AppConfiguration
Imports Espirit.Interface
Imports Espirit.DAO
Imports Espirit.BO
Imports Espirit.Common
Imports System.Data.SqlClient
Imports Iesi.Collections
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Windows.Forms

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC560011
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

    Private Sub txtComMan_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtComMan.LostFocus
        ' Blank input becomes "0" so the CDbl conversions below have a number to parse.
        If txtComMan.Text.Trim = String.Empty Then
            txtComMan.Text = "0"
        End If
        ' Bounds are inclusive: 100 passes, 100.5 shows the error. Non-numeric text makes CDbl
        ' throw.
        If CDbl(txtComMan.Text.Trim) < 0 Or CDbl(txtComMan.Text.Trim) > 100 Then
            MessageBox.Show("Comision fuera de rango.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub

End Class
End Namespace
