' Registers a BAJA movement for a worker from a Windows Forms screen, using catalogs that are
' cached in DataTables when the screen loads. The key and motive boxes are checked against those
' cached tables when they lose focus. A valid key fills the worker's labels, photo and
' descriptions, and a valid motive narrows the classification combo. The BAJA button validates the
' input, compares the chosen date with the worker's latest movement, and calls
' CLS_TRABAJADOR.Baja. It then increments a counter in dbENC5 for the worker's puesto and removes
' the worker's row from the cached active list. SetCatalgosoGenerales must run first, because
' every lookup reads the tables it fills.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.IO

Public Class CTRL_BAJAS

    ''' <summary>
    ''' Created once in Load and reused for every key typed; txtClave_LostFocus overwrites its Clave
    ''' and reloads its data each time a valid key is entered.
    ''' </summary>
    Dim mTRABAJADOR As CLS_TRABAJADOR

    ''' <summary>
    ''' Active workers loaded once at startup; btnBaja_Click deletes a worker's row after a
    ''' successful BAJA, so the same key is then rejected without reloading.
    ''' </summary>
    Dim dtTRABAJADORES As DataTable
    Dim dtMOTIVOS As DataTable

    Dim dtSUCURSALES As DataTable
    Dim dtDEPTOS As DataTable
    Dim dtPUESTOS As DataTable
    Dim dtCLASIFICACION As DataTable
    ''' <summary>
    ''' Set to False only while a help dialog is open and set back to True right after it closes.
    ''' </summary>
    Dim lContinua As Boolean = True

    Private Sub CTRL_BAJAS_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Runs before the catalogs load and the worker object is created; it only clears controls,
        ' so it does not need them.
        LimpiaCampos()
        SetCatalgosoGenerales()

        mTRABAJADOR = New CLS_TRABAJADOR

        Me.txtClave.Focus()
    End Sub

    Private Sub CTRL_BAJAS_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Turns Enter into Tab so the user can move through the fields with Enter.
        If e.KeyCode = Keys.Enter Then SendKeys.Send("{TAB}")
    End Sub

    Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ' The flag is lowered around the dialog and restored after it closes, also when the
            ' dialog returns no row.
            ayudaTrabajadoresByNombre_()
            lContinua = True
        End If
    End Sub


    Private Sub txtClave_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.DoubleClick
        lContinua = False
        ayudaTrabajadoresByNombre_()
        lContinua = True
    End Sub

    ''' <summary>
    ''' Validation runs on leaving the field, so picking a key from the help dialog is checked only
    ''' when focus moves on.
    ''' </summary>
    Private Sub txtClave_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.LostFocus
        Try

            If txtClave.Text.Trim() <> "" Then
                Dim filas As DataRow()


                ' Searches the cached active list, not the database, so a worker whose BAJA has
                ' already been recorded here is no longer found.
                filas = dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & txtClave.Text.Trim & "'")


                If filas.Length > 0 Then

                    ' Clave is set first so LoadKardexBasico has a key to load; the With block
                    ' then reads the properties loaded for that key.
                    mTRABAJADOR.Clave = txtClave.Text.Trim
                    mTRABAJADOR.LoadKardexBasico()

                    With mTRABAJADOR
                        lblNombre.Text = .Paterno.Trim & " " & .Materno.Trim & " " & .Nombre.Trim
                        lblClaveSucursal.Text = .ClaveSucursal
                        lblClaveDepto.Text = .ClaveDepartamento.Trim
                        lblClavePuesto.Text = .ClavePuesto.Trim
                        picFoto.Image = .GetFotografia
                    End With

                    ' Must follow the label assignments above, since it looks up descriptions by
                    ' the key texts now shown in the labels.
                    SetDescripcionesFromCatalgoos()

                Else

                    MessageBox.Show("No existe la clave del Trabajador o no se encuentra vigente", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                    ' On an unknown key every field is cleared, including motive and dates, and
                    ' focus goes back to the key.
                    LimpiaCampos()
                    txtClave.Focus()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_LostFocus : " & ex.Message)
        End Try
    End Sub


    Private Sub txtMotivo_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMotivo.GotFocus

    End Sub


    Private Sub txtMotivo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtMotivo.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaMotivosBaja_()
            lContinua = True
        End If
    End Sub


    Private Sub txtMotivo_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMotivo.DoubleClick
        lContinua = False
        ayudaMotivosBaja_()
        lContinua = True
    End Sub

    Private Sub txtMotivo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMotivo.LostFocus
        Try
            If txtMotivo.Text <> "" Then
                Dim filas As DataRow()


                ' Matches the motive text exactly as typed, without trimming, against the motive
                ' catalog.
                filas = dtMOTIVOS.Select("CLAVE_BAJA='" & txtMotivo.Text & "'")


                If filas.Length > 0 Then
                    Me.lblMotivo.Text = Trim(filas(0).Item("descripcion"))
                    ' Narrows the classification combo to rows whose CLAVE_BAJA starts with the
                    ' motive; for motive "3", rows with CLAVE_BAJA "3" or "31" remain.
                    dtCLASIFICACION.DefaultView.RowFilter = "CLAVE_BAJA like '" & txtMotivo.Text.Trim & "%'"
                Else
                    MessageBox.Show("No existe el motivo de baja", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Me.txtMotivo.Text = ""
                    Me.lblMotivo.Text = ""
                    Me.txtMotivo.Focus()
                End If
            Else
                Me.lblMotivo.Text = ""
                ' An empty motive resets the filter to '%', which shows every classification
                ' again.
                dtCLASIFICACION.DefaultView.RowFilter = "CLAVE_BAJA like '%'"
            End If

        Catch ex As Exception
            MessageBox.Show("txtMotivo_LostFocus : " & ex.Message)
        End Try
    End Sub

    Private Sub btnBaja_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBaja.Click
        Dim objData As New CLS_DATA
        Try
            ' And is not short-circuiting, so validaUltimoMovimiento_ runs its query and may show
            ' its own message even when validaDatos_ has already failed.
            If validaDatos_() = True And validaUltimoMovimiento_() = True Then
                Dim Sql As String
                Dim dtEncuesta89 As DataTable
                Dim dtEncuesta46 As DataTable
                Dim row89 As DataRow

                Sql = "SELECT * FROM dbENC89 WHERE cve139 = '" & txtClave.Text.Replace("'", "''") & "'"
                dtEncuesta89 = SqlHelper.ExecuteDatatable(Sql, gCONFIG.CONN_STRING_BOOK)

                Sql = "SELECT txt61 AS PERIODO FROM dbENC46 WHERE NUM_DOC = 1"
                dtEncuesta46 = SqlHelper.ExecuteDatatable(Sql, gCONFIG.CONN_STRING_BOOK)

                Dim rowsTrabajadores As DataRow()


                rowsTrabajadores = dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & txtClave.Text & "'")
                ' The BAJA goes ahead only if dbENC89 has at least one row for the key and the key
                ' is still in the cached active list.
                If Not (dtEncuesta89 Is Nothing) AndAlso dtEncuesta89.Rows.Count > 0 And rowsTrabajadores.Length > 0 Then

                    Dim oTrabajador As New CLS_TRABAJADOR

                    With oTrabajador
                        .Clave = txtClave.Text.Trim
                        .FechaBaja = dtpFechaBaja.Value
                        .FechaImss = dtpFechaBajaIMSS.Value
                        .MotivoBaja = txtMotivo.Text.Trim
                        ' An empty string is stored as the classification when the combo has no
                        ' selected value, for example when the motive filter leaves it empty.
                        .ClasificacionBaja = IIf(cmbClasificacion.SelectedValue Is Nothing, "", cmbClasificacion.SelectedValue)
                        .Baja()

                        objData = New CLS_DATA

                        objData.SetConnection_(gCONFIG.CONN_STRING_BOOK)
                        objData.Command.Connection = objData.Connection
                        ' Increments num10 on the dbENC5 row whose cve10 equals the worker's
                        ' CLAVE_PUESTO, taken from the cached active row.
                        objData.Command.CommandText = "UPDATE dbENC5 SET num10 = num10 + 1 WHERE cve10 = '" & rowsTrabajadores(0).Item("CLAVE_PUESTO").ToString().Replace("'", "''") & "'"

                        objData.Command.Connection.Open()
                        objData.Command.ExecuteNonQuery()
                        objData.Command.Connection.Close()

                        ' Marks the cached row as deleted; Select skips deleted rows, so later
                        ' lookups treat the key as not active.
                        rowsTrabajadores(0).Delete()
                    End With
                Else
                    MessageBox.Show("No existe la clave del Trabajador o no se encuentra vigente", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                MessageBox.Show("Movimiento de BAJA actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                LimpiaCampos()
                txtClave.Focus()
            End If
        Catch ex As Exception
            MessageBox.Show("btnBaja_Click : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Loads every catalog once; lookups, help dialogs and the combo all read these tables later,
    ''' and none of them reload them.
    ''' </summary>
    Private Sub SetCatalgosoGenerales()
        Dim dt As DataTable

        dt = CLS_TRABAJADOR.GetTrabajadoresActivos
        dtTRABAJADORES = dt

        dt = CLS_CATALOGOS.GetCatalogoSucursales
        dtSUCURSALES = dt
        dt = CLS_CATALOGOS.GetCatalogoDepartamentos
        dtDEPTOS = dt
        dt = CLS_CATALOGOS.GetCatalogoPuestos()
        dtPUESTOS = dt

        dt = CLS_CATALOGOS.GetCatalogoMotivoBaja
        dtMOTIVOS = dt

        dt = CLS_CATALOGOS.GetCatalogoClasificacionBaja
        dtCLASIFICACION = dt

        ' Binding to the DataTable shows its DefaultView, so the RowFilter set below and in
        ' txtMotivo_LostFocus controls which classifications the combo lists.
        Me.cmbClasificacion.DataSource = dtCLASIFICACION
        Me.cmbClasificacion.DisplayMember = "descripcion"
        Me.cmbClasificacion.ValueMember = "CLAVE_CLASIFICACION"

        dtCLASIFICACION.DefaultView.RowFilter = "CLAVE_BAJA like '%'"
    End Sub


    Private Sub ayudaTrabajadores_()
        Try
            Dim row As DataRow

            ' Opens the shared help dialog over the cached workers, starting from the current key
            ' text; on a pick it fills both the key and the name.
            row = Funciones.ayudaF4x_(dtTRABAJADORES, Me.txtClave.Text, "Ayuda Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")

            If Not row Is Nothing Then
                Me.txtClave.Text = Trim(row("CLAVE_TRABAJADOR"))
                Me.lblNombre.Text = Trim(row("nombre_completo"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub

    Private Sub ayudaMotivosBaja_()
        Try
            Dim row As DataRow

            ' Same help dialog over the motive catalog; a pick fills the key and the description.
            row = Funciones.ayudaF4x_(dtMOTIVOS, Me.txtMotivo.Text, "Ayuda Motivos Baja", "CLAVE_BAJA", "Clave", "descripcion", "Descripcion", "", "", "", "")

            If Not row Is Nothing Then
                Me.txtMotivo.Text = Trim(row("CLAVE_BAJA"))
                Me.lblMotivo.Text = Trim(row("descripcion"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaMotivosBaja_ : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Looks first for a bitmap in the startup folder named FOTO plus the key, for example
    ''' FOTO123.bmp for key 123; only when that file is missing does it read the foto column of
    ''' dbENC77.
    ''' </summary>
    Private Sub LoadPicture_(ByVal ClaveTrabajador As String)
        Try
            Dim DirArchivo As String
            Dim BytesFoto As Byte()
            Dim Sql As String
            Dim dt As DataTable

            DirArchivo = Application.StartupPath & "\" & DirArchivo & "FOTO" & ClaveTrabajador & ".bmp"
            If System.IO.File.Exists(DirArchivo) Then

                picFoto.Image = Image.FromFile(DirArchivo)
            Else
                Sql = "SELECT foto FROM dbENC77 WHERE cve107='" & ClaveTrabajador.Trim.Replace("'", "''") & "';"
                dt = SqlHelper.ExecuteDatatable(Sql, gCONFIG.CONN_STRING_BOOK)

                ' When there is no row or the column is null, the picture already on screen is
                ' left as it is.
                If dt.Rows.Count > 0 AndAlso Not IsDBNull(dt.Rows(0).Item("foto")) Then
                    BytesFoto = dt.Rows(0).Item("foto")

                    If Not BytesFoto Is Nothing Then
                        Dim ms As New MemoryStream(BytesFoto)
                        ' The photo bytes are decoded through a MemoryStream into the picture box.
                        Me.picFoto.Image = Image.FromStream(ms)
                    Else
                        Me.picFoto.Image = Nothing
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("LoadPicture_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the key first and then the motive, stopping at the first empty one and putting focus
    ''' there.
    ''' </summary>
    Private Function validaDatos_() As Boolean
        If txtClave.Text.Trim = String.Empty Then
            MessageBox.Show("Indique clave de Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtClave.Focus()
            validaDatos_ = False
            Exit Function
        End If

        If txtMotivo.Text.Trim = String.Empty Then
            MessageBox.Show("Indique motivo de Baja", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtMotivo.Focus()
            validaDatos_ = False
            Exit Function
        End If

        validaDatos_ = True
    End Function


    ''' <summary>
    ''' Only the newest movement counts, because the query orders by fha188 descending and row 0 is
    ''' read.
    ''' </summary>
    Private Function validaUltimoMovimiento_() As Boolean
        Dim dtMovimientos As DataTable
        Try
            Dim Sql As String

            Sql = "SELECT E.cve139 as CLAVE_TRABAJADOR, D.fha188 As fecha_movimiento, D.fha189 AS fecha_imss, D.cve144 AS tipo_movimiento FROM dbENC89 E INNER JOIN dbDET89 D ON E.NUM_DOC=D.NUM_DOC WHERE (E.NUM_DOC>0) AND (cve139='" & Me.txtClave.Text.Trim.Replace("'", "''") & "') ORDER BY fha188 DESC "

            dtMovimientos = SqlHelper.ExecuteDatatable(Sql, gCONFIG.CONN_STRING_BOOK)

            ' A worker with no movements passes this check.
            If dtMovimientos.Rows.Count > 0 Then

                With dtMovimientos.Rows(0)
                    Dim tipoMovimiento As String
                    Dim FechaAltaImss As Date
                    Dim FechaMovimiento As Date

                    tipoMovimiento = Trim(.Item("tipo_movimiento"))
                    FechaMovimiento = .Item("fecha_movimiento")
                    FechaAltaImss = .Item("fecha_imss")

                    ' The comparison uses full date-time values; a BAJA dated the same moment as
                    ' the latest movement or earlier is rejected, and only a later value passes.
                    If Me.dtpFechaBaja.Value <= FechaMovimiento Then

                        MessageBox.Show("No es posible registrar BAJA anterior al movimiento del " & FechaMovimiento.ToShortDateString, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Me.dtpFechaBaja.Focus()
                        validaUltimoMovimiento_ = False

                        Exit Function
                    End If

                End With
            End If

            ' If an exception is raised before this line, the function is never assigned and so
            ' returns False, blocking the BAJA.
            validaUltimoMovimiento_ = True
        Catch ex As Exception
            MessageBox.Show("validaUltimoMovimiento_ : " & ex.Message)
        Finally
            ' Runs on every path, including the early exit on a rejected date.
            If Not dtMovimientos Is Nothing Then dtMovimientos.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Resets both date pickers to the current date and time; it leaves the classification combo
    ''' and its filter unchanged.
    ''' </summary>
    Private Sub LimpiaCampos()
        Me.txtClave.Text = ""
        Me.lblNombre.Text = ""
        Me.lblClaveSucursal.Text = ""
        Me.lblDescSucursal.Text = ""
        Me.lblClaveDepto.Text = ""
        Me.lblDescDepto.Text = ""
        Me.lblClavePuesto.Text = ""
        Me.lblDescPuesto.Text = ""
        Me.txtMotivo.Text = ""
        Me.lblMotivo.Text = ""
        Me.dtpFechaBaja.Value = Date.Now()
        Me.dtpFechaBajaIMSS.Value = Date.Now
        Me.picFoto.Image = Nothing
    End Sub

    ''' <summary>
    ''' Each description stays empty when its key has no match in its catalog; all three labels are
    ''' written only after the three lookups finish.
    ''' </summary>
    Private Sub SetDescripcionesFromCatalgoos()
        Dim descSucursal As String = ""
        Dim descDepto As String = ""
        Dim descPuesto As String = ""

        Try
            Dim dt As DataTable
            Dim dr As DataRow()

            dr = dtSUCURSALES.Select("CLAVE_SUCURSAL='" & lblClaveSucursal.Text.Trim & "'")
            If dr.Length > 0 Then
                descSucursal = dr(0).Item("nombre_sucursal")
            End If

            dr = dtDEPTOS.Select("CLAVE_DEPTO='" & lblClaveDepto.Text.Trim & "'")
            If dr.Length > 0 Then
                descDepto = dr(0).Item("nombre_depto")
            End If

            dr = dtPUESTOS.Select("CLAVE_PUESTO='" & lblClavePuesto.Text.Trim & "'")
            If dr.Length > 0 Then
                descPuesto = dr(0).Item("nombre_puesto")
            End If

            lblDescSucursal.Text = descSucursal
            lblDescDepto.Text = descDepto
            lblDescPuesto.Text = descPuesto

        Catch ex As Exception
            MessageBox.Show("SetDescripcionesFromCatalgoos : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Starts the help dialog with an empty search and sets only the key; the name and other fields
    ''' are filled when txtClave loses focus and validates it.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre_()
        Try
            Dim row As DataRow

            row = Funciones.ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")

            If Not row Is Nothing Then
                Me.txtClave.Text = Trim(row("CLAVE_TRABAJADOR"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub

End Class
