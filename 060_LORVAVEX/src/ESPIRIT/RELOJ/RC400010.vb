' Deletes checking-table rows whose worker key fails Integer conversion; Button1 loads the rows,
' tests each key and deletes failures by id, and Button2 disposes the form.
Imports LORVAVEX.ESPIRIT.Layers

Namespace ESPIRIT.RELOJ
Public Class RC400010

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click

        Dim odt As DataTable
        Dim odr As DataRow
        Dim lvid As String
        Dim lvclave As String
        Dim liclave As Integer
        Dim liResult As Integer
        Dim lobj_BO As New CLS_RelojBusinessObject
        Dim ldt As New DataTable

        Try

            odt = lobj_BO.GetTrabTBCHECA()
            If Not odt Is Nothing Then
                If odt.Rows.Count > 0 Then
                    For Each odr In odt.Rows

                        lvid = Trim(odr.Item("id").ToString())
                        lvclave = Trim(odr.Item("clave_trabajador").ToString())
                        Try
                            ' Dots and dashes become X so such keys fail conversion, e.g. "12-34"
                            ' becomes "12X34".
                            lvclave = lvclave.Replace(".", "X")
                            lvclave = lvclave.Replace("-", "X")

                            ' Short keys also fail: "123" becomes "123X".
                            If Len(lvclave.Trim) < 4 Then
                                lvclave = lvclave.Trim & "X"
                            End If

                            ' Non-numeric or overflowing text throws here, sending the row to the
                            ' Catch.
                            liclave = lvclave.Trim

                        Catch ex As Exception
                            ' A non-numeric id makes CInt throw here, escaping to the outer
                            ' handler and ending the loop.
                            liResult = lobj_BO.DeleteTrabTBCHECA(CInt(lvid))
                        End Try


                    Next
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("Limpia : " & ex.Message)
        Finally
            ' Shown even after an error.
            MessageBox.Show("Proceso Terminado")
        End Try

    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Me.Dispose(True)
    End Sub
End Class
End Namespace
