' Lets the user pick one employer registration from a checked list, plus a date range and a
' grouping, and passes them to a dialog form. On load, the list is filled from the catalog
' returned by CLS_IMSS, and the date pickers are set to the first and last day of the current
' month. The calculate button checks that exactly one item is checked, runs validaDatos, then
' opens NC540010 modally with the chosen values.
Namespace ESPIRIT.IMSS
Public Class NC530010
    Private Sub NC530010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales()
    End Sub

    Private Sub NC530010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

    End Sub

    Private Sub NC530010_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

    End Sub

    Private Sub btnCalculo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalculo.Click
      
        Try
            Dim itemscol As Windows.Forms.CheckedListBox.CheckedItemCollection = lstRegistroPatronal.CheckedItems

            If itemscol.Count = 0 Then
                MessageBox.Show("Seleccione Registro Patronal", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                ' Two or more checked items are refused here, so the code below can rely on
                ' CheckedIndices holding exactly one entry.
                If itemscol.Count > 1 Then
                    MessageBox.Show("No Puede Seleccionar Mas De Un Registro Patronal", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    If validaDatos() Then
                        ' Using disposes the dialog form after ShowDialog returns, whichever way
                        ' it is closed.
                        Using f_Ayuda As New NC540010
                            f_Ayuda.FechaInicial = dtpFechaInicio.Value
                            f_Ayuda.FechaFinal = dtpFechaFinal.Value
                            f_Ayuda.Agrupacion = CStr(cmbAgrupacion.Text)
                            ' SelectedValue reads the highlighted row, not the checked one, so the
                            ' checked index is selected first; otherwise a different registration
                            ' than the checked one could be sent.
                            lstRegistroPatronal.SelectedIndex = lstRegistroPatronal.CheckedIndices(0)
                            f_Ayuda.RegistroPatronal = lstRegistroPatronal.SelectedValue.ToString.Trim
                            f_Ayuda.ShowDialog()
                        End Using
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("btnAyuda_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click

    End Sub

    Private Sub SetCatalogosGenerales()
        Try

            ' ValueMember CLAVE_REGISTRO supplies the SelectedValue that is trimmed and passed on
            ' when calculating.
            lstRegistroPatronal.DataSource = CLS_IMSS.GetCatalogoRegistrosPatronales

            lstRegistroPatronal.DisplayMember = "CLAVE_REGISTRO-nombre_registro"
            lstRegistroPatronal.ValueMember = "CLAVE_REGISTRO"


            Dim fecha_inicial As Date = "1/" & DateTime.Now.Month.ToString & "/" & DateTime.Now.Year.ToString
            Dim fecha_final As Date = DateTime.DaysInMonth(DateTime.Now.Year, DateTime.Now.Month) & "/" & DateTime.Now.Month.ToString & "/" & DateTime.Now.Year.ToString
            dtpFechaInicio.Value = fecha_inicial
            dtpFechaFinal.Value = fecha_final

        Catch ex As Exception
            MessageBox.Show("SetCatalogosGenerales : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sets each item's check state and its checked flag, in index order; on an empty list the loop
    ''' does not run.
    ''' </summary>
    Private Sub CheckAllListItems_(ByVal chkList As CheckedListBox)
        Dim Index As Integer
        For Index = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(Index, CheckState.Checked)
            chkList.SetItemChecked(Index, True)
        Next
    End Sub

    Private Sub UnChecAllkListItems_(ByVal chkList As CheckedListBox)
        Dim Index As Integer
        For Index = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(Index, CheckState.Unchecked)
            chkList.SetItemChecked(Index, False)
        Next
    End Sub    

    ''' <summary>
    ''' Returns False and moves focus to the list when nothing is checked, so the caller skips
    ''' opening the dialog.
    ''' </summary>
    Private Function validaDatos() As Boolean
        Dim itemscol As Windows.Forms.CheckedListBox.CheckedItemCollection = lstRegistroPatronal.CheckedItems
        If itemscol.Count = 0 Then
            MessageBox.Show("Seleccione Registro Patronal", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            lstRegistroPatronal.Focus()
            Return False
        End If
        Return True
    End Function

End Class
End Namespace
