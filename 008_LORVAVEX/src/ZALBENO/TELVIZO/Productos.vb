' Registers products and stock entries by barcode. Each change to txtCodBarra looks the code up in
' dbENC28 and restarts tmrMsj. When the timer fires, the form either offers to create a new
' product or asks for a quantity to add to stock. New products get a sequential key from
' SeteoClaveProducto and are saved through CLS_INSERT.InsertProductos once ValidaCampos passes.
' After either path, cmbTipoEntrada decides whether labels print at once through Reporte or the
' motive panel opens first. The category and unit lookup tables are loaded once in Load and shared
' by the F4/double-click help and the leave-field checks.
Imports System.Data.SqlClient
Namespace ZALBENO.TELVIZO
Public Class Productos
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Filled by the product catalog button and bound straight to dgProductos.
    ''' </summary>
    Dim dtCATPRODUCTOS As DataTable
    Dim dtALMACENES As DataTable
    ''' <summary>
    ''' Holds the "CATEGORIAS" table added once in Load; the category help and the category
    ''' leave-field check both read it by that name.
    ''' </summary>
    Dim dsTABLAS As New DataSet
    ''' <summary>
    ''' Holds the "UNIDADES" table added once in Load, used the same way for units of measure.
    ''' </summary>
    Dim dsTABLASUM As New DataSet
    ''' <summary>
    ''' Result of the last barcode lookup, "SI" or "NO", written by ValidaExistencia and read later
    ''' by tmrMsj_Tick to choose between creating a product and adding stock.
    ''' </summary>
    Dim existe As String
    ''' <summary>
    ''' Keeps the last scanned code because tmrMsj_Tick clears txtCodBarra before it needs the code
    ''' for the new product or the stock update.
    ''' </summary>
    Dim CODBARRA As String
    Dim dtMOTIVOSENTRADAS As DataTable
    ''' <summary>
    ''' Quantity typed for a stock entry; it is kept after tmrMsj_Tick so the motive panel handlers
    ''' can still print labels for it.
    ''' </summary>
    Dim iStock As Double
    ''' <summary>
    ''' Product key looked up for a stock entry, passed to Reporte together with iStock.
    ''' </summary>
    Dim CLAVE As String

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    Private Sub Productos_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Attaches the numeric keypress filter to the capacity, cost and stock boxes; these
        ' handlers are wired here rather than with Handles clauses.
        SetValidDataEntryEvents()
        ' Control Unidad de Medida.
        GetCategorias_()
        ' Both lookup tables are added to their DataSets only here, so the help and validation
        ' handlers depend on this having run; if loading failed, those handlers end in their own
        ' Catch message.
        GetUnidadMedida_()
        cmbTipoEntrada.SelectedIndex = 0
        pnlCatProGrid.Visible = False
        pnlAlta.Visible = False
        txtCodBarra.Focus()
        pbError.Visible = False
        pbOk.Visible = False
    End Sub

    Private Sub btnCatProductos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCatProductos.Click
        ' The catalog panel replaces the scan box while it is open; btnCatProductos stays disabled
        ' until btnCancelarGrid re-enables it.
        dtCATPRODUCTOS = CLS_CATALOGOS.GetCatalogoProductos()
        dgProductos.DataSource = dtCATPRODUCTOS


        txtCodBarra.Visible = False
        lblvalida.Visible = False
        pbError.Visible = False
        pbOk.Visible = False

        pnlCatProGrid.Visible = True
        pnlAlta.Visible = False
        btnCatProductos.Enabled = False

    End Sub

    Private Sub btnAlta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAlta.Click
        ' Procedimiento para generar la nueva Clave de Producto
        SeteoClaveProducto()

        ' Llenado de ComboBox Almacen
        dtALMACENES = CLS_CATALOGOS.GetCatalogoAlmecenes()
        ' DisplayMember is the warehouse name, and btnGuardar later sends cmbAlmacen.Text, that
        ' displayed name, to InsertProductos.
        cmbAlmacen.DataSource = dtALMACENES
        cmbAlmacen.DisplayMember = "Nombredelalmace"
        cmbAlmacen.ValueMember = "Clavedelalmacen" ' deshabilitar si se usa el texto

        ' Se setea el alamcen por Default el Almacen No. 1
        cmbAlmacen.SelectedIndex = 0

        ' Manual alta: unlike the timer path, the barcode field is cleared and left editable so
        ' the user types the code.
        txtClaveProducto.BackColor = Color.LightGray
        txtCodBarra.Visible = False
        lblvalida.Visible = False
        pbError.Visible = False
        pbOk.Visible = False

        ' Se limpian los campos para un nuevo Registro
        txtCategoria.Text = ""
        txtProducto.Text = ""
        txtCapacidad.Text = ""
        txtUM.Text = ""
        txtCosto.Text = ""
        txtStock.Text = ""
        txtCBAlta.Text = ""
        txtCBAlta.Enabled = True

        pnlCatProGrid.Visible = False
        txtCategoria.Focus()
        pnlAlta.Visible = True

    End Sub

    ''' <summary>
    ''' Returns to scan mode: both panels are hidden and focus goes back to the barcode box so the
    ''' next scan triggers ValidaExistencia.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        pnlCatProGrid.Visible = False
        pnlAlta.Visible = False
        txtCodBarra.Visible = True
        pbError.Visible = False
        lblvalida.Text = ""
        txtCodBarra.Focus()
    End Sub

    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click
        ' Highlights from a previous failed validation are reset first, so only the field that
        ' fails this time turns yellow.
        txtCategoria.BackColor = Color.White
        txtProducto.BackColor = Color.White
        txtCapacidad.BackColor = Color.White
        txtUM.BackColor = Color.White
        txtCosto.BackColor = Color.White
        txtStock.BackColor = Color.White
        txtCBAlta.BackColor = Color.White

        ' Validar Campos
        ' 1. Categoria
        ' 2. Producto
        ' 3. Capacidad
        ' 4. Unidad de Medida
        ' 5. Costo
        ' 6. Stock
        ' 7. Codigo de Barras

        If ValidaCampos() = True Then
            ' Capacity, cost and stock are sent untrimmed as text, while key, category, name,
            ' warehouse and barcode are trimmed.
            CLS_INSERT.InsertProductos(txtClaveProducto.Text.Trim, txtCategoria.Text.Trim, txtProducto.Text.Trim, txtCapacidad.Text, _
                                       txtUM.Text, txtCosto.Text, cmbAlmacen.Text.Trim, txtStock.Text, txtCBAlta.Text.Trim)

            'ELEGIMOS SI VA A PROMOCION O ES COMPRA
            If cmbTipoEntrada.SelectedIndex = 1 Then
                MessageBox.Show("                   Producto Almacenado Exitosamente" & vbCrLf & vbCrLf & "ACEPTE y Espere unos momentos Usted Eligirá la Promoción", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                pnlAlta.Visible = False
                dtMOTIVOSENTRADAS = CLS_CATALOGOS.GetCatalogoTiposEntradaAlmacen()
                chklMotivos.DataSource = dtMOTIVOSENTRADAS
                chklMotivos.DisplayMember = "Descripcion"
                chklMotivos.ValueMember = "ClaveEntrada"
                pnlMotivo.Visible = True

            Else
                MessageBox.Show("                           Producto Almacenado Exitosamente" & vbCrLf & vbCrLf & "ACEPTE y Espere unos momentos se estan generando las ETIQUETAS", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' The form is disabled while the modal report viewer is open and re-enabled after
                ' it closes.
                Me.Enabled = False
                ' For a new product, the label quantity is the initial stock typed in txtStock.
                Reporte(txtClaveProducto.Text.Trim, txtStock.Text)
                Me.Enabled = True
                pnlCatProGrid.Visible = False
                pnlAlta.Visible = False
                txtCodBarra.Visible = True
                pbError.Visible = False
                lblvalida.Text = ""
                txtCodBarra.Focus()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Computes the next product key from the highest numeric part of the existing keys and shows
    ''' it in txtClaveProducto.
    ''' </summary>
    Private Sub SeteoClaveProducto()
        Dim cmd As SqlClient.SqlCommand
        Dim cn As SqlClient.SqlConnection

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmd = New SqlClient.SqlCommand
            cmd.Connection = cn
            cmd.CommandType = CommandType.Text

            ' Characters 2 to 5 of each ClaveProducto are read as an int; MAX+1 is returned, or 1
            ' when the table has no rows and MAX is null. Example: a highest key of "C041" yields
            ' 42.
            cmd.CommandText = "select(CASE WHEN MAX(CONVERT(int,substring(ClaveProducto,2,4)))+1 is null THEN 1 ELSE MAX(CONVERT(int,substring(ClaveProducto,2,4)))+1 END)from dbENC28"
            ' The number is left-padded to three digits and prefixed with "C": 42 becomes "C042",
            ' and an empty table gives "C001".
            Me.txtClaveProducto.Text = "C" & InsertaCerosEnNumero(CInt(cmd.ExecuteScalar), 3, 0)
        Catch ex As Exception
            MessageBox.Show("SeteoClaveProducto : " & ex.Message)
        Finally
            cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            cn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Pads Numero with zeros up to Longitud characters: on the left when Lado is 0, otherwise on
    ''' the right. For example, 7 with length 3 gives "007" for Lado 0 and "700" otherwise.
    ''' </summary>
    Shared Function InsertaCerosEnNumero(ByVal Numero As Double, ByVal Longitud As Integer, ByVal Lado As Integer) As String
        Dim ValorConCeros As String
        Dim NumeroDeCeros As Integer
        Dim n As Integer

        ValorConCeros = ""

        If Lado = 0 Then
            ' When the number already has Longitud digits or more, the count is zero or negative,
            ' the loop does not run, and the number comes back unchanged (1234 stays "1234").
            NumeroDeCeros = Longitud - Len(CStr(Numero))

            For n = 0 To NumeroDeCeros - 1
                ValorConCeros = ValorConCeros & "0"
            Next n
            ValorConCeros = ValorConCeros & CStr(Numero)
        Else
            NumeroDeCeros = Longitud - Len(CStr(Numero))

            For n = 0 To NumeroDeCeros - 1
                ValorConCeros = ValorConCeros & "0"
            Next n
            ValorConCeros = CStr(Numero) & ValorConCeros
        End If
        Return ValorConCeros
    End Function


    ''' <summary>
    ''' Closing the catalog grid re-enables its button, which btnCatProductos_Click disabled.
    ''' </summary>
    Private Sub btnCancelarGrid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelarGrid.Click
        btnCatProductos.Enabled = True
        pnlCatProGrid.Visible = False
        pnlAlta.Visible = False
        txtCodBarra.Visible = True
        txtCodBarra.Focus()
    End Sub
#Region " Ayuda de CategoriaS "

    ''' <summary>
    ''' Opens the shared F4 help over the loaded categories, seeded with the current text. A
    ''' returned row puts the category name, not its key, into txtCategoria; a Nothing result leaves
    ''' the text unchanged.
    ''' </summary>
    Private Sub ayudaCategorias_()
        Dim ayR As DataRow

        Try
            ayR = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dsTABLAS.Tables("CATEGORIAS"), txtCategoria.Text, "Ayuda categorias", _
                                                                "CLAVE_CATEGORIA", "Clave", "NOMBRE_CATEGORIA", "Nombre", "", "", "", "")

            If Not ayR Is Nothing Then
                txtCategoria.Text = Trim(ayR.Item("NOMBRE_CATEGORIA"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaCategorias_ : " & ex.Message)
        End Try
    End Sub

#End Region

#Region " GetCategorias "

    Private Sub GetCategorias_()
        Dim cSQL As String
        Dim dtTemp As DataTable

        Try
            ' Only rows with NUM_DOC greater than zero are offered; the key is right-trimmed so
            ' padded char values compare cleanly.
            cSQL = "SELECT " & _
                        "RTRIM(T.ClaveCategorias) AS CLAVE_CATEGORIA, " & _
                        "T.NombreCategoria as NOMBRE_CATEGORIA " & _
                        "FROM dbENC27 T " & _
                      "WHERE T.NUM_DOC > 0"

            dtTemp = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(cSQL, gCONFIG.CONN_STRING_BOOK)
            ' The table name is what the help and the LostFocus check use to find this table in
            ' dsTABLAS.
            dtTemp.TableName = "CATEGORIAS"
            dsTABLAS.Tables.Add(dtTemp)
        Catch ex As Exception
            MessageBox.Show("GetCategorias_ : " & ex.Message)
        End Try
    End Sub

#End Region

    Private Sub txtCategoria_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCategoria.KeyDown
        If e.KeyCode = Keys.F4 Then
            ayudaCategorias_()
        End If
    End Sub

    Private Sub txtCategoria_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCategoria.DoubleClick
        ayudaCategorias_()
    End Sub

    Private Sub txtCategoria_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCategoria.GotFocus
        sbpMensaje.Text = "Ayuda Categorias <F4>"
    End Sub

    ''' <summary>
    ''' Accepts a typed category only if it matches a loaded NOMBRE_CATEGORIA exactly; otherwise it
    ''' clears the box and returns focus to it. An empty box is skipped, so ValidaCampos reports
    ''' that case on save.
    ''' </summary>
    Private Sub txtCategoria_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCategoria.LostFocus
        Dim ayrs() As DataRow

        Try
            If txtCategoria.Text.Trim <> String.Empty Then
                sbpMensaje.Text = ""
                ' Single quotes are doubled so that the typed name stays one string literal inside
                ' the DataTable filter expression.
                ayrs = dsTABLAS.Tables("CATEGORIAS").Select("NOMBRE_CATEGORIA='" & txtCategoria.Text.Trim.Replace("'", "''") & "'")

                If ayrs.Length > 0 Then
                    ' The stored name replaces the typed text, so the saved value matches the
                    ' catalog spelling.
                    txtCategoria.Text = Trim(ayrs(0).Item("NOMBRE_CATEGORIA"))
                Else
                    MessageBox.Show("Categoria no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    txtCategoria.Text = ""
                    txtCategoria.Focus()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtCategoria_LostFocus : " & ex.Message)
        End Try
    End Sub

    Private Sub txtCodBarra_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCodBarra.TextChanged
        ' Lets pending window messages run before the database lookup on each text change.
        Application.DoEvents()

        ' Clearing the box, including the clear in tmrMsj_Tick, raises this event with empty text,
        ' which is skipped here so no lookup or timer restart follows.
        If txtCodBarra.Text.Trim.Length > 0 Then
            CODBARRA = txtCodBarra.Text.Trim
            ValidaExistencia(txtCodBarra.Text.Trim)
        End If
    End Sub

    ''' <summary>
    ''' Looks the barcode up among products with NUM_DOC &gt; 0, shows SI/NO with the ok or error
    ''' image, stores the answer in existe, and restarts tmrMsj.
    ''' </summary>
    Private Sub ValidaExistencia(ByVal CodigoBarra As String)
        Dim cmd As SqlClient.SqlCommand

        Try
            Using cn As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmd = New SqlClient.SqlCommand
            cmd.Connection = cn
            cmd.CommandType = CommandType.Text

            cmd.CommandText = "select RTRIM(CodigoBarra) from dbENC28 where RTRIM(CodigoBarra) = @CodigoBarra AND NUM_DOC > 0"
            cmd.Parameters.AddWithValue("@CodigoBarra", CodigoBarra)
            Dim resultado As String = cmd.ExecuteScalar

            ' No matching row makes ExecuteScalar return Nothing, which reads as "NO"; a found
            ' code returns its trimmed value.
            If resultado = Nothing Then
                lblvalida.Visible = True
                lblvalida.Text = "NO" ' No existe
                existe = "NO"


                pbOk.Visible = False
                pbError.Visible = True
            Else
                lblvalida.Visible = True
                lblvalida.Text = "SI" ' Existe
                existe = "SI"

                pbError.Visible = False
                pbOk.Visible = True
            End If
            ' Stopping, toggling and starting again restarts the interval. Because every text
            ' change calls this method, the timer fires only after input pauses for one full
            ' interval, and it acts on the last lookup.
            tmrMsj.Stop()
            tmrMsj.Enabled = False
            tmrMsj.Enabled = True
            tmrMsj.Start()
            End Using
        Catch ex As Exception
            MessageBox.Show("ValidaExistencia : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs once per pause in scanning; the timer is stopped right away so the prompt below is not
    ''' repeated.
    ''' </summary>
    Private Sub tmrMsj_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrMsj.Tick
        ' Clearing the box raises TextChanged with empty text, which is ignored, so existe and
        ' CODBARRA still hold the scanned code's result.
        txtCodBarra.Text = ""
        txtCodBarra.Focus()
        pbError.Visible = False
        pbOk.Visible = False
        lblvalida.Text = ""
        tmrMsj.Stop()

        Try
            ' Unknown code: offers the new-product panel with the scanned barcode already filled
            ' in and locked.
            If existe = "NO" Then
                If MessageBox.Show("¿Desea dar de ALTA este producto? ", "Seleccione una opción", _
                             MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
                             MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                    ' Procedimiento para generar la nueva Clave de Producto
                    SeteoClaveProducto()

                    ' Llenado de ComboBox Almacen
                    dtALMACENES = CLS_CATALOGOS.GetCatalogoAlmecenes()
                    cmbAlmacen.DataSource = dtALMACENES
                    cmbAlmacen.DisplayMember = "Nombredelalmace"
                    cmbAlmacen.ValueMember = "Clavedelalmacen" ' deshabilitar si se usa el texto

                    ' Se setea el alamcen por Default el Almacen No. 1
                    cmbAlmacen.SelectedIndex = 0

                    txtClaveProducto.BackColor = Color.LightGray
                    txtCodBarra.Visible = False
                    pnlAlta.Visible = True

                    ' Se limpian los campos para un nuevo Registro
                    txtCategoria.Text = ""
                    txtProducto.Text = ""
                    txtCapacidad.Text = ""
                    txtUM.Text = ""
                    txtCosto.Text = ""
                    txtStock.Text = ""

                    pnlCatProGrid.Visible = False
                    ' CODBARRA is used because txtCodBarra was cleared above.
                    txtCBAlta.Text = CODBARRA
                    txtCBAlta.Enabled = False
                    txtCategoria.Focus()
                End If
            Else
                Dim VEENTRADA As String
                ' Known code: asks for a quantity to add. Cancel or an empty answer shows the
                ' warning in the final Else.
                VEENTRADA = InputBox("Entrada", "Entrada")
                If VEENTRADA <> "" Then
                    ' The text is converted to Double here; text that is not a number raises an
                    ' exception that the Catch below reports.
                    iStock = VEENTRADA
                    Using cn As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                    cn.Open()

                    Dim cmd As New SqlClient.SqlCommand
                    cmd.Connection = cn
                    cmd.CommandTimeout = 500
                    cmd.CommandType = CommandType.Text

                    'SUMANDO EL STOCK

                    cmd.CommandText = "update dbENC28 set Stock = Stock + @Stock where RTRIM(CodigoBarra) = @CodigoBarra AND NUM_DOC > 0 "
                    cmd.Parameters.AddWithValue("@Stock", iStock)
                    cmd.Parameters.AddWithValue("@CodigoBarra", CODBARRA.Trim)

                    Dim CDCLAVE As New SqlClient.SqlCommand
                    CDCLAVE.Connection = cn
                    CDCLAVE.CommandTimeout = 500
                    CDCLAVE.CommandType = CommandType.Text
                    'OBTIENE TU CLAVE DE PRODUCTO EN VEZ DE PEDIRTE LA CODIGOBARRA EN LA TABLA DE PRODUCTOS
                    CDCLAVE.CommandText = "select ClaveProducto from dbENC28 where RTRIM(CodigoBarra) = @CodigoBarra AND NUM_DOC > 0 "
                    CDCLAVE.Parameters.AddWithValue("@CodigoBarra", CODBARRA.Trim)
                    CLAVE = CDCLAVE.ExecuteScalar

                    'ENVIO DE DATOS AL HISTORIAL PARA CONTROLAR EL STOCK
                    CLS_INSERT.InsertHistorialStock(CLAVE, Date.Now, iStock)

                    ' Runs the UPDATE prepared above; ExecuteScalar is used, and its return value
                    ' is ignored.
                    cmd.ExecuteScalar()
                    End Using

                    txtCodBarra.Visible = False
                    'ELEGIMOS SI VA A PROMOCION O ES COMPRA
                    If cmbTipoEntrada.SelectedIndex = 1 Then
                        MessageBox.Show("                   Stock Actualizado Exitosamente" & vbCrLf & vbCrLf & "ACEPTE y Espere unos momentos Usted Eligirá la Promoción", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        dtMOTIVOSENTRADAS = CLS_CATALOGOS.GetCatalogoTiposEntradaAlmacen()
                        chklMotivos.DataSource = dtMOTIVOSENTRADAS
                        chklMotivos.DisplayMember = "Descripcion"
                        chklMotivos.ValueMember = "ClaveEntrada"
                        txtStock.Text = ""
                        pnlMotivo.Visible = True

                    Else
                        MessageBox.Show("                           Stock Actualizado Exitosamente" & vbCrLf & vbCrLf & "ACEPTE y Espere unos momentos se estan generando las ETIQUETAS", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Me.Enabled = False
                        Reporte(CLAVE, iStock)
                        Me.Enabled = True
                        txtCodBarra.Visible = True
                        txtCodBarra.Focus()
                    End If

                Else
                    MessageBox.Show("No agrego valores al Stock", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("tmrMsj_Tick : " & ex.Message)
        End Try
    End Sub

#Region " Ayuda de Unidad de Medida "

    Private Sub txtUM_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtUM.KeyDown
        If e.KeyCode = Keys.F4 Then
            ayudaUnidadMedida_()
        End If
    End Sub

    ''' <summary>
    ''' Opens the shared F4 help over units. Unlike the category help, it writes the unit key
    ''' (CLAVE_UNIDAD) into txtUM, which is what the LostFocus check compares.
    ''' </summary>
    Private Sub ayudaUnidadMedida_()
        Dim ayR As DataRow

        Try
            ayR = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dsTABLASUM.Tables("UNIDADES"), txtUM.Text, "Ayuda unidades", _
                                      "CLAVE_UNIDAD", "ClaveUnidad", "NOMBRE_UNIDAD", "Descripcion", "", "", "", "")

            If Not ayR Is Nothing Then
                txtUM.Text = Trim(ayR.Item("CLAVE_UNIDAD"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaUnidadMedida__ : " & ex.Message)
        End Try
    End Sub

#End Region

    Private Sub GetUnidadMedida_()
        Dim cSQL As String
        Dim dtTemp As DataTable

        Try
            ' Lists units with NUM_DOC > 0, with keys right-trimmed for exact filter matches.
            cSQL = "SELECT " & _
                        "RTRIM(T.ClaveUnidad) AS CLAVE_UNIDAD, " & _
                        "T.Descripcion as NOMBRE_UNIDAD " & _
                        "FROM dbENC30 T WHERE T.NUM_DOC > 0"

            dtTemp = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(cSQL, gCONFIG.CONN_STRING_BOOK)
            dtTemp.TableName = "UNIDADES"
            dsTABLASUM.Tables.Add(dtTemp)
        Catch ex As Exception
            MessageBox.Show("GetUnidadMedida_ : " & ex.Message)
        End Try
    End Sub

    Private Sub txtUM_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUM.GotFocus
        sbpMensaje.Text = "Ayuda Unidad de Medida <F4>"
    End Sub

    ''' <summary>
    ''' Accepts a unit only if the typed text equals a loaded CLAVE_UNIDAD, with quotes doubled for
    ''' the filter; otherwise it clears the box and refocuses it.
    ''' </summary>
    Private Sub txtUM_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUM.LostFocus
        Dim ayrs() As DataRow

        Try
            If txtUM.Text.Trim <> String.Empty Then
                sbpMensaje.Text = ""
                ayrs = dsTABLASUM.Tables("UNIDADES").Select("CLAVE_UNIDAD='" & txtUM.Text.Trim.Replace("'", "''") & "'")

                If ayrs.Length > 0 Then
                    txtUM.Text = Trim(ayrs(0).Item("CLAVE_UNIDAD"))
                Else
                    MessageBox.Show("Unidad de Medida no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    txtUM.Text = ""
                    txtUM.Focus()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtUM_LostFocus : " & ex.Message)
        End Try
    End Sub

    Private Sub txtUM_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUM.DoubleClick
        ayudaUnidadMedida_()
    End Sub

    Private Sub Reporte(ByVal CLAVE As Object, ByVal Stock As Object)
        Dim FRM As LORVAVEX.RPT_Etiquetas
        Dim CRV As CR_VISOR

        Try
            FRM = New LORVAVEX.RPT_Etiquetas
            CRV = New CR_VISOR()
            CRV.ReporteLogon(FRM)
            FRM.SetParameterValue("@CLAVE", CLAVE)
            FRM.SetParameterValue("@Stock", Stock)
            CRV.crvVisor.ReportSource = FRM
            CRV.ShowDialog()
        Catch ex As Exception
            MessageBox.Show(" : " & ex.Message)
        Finally
            If FRM IsNot Nothing Then FRM.Dispose()
            If CRV IsNot Nothing Then CRV.Dispose()
        End Try

    End Sub


    ''' <summary>
    ''' Filters keystrokes: digits and control keys pass, "-" passes at any position, and "." passes
    ''' only while the box has none. For example, typing "." into "3.5" is rejected.
    ''' </summary>
    Private Sub ValidaNumerosReales(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim obj As TextBox = sender
        Try
            If Not Char.IsNumber(e.KeyChar) And Not Char.IsControl(e.KeyChar) Then
                If e.KeyChar <> "." And e.KeyChar <> "-" Then
                    ' Setting Handled discards the character before it reaches the text box.
                    e.Handled = True
                ElseIf e.KeyChar = "." And InStr(obj.Text, ".") > 0 Then
                    e.Handled = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("ValidaNumerosReales : " & ex.Message)
        End Try
    End Sub


    Private Sub SetValidDataEntryEvents()
        AddHandler txtCapacidad.KeyPress, AddressOf ValidaNumerosReales
        AddHandler txtCosto.KeyPress, AddressOf ValidaNumerosReales
        AddHandler txtStock.KeyPress, AddressOf ValidaNumerosReales
    End Sub

    ''' <summary>
    ''' Checks the fields in form order and stops at the first empty one, reporting it, painting it
    ''' yellow and focusing it. The Return values 0 and 1 convert to False and True.
    ''' </summary>
    Private Function ValidaCampos() As Boolean

        If txtCategoria.Text.Trim = "" Then
            MessageBox.Show("El Campo Categoria no puede estar vacio", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtCategoria.BackColor = Color.Yellow
            txtCategoria.Focus()
            Return 0
        ElseIf txtProducto.Text.Trim = "" Then
            MessageBox.Show("El Campo Producto no puede estar vacio", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtProducto.BackColor = Color.Yellow
            txtProducto.Focus()
            Return 0
        ElseIf txtCapacidad.Text.Trim = "" Then
            MessageBox.Show("El Campo Capacidad no puede estar vacio", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtCapacidad.BackColor = Color.Yellow
            txtCapacidad.Focus()
            Return 0
        ElseIf txtUM.Text.Trim = "" Then
            MessageBox.Show("El Campo Unidad de Medida no puede estar vacio", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtUM.BackColor = Color.Yellow
            txtUM.Focus()
            Return 0
        ElseIf txtCosto.Text.Trim = "" Then
            MessageBox.Show("El Campo Costo no puede estar vacio", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtCosto.BackColor = Color.Yellow
            txtCosto.Focus()
            Return 0
        ElseIf txtStock.Text.Trim = "" Then
            MessageBox.Show("El Campo Stock no puede estar vacio", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtStock.BackColor = Color.Yellow
            txtStock.Focus()
            Return 0
        ElseIf txtCBAlta.Text.Trim = "" Then
            MessageBox.Show("El Campo Codigo Barra no puede estar vacio", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtCBAlta.BackColor = Color.Yellow
            txtCBAlta.Focus()
            Return 0
        Else
            Return 1
        End If
    End Function


    ''' <summary>
    ''' Skips the motive but still prints labels. A non-empty txtStock means the panel came from a
    ''' new product; an empty one means it came from a stock entry, which cleared txtStock.
    ''' </summary>
    Private Sub btnMCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMCancelar.Click
        pnlMotivo.Visible = False
        MessageBox.Show("                   NO REGISTRO Motivo de Entrada " & vbCrLf & vbCrLf & "ACEPTE y Espere unos momentos se estan generando las ETIQUETAS", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Me.Enabled = False
        If txtStock.Text.Trim <> "" Then
            Reporte(txtClaveProducto.Text.Trim, txtStock.Text)
        Else
            Reporte(CLAVE, iStock)
        End If
        Me.Enabled = True
        pnlAlta.Visible = False
        pbError.Visible = False
        lblvalida.Text = ""
        pnlMotivo.Visible = False
        txtCodBarra.Visible = True
        txtCodBarra.Focus()
    End Sub


    ''' <summary>
    ''' Sends focus back to the scan box so the next scan is read under the chosen entry type.
    ''' </summary>
    Private Sub cmbTipoEntrada_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoEntrada.SelectedIndexChanged
        txtCodBarra.Focus()
    End Sub


    ''' <summary>
    ''' Loads the entry types into dsTABLAS as "MOTIVOS", with ClaveEntrada renamed to CLAVE.
    ''' </summary>
    Private Sub GetTiposEntradaAlmacen_()
        Dim cSQL As String
        Dim dtTemp As DataTable

        Try
            cSQL = "select ClaveEntrada as CLAVE, Descripcion from dbENC35"
            dtTemp = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(cSQL, gCONFIG.CONN_STRING_BOOK)
            dtTemp.TableName = "MOTIVOS"
            dsTABLAS.Tables.Add(dtTemp)
        Catch ex As Exception
            MessageBox.Show("GetTiposEntradaAlmacen_ : " & ex.Message)
        End Try
    End Sub

    Private Sub btnMGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMGuardar.Click
        ActualizaTipoEntradaAlmacen()
    End Sub

    ''' <summary>
    ''' Requires exactly one checked motive, records it, and then prints labels using the same
    ''' txtStock test as btnMCancelar_Click.
    ''' </summary>
    Private Sub ActualizaTipoEntradaAlmacen()
        Dim cmd As SqlClient.SqlCommand

        Try
            Dim ChkBoxCol As CheckedListBox.CheckedItemCollection = chklMotivos.CheckedItems
            If ChkBoxCol.Count = 0 Then
                MessageBox.Show("Debe Seleccionar un Motivo de Entrada al Almacen")
            ElseIf ChkBoxCol.Count > 1 Then
                MessageBox.Show("NO puede seleccionar mas de un Motivo de Entrada al Almacen")
            Else
                pnlMotivo.Visible = False
                Using cn As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()

                cmd = New SqlClient.SqlCommand
                cmd.Connection = cn
                cmd.CommandTimeout = 500
                cmd.CommandType = CommandType.Text

                ' The motive is written to the dbENC31 row with the highest CVE_ENC, taken as the
                ' most recent entry record.
                cmd.CommandText = "update dbENC31 set TipoEntrada = @TipoEntrada where CVE_ENC = (SELECT MAX(CVE_ENC) FROM dbENC31)"
                ' The checked items are DataRowView objects because chklMotivos is bound to a
                ' DataTable, so the key is read from the row's ClaveEntrada column.
                cmd.Parameters.AddWithValue("@TipoEntrada", DirectCast(ChkBoxCol(0), DataRowView).Item("ClaveEntrada").ToString.Trim)

                cmd.ExecuteScalar()
                End Using

                MessageBox.Show("                   Motivo de Entrada Registrado Exitosamente" & vbCrLf & vbCrLf & "ACEPTE y Espere unos momentos se estan generando las ETIQUETAS", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.Enabled = False
                ' A non-empty txtStock selects the new-product key and quantity; otherwise the
                ' stock-entry values CLAVE and iStock are used.
                If txtStock.Text.Trim <> "" Then
                    Reporte(txtClaveProducto.Text.Trim, txtStock.Text)
                Else
                    Reporte(CLAVE, iStock)
                End If
                Me.Enabled = True
                pnlAlta.Visible = False
                pbError.Visible = False
                lblvalida.Text = ""
                pnlMotivo.Visible = False
                txtCodBarra.Visible = True
                txtCodBarra.Focus()
            End If


        Catch ex As Exception
            MessageBox.Show("btnMGuardar_Click : " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
