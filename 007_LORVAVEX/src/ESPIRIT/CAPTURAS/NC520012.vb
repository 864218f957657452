' Lets the user pick the four receipt reports for one company and payroll, plus a preference flag,
' and stores them. Load binds each combo to the receipt catalog, showing txt29 and keeping txt30
' as the value, then selects the stored values. Aceptar writes the four values and the flag back.
' CveEmp and CveNom must be set before the form is shown; they are passed untrimmed.
Namespace ESPIRIT.CAPTURAS
''' <summary>
''' Recibos de una frecuencia de pago (la abre el botón Configurar Recibos de NC520011
''' con la empresa, la nómina y sus nombres en Label7 y Label8). Escoge del catálogo de recibos
''' (CLS_CATALOGOS.GetCatalogoRecibos) el reporte del recibo original, la copia y los de pensión alimenticia, y los
''' guarda con CLS_PERIODO.ActualizaRecibosByTipoNomina; al abrir muestra los guardados (GetRecibosByTipoNomina).
''' </summary>
Public Class NC520012
    Inherits System.Windows.Forms.Form

    Public Property CveEmp As String = ""
    Public Property CveNom As String = ""

    Friend WithEvents Label7 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents cmbOriginal As ComboBox
    Friend WithEvents cmbCopia As ComboBox
    Friend WithEvents cmbPenOriginal As ComboBox
    Friend WithEvents cmbPenCopia As ComboBox
    Friend WithEvents chkPreferencia As CheckBox
    Friend WithEvents btnAceptar As Button
    Friend WithEvents btnCerrar As Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.Label7 = New Label With {.Location = New Point(8, 8), .Size = New Size(424, 20)}
        Me.Label8 = New Label With {.Location = New Point(8, 30), .Size = New Size(424, 20)}
        Me.cmbOriginal = New ComboBox With {.Location = New Point(160, 60), .Size = New Size(272, 21), .DropDownStyle = ComboBoxStyle.DropDownList}
        Me.cmbCopia = New ComboBox With {.Location = New Point(160, 88), .Size = New Size(272, 21), .DropDownStyle = ComboBoxStyle.DropDownList}
        Me.cmbPenOriginal = New ComboBox With {.Location = New Point(160, 116), .Size = New Size(272, 21), .DropDownStyle = ComboBoxStyle.DropDownList}
        Me.cmbPenCopia = New ComboBox With {.Location = New Point(160, 144), .Size = New Size(272, 21), .DropDownStyle = ComboBoxStyle.DropDownList}
        Me.chkPreferencia = New CheckBox With {.Location = New Point(160, 172), .Size = New Size(272, 20), .Text = "Dar Preferencia"}
        Me.btnAceptar = New Button With {.Location = New Point(240, 200), .Size = New Size(92, 32), .Text = "&Aceptar"}
        Me.btnCerrar = New Button With {.Location = New Point(340, 200), .Size = New Size(92, 32), .Text = "&Cerrar"}
        Dim y As Integer = 63
        For Each Texto As String In {"Recibo Original", "Recibo Copia", "Pension Original", "Pension Copia"}
            Me.Controls.Add(New Label With {.Text = Texto, .Location = New Point(8, y), .AutoSize = True})
            y += 28
        Next
        Me.Controls.AddRange(New Control() {Me.Label7, Me.Label8, Me.cmbOriginal, Me.cmbCopia, Me.cmbPenOriginal, Me.cmbPenCopia,
                                            Me.chkPreferencia, Me.btnAceptar, Me.btnCerrar})
        Me.ClientSize = New Size(440, 240)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Name = "NC520012"
        Me.Text = "Configurar Recibos"
    End Sub

    Private Sub NC520012_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            For Each Combo As ComboBox In {cmbOriginal, cmbCopia, cmbPenOriginal, cmbPenCopia}
                ' Each combo is bound before the stored values are applied, because SelectedValue
                ' can only match items already in its list.
                Combo.DataSource = CLS_CATALOGOS.GetCatalogoRecibos("*")
                Combo.DisplayMember = "txt29"
                Combo.ValueMember = "txt30"
            Next
            Dim Recibos As DataTable = CLS_PERIODO.GetRecibosByTipoNomina(CveEmp, CveNom)
            ' With no stored row, each combo keeps whatever item data binding selected, and
            ' Aceptar would save those items.
            If Recibos IsNot Nothing AndAlso Recibos.Rows.Count > 0 Then
                With Recibos.Rows(0)
                    ' Stored keys are trimmed so that padded values still match txt30.
                    cmbOriginal.SelectedValue = Trim(.Item("RECIBO_ORIGINAL"))
                    cmbCopia.SelectedValue = Trim(.Item("RECIBO_COPIA"))
                    cmbPenOriginal.SelectedValue = Trim(.Item("RECIBOPEN_ORIGINAL"))
                    cmbPenCopia.SelectedValue = Trim(.Item("RECIBOPEN_COPIA"))
                    ' Only the exact stored text "SI" checks the box. Aceptar saves the flag back
                    ' as "SI" or "NO".
                    chkPreferencia.Checked = (Trim(.Item("PREFERENCIA")) = "SI")
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("NC520012_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            ' Un combo sin recibo escogido guarda el recibo vacío.
            CLS_PERIODO.ActualizaRecibosByTipoNomina(CveEmp, CveNom, CStr(If(cmbOriginal.SelectedValue, "")), CStr(If(cmbCopia.SelectedValue, "")),
                                                     CStr(If(cmbPenOriginal.SelectedValue, "")), CStr(If(cmbPenCopia.SelectedValue, "")),
                                                     IIf(chkPreferencia.Checked, "SI", "NO"))
            ' The form stays open after saving; only Cerrar closes it.
            MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Close()
    End Sub

End Class
End Namespace
