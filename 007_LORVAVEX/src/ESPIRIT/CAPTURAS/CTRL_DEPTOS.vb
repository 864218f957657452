' Shows and edits one worker's history of department changes for one company, inside a user
' control. On load it styles the grid, loads the department catalog for the current user and
' company, then binds the worker's history sorted by change date. Add and Edit open an input panel
' under a shortened grid. Save checks the date against existing movements, then inserts through a
' stored procedure or updates through the worker object. Edit, Delete and Save each build an audit
' text in _descripcionBITA and pass it to CreaBitacora, and FiltroEmpresa must be set before Load
' because every load trims it.
Namespace ESPIRIT.CAPTURAS
Public Class CTRL_DEPTOS
    Inherits System.Windows.Forms.UserControl

#Region " Código generado por el Diseñador de Windows Forms "
    ''' <summary>
    ''' Worker whose history is shown; it supplies Clave, the history table, and the update and
    ''' delete calls.
    ''' </summary>
    Dim mTRABAJADOR As CLS_TRABAJADOR

    ''' <summary>
    ''' The worker is stored after InitializeComponent so the designer-built controls already exist;
    ''' no data is read here, loading happens in the Load handler.
    ''' </summary>
    Public Sub New(ByVal Trabajador As CLS_TRABAJADOR)
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()
        mTRABAJADOR = Trabajador
    End Sub
