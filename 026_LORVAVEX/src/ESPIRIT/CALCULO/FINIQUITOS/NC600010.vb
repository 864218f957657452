' Shows the catalog of finiquito types in a read-only grid and lets the user add, edit or delete
' entries. On load the grid's column styles are built first, then TomaCatalogo fetches the catalog
' into dtTipoFini and binds it. Add and edit open NC600010_01 modally with an operation code ("A"
' or "E") and a key, then reload the catalog once the dialog returns. Delete first queries
' dbFINIQUITOS for rows that use the key and removes the entry from dbENC199 only when none are
' found. Every cell change is redirected to column 0 so the whole current row stays selected.
Imports LORVAVEX.PROCNASA.DataAccess

Namespace ESPIRIT.CALCULO.FINIQUITOS

 Public Class NC600010

  Private daLIQUIDACIONES As CLS_DATA
  Private dsLIQUIDACIONES As DataSet

  ''' <summary>
  ''' Catalog table last loaded by TomaCatalogo; it is the grid's DataSource only while it has at
  ''' least one row.
  ''' </summary>
  Private dtTipoFini As DataTable

  Public Sub New()
   MyBase.New()

   'El Diseñador de Windows Forms requiere esta llamada.
   InitializeComponent()

   'Agregar cualquier inicialización después de la llamada a InitializeComponent()

  End Sub

  ''' <summary>
  ''' Column styles are added before any data is bound, so the grid shows the catalog with these
  ''' columns from the first load.
  ''' </summary>
  Private Sub NC600010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

   SetTableStyle_()

   GetTiposLiquidacion_()

  End Sub

  Private Sub NC600010_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
  End Sub

  Private Sub NC600010_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
  End Sub

  ''' <summary>
  ''' The catalog is reloaded after ShowDialog returns, whether the dialog saved a new type or was
  ''' cancelled.
  ''' </summary>
  Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
   Try

    Dim frmAgregar As New NC600010_01

    frmAgregar.Operacion = "A"
    frmAgregar.CveTipo = ""

    frmAgregar.ShowDialog()

    TomaCatalogo()

   Catch ex As Exception
    MessageBox.Show("btnAceptar_Click : " + ex.Message)
   End Try
  End Sub

  Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
   Try

    ' Column 0 is the hidden NUM_DOC column, so index 1 holds CLAVE_FINIQUITO from the current
    ' row.
    Dim Clave As String = dgFiniquitos(dgFiniquitos.CurrentRowIndex, 1)

    Dim frmEditar As New NC600010_01

    'Editar tipo de finiquito
    frmEditar.Operacion = "E"
    frmEditar.CveTipo = Clave.Trim
    frmEditar.ShowDialog()

    TomaCatalogo()
   Catch ex As Exception
    MessageBox.Show("btnEditar_Click : " + ex.Message)
   End Try
  End Sub

  ''' <summary>
  ''' Deletes the selected type only after checking that no finiquito references its key; the grid
  ''' is refreshed in every case.
  ''' </summary>
  Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click

   Dim Clave As String
   Dim Query As String
   Dim dtFiniquitos As New DataTable
   Dim cmdFiniquitos As SqlClient.SqlCommand = Nothing
   Dim adpFiniquitos As SqlClient.SqlDataAdapter = Nothing
   Dim cnnFiniquitos As SqlClient.SqlConnection = Nothing

   Try

    Clave = dgFiniquitos(dgFiniquitos.CurrentRowIndex, 1)

    'Validar que el tipo de finiquito no este en uso...
    Query = "select clave_finiquito from dbFINIQUITOS where (clave_finiquito = @clave)"

    cnnFiniquitos = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
    cnnFiniquitos.Open()
    cmdFiniquitos = New SqlClient.SqlCommand()
    cmdFiniquitos.Connection = cnnFiniquitos
    ' CommandTimeout is in seconds: 30000 for this check, 180 for the delete below.
    cmdFiniquitos.CommandTimeout = 30000
    cmdFiniquitos.CommandType = CommandType.Text
    cmdFiniquitos.CommandText = Query
    cmdFiniquitos.Parameters.AddWithValue("@clave", Clave.Trim)
    adpFiniquitos = New SqlClient.SqlDataAdapter(cmdFiniquitos)
    ' Any row returned means the key is still in use, and the delete is refused.
    adpFiniquitos.Fill(dtFiniquitos)

    If dtFiniquitos.Rows.Count > 0 Then
     MessageBox.Show("El Tipo de Finiquito tiene referencias en finiquitos, no se puede borrar.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
    Else

     ' The check's connection and objects are released before a new connection is opened for the
     ' delete.
     cnnFiniquitos.Close()
     cmdFiniquitos.Dispose()
     dtFiniquitos.Dispose()
     adpFiniquitos.Dispose()
     cnnFiniquitos.Dispose()

     ' The same trimmed key is matched against cve331 in dbENC199.
     Query = "delete from dbENC199 where (cve331 = @clave)"

     cnnFiniquitos = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
     cnnFiniquitos.Open()
     cmdFiniquitos = New SqlClient.SqlCommand()
     cmdFiniquitos.Connection = cnnFiniquitos
     cmdFiniquitos.CommandTimeout = 180
     cmdFiniquitos.CommandType = CommandType.Text
     cmdFiniquitos.CommandText = Query
     cmdFiniquitos.Parameters.AddWithValue("@clave", Clave.Trim)
     adpFiniquitos = New SqlClient.SqlDataAdapter(cmdFiniquitos)
     ' Fill runs the DELETE statement; it produces no rows, so dtFiniquitos is only used as a
     ' target here.
     adpFiniquitos.Fill(dtFiniquitos)
     cnnFiniquitos.Close()
     cmdFiniquitos.Dispose()
     dtFiniquitos.Dispose()
     adpFiniquitos.Dispose()
     cnnFiniquitos.Dispose()
     MessageBox.Show("Tipo de Finiquito Borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
     TomaCatalogo()

    End If
   Catch ex As Exception
    MessageBox.Show("btnBorrar_Click : " + ex.Message)
   Finally
    ' Releases the connection when an exception skipped the explicit Dispose calls above.
    If Not cnnFiniquitos Is Nothing Then cnnFiniquitos.Dispose()
   End Try
   ' Runs after every path, including a refused or failed delete. After a successful delete the
   ' catalog is therefore reloaded twice.
   TomaCatalogo()
  End Sub

  Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
   ' The form closes by being disposed rather than by calling Close.
   Dispose(True)
  End Sub

  ''' <summary>
  ''' Moving the focus to column 0 and selecting the row makes a click on any cell highlight the
  ''' whole row. CurrentRowIndex, which Editar and Borrar read, stays on that row.
  ''' </summary>
  Private Sub dgFiniquitos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgFiniquitos.CurrentCellChanged
   Dim vData As DataGridCell

   vData.RowNumber = dgFiniquitos.CurrentRowIndex
   vData.ColumnNumber = 0
   dgFiniquitos.CurrentCell = vData
   dgFiniquitos.Select(vData.RowNumber)

  End Sub

#Region " MyMethods "

  Private Sub GetTiposLiquidacion_()

   Try

    ' Toma el catálogo
    TomaCatalogo()


   Catch ex As Exception
    MessageBox.Show("GetTiposLiquidacion_ : " + ex.Message)
   End Try
  End Sub

  ''' <summary>
  ''' Builds ten column styles on the grid's first table style, so TableStyles(0) must already exist
  ''' or the error is caught and shown. NUM_DOC has width 0, which hides it but keeps it at column
  ''' index 0.
  ''' </summary>
  Private Sub SetTableStyle_()

   Try
    With dgFiniquitos.TableStyles(0)

     Dim mTextBoxColumn As DataGridTextBoxColumn

     mTextBoxColumn = New DataGridTextBoxColumn()
     mTextBoxColumn.MappingName = "NUM_DOC"
     mTextBoxColumn.HeaderText = "NUM_DOC"
     mTextBoxColumn.Width = 0
     .GridColumnStyles.Add(mTextBoxColumn)

     mTextBoxColumn = New DataGridTextBoxColumn()
     mTextBoxColumn.MappingName = "CLAVE_FINIQUITO"
     mTextBoxColumn.HeaderText = "Clave"
     mTextBoxColumn.Width = 50
     .GridColumnStyles.Add(mTextBoxColumn)

     mTextBoxColumn = New DataGridTextBoxColumn()
     mTextBoxColumn.MappingName = "descripcion"
     mTextBoxColumn.HeaderText = "Descripción"
     mTextBoxColumn.Width = 200
     .GridColumnStyles.Add(mTextBoxColumn)

     mTextBoxColumn = New DataGridTextBoxColumn()
     mTextBoxColumn.MappingName = "dias_fijos"
     mTextBoxColumn.HeaderText = "D. Fijos"
     mTextBoxColumn.Alignment = HorizontalAlignment.Right
     mTextBoxColumn.Width = 50
     .GridColumnStyles.Add(mTextBoxColumn)

     mTextBoxColumn = New DataGridTextBoxColumn()
     mTextBoxColumn.MappingName = "meses_fijos"
     mTextBoxColumn.HeaderText = "M. Fijos"
     mTextBoxColumn.Alignment = HorizontalAlignment.Right
     mTextBoxColumn.Width = 50
     .GridColumnStyles.Add(mTextBoxColumn)

     mTextBoxColumn = New DataGridTextBoxColumn()
     mTextBoxColumn.MappingName = "importe_fijo"
     mTextBoxColumn.HeaderText = "Imp. Fijo"
     mTextBoxColumn.Alignment = HorizontalAlignment.Right
     mTextBoxColumn.Width = 70
     .GridColumnStyles.Add(mTextBoxColumn)

     mTextBoxColumn = New DataGridTextBoxColumn()
     mTextBoxColumn.MappingName = "prima_antiguedad"
     mTextBoxColumn.HeaderText = "Prima"
     mTextBoxColumn.Alignment = HorizontalAlignment.Right
     mTextBoxColumn.Width = 50
     .GridColumnStyles.Add(mTextBoxColumn)

     mTextBoxColumn = New DataGridTextBoxColumn()
     mTextBoxColumn.MappingName = "dias_var"
     mTextBoxColumn.HeaderText = "D. Var."
     mTextBoxColumn.Alignment = HorizontalAlignment.Right
     mTextBoxColumn.Width = 50
     .GridColumnStyles.Add(mTextBoxColumn)

     mTextBoxColumn = New DataGridTextBoxColumn()
     mTextBoxColumn.MappingName = "meses_var"
     mTextBoxColumn.HeaderText = "M. Var."
     mTextBoxColumn.Alignment = HorizontalAlignment.Right
     mTextBoxColumn.Width = 50
     .GridColumnStyles.Add(mTextBoxColumn)

     mTextBoxColumn = New DataGridTextBoxColumn()
     mTextBoxColumn.MappingName = "importe_var"
     mTextBoxColumn.HeaderText = "Imp. Var."
     mTextBoxColumn.Alignment = HorizontalAlignment.Right
     mTextBoxColumn.Width = 70
     .GridColumnStyles.Add(mTextBoxColumn)

     .RowHeadersVisible = False
     ' The grid is read-only, so edits go only through the NC600010_01 dialog.
     .ReadOnly = True

    End With
   Catch ex As Exception
    MessageBox.Show(" : " + ex.Message)
   End Try

  End Sub

  Private Sub TomaCatalogo()
   Try

    dtTipoFini = MOD_FUNCIONES.GetTipoFiniquitos("")

    If Not dtTipoFini Is Nothing AndAlso dtTipoFini.Rows.Count > 0 Then
     dgFiniquitos.DataSource = dtTipoFini
     ' Selecting row 0 makes sure a current row exists for Editar and Borrar right after a reload.
     dgFiniquitos.Select(0)
    Else
     dgFiniquitos.DataSource = Nothing
    End If

    ' The grid is unbound when the catalog is empty, and then Editar and Borrar are disabled.
    btnAceptar.Enabled = True
    ' IIf returns an Object, which is converted to Boolean when assigned to Enabled.
    btnEditar.Enabled = IIf(Not dgFiniquitos.DataSource Is Nothing, True, False)
    btnBorrar.Enabled = IIf(Not dgFiniquitos.DataSource Is Nothing, True, False)
    btnSalir.Enabled = True

   Catch ex As Exception
    MessageBox.Show("TomaCatalogo : " + ex.Message)
   End Try
  End Sub

#End Region

 End Class

End Namespace
