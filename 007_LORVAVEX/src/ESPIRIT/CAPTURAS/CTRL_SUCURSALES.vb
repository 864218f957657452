' Shows and edits one worker's branch history for the company in FiltroEmpresa, as a WinForms user
' control. On Load it styles the grid, loads the branch catalog for the logged-in user and that
' company, and binds the worker's history to the grid. Add and Edit open the entry panel and set
' _nuevo and _modo_Operacion. Save checks the date against the database, then inserts through a
' stored procedure or updates through the worker object. Edit, Delete and Save each build an audit
' text in _descripcionBITA and pass it to CreaBitacora.
#Region "Imports"

Imports System.Data.SqlClient
Imports DATAC
#End Region

Namespace ESPIRIT.CAPTURAS
Public Class CTRL_SUCURSALES
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Worker whose history is shown; supplies the Clave key and the load, update and delete calls
    ''' for history rows.
    ''' </summary>
    Private mTRABAJADOR As CLS_TRABAJADOR
    ''' <summary>
    ''' Table bound to the grid; after an update, Save patches its row by ID so the grid shows the
    ''' change without a reload.
    ''' </summary>
    Private dtHISTORIAL As DataTable
    ''' <summary>
    ''' Branch catalog used by the F4 lookup and by the LostFocus check of a typed key.
    ''' </summary>
    Private dtSUCURSALES As DataTable
    Private m_enable As Boolean
    ''' <summary>
    ''' Set to False while the lookup dialog is open, so the LostFocus caused by the dialog taking
    ''' focus skips validation of the key.
    ''' </summary>
    Private lContinua As Boolean = True
    ''' <summary>
    ''' True only between Add and a successful Save; decides insert versus update in
    ''' btnGrabar_Click.
    ''' </summary>
    Private _nuevo As Boolean
    Private _FILTRO_EMPRESA As String
    Private _descripcionBITA As String
    ''' <summary>
    ''' Keeps a trailing space: Save compares it exactly to "EDITAR ", and the audit text appends it
    ''' as is.
    ''' </summary>
    Private _modo_Operacion As String

    Public Sub New(ByVal Trabajador As CLS_TRABAJADOR)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        mTRABAJADOR = Trabajador

    End Sub

    ''' <summary>
    ''' The setter toggles Edit, Delete, Save and Cancel only; btnAgregar is left as it is.
    ''' </summary>
    Public Property EnableControles() As Boolean
        Get
            Return m_enable
        End Get
        Set(ByVal Value As Boolean)

            m_enable = Value

            btnEditar.Enabled = Value
            btnBorrar.Enabled = Value
            btnGrabar.Enabled = Value
            btnCancelar.Enabled = Value

        End Set
    End Property

    Public Property FiltroEmpresa() As String
        Get
            Return _FILTRO_EMPRESA
        End Get
        Set(ByVal Value As String)
            _FILTRO_EMPRESA = Value
        End Set
    End Property


    ''' <summary>
    ''' The table style is set before binding so its MappingName "SUCURSALES" matches the TableName
    ''' given in LoadHistorialSucursalesTrabajador. SetCatalgosGenerales trims _FILTRO_EMPRESA
    ''' outside any Try, so FiltroEmpresa must be set before the control loads.
    ''' </summary>
    Private Sub CTRL_SUCURSALES_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        SetTableStyleHistSucursales_()
        SetCatalgosGenerales()
        LoadHistorialSucursalesTrabajador()

        pnlBotones1.BringToFront()
        pnlBotones2.SendToBack()

    End Sub


    ''' <summary>
    ''' Copies the current grid row into the entry panel. The row ID goes to txtClaveSucursal.Tag
    ''' and the old date to dtpFecha.Tag, for Save to use. The audit entry is written when editing
    ''' starts, before anything is saved. With an empty grid the panel still opens, with _nuevo
    ''' False.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        Try
            Dim dtHisto As DataTable = CType(dgHistSucursales.DataSource, DataTable)

            _modo_Operacion = "EDITAR "
            _nuevo = False

            If Not dtHisto Is Nothing Then
                If dtHisto.Rows.Count > 0 Then

                    Dim row As DataRow
                    Dim bindManager As BindingManagerBase = _
                     dgHistSucursales.BindingContext(dgHistSucursales.DataSource, _
                     dgHistSucursales.DataMember)

                    ' The binding manager's Current is a DataRowView over the view sorted by
                    ' fecha_cambio, so the row is the one highlighted on screen.
                    row = CType(bindManager.Current, DataRowView).Row

                    'Se necesita el ID  del registro, para el caso de actualizar y/ó Borrar
                    txtClaveSucursal.Tag = row.Item("ID")

                    'Se necesita la fecha anterior del registro, para el caso de actualizarla
                    dtpFecha.Tag = row.Item("Fecha_Cambio")

                    '----- VISIBLES -------
                    dtpFecha.Value = row.Item("fecha_cambio")
                    txtClaveSucursal.Text = CStr(row.Item("CLAVE_SUCURSAL"))
                    lblDescripcion.Text = CStr(row.Item("nombre_sucursal"))

                    txtClaveSucursal.Text = txtClaveSucursal.Text.Trim
                    lblDescripcion.Text = lblDescripcion.Text.Trim

                    'CREA INFORMACION DE LA BITACORA
                    _descripcionBITA = "HISTORIAL SUCURSALES, Operacion: " & _modo_Operacion
                    _descripcionBITA &= ", ID: " & txtClaveSucursal.Tag
                    _descripcionBITA &= ", Trabajador: " & mTRABAJADOR.Clave.Trim & ", Empresa : " & _FILTRO_EMPRESA.Trim
                    _descripcionBITA &= ", Sucursal : " & txtClaveSucursal.Text.Trim & ", Fecha: " & dtpFecha.Value.ToShortDateString
                    CreaBitacora()

                End If
            End If

            ' Shrinks the grid from 232 to 176 to make room for pnlNuevo; Save and Cancel restore
            ' 232.
            dgHistSucursales.Height = 176
            pnlNuevo.Visible = True

            'Colocamos la pnl2
            pnlBotones2.BringToFront()

            txtClaveSucursal.Focus()
        Catch ex As Exception
            MessageBox.Show("btnEditar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Dim ID As Double
        Dim dtHistorialGrid As DataTable
        Dim row As DataRow
        Dim bm As BindingManagerBase
        Dim intPosiRenglon As Integer
        Dim movimiento As Object

        intPosiRenglon = dgHistSucursales.CurrentRowIndex

        ' The view is sorted by fecha_cambio, so row 0 is the earliest movement. It is refused
        ' before the Try, whatever its type.
        If intPosiRenglon = 0 Then   ' RENGLON 0 ES PARA EL MOVIMIENTO DE ALTA POR DEFAULT
            MessageBox.Show("No se puede eliminar este registro.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Try
            dtHistorialGrid = dgHistSucursales.DataSource

            _modo_Operacion = "BORRAR "

            If Not dtHistorialGrid Is Nothing Then
                If dtHistorialGrid.Rows.Count > 0 Then

                    If MessageBox.Show("¿Desea borrar el registro?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        bm = dgHistSucursales.BindingContext(dgHistSucursales.DataSource, dgHistSucursales.DataMember)

                        row = CType(bm.Current, DataRowView).Row
                        ID = row.Item("ID")
                        Dim FechaAdmin As Date = row.Item("Fecha_Cambio")
                        movimiento = row.Item("tipo_cambio")

                        Dim pClaveSucursal As String = row("CLAVE_SUCURSAL")

                        ' A null tipo_cambio becomes a space so InStr gets a string. For example,
                        ' "R" is blocked as tied to a rehire, while null gives " ", InStr returns
                        ' 0 and the delete goes on.
                        Dim tipo_movt As Integer = IIf(IsDBNull(row("tipo_cambio")), 1, 2)
                        If tipo_movt = 1 Then movimiento = " "

                        If InStr(movimiento, "R") Then
                            MessageBox.Show("Registro ligado a un Reingreso, Este Registro debe ser Eliminado desde el Reingreso ", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If

                        ' The database delete runs before the grid row is removed. If it throws,
                        ' the Catch shows the message and the row stays in the grid.
                        mTRABAJADOR.DeleteMovimientoHistorialSucursal(CInt(ID), FechaAdmin)

                        dtHistorialGrid.Rows.Remove(row)
                        dgHistSucursales.Focus()

                        'CREA INFORMACION DE LA BITACORA
                        _descripcionBITA = "HISTORIAL SUCURSALES, Operacion: " & _modo_Operacion
                        _descripcionBITA &= ", ID: " & ID.ToString.Trim
                        _descripcionBITA &= ", Trabajador: " & mTRABAJADOR.Clave.Trim & ", Empresa : " & _FILTRO_EMPRESA.Trim
                        _descripcionBITA &= ", Sucursal : " & pClaveSucursal.Trim & ", Fecha: " & FechaAdmin.ToShortDateString
                        CreaBitacora()

                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Saves the open panel. Any exception, a date conflict included, leaves the panel open,
    ''' because the steps that close it are never reached.
    ''' </summary>
    Private Sub btnGrabar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        Try
            If validaDatos() Then
                Dim ID As Integer
                Dim dtValidacion As DataTable
                Dim rowsValidacion() As DataRow
                Dim rowsHistorial() As DataRow
                Dim aplica As String

                ' Asks the database whether a movement of type "S" may go at the chosen date and
                ' takes APLICA from the first row where it is not empty. If no row qualifies,
                ' rowsValidacion(0) throws and the Catch reports it.
                dtValidacion = CLS_TRABAJADOR.ValidaFechaHistorialDPS(mTRABAJADOR.Clave.Trim, FiltroEmpresa.Trim, dtpFecha.Value, "S")

                rowsValidacion = dtValidacion.Select("APLICA <> ''")
                aplica = rowsValidacion(0).Item("APLICA")

                ' When an edit keeps its original date (held in dtpFecha.Tag), the check is forced
                ' to "SI" so the record doesn't clash with its own date.
                If _modo_Operacion = "EDITAR " Then
                    If dtpFecha.Value = dtpFecha.Tag Then aplica = "SI"
                End If

                If aplica.Trim = "NO" Then ' entonces ya tiene un registro apartir de la fecha seleccionada
                    MessageBox.Show("Ya existe movimiento con la fecha seleccionada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                Else

                    ' A new row is inserted and the whole grid is reloaded, so ID stays 0 in the
                    ' audit text. An edit updates by the ID kept in the Tag and patches the bound
                    ' row in place.
                    If _nuevo Then
                        ID = 0 'nuevo registro
                        InsertHitoricoSucursal()
                        MessageBox.Show("Registro Agregado Exitosamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        _nuevo = False
                        LoadHistorialSucursalesTrabajador()
                    Else
                        ID = txtClaveSucursal.Tag 'registro actual
                        mTRABAJADOR.UpdateMovimientoHistorialSucursal(ID, dtpFecha.Value, txtClaveSucursal.Text, _FILTRO_EMPRESA.Trim)
                        MessageBox.Show("Movimiento actualizado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                        'dtHISTORIAL es lo que se tiene en el grid
                        rowsHistorial = dtHISTORIAL.Select("ID=" & ID.ToString)
                        If rowsHistorial.Length > 0 Then
                            rowsHistorial(0).Item("CLAVE_TRABAJADOR") = mTRABAJADOR.Clave.Trim
                            rowsHistorial(0).Item("fecha_cambio") = dtpFecha.Value
                            rowsHistorial(0).Item("CLAVE_SUCURSAL") = txtClaveSucursal.Text.Trim
                            rowsHistorial(0).Item("nombre_sucursal") = lblDescripcion.Text.Trim

                        End If

                    End If

                    'CREA INFORMACION DE LA BITACORA
                    _descripcionBITA = "HISTORIAL SUCURSALES, Operacion GRABA: " & _modo_Operacion
                    _descripcionBITA &= ", ID: " & ID.ToString
                    _descripcionBITA &= ", Trabajador: " & mTRABAJADOR.Clave.Trim & ", Empresa : " & _FILTRO_EMPRESA.Trim
                    _descripcionBITA &= ", Sucursal : " & txtClaveSucursal.Text.Trim & ", Fecha: " & dtpFecha.Value.ToShortDateString
                    CreaBitacora()

                End If
            End If

            ' Also reached when validaDatos returns False, which closes the panel without saving.
            pnlNuevo.Visible = False

            pnlBotones2.SendToBack()
            dgHistSucursales.Height = 232
            dgHistSucursales.Focus()

        Catch ex As Exception
            MessageBox.Show("btnGrabar_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only hides the panel; the Tags and _nuevo keep their values until the next Add or Edit.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        pnlNuevo.Visible = False
        pnlBotones2.SendToBack()

        dgHistSucursales.Height = 232
        dgHistSucursales.Focus()
    End Sub

    ''' <summary>
    ''' F4, like a double-click, opens the catalog lookup with lContinua lowered around it.
    ''' </summary>
    Private Sub txtClaveSucursal_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveSucursal.KeyDown

        If (e.KeyCode = Keys.F4) Then
            lContinua = False
            ayudaSucursales()
            lContinua = True
        End If

    End Sub

    Private Sub txtClaveSucursal_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveSucursal.DoubleClick
        lContinua = False
        ayudaSucursales()
        lContinua = True

    End Sub

    ''' <summary>
    ''' Checks a typed key against the catalog. Single quotes are doubled for the Select filter, so
    ''' A'B becomes CLAVE_SUCURSAL='A''B'. An unknown key clears both fields and returns focus to
    ''' the box.
    ''' </summary>
    Private Sub txtClaveSucursal_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveSucursal.LostFocus

        Try

            If (lContinua) Then
                If txtClaveSucursal.Text.Trim <> String.Empty Then
                    Dim rows() As DataRow = dtSUCURSALES.Select("CLAVE_SUCURSAL='" & txtClaveSucursal.Text.Trim.Replace("'", "''") & "'")
                    If rows.Length > 0 Then
                        txtClaveSucursal.Text = Trim(CStr(rows(0)("CLAVE_SUCURSAL")))
                        lblDescripcion.Text = Trim(CStr(rows(0)("nombre_sucursal")))
                    Else
                        MessageBox.Show("Clave del puesto no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        txtClaveSucursal.Text = ""
                        lblDescripcion.Text = ""
                        txtClaveSucursal.Focus()
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("txtPuesto_LostFocus : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the current cell to column 0 and selects the whole row, so the highlight always covers
    ''' the current record.
    ''' </summary>
    Private Sub dgHistSucursales_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgHistSucursales.CurrentCellChanged
        Dim dg As DataGrid = CType(sender, DataGrid)
        Dim cell As DataGridCell
        cell.RowNumber = dg.CurrentRowIndex
        cell.ColumnNumber = 0
        dg.CurrentCell = cell
        dg.Select(cell.RowNumber)
    End Sub

    ''' <summary>
    ''' Empties the bound table but keeps it bound; ShowDatos reloads it from the worker object.
    ''' </summary>
    Public Sub ClearDatos()
        If Not dtHISTORIAL Is Nothing Then dtHISTORIAL.Clear()
    End Sub

    Public Sub ShowDatos()
        LoadHistorialSucursalesTrabajador()
    End Sub


    ''' <summary>
    ''' Replaces dtHISTORIAL with a fresh table each time. The TableName must equal the table
    ''' style's MappingName for the column styles to apply. AllowNew False hides the grid's blank
    ''' new-row line, and the first row is then selected.
    ''' </summary>
    Private Sub LoadHistorialSucursalesTrabajador()
        Try
            dtHISTORIAL = mTRABAJADOR.GetHistorialSucursalesEmpByEmpresa(FiltroEmpresa.Trim)
            dtHISTORIAL.TableName = "SUCURSALES"

            dtHISTORIAL.DefaultView.Sort = "fecha_cambio"
            dtHISTORIAL.DefaultView.AllowNew = False

            dgHistSucursales.DataSource = dtHISTORIAL

            If dtHISTORIAL.Rows.Count > 0 Then
                dgHistSucursales.SendToRow(0)
                dgHistSucursales.Select(0)
            End If
        Catch ex As Exception
            MessageBox.Show("LoadHistorialSucursalesTrabajador : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the branch catalog to the shared lookup helper. A returned row fills both fields; if
    ''' the helper returns Nothing, the fields stay as they were.
    ''' </summary>
    Private Sub ayudaSucursales()
        Try
            Dim row As DataRow
            row = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtSUCURSALES, "", "Catálogo de Sucursales", "nombre_sucursal", "Descripción", "CLAVE_SUCURSAL", "Clave", "", "", "", "")
            If Not row Is Nothing Then
                txtClaveSucursal.Text = CStr(row("CLAVE_SUCURSAL"))
                lblDescripcion.Text = CStr(row("nombre_sucursal"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaSucursales : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the branch catalog for the logged-in user's login and the selected company.
    ''' </summary>
    Private Sub SetCatalgosGenerales()
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login.Trim, _FILTRO_EMPRESA.Trim)
    End Sub


    ''' <summary>
    ''' Reuses the designer's first table style. The ID column has width 0, so it is hidden but
    ''' stays bound. The style is read-only with sorting off, so the view order by fecha_cambio
    ''' holds.
    ''' </summary>
    Private Sub SetTableStyleHistSucursales_()
        Dim clmstyle As New DataGridTextBoxColumn
        Try
            Dim ts As DataGridTableStyle = dgHistSucursales.TableStyles(0)
            ts.MappingName = "SUCURSALES"

            clmstyle = New DataGridTextBoxColumn
            clmstyle.MappingName = "ID"
            clmstyle.HeaderText = "ID"
            clmstyle.Width = 0
            ts.GridColumnStyles.Add(clmstyle)

            clmstyle = New DataGridTextBoxColumn
            clmstyle.MappingName = "fecha_cambio"
            clmstyle.HeaderText = "Fecha"
            clmstyle.Alignment = HorizontalAlignment.Center
            clmstyle.Width = 100
            clmstyle.NullText = ""
            clmstyle.Format = "dd/MM/yyyy"
            ts.GridColumnStyles.Add(clmstyle)

            clmstyle = New DataGridTextBoxColumn
            clmstyle.MappingName = "CLAVE_SUCURSAL"
            clmstyle.HeaderText = "Clave"
            clmstyle.Alignment = HorizontalAlignment.Left
            clmstyle.Width = 80
            clmstyle.NullText = ""
            ts.GridColumnStyles.Add(clmstyle)

            clmstyle = New DataGridTextBoxColumn
            clmstyle.MappingName = "nombre_sucursal"
            clmstyle.HeaderText = "Sucursal"
            clmstyle.Alignment = HorizontalAlignment.Left
            clmstyle.Width = 550
            clmstyle.NullText = ""
            ts.GridColumnStyles.Add(clmstyle)

            clmstyle = New DataGridTextBoxColumn
            clmstyle.MappingName = "tipo_cambio"
            clmstyle.HeaderText = "Movimiento"
            clmstyle.Alignment = HorizontalAlignment.Left
            clmstyle.Width = 80
            clmstyle.NullText = ""
            ts.GridColumnStyles.Add(clmstyle)

            ts.ReadOnly = True
            ts.RowHeadersVisible = False
            ts.AllowSorting = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyleSucursales_ : " & ex.Message)
        End Try

    End Sub


    Private Function validaDatos() As Boolean
        Return True
    End Function


    ''' <summary>
    ''' SoloNumeros returns 0 for a key that must be rejected, and the key is then marked handled so
    ''' it never reaches the box.
    ''' </summary>
    Private Sub txtClaveSucursal_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtClaveSucursal.KeyPress
        Dim Keyascii As Short = CShort(Asc(e.KeyChar))
        Keyascii = SoloNumeros(Keyascii, CType(sender, TextBox).Text)
        If Keyascii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    ''' <summary>
    ''' Backspace (8) always passes, and digits and ASCII letters pass. A period passes only if the
    ''' text has none yet: "12" plus "." is accepted, while "1.2" plus "." returns 0. Any other
    ''' character returns 0.
    ''' </summary>
    Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short
        If Keyascii = 8 Then
            SoloNumeros = Keyascii
            Exit Function
        End If

        If InStr("1234567890QAZWSXEDCRFVTGBYHNUJMIKOLPqazwsxedcrfvtgbyhnujmikolp", Chr(Keyascii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = Keyascii
        End If

        Select Case Keyascii
            Case Asc(".")
                If InStr(texto, ".") = 0 Then SoloNumeros = Keyascii
        End Select
    End Function

    ''' <summary>
    ''' Clears the key and description but leaves the date picker at its last value, and marks the
    ''' panel as a new record.
    ''' </summary>
    Private Sub btnAgregar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregar.Click
        dgHistSucursales.Height = 176
        pnlNuevo.Visible = True
        pnlBotones2.BringToFront()
        dtpFecha.Focus()


        txtClaveSucursal.Text = ""
        lblDescripcion.Text = ""

        _nuevo = True
        _modo_Operacion = "NUEVO "

    End Sub

    Private Sub InsertHitoricoSucursal()

        Try
            Using cn As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            Dim cm As SqlCommand = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure

            cm.CommandText = "sp_CAP_InsertTrabajadorHistorialSucursal_" 'SP para insert 

            cm.Parameters.Add("@CLAVE_TRABAJADOR", mTRABAJADOR.Clave)
            cm.Parameters.Add("@fecha", dtpFecha.Value)
            cm.Parameters.Add("@CLAVE_SUCURSAL", txtClaveSucursal.Text)
            cm.Parameters.Add("@tipo", "")
            cm.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            cm.Parameters.Add("@CLAVE_EMPRESA", _FILTRO_EMPRESA.Trim)
            cm.Parameters.Add("@REMPLAZA", False)
            cm.Parameters.Add("@RCA", "")

            cm.ExecuteNonQuery()
            End Using

        Catch ex As Exception
            Throw New Exception("InsertHitoricoPuestos : " & ex.Message, ex)
        End Try

    End Sub


#Region "BITACORA"

    ''' <summary>
    ''' Cuts the text to its first 2000 characters with Mid, then records date, time, user,
    ''' executable path with the control name, and machine name. A failure here only shows a
    ''' message; the operation already done is not undone.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim bita As CLS_PARAMETROS = New CLS_PARAMETROS
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            With bita
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(Date.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = _descripcionBITA
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try

    End Sub

#End Region

End Class
End Namespace
