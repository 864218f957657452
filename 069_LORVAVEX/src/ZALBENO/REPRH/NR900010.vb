' Windows form that lists hotel cost records for one company and branch and lets the user add,
' edit, delete and export them to Excel. Load first builds the grid columns, then TomaCatalogo
' loads the user's companies, FiltraSucursales loads the first company's branches and
' FiltraCostosHotel fills the grid for the first branch. The selected keys live in the CveEmpresa,
' CveSucursal and CveCosto fields, which the handlers and the NR900011 dialog share. Add, edit and
' delete all finish by calling TomaCatalogo again, so the whole cascade is rebuilt and the
' selection returns to the first company and branch.
Namespace ZALBENO.REPRH
Public Class NR900010
    ''' <summary>
    ''' Holds the cost rows of the current company and branch. Each FiltraCostosHotel call replaces
    ''' it, and the grid is bound to it only when it has rows.
    ''' </summary>
    Private dtCOSTOSHOTEL As New DataTable
    Private dtEMPRESA As New DataTable
    Private dtSUCURSALES As New DataTable
    Private bContinua As Boolean = True
    Private txtCurrent As TextBox
    ''' <summary>
    ''' Stays False until Load has finished. While it is False, both combo box SelectedIndexChanged
    ''' handlers ignore the events raised by binding, and TomaCatalogo and FiltraSucursales drive
    ''' the cascade with explicit calls. After it turns True, rebinding in TomaCatalogo can also run
    ''' the cascade from those handlers.
    ''' </summary>
    Private lcontinua As Boolean = False
    ''' <summary>
    ''' Key ("clave" column) of the grid's current row, read by TomaValor. A key of "TOTAL" marks a
    ''' row that edit and delete skip.
    ''' </summary>
    Private CveCosto As String
    Private CveEmpresa As String
    Private CveSucursal As String
    ''' <summary>
    ''' Operation code passed to NR900011: "A" for new and "E" for edit. The delete handler sets
    ''' "B".
    ''' </summary>
    Private Operacion As String
    Private Clave_Concepto As String
    Private _usuario As String
    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal value As String)
            _usuario = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    ''' <summary>
    ''' Showing the form before the catalog queries keeps it visible while they run. The table style
    ''' must be built before any data is bound. lcontinua is set only at the end, so the combo
    ''' events raised during loading do nothing.
    ''' </summary>
    Private Sub NR900010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            Me.Show()

            SetTableStyle_()
            SetCatalogosGenerales()
            lcontinua = True
        Catch ex As Exception
            MessageBox.Show("NR900010_Load : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Disposing the form closes it. No other cleanup is done here.
    ''' </summary>
    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)
    End Sub

    Private Sub SetCatalogosGenerales()
        TomaCatalogo()
    End Sub

    ''' <summary>
    ''' Loads the companies allowed for the logged-in user, selects the first one and cascades to
    ''' its branches. When the query returns nothing, the company combo, the grid and every action
    ''' button except Close are disabled.
    ''' </summary>
    Private Sub TomaCatalogo()
        Try '

            dtEMPRESA = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoCompaniasPfl(MOD_GLOBAL.gUSUARIO.Login.Trim)
            If Not dtEMPRESA Is Nothing AndAlso dtEMPRESA.Rows.Count > 0 Then
                With cmbEmpresa
                    .DataSource = dtEMPRESA
                    .DisplayMember = "nombre_compania"
                    .ValueMember = "CLAVE_COMPANIA"
                    .SelectedIndex = 0
                    ' SelectedValue holds the CLAVE_COMPANIA value of the first row. It is
                    ' assigned to a String through implicit conversion.
                    CveEmpresa = cmbEmpresa.SelectedValue
                    ' Called explicitly because the SelectedIndexChanged handler is still
                    ' suppressed during the first load.
                    FiltraSucursales()
                End With
            Else
                cmbEmpresa.Enabled = False
                dgDatos.Enabled = False
                btnNuevo.Enabled = False
                btnEditar.Enabled = False
                btnBorrar.Enabled = False
                btnExcel.Enabled = False
            End If

        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Loads the branches of CveEmpresa that the user may see. Adding is enabled only when at least
    ''' one branch exists. With no branches, the grid is cleared and every action except Close is
    ''' turned off.
    ''' </summary>
    Private Sub FiltraSucursales()
        Try
            dtSUCURSALES = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoSucursalesPfl(MOD_GLOBAL.gUSUARIO.Login.Trim, CveEmpresa.Trim)
            If Not dtSUCURSALES Is Nothing AndAlso dtSUCURSALES.Rows.Count > 0 Then
                With cmbSucursales
                    .DataSource = dtSUCURSALES
                    .DisplayMember = "nombre_sucursal"
                    .ValueMember = "CLAVE_SUCURSAL"
                    .Enabled = True
                    btnNuevo.Enabled = True
                    .SelectedIndex = 0
                    ' The first branch becomes current, and its costs are loaded straight away.
                    CveSucursal = cmbSucursales.SelectedValue
                    FiltraCostosHotel()
                End With
            Else
                dgDatos.DataSource = Nothing
                cmbSucursales.Enabled = False
                btnNuevo.Enabled = False
                btnEditar.Enabled = False
                btnBorrar.Enabled = False
                btnExcel.Enabled = False
            End If
        Catch ex As Exception
            MessageBox.Show("FiltraSucursales : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Fetches the cost rows for the current company and branch, passing an empty string as the
    ''' third argument. Edit, delete and export are enabled only when at least one row comes back.
    ''' Otherwise the grid is unbound, so TomaValor will find no table.
    ''' </summary>
    Private Sub FiltraCostosHotel()
        Try
            dtCOSTOSHOTEL = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCostosHotel(CveEmpresa.Trim, CveSucursal.Trim, "")
            If Not dtCOSTOSHOTEL Is Nothing AndAlso dtCOSTOSHOTEL.Rows.Count > 0 Then
                dgDatos.DataSource = dtCOSTOSHOTEL
                ' Highlights the first row, so an immediate edit or delete acts on it.
                dgDatos.Select(0)
                btnEditar.Enabled = True
                btnBorrar.Enabled = True
                btnExcel.Enabled = True
            Else
                dgDatos.DataSource = Nothing
                btnEditar.Enabled = False
                btnBorrar.Enabled = False
                btnExcel.Enabled = False
            End If

        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Appends column styles to the grid's first table style, which must already exist. Each
    ''' MappingName must match a column name returned by GetCostosHotel, and result columns without
    ''' a style are not shown. ExportaDataGridToExcel reads these same styles for its headers and
    ''' column order, so a column added here is also exported.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            dgDatos.AllowNavigation = True
            Dim columna As DataGridTextBoxColumn
            Dim ts As DataGridTableStyle
            ts = dgDatos.TableStyles(0)

            columna = New DataGridTextBoxColumn
            columna.MappingName = "clave"
            columna.HeaderText = "Clave"
            columna.Alignment = HorizontalAlignment.Left
            columna.Width = 50
            ts.GridColumnStyles.Add(columna)

            columna = New DataGridTextBoxColumn
            columna.MappingName = "descripcion"
            columna.HeaderText = "Descripcion"
            columna.Alignment = HorizontalAlignment.Left
            columna.Width = 190
            ' Shows DBNull values as blank cells instead of the grid's default null text.
            columna.NullText = ""
            ts.GridColumnStyles.Add(columna)

            columna = New DataGridTextBoxColumn
            columna.MappingName = "hab_cantidad"
            columna.HeaderText = "Cant. Hab."
            columna.Alignment = HorizontalAlignment.Left
            columna.Width = 50
            columna.NullText = ""
            ' "##0" shows whole numbers with no separators, so 5 displays as "5".
            columna.Format = "##0"
            ts.GridColumnStyles.Add(columna)

            columna = New DataGridTextBoxColumn
            columna.MappingName = "hab_hues_adulto"
            columna.HeaderText = "Adultos"
            columna.Alignment = HorizontalAlignment.Left
            columna.Width = 50
            columna.NullText = ""
            columna.Format = "##0"
            ts.GridColumnStyles.Add(columna)

            columna = New DataGridTextBoxColumn
            columna.MappingName = "hab_hues_nino"
            columna.HeaderText = "Niños"
            columna.Alignment = HorizontalAlignment.Left
            columna.Width = 50
            columna.NullText = ""
            columna.Format = "##0"
            ts.GridColumnStyles.Add(columna)

            columna = New DataGridTextBoxColumn
            columna.MappingName = "hab_hues_total"
            columna.HeaderText = "Tot. Huesp. Hab."
            columna.Alignment = HorizontalAlignment.Left
            columna.Width = 50
            columna.NullText = ""
            columna.Format = "##0"
            ts.GridColumnStyles.Add(columna)

            columna = New DataGridTextBoxColumn
            columna.MappingName = "hab_hues_max"
            columna.HeaderText = "Max. Huesp."
            columna.Alignment = HorizontalAlignment.Left
            columna.Width = 50
            columna.NullText = ""
            columna.Format = "##0"
            ts.GridColumnStyles.Add(columna)

            columna = New DataGridTextBoxColumn
            columna.MappingName = "hab_ocupadas"
            columna.HeaderText = "Hab. Ocupadas"
            columna.Alignment = HorizontalAlignment.Left
            columna.Width = 50
            columna.NullText = ""
            columna.Format = "##0"
            ts.GridColumnStyles.Add(columna)

            columna = New DataGridTextBoxColumn
            columna.MappingName = "hab_porc_ocupadas"
            columna.HeaderText = "% Hab. Ocupadas"
            columna.Alignment = HorizontalAlignment.Left
            columna.Width = 50
            columna.NullText = ""
            ' Two fixed decimals for percentages, so 12.5 displays as "12.50".
            columna.Format = "##0.00"
            ts.GridColumnStyles.Add(columna)

            columna = New DataGridTextBoxColumn
            columna.MappingName = "hab_hues_casa_max"
            columna.HeaderText = "Max. Huesp. Casa"
            columna.Alignment = HorizontalAlignment.Left
            columna.Width = 50
            columna.NullText = ""
            columna.Format = "##0"
            ts.GridColumnStyles.Add(columna)

            columna = New DataGridTextBoxColumn
            columna.MappingName = "hab_hues_casa_real"
            columna.HeaderText = "Real Huesp. Casa"
            columna.Alignment = HorizontalAlignment.Left
            columna.Width = 50
            columna.NullText = ""
            columna.Format = "##0"
            ts.GridColumnStyles.Add(columna)

            columna = New DataGridTextBoxColumn
            columna.MappingName = "hab_disponibles"
            columna.HeaderText = "Hab. Disponibles"
            columna.Alignment = HorizontalAlignment.Left
            columna.Width = 50
            columna.NullText = ""
            columna.Format = "##0"
            ts.GridColumnStyles.Add(columna)

            columna = New DataGridTextBoxColumn
            columna.MappingName = "hab_porc_disponibles"
            columna.HeaderText = "% Hab. Disponibles"
            columna.Alignment = HorizontalAlignment.Left
            columna.Width = 50
            columna.NullText = ""
            columna.Format = "##0.00"
            ts.GridColumnStyles.Add(columna)

            ' The grid cannot be edited in place. All changes go through NR900011 or the delete
            ' button.
            ts.ReadOnly = True
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the key of the row at the grid's current binding position. Using the
    ''' BindingManagerBase for the same DataSource and DataMember returns the row that is actually
    ''' current. When the grid has no table or no rows, CveCosto keeps whatever value it had before.
    ''' </summary>
    Private Sub TomaValor()
        Dim UANEW As Double
        Try
            Dim dtAuxMovtos As DataTable = CType(dgDatos.DataSource, DataTable)
            If Not dtAuxMovtos Is Nothing AndAlso dtAuxMovtos.Rows.Count > 0 Then
                Dim dRow As DataRow
                With dgDatos

                    Dim cm As BindingManagerBase = .BindingContext(.DataSource, .DataMember)
                    dRow = CType(cm.Current, DataRowView).Row
                    CveCosto = dRow.Item("clave")

                End With
            End If
        Catch ex As Exception
            MessageBox.Show("TomaValor : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens NR900011 modally with an empty cost key for a new record. Once the dialog closes it is
    ''' disposed, and TomaCatalogo reloads everything from the company level.
    ''' </summary>
    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        Operacion = "A" 'Nuevo 
        ' aquí va la sig. pantalla
        Dim Forma = New NR900011
        Forma.Operacion = Operacion.Trim
        Forma.CveEmpresa = CveEmpresa.Trim
        Forma.Cvesucursal = CveSucursal.Trim
        Forma.cveCosto = ""
        Forma.usuario = MOD_GLOBAL.gUSUARIO.Login
        Forma.ShowDialog()
        Forma.Dispose()
        TomaCatalogo()
    End Sub

    ''' <summary>
    ''' Handles both the Edit button and a double-click on the grid. Nothing happens when no key was
    ''' read or when the current row is the "TOTAL" row.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick
        TomaValor()
        If CveCosto IsNot Nothing AndAlso CveCosto.Trim <> "TOTAL" Then
            Operacion = "E" 'Edicion 
            ' aquí va la sig. pantalla
            Dim Forma = New NR900011
            Forma.Operacion = Operacion.Trim
            Forma.CveEmpresa = CveEmpresa.Trim
            Forma.Cvesucursal = CveSucursal.Trim
            Forma.cveCosto = CveCosto.Trim
            Forma.usuario = MOD_GLOBAL.gUSUARIO.Login
            Forma.ShowDialog()
            Forma.Dispose()
            TomaCatalogo()
        End If
    End Sub

    ''' <summary>
    ''' Deletes the current cost record of the selected company and branch, then reloads the
    ''' catalogs. The "TOTAL" row is skipped.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        TomaValor()
        Operacion = "B"

        If CveCosto.Trim <> "TOTAL" Then
            Dim lstrQuery As String
            Dim dtsBorrar As New DataTable
#Disable Warning BC42026 ' Se puede producir NullReferenceException. No se garantiza acceso a la propiedad o al método compartido en una instancia nula del tipo. Use una variable local para almacenar el resultado de una función compartida.
#Disable Warning BC42105 ' Las rutas de acceso de función no devuelven un valor
            Try
                ' The values are bound as parameters, so the keys are never concatenated into the
                ' SQL text.
                lstrQuery = "delete from dbCOSTEOHOTEL " & _
                            "where (clave_empresa = @clave_empresa) and (clave_sucursal = @clave_sucursal) " & _
                            "and (clave = @clave)"
                ' The Using blocks close the connection and dispose the command and adapter even
                ' if the delete throws.
                Using cnCatalogo As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                    cnCatalogo.Open()
                    ' Crear instancia de un command
                    Using cmdCatalogo As New SqlClient.SqlCommand
                        cmdCatalogo.Connection = cnCatalogo
                        ' Gives the statement up to 180 seconds before the command times out.
                        cmdCatalogo.CommandTimeout = 180
                        cmdCatalogo.CommandType = CommandType.Text
                        cmdCatalogo.CommandText = lstrQuery
                        cmdCatalogo.Parameters.AddWithValue("@clave_empresa", CveEmpresa.Trim)
                        cmdCatalogo.Parameters.AddWithValue("@clave_sucursal", CveSucursal.Trim)
                        cmdCatalogo.Parameters.AddWithValue("@clave", CveCosto.Trim)

                        ' Crear instancia de un DataAdapter
                        Using daCatalogo As New SqlClient.SqlDataAdapter(cmdCatalogo)
                            ' Fill runs the DELETE statement. The result table receives no rows
                            ' and is discarded right away.
                            daCatalogo.Fill(dtsBorrar)
                            dtsBorrar.Dispose()
                        End Using
                    End Using
                End Using
                TomaCatalogo()
            Catch ex As Exception
                MessageBox.Show("btnBorrar_Click  : " & ex.Message)
            End Try
#Enable Warning BC42105 ' Las rutas de acceso de función no devuelven un valor
#Enable Warning BC42026 ' Se puede producir NullReferenceException. No se garantiza acceso a la propiedad o al método compartido en una instancia nula del tipo. Use una variable local para almacenar el resultado de una función compartida.
        End If
    End Sub


    ''' <summary>
    ''' Disables the action buttons while the export runs on the UI thread, then enables all of them
    ''' again, whatever the export's outcome.
    ''' </summary>
    Private Sub btnExcel_Click(sender As System.Object, e As System.EventArgs) Handles btnExcel.Click
        btnNuevo.Enabled = False
        btnEditar.Enabled = False
        btnBorrar.Enabled = False
        btnCerrar.Enabled = False

        ExportaDataGridToExcel(dgDatos)
        btnNuevo.Enabled = True
        btnEditar.Enabled = True
        btnBorrar.Enabled = True
        btnCerrar.Enabled = True

    End Sub

    ''' <summary>
    ''' Exports the grid through a late-bound Excel instance. Row 1 receives the table style
    ''' headers, and each DataTable row follows from row 2, read by MappingName in the order the
    ''' styles were added. With the 13 styles built by SetTableStyle_, "Clave" goes to cell (1,1)
    ''' and the third data row goes to Excel row 4. Rows come from the DataTable in its own order.
    ''' The Titulos and sCampos arrays hold at most 201 columns.
    ''' </summary>
    Sub ExportaDataGridToExcel(ByVal Datos As System.Windows.Forms.DataGrid)
        Dim ApExcel As Object 'Excel.Application
        Dim cont As Integer = 1
        Dim dRow As DataRow
        Dim DataCol As DataColumn
        Try
            'comprueba que el datagrid tenga algun registro------------------------------------------------
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            '---------------------------------------------------------------------------------------------
            'Obtiene las columnas de la grid--------------------------------------------------------------
            Dim columnas As Integer
            Dim FilaDatos As Integer
            Dim TablaStyle As DataGridTableStyle
            Dim ColumnaTablaStyle As DataGridColumnStyle

            Dim Titulos(200) As String 'titulos del datagrid
            Dim sCampos(200) As String 'almacen de los campos 
            Dim NumColumnasGrid As Integer

            columnas = 0
            NumColumnasGrid = 0
            '---------------------------------------------
            If Not Datos.TableStyles(0) Is Nothing Then
                TablaStyle = Datos.TableStyles(0)

                For Each ColumnaTablaStyle In TablaStyle.GridColumnStyles
                    '--------------------------------------
                    Titulos(NumColumnasGrid) = ColumnaTablaStyle.HeaderText
                    sCampos(NumColumnasGrid) = ColumnaTablaStyle.MappingName
                    NumColumnasGrid += 1
                Next
            End If
            '---------------------------------------------------------------------------------------------
            'Crear libro con una hoja---------------------------------------------------------------------
            ApExcel = CreateObject("Excel.Application")
            With ApExcel
                .SheetsInNewWorkbook = 1 ' Hojas en "nuevo libro"
                .Workbooks.Add()
                .Worksheets(1).Select()

                'Titulos del libro----------------------------------------------------------------------------
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
                For columnas = 0 To NumColumnasGrid - 1
                    .Cells(cont, columnas + 1).Value = Titulos(columnas)
                Next
                cont += 1 'siguiente linea en excel donde se escribe
                'LLena el libro con los datos del datagrid----------------------------------------------------
                For Each dRow In CType(Datos.DataSource, DataTable).Rows
                    columnas = 1
                    FilaDatos = 0
                    For columnas = 0 To NumColumnasGrid - 1
                        .Cells(cont, columnas + 1).Value = dRow(sCampos(columnas).Trim)
                    Next
                    cont += 1
                Next
                ' Excel is shown only after every cell is written, and it is left open for the
                ' user.
                ApExcel.Visible = True
            End With
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            ' Releases this process's COM reference. The Excel window itself stays open.
            If ApExcel IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(ApExcel)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Moves the current cell to column 0 of the current row and selects that whole row. A click
    ''' anywhere then highlights the entire row that TomaValor will read.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim XX As DataGridCell
        XX.RowNumber = dgDatos.CurrentRowIndex
        XX.ColumnNumber = 0
        dgDatos.CurrentCell = XX
        dgDatos.Select(XX.RowNumber)
    End Sub

    ''' <summary>
    ''' After load, changing the company reloads its branches, which in turn reloads the first
    ''' branch's costs.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lcontinua = True Then
            CveEmpresa = cmbEmpresa.SelectedValue
            FiltraSucursales()
        End If
    End Sub

    ''' <summary>
    ''' After load, changing the branch reloads only the grid for that branch.
    ''' </summary>
    Private Sub cmbSucursales_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSucursales.SelectedIndexChanged
        If lcontinua = True Then
            CveSucursal = cmbSucursales.SelectedValue
            FiltraCostosHotel()
        End If
    End Sub
End Class
End Namespace
