Imports System.IO
Imports System.Text
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.Classes

''' <summary>
''' Funciones generales del suite. Es un Module: sus miembros se llaman como Funciones.X o, con
''' Imports LORVAVEX.PROCNASA, sin calificar (ayudaF4x_, mod_path_, Decodifica_).
''' </summary>
Public Module Funciones

    ''' <summary>Ruta de carpeta terminada en separador, lista para pegarle un nombre de archivo.</summary>
    Public Function mod_path_(ByVal cPATH As String) As String
        If cPATH Is Nothing Then cPATH = ""
        cPATH = cPATH.Trim
        If cPATH = "" Then Return cPATH
        If cPATH.EndsWith("\") OrElse cPATH.EndsWith("/") Then Return cPATH
        Return cPATH & Path.DirectorySeparatorChar
    End Function

    ''' <summary>
    ''' Codificación de contraseñas del archivo de configuración (PASBD01 de TABGRL01.xml): el texto
    ''' al revés, en UTF-8 y luego en Base64. No es cifrado, sólo evita tenerla a la vista.
    ''' </summary>
    Friend Function Codifica_(ByVal cTEXTO As String) As String
        If String.IsNullOrEmpty(cTEXTO) Then Return ""
        Dim letras As Char() = cTEXTO.ToCharArray
        Array.Reverse(letras)
        Return Convert.ToBase64String(Encoding.UTF8.GetBytes(New String(letras)))
    End Function

    ''' <summary>
    ''' Inversa de Codifica_: Base64 a UTF-8 y el texto al derecho. Un texto que no es Base64 se
    ''' regresa tal cual (contraseña escrita en claro a mano).
    ''' </summary>
    Public Function Decodifica_(ByVal cTEXTO As String) As String
        If String.IsNullOrEmpty(cTEXTO) Then Return ""
        Try
            Dim letras As Char() = Encoding.UTF8.GetString(Convert.FromBase64String(cTEXTO.Trim)).ToCharArray
            Array.Reverse(letras)
            Return New String(letras)
        Catch ex As FormatException
            Return cTEXTO
        End Try
    End Function

    ''' <summary>
    ''' Pide usuario y contraseña hasta que sean válidos (regresa True y deja el usuario en
    ''' mUSUARIO) o se cancele (False).
    ''' </summary>
    Public Function login_(ByRef mUSUARIO As CLS_USUARIO) As Boolean
        Using frm As New frmLogin_
            Do
                If frm.ShowDialog() <> DialogResult.OK Then Return False
                If CLS_USUARIO.ExistUsuario_(frm.Usuario, frm.Contrasena) Then
                    mUSUARIO = CLS_USUARIO.GetUsuaurioByLogin_(frm.Usuario)
                    [GLOBAL].gUsuario = mUSUARIO
                    Return True
                End If
                MessageBox.Show("Usuario o contraseña incorrectos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Loop
        End Using
    End Function

    ''' <summary>
    ''' Abre el diálogo de cambio de contraseña de LORVAVEX.PROCNASA.Forms (025). Ese ensamblado
    ''' referencia a éste, así que se abre por nombre.
    ''' </summary>
    Public Sub ChPass_(ByVal mUSUARIO As CLS_USUARIO)
        Try
            Dim tipo As Type = Type.GetType("LORVAVEX.PROCNASA.Forms.ChPass, LORVAVEX.PROCNASA.Forms", True)
            Using frm As Form = CType(Activator.CreateInstance(tipo, New Object() {mUSUARIO}), Form)
                frm.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show("ChPass_: " & ex.Message)
        End Try
    End Sub

    ''' <summary>Agrega el error al archivo errores.log junto a los programas.</summary>
    Public Sub push_error_(ByVal mUSUARIO As CLS_USUARIO, ByVal ex As Exception)
        Try
            Dim cLOGIN As String = If(mUSUARIO Is Nothing, "", mUSUARIO.Login)
            CLS_EventLog.AppendToLogFile(String.Format("{0} {1}", cLOGIN, ex.ToString), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "errores.log"))
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Ayuda de búsqueda (F4): muestra la tabla con hasta cuatro columnas (nombre, título; las de
    ''' nombre vacío no se muestran), filtrada por lo que se escriba comenzando con cTEXTO, y regresa
    ''' el renglón elegido o Nothing si se cancela.
    ''' </summary>
    Public Function ayudaF4x_(ByVal dtDATOS As DataTable, ByVal cTEXTO As String, ByVal cTITULO As String,
                              ByVal cCOL1 As String, ByVal cCAP1 As String,
                              ByVal cCOL2 As String, ByVal cCAP2 As String,
                              ByVal cCOL3 As String, ByVal cCAP3 As String,
                              ByVal cCOL4 As String, ByVal cCAP4 As String) As DataRow
        If dtDATOS Is Nothing Then Return Nothing
        Using frm As New frmAyudaF4x_(dtDATOS, cTEXTO, cTITULO, New String() {cCOL1, cCOL2, cCOL3, cCOL4}, New String() {cCAP1, cCAP2, cCAP3, cCAP4})
            If frm.ShowDialog() = DialogResult.OK Then Return frm.Renglon
        End Using
        Return Nothing
    End Function

    ''' <summary>Exporta lo que muestra un DataGrid (su DataSource) a un libro de Excel y lo abre.</summary>
    Public Sub ExportaDataGrid2Excel(ByVal dgDATOS As DataGrid)
        Try
            CLS_Excel.ExportAndOpenExcelFile(dgDATOS)
        Catch ex As Exception
            MessageBox.Show("ExportaDataGrid2Excel: " & ex.Message)
        End Try
    End Sub

End Module

''' <summary>Diálogo de acceso que usa Funciones.login_.</summary>
Friend Class frmLogin_
    Inherits Form

    Private txtLogin As New TextBox With {.CharacterCasing = CharacterCasing.Upper, .MaxLength = 10, .Left = 100, .Top = 12, .Width = 150}
    Private txtPass As New TextBox With {.CharacterCasing = CharacterCasing.Upper, .MaxLength = 10, .Left = 100, .Top = 42, .Width = 150, .UseSystemPasswordChar = True}

    Public Sub New()
        Text = "Acceso"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False : MinimizeBox = False
        ClientSize = New Size(270, 115)
        Dim btnAceptar As New Button With {.Text = "Aceptar", .Left = 94, .Top = 78, .DialogResult = DialogResult.OK}
        Dim btnCancelar As New Button With {.Text = "Cancelar", .Left = 177, .Top = 78, .DialogResult = DialogResult.Cancel}
        Controls.AddRange(New Control() {New Label With {.Text = "Usuario", .Left = 12, .Top = 15, .Width = 80}, txtLogin,
                                         New Label With {.Text = "Contraseña", .Left = 12, .Top = 45, .Width = 80}, txtPass,
                                         btnAceptar, btnCancelar})
        AcceptButton = btnAceptar
        CancelButton = btnCancelar
    End Sub

    Public ReadOnly Property Usuario As String
        Get
            Return txtLogin.Text.Trim
        End Get
    End Property

    Public ReadOnly Property Contrasena As String
        Get
            Return txtPass.Text.Trim
        End Get
    End Property
End Class

''' <summary>Ventana de la ayuda F4 (Funciones.ayudaF4x_).</summary>
Friend Class frmAyudaF4x_
    Inherits Form

    Private txtBuscar As New TextBox With {.Dock = DockStyle.Top}
    Private dgDatos As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
                                              .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False, .AutoGenerateColumns = False}
    Private mVista As DataView
    Private mColumnas As New List(Of String)

    Public Renglon As DataRow

    Public Sub New(ByVal dt As DataTable, ByVal cTEXTO As String, ByVal cTITULO As String, ByVal columnas As String(), ByVal titulos As String())
        Text = cTITULO
        StartPosition = FormStartPosition.CenterScreen
        KeyPreview = True
        Size = New Size(600, 420)
        mVista = New DataView(dt)
        For i As Integer = 0 To columnas.Length - 1
            Dim col As String = If(columnas(i), "").Trim
            If col = "" OrElse Not dt.Columns.Contains(col) Then Continue For
            mColumnas.Add(col)
            dgDatos.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = col, .HeaderText = If(titulos(i), col), .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells})
        Next
        dgDatos.DataSource = mVista
        Controls.Add(dgDatos)
        Controls.Add(txtBuscar)
        txtBuscar.Text = If(cTEXTO, "").Trim
        AddHandler txtBuscar.TextChanged, Sub() Filtra_()
        AddHandler dgDatos.CellDoubleClick, Sub(s, e) If e.RowIndex >= 0 Then Elige_()
        Filtra_()
    End Sub

    ''' <summary>Deja los renglones en que alguna columna mostrada comienza con lo escrito.</summary>
    Private Sub Filtra_()
        Dim texto As String = txtBuscar.Text.Trim.Replace("'", "''").Replace("[", "[[]").Replace("%", "[%]").Replace("*", "[*]")
        If texto = "" OrElse mColumnas.Count = 0 Then
            mVista.RowFilter = ""
        Else
            mVista.RowFilter = String.Join(" OR ", mColumnas.Select(Function(c) String.Format("CONVERT([{0}], 'System.String') LIKE '{1}*'", c, texto)))
        End If
    End Sub

    Private Sub Elige_()
        If dgDatos.CurrentRow Is Nothing Then Return
        Renglon = CType(dgDatos.CurrentRow.DataBoundItem, DataRowView).Row
        DialogResult = DialogResult.OK
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            Elige_()
            e.Handled = True
        ElseIf e.KeyCode = Keys.Escape Then
            DialogResult = DialogResult.Cancel
        ElseIf e.KeyCode = Keys.Down AndAlso txtBuscar.Focused Then
            dgDatos.Focus()
        End If
        MyBase.OnKeyDown(e)
    End Sub
End Class
