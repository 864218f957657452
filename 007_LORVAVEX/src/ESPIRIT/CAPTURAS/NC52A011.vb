Namespace ESPIRIT.CAPTURAS
''' <summary>
''' Confirmación para cambiar el periodo actual de una frecuencia de pago cuando el periodo que deja tiene cálculo
''' (la abre NC520011 al escoger otro periodo, con la nómina y los dos periodos, y lee
''' lo que quedó en txtConfirmar). Escribir SI y Aceptar borra el cálculo del periodo actual
''' (CLS_CALENDARIOS.BorraCalculoPeriodo); Cancelar deja la confirmación vacía.
''' </summary>
Public Class NC52A011
    Inherits System.Windows.Forms.Form

    Public Property TipoNomina As String = ""
    Public Property CveEmpresa As String = ""
    Public Property PeriodoActual As String = ""
    Public Property PeriodoNuevo As String = ""

    Friend WithEvents lblMensaje As Label
    Friend WithEvents txtConfirmar As TextBox
    Friend WithEvents btnAceptar As Button
    Friend WithEvents btnCancelar As Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.lblMensaje = New Label With {.Location = New Point(8, 8), .Size = New Size(424, 64)}
        Me.txtConfirmar = New TextBox With {.Location = New Point(8, 80), .Size = New Size(60, 20), .CharacterCasing = CharacterCasing.Upper, .MaxLength = 2}
        Me.btnAceptar = New Button With {.Location = New Point(240, 108), .Size = New Size(92, 32), .Text = "&Aceptar"}
        Me.btnCancelar = New Button With {.Location = New Point(340, 108), .Size = New Size(92, 32), .Text = "&Cancelar"}
        Me.Controls.AddRange(New Control() {Me.lblMensaje, Me.txtConfirmar, Me.btnAceptar, Me.btnCancelar})
        Me.ClientSize = New Size(440, 148)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Name = "NC52A011"
        Me.Text = "Cambio de Periodo Actual"
    End Sub

    Private Sub NC52A011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblMensaje.Text = "El periodo actual " & PeriodoActual.Trim & " de la nomina " & TipoNomina.Trim & " ya tiene calculo. " &
                          "Para cambiar al periodo " & PeriodoNuevo.Trim & " se borra ese calculo. Escriba SI para confirmar."
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            If txtConfirmar.Text.Trim <> "SI" Then
                MessageBox.Show("Debe escribir SI para confirmar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtConfirmar.Focus()
                Exit Sub
            End If
            CLS_CALENDARIOS.BorraCalculoPeriodo(CveEmpresa.Trim, TipoNomina.Trim, PeriodoActual.Trim)
            Close()
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        txtConfirmar.Text = ""
        Close()
    End Sub

End Class
End Namespace
