' Edits which databases are origins and which are destinations for consolidation, starting from a
' catalog of all bases. On load the form styles three grids, fills them through CLS_GENERAL, and
' shows the log settings from the first configuration row. The arrow buttons move the selected row
' between the main grid and the origin or destination grid, always working on each grid's current
' DataSource. After every move ValidaReg re-enables the buttons. Button5 writes the log settings
' back, clears the saved base list and inserts every origin and destination row again through
' stored procedures.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.Funciones
Imports LORVAVEX.ZALBENO.CONSOLIDA.MOD_GLOBAL

Namespace ZALBENO.CONSOLIDA
Public Class CS100010
    Inherits System.Windows.Forms.Form

#Region " Codigo generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

#End Region


#Region "Declaraciones..."


    ''' <summary>
    ''' Hold what CLS_GENERAL returned at load time: "T" for the full catalog, "O" for origins, "D"
    ''' for destinations, plus the configuration table. Later moves read the grids' DataSource, not
    ''' these fields.
    ''' </summary>
    private dtBASES As New DataTable
    private dtORIGEN As New DataTable
    private dtDESTINO As New DataTable
    private dtCONFIG As New DataTable

    private _usuario As string
#End Region

#Region "Propiedades..."

    Public Property usuario() As string
        Get
            Return _usuario
        End Get
        Set(Byval value As string)
            _usuario = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' The table styles must be set up before the catalogs are bound, so that each grid shows only
    ''' the "bases" column once data arrives.
    ''' </summary>
    Private Sub CS100010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Shows the form first, so it is visible while the catalogs load.
            Me.Show()
            SetTableStyle_()
            SetTableStyleO_()
            SetTableStyleD_()
            SetCatalogosGenerales()
        Catch ex As Exception
            MessageBox.Show("CS100010_Load : " &  ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Disposing the form closes it; no settings are saved unless Button5 was used.
    ''' </summary>
    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Dispose(true)
    End Sub
    Private Sub SetCatalogosGenerales()
        TomaCatalogo()
    End Sub
    ''' <summary>
    ''' Binds the full catalog to dgDatos. Origin and destination first get empty clones with the
    ''' same schema, so moves and ValidaReg always have a table to work on. Those clones are
    ''' replaced only when the saved origin or destination list has rows.
    ''' </summary>
    Private Sub TomaCatalogo()
        Try

        dtBASES = CLS_GENERAL.GetBases("T")
        dtORIGEN = CLS_GENERAL.GetBases("O")
        dtDESTINO = CLS_GENERAL.GetBases("D")
        dtCONFIG = CLS_GENERAL.GetConfig()

        ' Requires at least one configuration row. With none, Rows(0) throws, the catch shows the
        ' message, and the grid binding below is skipped.
        chkCrearArchivo.Checked = CBool(dtCONFIG.Rows(0)("CREA_LOG"))
        txtRutaLog.Text = CStr(dtCONFIG.Rows(0)("RUTA_LOG"))

            If Not dtBASES Is Nothing Then
                dgDatos.DataSource = dtBASES
                If dtBASES.Rows.Count > 0 Then
                    dgDatos.Select(0)
                End If

                ' Clone copies only the columns, not the rows, so each side grid starts empty. It
                ' is sorted by base name, and AllowNew stops the grid offering a blank new row.
                Dim dtAux As DataTable = dtBASES.Clone
                dtAux.DefaultView.Sort = "bases"
                dtAux.DefaultView.AllowNew = False
                dgOrigen.DataSource = dtAux

                Dim dtAux2 As DataTable = dtBASES.Clone
                dtAux2.DefaultView.Sort = "bases"
                dtAux2.DefaultView.AllowNew = False
                dgDestino.DataSource = dtAux2
            End If

            ' An empty saved list keeps the empty clone, so a Nothing or zero-row result leaves
            ' the grid usable.
            If not dtORIGEN is nothing Then
                If dtORIGEN.Rows.Count > 0 Then
                    dgOrigen.DataSource = dtORIGEN
                    dgOrigen.Select(0)
                End If
            End If

            If not dtDESTINO is nothing Then
                If dtDESTINO.Rows.Count > 0 Then
                    dgDestino.DataSource = dtDESTINO
                    dgDestino.Select(0)
                End If
            End If

            ValidaReg()

        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Uses the table style at index 0 that the grid already has and adds one read-only, 200-pixel
    ''' "bases" column. SetTableStyleO_ and SetTableStyleD_ do the same for the origin and
    ''' destination grids.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            Dim columStyle_ As DataGridTextBoxColumn

            dgDatos.AllowNavigation = True
            Dim TableStyle_ As DataGridTableStyle = dgDatos.TableStyles(0)

            columStyle_ = New DataGridTextBoxColumn
            columStyle_.MappingName = "bases"
            columStyle_.HeaderText = "Bases"
            columStyle_.Alignment = HorizontalAlignment.Left
            columStyle_.Width = 200
            TableStyle_.GridColumnStyles.Add(columStyle_)

            TableStyle_.ReadOnly = True


        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " &  ex.Message)
        End Try
    End Sub
    Private Sub SetTableStyleO_()
        Try
            Dim columStyle_ As DataGridTextBoxColumn

            dgOrigen.AllowNavigation = True
            Dim TableStyle_ As DataGridTableStyle = dgOrigen.TableStyles(0)

            columStyle_ = New DataGridTextBoxColumn
            columStyle_.MappingName = "bases"
            columStyle_.HeaderText = "Bases"
            columStyle_.Alignment = HorizontalAlignment.Left
            columStyle_.Width = 200
            TableStyle_.GridColumnStyles.Add(columStyle_)

            TableStyle_.ReadOnly = True

        Catch ex As Exception
            MessageBox.Show("SetTableStyleO_ : " &  ex.Message)
        End Try
    End Sub
    Private Sub SetTableStyleD_()
        Try
            Dim columStyle_ As DataGridTextBoxColumn

            dgDestino.AllowNavigation = True
            Dim TableStyle_ As DataGridTableStyle = dgDestino.TableStyles(0)

            columStyle_ = New DataGridTextBoxColumn
            columStyle_.MappingName = "bases"
            columStyle_.HeaderText = "Bases"
            columStyle_.Alignment = HorizontalAlignment.Left
            columStyle_.Width = 200
            TableStyle_.GridColumnStyles.Add(columStyle_)

            TableStyle_.ReadOnly = True

        Catch ex As Exception
            MessageBox.Show("SetTableStyleD_ : " &  ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the row under dgDatos' cursor to the origin list. The BindingManager's Current is the
    ''' row the user selected, so the grid's sort does not change which row is taken.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            Dim dtDatos As DataTable = DirectCast(dgDatos.DataSource, DataTable)
            Dim dtOrigen As DataTable = DirectCast(dgOrigen.DataSource, DataTable)

            If Not dtDatos Is Nothing Then
                If dtDatos.Rows.Count > 0 Then

                    Dim BindMng As BindingManagerBase
                    BindMng = dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember)
                    Dim rowAux As DataRow = DirectCast(BindMng.Current, DataRowView).Row

                    ' The row is copied into the target first and then removed from the source, so
                    ' each base ends up in exactly one table.
                    dtOrigen.ImportRow(rowAux)
                    dtDatos.Rows.Remove(rowAux)
                    ' Clears any row filter on the main view, so every remaining base is shown
                    ' again.
                    dtDatos.DefaultView.RowFilter = ""

                End If
            End If

            ValidaReg()

        Catch ex As Exception
            MessageBox.Show("Button1_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the current origin row to the main list, the reverse of Button1.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            Dim dtDatos As DataTable = DirectCast(dgDatos.DataSource, DataTable)
            Dim dtOrigen As DataTable = DirectCast(dgOrigen.DataSource, DataTable)

            If Not dtOrigen Is Nothing Then
                If dtOrigen.Rows.Count > 0 Then

                    Dim BindMng As BindingManagerBase
                    BindMng = dgOrigen.BindingContext(dgOrigen.DataSource, dgOrigen.DataMember)
                    Dim rowAux As DataRow = DirectCast(BindMng.Current, DataRowView).Row

                    dtDatos.ImportRow(rowAux)
                    dtOrigen.Rows.Remove(rowAux)
                    
                End If
            End If

            ValidaReg()

        Catch ex As Exception
            MessageBox.Show("Button2_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' If the destination grid has rows, its current row is first returned to dgDatos. Then the
    ''' current dgDatos row moves into the destination table.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Try
            Dim dtDatos As DataTable = DirectCast(dgDatos.DataSource, DataTable)
            Dim dtDestino As DataTable = DirectCast(dgDestino.DataSource, DataTable)

            If Not dtDestino Is Nothing Then
                If dtDestino.Rows.Count > 0 Then

                    Dim BindMng As BindingManagerBase
                    BindMng = dgDestino.BindingContext(dgDestino.DataSource, dgDestino.DataMember)
                    Dim rowAux As DataRow = DirectCast(BindMng.Current, DataRowView).Row

                    dtDatos.ImportRow(rowAux)
                    dtDestino.Rows.Remove(rowAux)
                    
                End If
            End If


            If Not dtDatos Is Nothing Then
                If dtDatos.Rows.Count > 0 Then

                    Dim BindMng As BindingManagerBase
                    BindMng = dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember)
                    Dim rowAux As DataRow = DirectCast(BindMng.Current, DataRowView).Row

                    dtDestino.ImportRow(rowAux)
                    dtDatos.Rows.Remove(rowAux)
                    dtDatos.DefaultView.RowFilter = ""

                End If
            End If

            ValidaReg()

        Catch ex As Exception
            MessageBox.Show("Button3_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the current destination row to the main list, like Button2 does for origins.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Try
            Dim dtDatos As DataTable = DirectCast(dgDatos.DataSource, DataTable)
            Dim dtDestino As DataTable = DirectCast(dgDestino.DataSource, DataTable)

            If Not dtDestino Is Nothing Then
                If dtDestino.Rows.Count > 0 Then

                    Dim BindMng As BindingManagerBase
                    BindMng = dgDestino.BindingContext(dgDestino.DataSource, dgDestino.DataMember)
                    Dim rowAux As DataRow = DirectCast(BindMng.Current, DataRowView).Row

                    dtDatos.ImportRow(rowAux)
                    dtDestino.Rows.Remove(rowAux)

                End If
            End If

            ValidaReg()

        Catch ex As Exception
            MessageBox.Show("Button4_Click : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Relies on late binding: DataSource is typed Object, so Rows.Count is resolved at run time
    ''' against the bound DataTable. Each arrow button is enabled only when the grid it takes rows
    ''' from is not empty.
    ''' </summary>
    Private Sub ValidaReg()

        Button1.Enabled = IIf(dgDatos.DataSource.Rows.Count() > 0, True, False)
        Button2.Enabled = IIf(dgOrigen.DataSource.Rows.Count() > 0, True, False)

        Button3.Enabled = IIf(dgDatos.DataSource.Rows.Count() > 0, True, False)
        Button4.Enabled = IIf(dgDestino.DataSource.Rows.Count() > 0, True, False)

        ' Saving needs at least one origin and one destination. For example, with 2 origins and 0
        ' destinations Button5 stays disabled.
        Button5.Enabled = IIf(dgOrigen.DataSource.Rows.Count() > 0 And _
                        dgDestino.DataSource.Rows.Count() > 0, True, False)

    End Sub

    ''' <summary>
    ''' The confirmation appears only if Actualiza_Bases returns without throwing. There is no catch
    ''' here.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Actualiza_Bases()
        MessageBox.Show("Configuracion Actualizada")
    End Sub
    ''' <summary>
    ''' Works in two phases, each on its own connection: first the log configuration, then a full
    ''' rewrite of the base list. The Finally block closes whichever connection and command are
    ''' current when it runs.
    ''' </summary>
    Private Sub Actualiza_Bases()
        Dim Cn As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
        Dim Cmd As New SqlClient.SqlCommand
        Try
        Cn.Open()

        Cmd.Connection = Cn
        ' SqlCommand.CommandTimeout is in seconds, so 30000 allows each call about eight hours.
        Cmd.CommandTimeout = 30000

        ' Actualiza Tabla de Configuración.
        Cmd.CommandType = CommandType.StoredProcedure
        Cmd.CommandText = "sp_CONS_ActualizaConfig_"
        Cmd.Parameters.Add("@crea_log", chkCrearArchivo.Checked)
        ' Mid is 1-based, so the trimmed path is cut to at most 500 characters before it is sent.
        Cmd.Parameters.Add("@ruta_log", MID(txtRutaLog.Text.trim(), 1, 500))
        Dim ret_ As Integer = Cmd.ExecuteNonQuery
        Cmd.Parameters.Clear()
        Cn.Close()
        Cmd.Dispose()
        Cn.Dispose()

        ' The first connection and command were disposed just above, so new ones are created
        ' before the base list is rewritten.
        Cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
        Cn.Open()

        Cmd = New SqlClient.SqlCommand
        Cmd.Connection = Cn
        Cmd.CommandTimeout = 30000

        ' Borra Tabla Bases.
        Cmd.CommandType = CommandType.StoredProcedure
        Cmd.CommandText = "sp_CONS_ActualizaBases_"
        ' Operation "B" with an empty base and type is sent before any inserts. The stored list is
        ' then rebuilt entirely from the two grids.
        Cmd.Parameters.Add("@OPERACION", "B")
        Cmd.Parameters.Add("@BASE", "")
        Cmd.Parameters.Add("@TIPO", "")
        ret_ = Cmd.ExecuteNonQuery
        Cmd.Parameters.Clear()


        Dim rowAux As DataRow
        ' Each origin row becomes one "I" call with TIPO "O" and the trimmed base name. For
        ' example, three origin rows make three calls.
        For Each rowAux In DirectCast(dgOrigen.DataSource, DataTable).Rows

            Dim tmpValor As String = CStr(rowAux("bases"))

            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_CONS_ActualizaBases_"
            Cmd.Parameters.Add("@OPERACION", "I")
            Cmd.Parameters.Add("@BASE", tmpValor.Trim())
            Cmd.Parameters.Add("@TIPO", "O") ' Origen
            ret_ = Cmd.ExecuteNonQuery
            ' The parameters are cleared after each execution so the reused command does not keep
            ' adding duplicate parameters.
            Cmd.Parameters.Clear()

        Next

        For Each rowAux In DirectCast(dgDestino.DataSource, DataTable).Rows

            Dim tmpValor As String = CStr(rowAux("bases"))

            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_CONS_ActualizaBases_"
            Cmd.Parameters.Add("@OPERACION", "I")
            Cmd.Parameters.Add("@BASE", tmpValor.Trim())
            Cmd.Parameters.Add("@TIPO", "D") ' Destino
            ret_ = Cmd.ExecuteNonQuery
            Cmd.Parameters.Clear()

        Next

        Finally
            Cn.Close()
            Cmd.Dispose()
            Cn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the folder dialog at the current log path. A cancelled dialog leaves the text box
    ''' unchanged.
    ''' </summary>
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click 
        folbDialog.SelectedPath = txtRutaLog.Text
        if folbDialog.ShowDialog()=DialogResult.OK Then
            ' The chosen folder goes through mod_path_ and is trimmed before it replaces the log
            ' path shown on screen.
            Dim tmpPath As string = mod_path_(folbDialog.SelectedPath)
            txtRutaLog.Text = tmpPath.Trim()
        End If
    End Sub


End Class
End Namespace
