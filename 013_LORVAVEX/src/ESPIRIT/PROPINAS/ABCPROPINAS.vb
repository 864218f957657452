' Maintains two tip-percentage catalogs in SQL Server through a Windows Forms screen. The header
' list pairs a description with a percentage, and the detail list holds worker type, score and
' percentage and is keyed by score. On load, each grid gets its column styles and then its rows
' from a stored procedure. Each grid has its own add, edit and delete handlers, which swap a
' button panel for an entry panel, and a mode flag (editar_ or editar2_) set by Add or Edit
' decides what that grid's Save button does. Edits and detail inserts call the stored-procedure
' functions at the end of the class, while duplicate checks and deletes run inline parameterized
' SQL. After an update, insert or delete, the affected grid is reloaded from the database.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.PROPINAS.MOD_GLOBAL
Imports MinetraPresentation.Mensajes_por_pantalla
Imports MinetraPresentation.Util

Namespace ESPIRIT.PROPINAS
Public Class ABCPROPINAS
    Inherits System.Windows.Forms.Form

#Region " Declaraciones Globales "
    Private dtESCOLARIDAD As DataTable
    ''' <summary>
    ''' Header rows bound to dgDatos. Each reload in GetCatalogoENC_ABCPROPINAS_ replaces this table
    ''' with a newly fetched one.
    ''' </summary>
    Private dtTIPOTRABAJADOR As DataTable
    Private dtCARRERAS As DataTable
    ''' <summary>
    ''' Detail rows bound to dgDatos2. Each reload in GetCatalogoDET_ABCPROPINAS_ replaces this
    ''' table.
    ''' </summary>
    Private dtPORCENTAJES As DataTable
    ''' <summary>
    ''' Mode of the header entry panel. Edit sets it True and Add sets it False, and btnGrabar_Click
    ''' reads it to choose between updating and the duplicate check. Cancel leaves it unchanged.
    ''' </summary>
    Private editar_ As Boolean
    ''' <summary>
    ''' Same role as editar_ for the detail panel. btnEditar2_Click sets it True, btnAgregar2_Click
    ''' sets it False, and btnGrabar2_Click reads it.
    ''' </summary>
    Private editar2_ As Boolean