#End Region
    ''' <summary>
    ''' Bound to the grid and replaced by every LoadHistorialDeptosTrabajador call; an edit save
    ''' patches its rows in place by ID instead of reloading.
    ''' </summary>
    Private dtHISTORIAL As DataTable
    ''' <summary>
    ''' Department catalog filled once on Load and read by both the F4 help and the LostFocus key
    ''' lookup.
    ''' </summary>
    Private dtDEPTOS As DataTable
    Dim m_enable As Boolean
    ''' <summary>
    ''' Toggles Edit, Delete, Save and Cancel together; btnAgregar is not touched, so Add stays
    ''' available when this is False.
    ''' </summary>
    Public Property EnableControles() As Boolean
        Get
            Return m_enable
        End Get
        Set(ByVal Value As Boolean)
            m_enable = Value
            Me.btnEditar.Enabled = Value
            Me.btnBorrar.Enabled = Value
            Me.btnGrabar.Enabled = Value
            Me.btnCancelar.Enabled = Value
        End Set
    End Property
    ''' <summary>
    ''' Set to False while the help dialog is open so the LostFocus raised by the dialog taking
    ''' focus does not validate and clear the half-entered key.
    ''' </summary>
    Dim lContinua As Boolean = True
    ''' <summary>
    ''' True after Add, False after Edit or a successful insert; Save uses it to choose between
    ''' insert and update.
    ''' </summary>
    Dim _nuevo As Boolean
    Dim _FILTRO_EMPRESA As String
    Dim _descripcionBITA As String
    ''' <summary>
    ''' Holds "NUEVO ", "EDITAR " or "BORRAR " with the trailing space; Save compares against
    ''' "EDITAR " exactly, so the space must be kept.
    ''' </summary>
    Dim _modo_Operacion As String

    Public Property FiltroEmpresa() As String
        Get
            Return Me._FILTRO_EMPRESA
        End Get
        Set(ByVal Value As String)
            _FILTRO_EMPRESA = Value
        End Set
    End Property

    ''' <summary>
    ''' Order matters: the table style with MappingName "Deptos" is prepared before the history
    ''' table named "Deptos" is bound, and the catalog is ready before any key can be typed.
    ''' </summary>
    Private Sub CTRL_DEPTOS_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetTableStyleHistDeptos_()
        SetCatalgosGenerales()
        LoadHistorialDeptosTrabajador()

        Me.pnlBotones1.BringToFront()
        Me.pnlBotones2.SendToBack()
    End Sub

    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        Dim dt As DataTable
        Try
            ' DataSource is a DataTable once the history has loaded; if it is Nothing or empty,
            ' the field copy and audit are skipped but the panel still opens.
            dt = DirectCast(Me.dgHistDeptos.DataSource, DataTable)
            _modo_Operacion = "EDITAR "
            _nuevo = False
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ' The CurrencyManager gives the row under the grid cursor in the sorted view,
                ' which can differ from dt.Rows at the same index.
                Dim cr As CurrencyManager = CType(dgHistDeptos.BindingContext(dgHistDeptos.DataSource, dgHistDeptos.DataMember), CurrencyManager)
                Dim row As DataRow = CType(cr.Current, DataRowView).Row
                ' The key textbox's Tag carries the row ID that Save reads back as nID, and the
                ' date picker's Tag keeps the original date so Save can tell whether it changed.
                Me.txtClaveDepto.Tag = row.Item("ID")
                Me.dtpFecha.Tag = row.Item("Fecha_Cambio")
                Me.dtpFecha.Value = CDate(row.Item("Fecha_Cambio"))
                Me.txtClaveDepto.Text = CStr(row.Item("Clave_Depto"))
                Me.lblDescripcion.Text = CStr(row.Item("Nombre_Depto"))
                Me.txtClaveDepto.Text = Me.txtClaveDepto.Text.Trim
                Me.lblDescripcion.Text = Me.lblDescripcion.Text.Trim

                ' The audit entry is written on entering edit mode, before anything is saved.
                _descripcionBITA = "HISTORIAL DEPARTAMENTOS, " & "Operacion: " & _modo_Operacion
                _descripcionBITA = _descripcionBITA & ", " & "ID: " & Me.txtClaveDepto.Tag
                _descripcionBITA = _descripcionBITA & ", " & "Trabajador: " & Me.mTRABAJADOR.Clave.Trim & ", " & "Empresa : " & _FILTRO_EMPRESA.Trim
                _descripcionBITA = _descripcionBITA & ", " & "Departamento : " & Me.txtClaveDepto.Text.Trim & ", " & "Fecha: " & Me.dtpFecha.Value.ToShortDateString
                Call CreaBitacora()
            End If

            ' The grid shrinks from 232 to 176 to make room for pnlNuevo; Save and Cancel restore
            ' 232.
            Me.dgHistDeptos.Height = 176
            Me.pnlNuevo.Visible = True
            Me.pnlBotones2.BringToFront()
            Me.txtClaveDepto.Focus()
        Catch ex As Exception
            MessageBox.Show("btnEditar_Click : " & ex.Message)

        End Try
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Dim dt As DataTable
        Dim dr As DataRow
        Dim cr As CurrencyManager
        Dim nRowIndex As Integer
        Dim nID As Double
        Dim sClaveDepto As String

        ' CurrentRowIndex is the position in the view sorted by fecha_cambio, so index 0 is the
        ' earliest movement, which cannot be deleted; for example, with three movements only the
        ' second and third can be removed.
        nRowIndex = dgHistDeptos.CurrentRowIndex
        If nRowIndex = 0 Then
            MessageBox.Show("No se puede eliminar este registro.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If


        Try
            dt = DirectCast(dgHistDeptos.DataSource, DataTable)
            _modo_Operacion = "BORRAR "
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                If MessageBox.Show("¿Desea borrar el registro?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    cr = CType(dgHistDeptos.BindingContext(dgHistDeptos.DataSource, dgHistDeptos.DataMember), CurrencyManager)
                    dr = CType(cr.Current, DataRowView).Row
                    ' Values are read before dt.Rows.Remove because the row is detached afterwards
                    ' and can no longer be read.
                    nID = CDbl(dr.Item("ID"))
                    Dim dtFecha As Date = CDate(dr.Item("Fecha_Cambio"))
                    Dim sTipo As Object = dr.Item("tipo_cambio")
                    sClaveDepto = CStr(dr.Item("Clave_Depto"))
                    ' A null tipo_cambio gives nCambio 1 and sTipo " ", so CStr never sees DBNull
                    ' and InStr finds no "R"; a value of "R" gives InStr 1, which is True, and the
                    ' delete is refused.
                    Dim nCambio As Integer = IIf(IsDBNull(dr.Item("tipo_cambio")), 1, 2)
                    If nCambio = 1 Then
                        sTipo = " "
                    End If
                    If InStr(CStr(sTipo), "R") Then
                        MessageBox.Show("Registro ligado a un Reingreso, Este Registro debe ser Eliminado desde el Reingreso ", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If

                    ' The database delete runs first; if it throws, the Catch shows the message,
                    ' and the local row and the audit are both skipped.
                    mTRABAJADOR.DeleteMovimientoHistorialDepto(nID, dtFecha)
                    dt.Rows.Remove(dr)
                    dgHistDeptos.Focus()
                    _descripcionBITA = "HISTORIAL DEPARTAMENTOS, " & "Operacion: " & _modo_Operacion
                    _descripcionBITA = _descripcionBITA & ", " & "ID: " & nID.ToString.Trim
                    _descripcionBITA = _descripcionBITA & ", " & "Trabajador: " & Me.mTRABAJADOR.Clave.Trim & ", " & "Empresa : " & _FILTRO_EMPRESA.Trim
                    _descripcionBITA = _descripcionBITA & ", " & "Departamento : " & sClaveDepto.Trim & ", " & "Fecha: " & dtFecha.ToShortDateString
                    Call CreaBitacora()
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)

        End Try
    End Sub

    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click

        Try
            If validaDatos() Then
                Dim nID As Integer
                'validar que el movimiento  no se traslape con alguno de los existentes
                Dim dtvalida As DataTable
                Dim drarray As DataRow()
                ' Asks the worker data which movements clash with the chosen date for type "D";
                ' the first row with a non-empty APLICA decides, and "NO" blocks the save.
                dtvalida = CLS_TRABAJADOR.ValidaFechaHistorialDPS(mTRABAJADOR.Clave.Trim, FiltroEmpresa.Trim, dtpFecha.Value, "D")
                drarray = dtvalida.Select("APLICA <> ''")
                Dim sAplica As String = drarray(0)("APLICA")
                ' Editing a row without changing its date would match the row itself, so that case
                ' is forced to "SI"; moving it onto another movement's date can still return "NO".
                If _modo_Operacion = "EDITAR " Then
                    If dtpFecha.Value = dtpFecha.Tag Then
                        sAplica = "SI"
                    End If
                End If
                'si el movimiento no cumple con la validacion lo regreso y no lo guardo
                If sAplica.Trim = "NO" Then
                    MessageBox.Show("Ya existe movimiento con la fecha seleccionada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                    ' Leaving here keeps the panel open with the entered values so the user can
                    ' pick another date.
                    Exit Sub
                End If
                'fin de validacion
                If _nuevo Then
                    nID = 0
                    Call InsertHitoricoDeptos()
                    MessageBox.Show("Registro Agregado Exitosamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    _nuevo = False
                    ' The history is reloaded after an insert so the new row arrives with its
                    ' database ID and takes its place in the date order.
                    LoadHistorialDeptosTrabajador()
                Else
                    Dim dr As DataRow
                    Dim rows() As DataRow
                    ' The Tag holds the row ID stored by btnEditar_Click, not the department key
                    ' shown in the textbox.
                    nID = CInt(txtClaveDepto.Tag)
                    mTRABAJADOR.UpdateMovimientoHistorialDepto(nID, dtpFecha.Value, txtClaveDepto.Text, FiltroEmpresa.Trim)
                    MessageBox.Show("Movimiento actualizado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    ' Only the cached row is changed; the default view re-sorts it by fecha_cambio
                    ' without a round trip to the database.
                    rows = dtHISTORIAL.Select("ID=" + nID.ToString)
                    If rows.Length > 0 Then
                        dr = rows(0)
                        dr.Item("CLAVE_TRABAJADOR") = Me.mTRABAJADOR.Clave.Trim
                        dr.Item("fecha_cambio") = Me.dtpFecha.Value
                        dr.Item("Clave_Depto") = Me.txtClaveDepto.Text.Trim
                        dr.Item("Nombre_Depto") = Me.lblDescripcion.Text.Trim
                    End If

                End If

                _descripcionBITA = "HISTORIAL DEPARTAMENTOS, " & "Operacion GRABA: " & _modo_Operacion
                _descripcionBITA = _descripcionBITA & ", " & "ID: " & nID.ToString
                _descripcionBITA = _descripcionBITA & ", " & "Trabajador: " & Me.mTRABAJADOR.Clave.Trim & ", " & "Empresa : " & _FILTRO_EMPRESA.Trim
                _descripcionBITA = _descripcionBITA & ", " & "Departamento : " & Me.txtClaveDepto.Text.Trim & ", " & "Fecha: " & Me.dtpFecha.Value.ToShortDateString
                Call CreaBitacora()
            End If
            ' Reached after a completed save, closing the panel and restoring the full grid
            ' height.
            Me.pnlNuevo.Visible = False
            Me.pnlBotones2.SendToBack()
            Me.dgHistDeptos.Height = 232
            Me.dgHistDeptos.Focus()
        Catch ex As Exception
            MessageBox.Show("btnGrabar_Click : " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Only the panel is closed; _nuevo and _modo_Operacion keep their values until the next Add or
    ''' Edit resets them.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.pnlNuevo.Visible = False
        Me.pnlBotones2.SendToBack()
        Me.dgHistDeptos.Height = 232
        Me.dgHistDeptos.Focus()

    End Sub

    ''' <summary>
    ''' F4 and double-click both open the catalog help, with the LostFocus check suspended around it
    ''' through lContinua.
    ''' </summary>
    Private Sub txtClaveDepto_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveDepto.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaDeptos()
            lContinua = True
        End If
    End Sub

    Private Sub txtClaveDepto_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveDepto.DoubleClick
        lContinua = False
        ayudaDeptos()
        lContinua = True
    End Sub

    Private Sub txtClaveDepto_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveDepto.LostFocus
        Dim dr() As DataRow
        Try
            If lContinua Then
                If txtClaveDepto.Text.Trim <> String.Empty Then
                    ' Single quotes are doubled so a typed key cannot break the Select filter
                    ' literal; a match rewrites the textbox with the catalog's trimmed key.
                    dr = dtDEPTOS.Select("Clave_Depto='" & txtClaveDepto.Text.Trim.Replace("'", "''") & "'")
                    If dr.Length > 0 Then
                        txtClaveDepto.Text = Trim(CStr(dr(0)("Clave_Depto")))
                        lblDescripcion.Text = Trim(CStr(dr(0)("Nombre_Depto")))
                    Else
                        ' An unknown key clears both fields and returns focus, so Save never sees
                        ' a key missing from the catalog unless the field is left blank.
                        MessageBox.Show("Clave del puesto no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        txtClaveDepto.Text = ""
                        lblDescripcion.Text = ""
                        txtClaveDepto.Focus()
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("txtClaveDepto_LostFocus : " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Forces the current cell to column 0 and selects the whole row, so a click on any column
    ''' highlights the full movement.
    ''' </summary>
    Private Sub dgHistDeptos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgHistDeptos.CurrentCellChanged
        Dim myDataGrid As DataGrid = DirectCast(sender, DataGrid)
        Dim currentCell As DataGridCell

        currentCell = New DataGridCell()
        currentCell.RowNumber = myDataGrid.CurrentRowIndex
        currentCell.ColumnNumber = 0

        myDataGrid.CurrentCell = currentCell
        myDataGrid.Select(currentCell.RowNumber)

    End Sub

    ''' <summary>
    ''' Empties the bound table but keeps it bound to the grid; ShowDatos fills it again from the
    ''' worker data.
    ''' </summary>
    Public Sub ClearDatos()
        If Not dtHISTORIAL Is Nothing Then dtHISTORIAL.Clear()
    End Sub

    Public Sub ShowDatos()
        Call LoadHistorialDeptosTrabajador()
    End Sub

    Private Sub LoadHistorialDeptosTrabajador()
        Try
            ' TableName must stay "Deptos" to match the grid's table style, and AllowNew False
            ' hides the grid's empty add row.
            dtHISTORIAL = mTRABAJADOR.GetHistorialDepartamentosEmpByEmpresa(FiltroEmpresa.Trim)
            dtHISTORIAL.TableName = "Deptos"
            dtHISTORIAL.DefaultView.Sort = "fecha_cambio"
            dtHISTORIAL.DefaultView.AllowNew = False

            Me.dgHistDeptos.DataSource = dtHISTORIAL
            If dtHISTORIAL.Rows.Count > 0 Then
                Me.dgHistDeptos.SendToRow(0)
                Me.dgHistDeptos.Select(0)
            End If

        Catch ex As Exception
            MessageBox.Show("LoadHistorialDeptosTrabajador : " & ex.Message)

        End Try
    End Sub

    Private Sub ayudaDeptos()
        Dim drE As DataRow
        Try
            ' Opens the catalog help over dtDEPTOS with Nombre_Depto and Clave_Depto as its
            ' columns; a Nothing result, as on cancel, leaves the fields unchanged.
            drE = PROCNASA.Funciones.ayudaF4x_(dtDEPTOS, "", "Catálogo de Departamentos", "Nombre_Depto", "Departamento", "Clave_Depto", "Clave", "", "", "", "")
            If Not drE Is Nothing Then
                txtClaveDepto.Text = CStr(drE("Clave_Depto"))
                lblDescripcion.Text = CStr(drE.Item("Nombre_Depto"))
            End If

        Catch ex As Exception
            MessageBox.Show("ayudaDeptos : " & ex.Message)

        End Try

    End Sub

    Private Sub SetCatalgosGenerales()
        ' The catalog is filtered by the logged-in user and the company, so FiltroEmpresa must
        ' already be set here.
        dtDEPTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login.Trim, _FILTRO_EMPRESA.Trim)

    End Sub

    Private Sub SetTableStyleHistDeptos_()
        Dim tsc As New DataGridTextBoxColumn
        Try
            ' Reuses the first table style from the designer; the ID column has width 0 so it
            ' stays hidden while remaining available to the edit and delete handlers.
            Dim tsHistDeptos As DataGridTableStyle = dgHistDeptos.TableStyles(0)
            tsHistDeptos.MappingName = "Deptos"

            tsc = New DataGridTextBoxColumn
            tsc.MappingName = "ID"
            tsc.HeaderText = "ID"
            tsc.Width = 0
            tsHistDeptos.GridColumnStyles.Add(tsc)

            tsc = New DataGridTextBoxColumn
            tsc.MappingName = "Fecha_Cambio"
            tsc.HeaderText = "Fecha"
            tsc.Alignment = HorizontalAlignment.Center
            tsc.Width = 100
            tsc.NullText = ""
            tsc.Format = "dd/MM/yyyy"
            tsHistDeptos.GridColumnStyles.Add(tsc)

            tsc = New DataGridTextBoxColumn
            tsc.MappingName = "Clave_Depto"
            tsc.HeaderText = "Clave"
            tsc.Alignment = HorizontalAlignment.Left
            tsc.Width = 80
            tsc.NullText = ""
            tsHistDeptos.GridColumnStyles.Add(tsc)

            tsc = New DataGridTextBoxColumn
            tsc.MappingName = "Nombre_Depto"
            tsc.HeaderText = "Departamento"
            tsc.Alignment = HorizontalAlignment.Left
            tsc.Width = 550
            tsc.NullText = ""
            tsHistDeptos.GridColumnStyles.Add(tsc)

            tsc = New DataGridTextBoxColumn
            tsc.MappingName = "tipo_cambio"
            tsc.HeaderText = "Movimiento"
            tsc.Alignment = HorizontalAlignment.Left
            tsc.Width = 80
            tsc.NullText = ""
            tsHistDeptos.GridColumnStyles.Add(tsc)

            ' The grid is read-only, so every change goes through the panel and the stored
            ' procedure or worker calls.
            tsHistDeptos.ReadOnly = True
            tsHistDeptos.RowHeadersVisible = False
            tsHistDeptos.AllowSorting = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyleHistDeptos_ : " & ex.Message)

        End Try
    End Sub

    Private Function validaDatos() As Boolean
        Return True

    End Function

    ''' <summary>
    ''' Any key that SoloNumeros maps to 0 is swallowed before it reaches the textbox.
    ''' </summary>
    Private Sub txtClaveDepto_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtClaveDepto.KeyPress
        Dim k As Short
        k = Asc(e.KeyChar)
        k = Me.SoloNumeros(k, Me.txtClaveDepto.Text)
        If k = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    ''' <summary>
    ''' Returns the key code to accept it or 0 to reject it: backspace (8), digits and ASCII letters
    ''' pass, and a period (46) passes only when the text has none yet, so "12" then "." gives 46
    ''' but "1.2" then "." gives 0.
    ''' </summary>
    Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short
        If Keyascii = 8 Then
            SoloNumeros = Keyascii
        Else
            If InStr("1234567890QAZWSXEDCRFVTGBYHNUJMIKOLPqazwsxedcrfvtgbyhnujmikolp", Chr(Keyascii)) = 0 Then
                SoloNumeros = 0
            Else
                SoloNumeros = Keyascii
            End If
            Select Case Keyascii
                Case 46
                    If InStr(texto, ".") = 0 Then
                        SoloNumeros = Keyascii
                    End If
            End Select
        End If
    End Function

    ''' <summary>
    ''' The date picker keeps its last value while the key and description are cleared; _nuevo True
    ''' routes the next Save to the insert path.
    ''' </summary>
    Private Sub btnAgregar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregar.Click
        Me.dgHistDeptos.Height = 176
        Me.pnlNuevo.Visible = True
        Me.pnlBotones2.BringToFront()
        dtpFecha.Focus()
        txtClaveDepto.Text = ""
        lblDescripcion.Text = ""
        _nuevo = True
        _modo_Operacion = "NUEVO "

    End Sub
    ''' <summary>
    ''' Opens its own connection, which Using closes even on error; failures are rethrown with the
    ''' inner exception, so btnGrabar_Click skips its success message and reload and shows the error
    ''' instead.
    ''' </summary>
    Private Sub InsertHitoricoDeptos()
        Try
            Using connB As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                connB.Open()
                Dim cmd As New SqlClient.SqlCommand
                cmd.Connection = connB
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CAP_InsertTrabajadorHistorialDepartamento_"
                cmd.Parameters.Add("@CLAVE_TRABAJADOR", mTRABAJADOR.Clave)
                cmd.Parameters.Add("@fecha", dtpFecha.Value)
                cmd.Parameters.Add("@CLAVE_DEPTO", txtClaveDepto.Text)
                cmd.Parameters.Add("@tipo", "")
                cmd.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
                cmd.Parameters.Add("@CLAVE_EMPRESA", _FILTRO_EMPRESA.Trim)
                cmd.Parameters.Add("@REMPLAZA", False)
                cmd.Parameters.Add("@RCA", "")

                cmd.ExecuteNonQuery()
            End Using

        Catch ex As Exception
            Throw New Exception("InsertHitoricoPuestos : " & ex.Message, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Truncates the audit text to its first 2000 characters and stamps it with the date, time,
    ''' user login, executable path with this control's name, and machine name; a failure here is
    ''' only shown, so the caller's operation still stands.
    ''' </summary>
    Private Sub CreaBitacora()
        Dim cBitacora As CLS_PARAMETROS
        Try
            cBitacora = New CLS_PARAMETROS
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            With cBitacora
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(Date.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath & "   " & "forma : " & Me.Name
                .Bita_Descripcion = _descripcionBITA
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)

        End Try

    End Sub

End Class
End Namespace
