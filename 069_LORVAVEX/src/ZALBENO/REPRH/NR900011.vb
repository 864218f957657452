' Edits one hotel-cost segment through public fields that the caller sets before the form loads.
' Load fills the key, the description and eleven numeric boxes from GetCostosHotel when editing.
' Save validates those boxes, converts them, and hands them to ActualizaCostosHotel; any exception
' is shown in a message box and leaves the form open.
Namespace ZALBENO.REPRH
''' <summary>
''' Captura de un segmento de costos de hotel, abierta por NR900010 para alta (Operacion "A") o cambio ("E") del
''' segmento cveCosto de la empresa y sucursal. Guarda con CLS_CATALOGOS.ActualizaCostosHotel (014).
''' </summary>
Public Class NR900011
    ''' <summary>
    ''' Only "E" changes behaviour; any other value, including the default "A", leaves the boxes
    ''' empty and the key editable.
    ''' </summary>
    Public Operacion As String = "A"
    Public CveEmpresa As String = ""
    Public Cvesucursal As String = ""
    Public cveCosto As String = ""
    Public usuario As String = ""

    Private Sub NR900011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            lblEmpresa.Text = "Empresa : " & CveEmpresa & "   Sucursal : " & Cvesucursal
            If Operacion = "E" Then
                Dim dt As DataTable = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCostosHotel(CveEmpresa, Cvesucursal, cveCosto)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Dim dr As DataRow = dt.Rows(0)
                    txtClave.Text = dr("clave")
                    txtDescripcion.Text = dr("descripcion") & ""
                    ' Each box's Tag names the column it reads, so a Tag that is not a column
                    ' raises an exception that the Catch below reports; & "" turns a DBNull into
                    ' an empty string.
                    For Each txt As TextBox In Numeros()
                        txt.Text = dr(txt.Tag) & ""
                    Next
                End If
                ' The key is locked in edit mode, so a save writes back under the same key that
                ' was loaded.
                txtClave.Enabled = False
            End If
        Catch ex As Exception
            MessageBox.Show("NR900011_Load : " & ex.Message)
        End Try
    End Sub

    ''' <summary>Las cajas numéricas en el orden de los parámetros de ActualizaCostosHotel; Tag es la columna.</summary>
    Private Function Numeros() As TextBox()
        Return {txtCantidad, txtAdultos, txtNinos, txtTotal, txtMaximo, txtOcupadas, txtPorcOcupadas, txtCasaMax, txtCasaReal,
                txtDisponibles, txtPorcDisponibles}
    End Function

    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click
        Try
            ' The key is trimmed and upper-cased before the comparison, so " total " is also
            ' refused.
            If txtClave.Text.Trim = "" OrElse txtDescripcion.Text.Trim = "" OrElse txtClave.Text.Trim.ToUpper = "TOTAL" Then
                MessageBox.Show("Capture la clave y la descripción del segmento", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            For Each txt As TextBox In Numeros()
                ' Blank boxes pass this check and are saved as zero, since Val("") is 0.
                If txt.Text.Trim <> "" AndAlso Not IsNumeric(txt.Text) Then
                    MessageBox.Show("El valor '" & txt.Text & "' no es numérico", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    txt.Focus()
                    Exit Sub
                End If
            Next
            ' Counts go through CInt(Val(...)), which rounds to a whole number, so "12.6" is saved
            ' as 13; the two percentage boxes pass Val's Double unrounded.
            LORVAVEX.ESPIRIT.CLS_CATALOGOS.ActualizaCostosHotel(CveEmpresa, Cvesucursal, txtClave.Text, txtDescripcion.Text,
                CInt(Val(txtCantidad.Text)), CInt(Val(txtAdultos.Text)), CInt(Val(txtNinos.Text)), CInt(Val(txtTotal.Text)),
                CInt(Val(txtMaximo.Text)), CInt(Val(txtOcupadas.Text)), Val(txtPorcOcupadas.Text), CInt(Val(txtCasaMax.Text)),
                CInt(Val(txtCasaReal.Text)), CInt(Val(txtDisponibles.Text)), Val(txtPorcDisponibles.Text))
            Me.Close()
        Catch ex As Exception
            MessageBox.Show("btnGuardar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Close()
    End Sub
End Class
End Namespace