#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Each grid gets its column styles before its DataTable is bound. Every step catches and
    ''' reports its own errors, so a failure in one step does not stop the steps after it.
    ''' </summary>
    Private Sub ABCPROPINAS_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetTableStyle_()
        GetCatalogoENC_ABCPROPINAS_()
        SetTableStyle2_()
        GetCatalogoDET_ABCPROPINAS_()
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns the current cell to column 0 of the new current row and selects the whole row. A
    ''' click anywhere therefore marks a full row. In this grid, column 0 is the zero-width
    ''' CaracterTipoTrabajador column.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        ' DataGridCell is a structure, so declaring it is enough and no New is needed.
        Dim _datagridcell As DataGridCell
        _datagridcell.RowNumber = dgDatos.CurrentRowIndex
        _datagridcell.ColumnNumber = 0
        dgDatos.CurrentCell = _datagridcell
        dgDatos.Select(_datagridcell.RowNumber)
    End Sub

    Private Sub SetTableStyle_()
        Dim tsc As New DataGridTextBoxColumn()
        Try
            ' Adds the columns to the designer-made table style tsCalendario. MappingName links
            ' each style to the column of the same name in the bound DataTable, and the order of
            ' the Add calls sets the display order.
            Dim ts As DataGridTableStyle = Me.tsCalendario
            'CaracterTipoTrabajador
            tsc = New DataGridTextBoxColumn()
            tsc.MappingName = "CaracterTipoTrabajador"
            tsc.HeaderText = "CARACTER TIPO TRABAJADOR"
            tsc.Alignment = HorizontalAlignment.Center
            ' Width 0 keeps the worker-type column as column 0 of the style but hides it. The
            ' CurrentCellChanged handler uses this column as its parking cell.
            tsc.Width = 0
            tsc.NullText = ""
            ts.GridColumnStyles.Add(tsc)

            ' Descripcion 
            tsc = New DataGridTextBoxColumn()
            tsc.MappingName = "Descripcion"
            tsc.HeaderText = "DESCRIPCION"
            tsc.Alignment = HorizontalAlignment.Center
            tsc.Width = 150
            tsc.NullText = ""
            ts.GridColumnStyles.Add(tsc)

            ' Porcentaje 
            tsc = New DataGridTextBoxColumn()
            tsc.MappingName = "Porcentaje"
            tsc.HeaderText = "PORCENTAJE"
            tsc.Alignment = HorizontalAlignment.Center
            tsc.Width = 100
            tsc.NullText = ""
            ts.GridColumnStyles.Add(tsc)
            ' The grid is read-only, so all changes go through the entry panel and its Save and
            ' Delete buttons.
            ts.ReadOnly = True
            ts.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    Private Sub GetCatalogoENC_ABCPROPINAS_()   '<= Grid Principal
        Try
            ' The fetch function returns Nothing when it fails. The DefaultView access below then
            ' raises an error that is caught here, and the grid keeps its previous source.
            dtTIPOTRABAJADOR = GetCatalogoENC_ABCPropinas()
            ' Turning off AllowNew removes the blank append row, so the grid never offers an empty
            ' row for typing.
            dtTIPOTRABAJADOR.DefaultView.AllowNew = False
            dgDatos.DataSource = dtTIPOTRABAJADOR
        Catch ex As Exception
            MessageBox.Show("GetCatalogoENC_ABCPROPINAS_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the header entry panel empty, in add mode. The description box is re-enabled here
    ''' because btnEditar_Click disables it.
    ''' </summary>
    Private Sub btnAgregar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregar.Click
        pnlBotones1.Visible = False

        Label1.Visible = True
        Label2.Visible = True

        txtcveesc.Enabled = True
        txtcveesc.Visible = True
        txtcveesc.Text = ""

        txtnomesc.Visible = True
        txtnomesc.Text = ""

        pnlBotones2.Visible = True

        txtcveesc.Focus()
        editar_ = False
    End Sub

    ''' <summary>
    ''' Hides the entry panel and clears both boxes. It does not touch the database or editar_.
    ''' </summary>
    Private Sub btncancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btncancel.Click
        pnlBotones1.Visible = True

        Label1.Visible = False
        Label2.Visible = False
        txtcveesc.Visible = False
        txtcveesc.Text = ""
        txtnomesc.Visible = False
        txtnomesc.Text = ""

        pnlBotones2.Visible = False
    End Sub

    ''' <summary>
    ''' Saves the header entry panel. In edit mode it calls the update procedure and reloads the
    ''' grid. In add mode it runs an inline query that checks whether the typed description is
    ''' already stored.
    ''' </summary>
    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        Dim Descripcion As String
        Dim CnSql As SqlConnection
        Dim CmSql As SqlCommand
        Dim DaSql As SqlDataAdapter
        Dim DtSql As New DataTable

        Try
            If editar_ = True Then '<= Editando

                ' txtnomesc.Text is converted to the Double parameter at this call. Text that is
                ' not a number raises an error that the Catch below reports. When the update
                ' returns False, the panel stays open with its values so the user can try again.
                If Not UpdateCatalogoENC_ABCPropinas(txtcveesc.Text.Trim, txtnomesc.Text) Then Exit Sub
                MessageBox.Show("Registro Actualizado Exitosamente")
                'Actualiza la Tabla
                GetCatalogoENC_ABCPROPINAS_()
                pnlBotones1.Visible = True

                Label1.Visible = False
                Label2.Visible = False
                txtcveesc.Visible = False
                txtcveesc.Text = ""
                txtnomesc.Visible = False
                txtnomesc.Text = ""

                pnlBotones2.Visible = False
                editar_ = False
            Else  '<= Agregando
                ' The WHERE clause compares the stored description with the trimmed text. RTRIM
                ' only shapes the returned column and does not affect the match.
                Descripcion = "SELECT RTRIM(E.Descripcion) FROM dtENC_ABCPROPINAS E " & _
                                "WHERE(E.Descripcion = @Descripcion)"

                CnSql = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                CnSql.Open()
                CmSql = New SqlClient.SqlCommand
                CmSql.Connection = CnSql
                ' Allows the query up to 180 seconds before it times out.
                CmSql.CommandTimeout = 180
                CmSql.CommandType = CommandType.Text
                CmSql.CommandText = Descripcion
                CmSql.Parameters.AddWithValue("@Descripcion", txtcveesc.Text.Trim)
                DaSql = New SqlClient.SqlDataAdapter(CmSql)
                DaSql.Fill(DtSql)

                ' Only a count of exactly one is treated as an existing record. In that case the
                ' boxes are cleared and focus returns to the description box.
                If DtSql.Rows.Count = 1 Then  '<= Ya Existe el Registro en la Base de Datos
                    MessageBox.Show("El Registro Ya Existe")
                    txtcveesc.Text = ""
                    txtnomesc.Text = ""
                    txtcveesc.Focus()
                Else
                    MessageBox.Show("Registro Agregado Exitosamente")
                    pnlBotones1.Visible = True

                    Label1.Visible = False
                    Label2.Visible = False
                    txtcveesc.Visible = False
                    txtcveesc.Text = ""
                    txtnomesc.Visible = False
                    txtnomesc.Text = ""

                    pnlBotones2.Visible = False
                    editar_ = False
                End If
                CnSql.Close()
                CmSql.Dispose()
                DtSql.Dispose()
                DaSql.Dispose()
                CnSql.Dispose()
            End If
        Catch ex As Exception
            MessageBox.Show("btnGrabar_ : " & ex.Message)
        Finally
            ' In edit mode these objects are never created, so the Nothing checks skip them.
            If Not CnSql Is Nothing Then CnSql.Dispose()
            If Not CmSql Is Nothing Then CmSql.Dispose()
            If Not DaSql Is Nothing Then DaSql.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the selected header row into the entry panel and switches the panel to edit mode. When
    ''' the table is empty, the panel still opens in edit mode with whatever text the boxes already
    ''' hold.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        Try
            Dim dt As DataTable = dgDatos.DataSource
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                Dim _drv As DataRowView
                Dim _dcBind As BindingManagerBase
                Dim _dr As DataRow
                ' Asking the BindingContext with the grid's own DataSource and DataMember returns
                ' the manager the grid uses, so Current is the row highlighted in the grid.
                _dcBind = dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember)
                _drv = _dcBind.Current
                _dr = _drv.Row
                ' _dr(...) returns Object, so Trim is resolved at run time on the stored value.
                txtcveesc.Text = _dr("Descripcion").trim()
                txtnomesc.Text = _dr("Porcentaje")
            End If

            pnlBotones1.Visible = False

            Label1.Visible = True
            Label2.Visible = True
            txtcveesc.Visible = True
            ' The description is locked so the value sent to the update procedure is the one read
            ' from the selected row. Only the percentage box stays editable.
            txtcveesc.Enabled = False
            txtnomesc.Visible = True

            pnlBotones2.Visible = True
            txtnomesc.Focus()
            editar_ = True

        Catch ex As Exception
            MessageBox.Show("btnEditar_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' After a Yes answer, deletes the selected header row by its description and reloads the grid.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Try
            If MessageBox.Show("¿Desea borrar el registro?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Dim Borrar As String
                Dim CnSql As SqlConnection
                Dim CmSql As SqlCommand
                Dim dt As DataTable = dgDatos.DataSource
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    Dim _drv As DataRowView
                    Dim _dcBind As BindingManagerBase
                    Dim _dr As DataRow
                    _dcBind = dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember)
                    _drv = _dcBind.Current
                    _dr = _drv.Row
                    ' The delete key comes from txtcveesc, which this block fills from the
                    ' selected row. When the table is empty, the box keeps its current text.
                    txtcveesc.Text = _dr("Descripcion").trim()
                End If

                ' Removes every row whose description equals the parameter.
                Borrar = "DELETE FROM dtENC_ABCPROPINAS WHERE(Descripcion = @Descripcion)"

                CnSql = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                ' The inner Finally closes the connection even when Open or the delete fails. The
                ' outer Catch then shows the error.
                Try

                CnSql.Open()

                CmSql = New SqlClient.SqlCommand

                CmSql.Connection = CnSql
                CmSql.CommandTimeout = 180
                CmSql.CommandType = CommandType.Text
                CmSql.CommandText = Borrar
                CmSql.Parameters.AddWithValue("@Descripcion", txtcveesc.Text.Trim)
                CmSql.ExecuteNonQuery()

                MessageBox.Show("Registro Eliminado Exitosamente")
                GetCatalogoENC_ABCPROPINAS_()
                pnlBotones1.Visible = True

                Label1.Visible = False
                Label2.Visible = False
                txtcveesc.Visible = False
                txtcveesc.Text = ""
                txtnomesc.Visible = False
                txtnomesc.Text = ""

                pnlBotones2.Visible = False
                editar_ = False

                Finally
                CnSql.Close()
                ' CmSql is still Nothing when Open fails, hence the check.
                If Not CmSql Is Nothing Then CmSql.Dispose()
                CnSql.Dispose()
                End Try
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Hands the header grid to the shared export routine.
    ''' </summary>
    Private Sub btnexp1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnexp1.Click
        ExportaDataGridToExcel(dgDatos)
    End Sub

    ''' <summary>
    ''' Works like dgDatos_CurrentCellChanged for the detail grid. Here column 0 is the narrow
    ''' visible "T" column.
    ''' </summary>
    Private Sub dgDatos2_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos2.CurrentCellChanged
        Dim _datagridcell As DataGridCell
        _datagridcell.RowNumber = dgDatos2.CurrentRowIndex
        _datagridcell.ColumnNumber = 0
        dgDatos2.CurrentCell = _datagridcell
        dgDatos2.Select(_datagridcell.RowNumber)
    End Sub

    Private Sub SetTableStyle2_()
        Dim tsc As New DataGridTextBoxColumn()
        Try
            ' Builds the detail grid's columns on tsCalendario2. Unlike the header grid, the
            ' worker-type column is shown here at 20 pixels under the header "T".
            Dim ts As DataGridTableStyle = Me.tsCalendario2
            'CaracterTipoTrabajador
            tsc = New DataGridTextBoxColumn()
            tsc.MappingName = "CaracterTipoTrabajador"
            tsc.HeaderText = "T"
            tsc.Alignment = HorizontalAlignment.Center
            tsc.Width = 20
            tsc.NullText = ""
            ts.GridColumnStyles.Add(tsc)

            ' Puntuacion 
            tsc = New DataGridTextBoxColumn()
            tsc.MappingName = "Puntuacion"
            tsc.HeaderText = "PUNTUACION"
            tsc.Alignment = HorizontalAlignment.Center
            tsc.Width = 130
            tsc.NullText = ""
            ts.GridColumnStyles.Add(tsc)

            ' Porcentaje 
            tsc = New DataGridTextBoxColumn()
            tsc.MappingName = "Porcentaje"
            tsc.HeaderText = "PORCENTAJE"
            tsc.Alignment = HorizontalAlignment.Center
            tsc.Width = 100
            tsc.NullText = ""
            ts.GridColumnStyles.Add(tsc)
            ts.ReadOnly = True
            ts.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " & ex.Message)
        End Try
    End Sub

    Private Sub GetCatalogoDET_ABCPROPINAS_()
        Try
            ' Like the header load, a failed fetch returns Nothing, and the DefaultView access
            ' reports a second error caught here.
            dtPORCENTAJES = GetCatalogoDET_ABCPropinas()
            dtPORCENTAJES.DefaultView.AllowNew = False
            dgDatos2.DataSource = dtPORCENTAJES
        Catch ex As Exception
            MessageBox.Show("GetCatalogoCarreras : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the detail entry panel empty, in add mode. txtnomcarrera holds Puntuacion and is
    ''' re-enabled because btnEditar2_Click disables it.
    ''' </summary>
    Private Sub btnAgregar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregar2.Click
        pnlBotones3.Visible = False

        Label3.Visible = True
        Label4.Visible = True
        Label5.Visible = True

        txtcvecarrera.Enabled = True
        txtcvecarrera.Visible = True
        txtcvecarrera.Text = ""

        txtnomcarrera.Visible = True
        txtnomcarrera.Enabled = True
        txtnomcarrera.Text = ""

        txtligaesc.Visible = True
        txtligaesc.Text = ""

        pnlBotones4.Visible = True
        txtcvecarrera.Focus()
        editar2_ = False
    End Sub

    ''' <summary>
    ''' Hides and clears the three detail boxes without touching the database or editar2_.
    ''' </summary>
    Private Sub btncancel2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btncancel2.Click
        pnlBotones3.Visible = True

        Label3.Visible = False
        Label4.Visible = False
        Label5.Visible = False
        txtcvecarrera.Visible = False
        txtcvecarrera.Text = ""
        txtnomcarrera.Visible = False
        txtnomcarrera.Text = ""
        txtligaesc.Visible = False
        txtligaesc.Text = ""

        pnlBotones4.Visible = False
    End Sub

    ''' <summary>
    ''' Saves the detail entry panel. Edit mode sends the three values to the update procedure. Add
    ''' mode first checks Puntuacion for a duplicate and then calls the insert procedure.
    ''' </summary>
    Private Sub btnGrabar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar2.Click
        Dim Puntuacion As String
        Dim CnSql As SqlConnection
        Dim CmSql As SqlCommand
        Dim DaSql As SqlDataAdapter
        Dim DtSql As New DataTable

        Try
            If editar2_ = True Then '<= Editando

                ' Puntuacion and Porcentaje are converted from text to the Double parameters at
                ' this call. Non-numeric text raises an error that the Catch below reports. On
                ' False, the panel stays open.
                If Not UpdateCatalogoDET_ABCPropinas(txtcvecarrera.Text.Trim, txtnomcarrera.Text, txtligaesc.Text.Trim) Then Exit Sub
                MessageBox.Show("Registro Actualizado Exitosamente")
                'Actualiza la Tabla
                GetCatalogoDET_ABCPROPINAS_()
                pnlBotones3.Visible = True

                Label3.Visible = False
                Label4.Visible = False
                Label5.Visible = False
                txtcvecarrera.Visible = False
                txtcvecarrera.Text = ""
                txtnomcarrera.Visible = False
                txtnomcarrera.Text = ""
                txtligaesc.Visible = False
                txtligaesc.Text = ""

                pnlBotones4.Visible = False
                editar2_ = False
            Else  '<= Agregando
                ' Puntuacion is the detail key. The typed text is sent as a string parameter and
                ' compared with the stored column by the server.
                Puntuacion = "SELECT RTRIM(C.Puntuacion) FROM dtDET_ABCPROPINAS C " & _
                                "WHERE(C.Puntuacion = @Puntuacion)"

                CnSql = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                CnSql.Open()
                CmSql = New SqlClient.SqlCommand
                CmSql.Connection = CnSql
                CmSql.CommandTimeout = 180
                CmSql.CommandType = CommandType.Text
                CmSql.CommandText = Puntuacion
                CmSql.Parameters.AddWithValue("@Puntuacion", txtnomcarrera.Text.Trim)
                DaSql = New SqlClient.SqlDataAdapter(CmSql)
                DaSql.Fill(DtSql)

                ' Example: typing 85 when a row with Puntuacion 85 already exists returns one row,
                ' so the "already exists" message appears and the three boxes are cleared. Only a
                ' count of exactly one blocks the insert.
                If DtSql.Rows.Count = 1 Then  '<= Ya Existe el Registro en la Base de Datos
                    MessageBox.Show("El Registro Ya Existe")
                    txtcvecarrera.Text = ""
                    txtnomcarrera.Text = ""
                    txtligaesc.Text = ""
                    txtcvecarrera.Focus()
                Else

                    ' The insert runs on its own connection while CnSql is still open. On failure,
                    ' the method exits, and the Finally below disposes the objects.
                    If Not InsertCatalogoDET_ABCPropinas(txtcvecarrera.Text.Trim, txtnomcarrera.Text, txtligaesc.Text.Trim) Then Exit Sub
                    MessageBox.Show("Registro Agregado Exitosamente")
                    'Actualiza la Tabla
                    GetCatalogoDET_ABCPROPINAS_()
                    pnlBotones3.Visible = True

                    Label3.Visible = False
                    Label4.Visible = False
                    Label5.Visible = False
                    txtcvecarrera.Visible = False
                    txtcvecarrera.Text = ""
                    txtnomcarrera.Visible = False
                    txtnomcarrera.Text = ""
                    txtligaesc.Visible = False
                    txtligaesc.Text = ""

                    pnlBotones4.Visible = False
                    editar2_ = False
                End If
                CnSql.Close()
                CmSql.Dispose()
                DtSql.Dispose()
                DaSql.Dispose()
                CnSql.Dispose()
            End If
        Catch ex As Exception
            MessageBox.Show("btnGrabar2_ : " & ex.Message)
        Finally
            If Not CnSql Is Nothing Then CnSql.Dispose()
            If Not CmSql Is Nothing Then CmSql.Dispose()
            If Not DaSql Is Nothing Then DaSql.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the selected detail row into the three boxes and switches the detail panel to edit
    ''' mode.
    ''' </summary>
    Private Sub btnEditar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar2.Click
        Try
            Dim dt As DataTable = dgDatos2.DataSource
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                Dim _drv As DataRowView
                Dim _dcBind As BindingManagerBase
                Dim _dr As DataRow
                _dcBind = dgDatos2.BindingContext(dgDatos2.DataSource, dgDatos2.DataMember)
                _drv = _dcBind.Current
                _dr = _drv.Row
                ' CaracterTipoTrabajador is trimmed at run time. Puntuacion and Porcentaje are
                ' converted to text when assigned.
                txtcvecarrera.Text = _dr("CaracterTipoTrabajador").trim()
                txtnomcarrera.Text = _dr("Puntuacion")
                txtligaesc.Text = _dr("Porcentaje")
            End If

            pnlBotones3.Visible = False

            Label3.Visible = True
            Label4.Visible = True
            Label5.Visible = True
            txtcvecarrera.Visible = True
            txtnomcarrera.Visible = True
            ' Puntuacion, the key used by the duplicate check and by delete, is locked while
            ' editing. Worker type and percentage stay editable.
            txtnomcarrera.Enabled = False
            txtligaesc.Visible = True

            pnlBotones4.Visible = True
            txtnomcarrera.Focus()
            editar2_ = True

        Catch ex As Exception
            MessageBox.Show("btnEditar2_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' After a Yes answer, deletes detail rows by the Puntuacion of the selected row and reloads
    ''' the grid.
    ''' </summary>
    Private Sub btnBorrar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar2.Click
        Try
            If MessageBox.Show("¿Desea borrar el registro?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Dim Borrar As String
                Dim CnSql As SqlConnection
                Dim CmSql As SqlCommand

                Dim dt As DataTable = dgDatos2.DataSource
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    Dim _drv As DataRowView
                    Dim _dcBind As BindingManagerBase
                    Dim _dr As DataRow
                    _dcBind = dgDatos2.BindingContext(dgDatos2.DataSource, dgDatos2.DataMember)
                    _drv = _dcBind.Current
                    _dr = _drv.Row

                    ' The key is placed in txtnomcarrera, and the delete below reads it from
                    ' there. When the table is empty, the box keeps its current text.
                    txtnomcarrera.Text = _dr("Puntuacion")
                End If

                ' Removes every detail row whose Puntuacion equals the parameter.
                Borrar = "DELETE FROM dtDET_ABCPROPINAS WHERE(Puntuacion = @Puntuacion)"

                CnSql = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                Try

                CnSql.Open()

                CmSql = New SqlClient.SqlCommand

                CmSql.Connection = CnSql
                CmSql.CommandTimeout = 180
                CmSql.CommandType = CommandType.Text
                CmSql.CommandText = Borrar
                CmSql.Parameters.AddWithValue("@Puntuacion", txtnomcarrera.Text.Trim)
                CmSql.ExecuteNonQuery()

                MessageBox.Show("Registro Eliminado Exitosamente")

                GetCatalogoDET_ABCPROPINAS_()
                pnlBotones3.Visible = True

                Label3.Visible = False
                Label4.Visible = False
                Label5.Visible = False
                txtcvecarrera.Visible = False
                txtcvecarrera.Text = ""
                txtnomcarrera.Visible = False
                txtnomcarrera.Text = ""
                txtligaesc.Visible = False
                txtligaesc.Text = ""

                pnlBotones4.Visible = False
                editar2_ = False

                Finally
                CnSql.Close()
                If Not CmSql Is Nothing Then CmSql.Dispose()
                CnSql.Dispose()
                End Try
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar2_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Hands the detail grid to the shared export routine.
    ''' </summary>
    Private Sub btnexp2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnexp2.Click
        ExportaDataGridToExcel(dgDatos2)
    End Sub

    '+----+----+----+----+----+----+----+----+
    '+--  Sección pertinente a sp de datos   --+
    '+----+----+----+----+----+----+----+----+

    Public Function GetCatalogoENC_ABCPropinas() As DataTable
        ' Fetches the header catalog through its stored procedure into a new DataTable. On error,
        ' it shows a message and reaches the end of the function without a Return, so the caller
        ' receives Nothing.
        Dim _rtn As Integer
        Dim cnSQL As SqlClient.SqlConnection
        Dim cmSQL As SqlClient.SqlCommand
        Dim daSQL As SqlClient.SqlDataAdapter
        Dim _dt As New DataTable
        Dim _col As DataColumn
        Try
            ' The wait cursor is restored only on the success path.
            Cursor.Current = Cursors.WaitCursor
            cnSQL = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSQL.Open()
            cmSQL = New SqlClient.SqlCommand
            cmSQL.Connection = cnSQL
            cmSQL.CommandType = CommandType.StoredProcedure
            cmSQL.CommandText = "sp_CAP_GetCatalogoENC_ABCPropinas_"
            _rtn = cmSQL.ExecuteNonQuery()
            daSQL = New SqlClient.SqlDataAdapter(cmSQL)
            ' The adapter uses the command's own open connection, so Fill leaves that connection
            ' open and the Finally closes it.
            daSQL.Fill(_dt)
            Cursor.Current = Cursors.Default
            Return _dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogosEscolaridad : " & ex.Message)
        Finally
            ' The Finally runs before the returned table reaches the caller, so the connection is
            ' already closed when the grid binds the data.
            If Not cnSQL Is Nothing Then cnSQL.Close()
            If Not cmSQL Is Nothing Then cmSQL.Dispose()
            If Not cnSQL Is Nothing Then cnSQL.Dispose()
            If Not daSQL Is Nothing Then daSQL.Dispose()
        End Try

    End Function

    Public Function UpdateCatalogoENC_ABCPropinas(ByVal Descripcion As String, ByVal Porcentaje As Double) As Boolean
        Dim _rtn As Integer
        Dim cnSQL As SqlClient.SqlConnection
        Dim cmSQL As SqlClient.SqlCommand
        ' Updates the percentage of the row named by Descripcion. Errors are shown here and not
        ' rethrown; False tells the caller the update failed.
        Try
            Cursor.Current = Cursors.WaitCursor
            cnSQL = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSQL.Open()
            cmSQL = New SqlClient.SqlCommand
            cmSQL.Connection = cnSQL
            cmSQL.CommandType = CommandType.StoredProcedure
            cmSQL.CommandText = "sp_CAP_UpdateCatalogoENC_ABCPropinas_"

            ' Parameters.Add(name, value) infers the SQL types from the values: a string for the
            ' description and a float for the Double.
            cmSQL.Parameters.Add("@DESCRIPCION", Descripcion)
            cmSQL.Parameters.Add("@PORCENTAJE", Porcentaje)
            _rtn = cmSQL.ExecuteNonQuery()
            Cursor.Current = Cursors.Default
            Return True

        Catch ex As Exception
            MessageBox.Show("UpdateCatalogoENC_ABCPropinas : " & ex.Message)
            Return False
        Finally
            If Not cnSQL Is Nothing Then cnSQL.Close()
            If Not cmSQL Is Nothing Then cmSQL.Dispose()
            If Not cnSQL Is Nothing Then cnSQL.Dispose()
        End Try
    End Function

    '+----+----+----+----+----+----+----+----+
    '+--  Sección pertinente a sp de datos   --+
    '+----+----+----+----+----+----+----+----+

    Public Function GetCatalogoDET_ABCPropinas() As DataTable
        ' Same pattern as GetCatalogoENC_ABCPropinas, for the detail procedure. On error, it also
        ' returns Nothing.
        Dim _rtn As Integer
        Dim cnSQL As SqlClient.SqlConnection
        Dim cmSQL As SqlClient.SqlCommand
        Dim daSQL As SqlClient.SqlDataAdapter
        Dim _dt As New DataTable
        Dim _col As DataColumn
        Try
            Cursor.Current = Cursors.WaitCursor
            cnSQL = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSQL.Open()
            cmSQL = New SqlClient.SqlCommand
            cmSQL.Connection = cnSQL
            cmSQL.CommandType = CommandType.StoredProcedure
            cmSQL.CommandText = "sp_CAP_GetCatalogoDET_ABCPropinas_"
            _rtn = cmSQL.ExecuteNonQuery()
            daSQL = New SqlClient.SqlDataAdapter(cmSQL)
            daSQL.Fill(_dt)
            Cursor.Current = Cursors.Default
            Return _dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogosEscolaridad : " & ex.Message)
        Finally
            If Not cnSQL Is Nothing Then cnSQL.Close()
            If Not cmSQL Is Nothing Then cmSQL.Dispose()
            If Not cnSQL Is Nothing Then cnSQL.Dispose()
            If Not daSQL Is Nothing Then daSQL.Dispose()
        End Try

    End Function

    Public Function UpdateCatalogoDET_ABCPropinas(ByVal Caracter As String, ByVal Puntuacion As Double, ByVal Porcentaje As Double) As Boolean
        Dim _rtn As Integer
        Dim cnSQL As SqlClient.SqlConnection
        Dim cmSQL As SqlClient.SqlCommand
        ' Sends one worker type row to the update procedure. Errors are shown here and not
        ' rethrown; False tells the caller the update failed.
        Try
            Cursor.Current = Cursors.WaitCursor
            cnSQL = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSQL.Open()
            cmSQL = New SqlClient.SqlCommand
            cmSQL.Connection = cnSQL
            cmSQL.CommandType = CommandType.StoredProcedure
            cmSQL.CommandText = "sp_CAP_UpdateCatalogoDET_ABCPropinas_"

            ' Caracter is sent as a string, and both numeric values are sent as floats inferred
            ' from the Double arguments.
            cmSQL.Parameters.Add("@CARACTER", Caracter)
            cmSQL.Parameters.Add("@PUNTUACION", Puntuacion)
            cmSQL.Parameters.Add("@PORCENTAJE", Porcentaje)
            _rtn = cmSQL.ExecuteNonQuery()
            Cursor.Current = Cursors.Default
            Return True

        Catch ex As Exception
            MessageBox.Show("UpdateCatalogoENC_ABCPropinas : " & ex.Message)
            Return False
        Finally
            If Not cnSQL Is Nothing Then cnSQL.Close()
            If Not cmSQL Is Nothing Then cmSQL.Dispose()
            If Not cnSQL Is Nothing Then cnSQL.Dispose()
        End Try
    End Function

    'Actualizar Insert 
    Public Function InsertCatalogoDET_ABCPropinas(ByVal Caracter As String, ByVal Puntuacion As Double, ByVal Porcentaje As Double) As Boolean
        ' Adds one detail row through the insert procedure, using the same three parameters as the
        ' update. Errors are shown here, and the function returns False so btnGrabar2_Click keeps
        ' the panel open.
        Dim _rtn As Integer
        Dim cnSQL As SqlClient.SqlConnection
        Dim cmSQL As SqlClient.SqlCommand
        Try
            Cursor.Current = Cursors.WaitCursor
            cnSQL = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSQL.Open()
            cmSQL = New SqlClient.SqlCommand
            cmSQL.Connection = cnSQL
            cmSQL.CommandType = CommandType.StoredProcedure
            cmSQL.CommandText = "sp_CAP_InsertCatalogoDET_ABCPropinas_"
            cmSQL.Parameters.Add("@CARACTER", Caracter)
            cmSQL.Parameters.Add("@PUNTUACION", Puntuacion)
            cmSQL.Parameters.Add("@PORCENTAJE", Porcentaje)
            _rtn = cmSQL.ExecuteNonQuery()
            Cursor.Current = Cursors.Default
            Return True

        Catch ex As Exception
            MessageBox.Show("UpdateCatalogoENC_ABCPropinas : " & ex.Message)
            Return False
        Finally
            If Not cnSQL Is Nothing Then cnSQL.Close()
            If Not cmSQL Is Nothing Then cmSQL.Dispose()
            If Not cnSQL Is Nothing Then cnSQL.Dispose()
        End Try
    End Function
End Class
End Namespace
