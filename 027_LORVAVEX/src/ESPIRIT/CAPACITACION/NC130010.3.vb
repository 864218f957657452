' Part of a form that writes one log record from the current date, time, user login, program path
' with form name, machine name and the stored description, and fills the status combo according to
' an option code.
Namespace ESPIRIT.CAPACITACION
Partial Public Class NC130010
    Inherits System.Windows.Forms.Form

    Private Sub CreaBitacora()
        Dim lCLS_PARAMETROS As CLS_PARAMETROS

        Try

            lCLS_PARAMETROS = New CLS_PARAMETROS

            ' Keeps at most the first 2000 characters, so a 2500-character description is cut to
            ' 2000.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            With lCLS_PARAMETROS
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = _descripcionBITA
                .Bita_NombrePc = Environ("COMPUTERNAME")
                'Llamada al metodo que inserta un registro.
                .InsertBitacoraUsuarios()
            End With

        Catch ex As Exception
            ' Errors only show a message box and are not passed to the caller.
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    Private Sub CargaComboEstados(ByVal opcion As String)

        cmbEstado.Items.Clear()

        ' Only the code "C" gives the single "Efectuado" choice.
        If opcion <> "C" Then
            cmbEstado.Items.Add("Programacion")
            cmbEstado.Items.Add("Impartiendose")
            cmbEstado.Items.Add("Cancelado")
        Else
            cmbEstado.Items.Add("Efectuado")
        End If


    End Sub

End Class
End Namespace
