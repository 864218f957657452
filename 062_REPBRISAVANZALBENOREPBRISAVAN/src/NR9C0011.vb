' A form for choosing a worker: on load it fills three worker tables, and the worker text box
' opens a name lookup over the all-workers table that writes the chosen worker's key into the box.
' Enter acts as Tab, and the status bar shows the F4 hint.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Public Class NR9C0011
    Inherits System.Windows.Forms.Form

#Region "definiciones"
    Dim da As DataHelper
    Dim dtV As DataTable    ' Trabajadores Activos
    ''' <summary>
    ''' Filled in Load and read by the F4 lookup, so the lookup depends on Load having run first.
    ''' </summary>
    Dim dtT As DataTable    ' Trabajadores Todos
    Dim dtNV As DataTable  ' Trabajadores NO ACTIVOS
    Dim row As DataRow


#End Region

#Region " Código generado por el Diseñador de Windows Forms "

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            ' The Finally block restores the default cursor and re-enables both buttons, even
            ' after an error message.
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub NR9C0011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        dtV = LORVAVEX.ESPIRIT.CLS_TRABAJADOR.GetTrabajadoresActivos()
        dtNV = CLS_CATALOGOS.GetTrabajadoresNoActivos()
        dtT = LORVAVEX.ESPIRIT.CLS_TRABAJADOR.GetTrabajadoresTodos()
    End Sub

    Private Sub NR9C0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Turning Enter into a Tab keystroke moves focus to the next control.
        If e.KeyCode = Keys.Enter Then SendKeys.Send("{TAB}")
    End Sub

    Private Sub txtTrabajador_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.GotFocus
        If sender Is txtTrabajador Then
            sbpMensaje.Text = "<F4> Ayuda de Empleados"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If
    End Sub

    Private Sub txtTrabajador_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.F4 Then ayudaTrabajadoresByNombre_()
    End Sub

    Private Sub txtTrabajador_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ayudaTrabajadoresByNombre_()
    End Sub


    ''' <summary>
    ''' Returns the key code to accept it, or 0 to reject it. Backspace (8) and digits pass, and a
    ''' period (46) passes only while texto has none: with texto "12" a period returns 46, but with
    ''' "12.5" it returns 0.
    ''' </summary>
    Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short

        If Keyascii = 8 Then
            SoloNumeros = Keyascii
            Exit Function
        End If

        If InStr("1234567890", Chr(Keyascii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = Keyascii
        End If

        Select Case Keyascii
            Case 46 ' el punto
                If InStr(texto, ".") = 0 Then
                    SoloNumeros = Keyascii
                End If
        End Select

    End Function


    Private Sub ayudaTrabajadoresByNombre_()
        Try
            Dim row As DataRow = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtT, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            ' The lookup gives back the picked row, or Nothing when none is picked, and only a
            ' picked row changes the text box.
            If Not row Is Nothing Then
                txtTrabajador.Text = Trim(CStr(row.Item("CLAVE_TRABAJADOR")))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub
#End Region
End Class
