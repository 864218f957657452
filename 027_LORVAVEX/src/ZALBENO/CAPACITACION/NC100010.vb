' A Windows Forms screen that maintains a per-company catalog of knowledge entries. On load it
' fills a company combo from the user's profile and shows that company's entries in a read-only
' grid; adding, editing and deleting go through a capture panel or a confirmation, then reload the
' grid through filtraporempresa. cveempresa, refreshed on every reload, is the company key used by
' saving, deleting and the audit text, and dtCONOCIMIENTOS is the in-memory copy used for
' duplicate-key checks. Each audit record is written by CreaBitacora from _descripcionBITA, which
' callers assign just before calling it.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data

Namespace ZALBENO.CAPACITACION
Partial Public Class NC100010
    Inherits System.Windows.Forms.Form
#Region " DECLARACION DE VARIABLES "
    ''' <summary>
    ''' clave_empresa and origen_operacion are read only in SetCatalogosGenerales during Load, so
    ''' they must be set before the form is shown.
    ''' </summary>
    Private _clave_empresa As String
    Private _origen_operacion As String

    Public Property clave_empresa() As String
        Get
            Return _clave_empresa
        End Get

        Set(ByVal Value As String)
            _clave_empresa = Value
        End Set

    End Property

    Public Property origen_operacion() As String
        Get
            Return _origen_operacion
        End Get

        Set(ByVal Value As String)
            _origen_operacion = Value
        End Set

    End Property

    Dim dtCONOCIMIENTOS As DataTable
    Dim dtEMPRESA As New DataTable
    Dim cveempresa As String
    ''' <summary>
    ''' Stays False until Load finishes, so SelectedIndexChanged events raised while the combo is
    ''' being bound and positioned do not reload the grid; SetCatalogosGenerales calls
    ''' filtraporempresa once itself.
    ''' </summary>
    Dim lcontinua As Boolean = False
    ''' <summary>
    ''' "A" for a new entry, "E" for an edit; ValidaCampos and the audit text depend on it, and it
    ''' stays Nothing until Nuevo or Editar is pressed.
    ''' </summary>
    Private _operacion As String
    Private _descripcionBITA As String
#End Region
    Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    ''' <summary>
    ''' The column styles are added before any data is bound, and lcontinua is set last so combo
    ''' events only reload the grid after the form is ready.
    ''' </summary>
    Private Sub NC100010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        dtCONOCIMIENTOS = New DataTable
        dgDatos.Height = 240
        pnlCaptura.Visible = False
        SetTableStyle_()

        SetCatalogosGenerales()
        lcontinua = True
    End Sub
    Private Sub SetCatalogosGenerales()
        ' If the profile yields no companies, the combo stays empty, cveempresa stays unset and
        ' the grid is never bound.
        dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim())
        If Not dtEMPRESA Is Nothing Then
            If dtEMPRESA.Rows.Count > 0 Then

                cmbEmpresa.DataSource = dtEMPRESA
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                cmbEmpresa.SelectedIndex = 0

                If _origen_operacion = "C" Then
                    cmbEmpresa.SelectedValue = _clave_empresa.Trim()
                    cmbEmpresa.Enabled = False
                End If

                filtraporempresa()

            End If
        End If

    End Sub

    Private Sub filtraporempresa()

        ' Reading the key here on every reload keeps saves and deletes aimed at the company the
        ' grid currently shows.
        cveempresa = CStr(cmbEmpresa.SelectedValue)
        dtCONOCIMIENTOS = CLS_CAPACITACION.GetCatalogoConocimientosByEmpresa(cveempresa.Trim())

        ' With no rows there is nothing to edit or delete, so both buttons are disabled;
        ' dtCONOCIMIENTOS still holds the empty table, so duplicate checks find no match.
        If dtCONOCIMIENTOS.Rows.Count > 0 Then
            dgDatos.DataSource = dtCONOCIMIENTOS
            btnBorrar.Enabled = True
            btnEditar.Enabled = True
            dgDatos.Select(0)
        Else
            btnBorrar.Enabled = False
            btnEditar.Enabled = False
            dgDatos.DataSource = Nothing
        End If

    End Sub


    Private Sub NC100010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control as Tab would.
            Me.ProcessTabKey(True)
        End If
    End Sub
    ''' <summary>
    ''' Forces the current cell back to column 0 and highlights the whole row, so the grid acts as a
    ''' row selector for Editar and Borrar.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim LCelda As DataGridCell
        LCelda.RowNumber = dgDatos.CurrentRowIndex
        LCelda.ColumnNumber = 0
        dgDatos.CurrentCell = LCelda
        dgDatos.Select(LCelda.RowNumber)
    End Sub
    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        _operacion = "A"
        ' The key is editable only for new entries; Editar disables it.
        txtClave.Enabled = True
        dgDatos.Height = 240
        pnlCaptura.Visible = True
        pnlCaptura.BringToFront()
        txtClave.Focus()
    End Sub
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Dim Id As Integer
        Dim Clave As String
        Dim descripcion As String
        Try
            Dim DR As DialogResult
            DR = MessageBox.Show("¿Desea borrar el registro seleccionado?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If DR = DialogResult.Yes Then

                ' Columns 0, 1 and 2 follow the order of the styles in SetTableStyle_ (ID, key,
                ' description), so reordering those styles changes what is read here.
                Id = CInt(Me.dgDatos.Item(Me.dgDatos.CurrentRowIndex, 0))
                Clave = CStr(Me.dgDatos.Item(Me.dgDatos.CurrentRowIndex, 1))
                descripcion = CStr(Me.dgDatos.Item(Me.dgDatos.CurrentRowIndex, 2))

                ' A True result means the entry is linked to courses and is kept; the check uses
                ' company and key, while the delete itself uses the hidden ID.
                If CLS_CAPACITACION.DeleteValidaConocimiento(cveempresa.Trim, Clave.Trim) Then
                    MessageBox.Show("El conocimiento seleccionado tiene relacion con cursos ... NO SE BORRA", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else

                    _descripcionBITA = "CATALOGO DE CONOCIMIENTOS, Operacion: BORRAR"
                    _descripcionBITA += ", Empresa: " & cveempresa.Trim
                    _descripcionBITA += ", Clave: " & Clave.Trim
                    _descripcionBITA += ", Descripcion: " & descripcion.Trim
                    ' The audit record is written before the delete runs.
                    CreaBitacora()

                    CLS_CAPACITACION.DeleteCatalogoConocimientos(Id)
                    ' Reloads the list for the company currently selected in the combo.
                    filtraporempresa()
                End If


            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Dispose closes the form.
        Dispose(True)
    End Sub
    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click
        If ValidaCampos() Then

            ' For example, a new entry with key K1 and description Excel in company 01 gives
            ' "CATALOGO DE CONOCIMIENTOS, Operacion: GRABAR, Operacion: ALTA, Empresa: 01, Clave:
            ' K1, Descripcion: Excel".
            _descripcionBITA = "CATALOGO DE CONOCIMIENTOS, Operacion: GRABAR, Operacion: " & IIf(_operacion.Trim = "A", "ALTA", "EDITAR")
            _descripcionBITA += ", Empresa: " & cveempresa.Trim
            _descripcionBITA += ", Clave: " & txtClave.Text.Trim
            _descripcionBITA += ", Descripcion: " & txtDescripcion.Text.Trim
            CreaBitacora()

            ' The same call serves both new entries and edits; it receives key, description and
            ' company but no ID.
            CLS_CAPACITACION.ActualizaCatalogoConocimientos(txtClave.Text.Trim, txtDescripcion.Text.Trim, cveempresa.Trim)
            filtraporempresa()
            pnlCaptura.SendToBack()
            pnlCaptura.Visible = False
            dgDatos.Height = 240
            dgDatos.Focus()
            ' Clearing the boxes lets the next Nuevo start empty; Cancelar does the same.
            txtClave.Text = ""
            txtDescripcion.Text = ""
        End If
    End Sub
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        pnlCaptura.SendToBack()
        pnlCaptura.Visible = False
        dgDatos.Height = 240
        dgDatos.Focus()
        txtClave.Text = ""
        txtDescripcion.Text = ""
    End Sub

    Private Sub SetTableStyle_()
        Try
            With tsConocimientos
                Dim TextCol As DataGridTextBoxColumn

                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "ID"
                TextCol.HeaderText = "Id"
                TextCol.Alignment = HorizontalAlignment.Left
                ' A width of 0 hides the ID while keeping it as column 0, where Borrar reads it.
                TextCol.Width = 0
                TextCol.NullText = ""
                .GridColumnStyles.Add(TextCol)

                TextCol = New DataGridTextBoxColumn
                ' The MappingName must match the column name returned by the catalog lookup, or
                ' the column is not shown.
                TextCol.MappingName = "CLAVE_CONOCIMIENTO"
                TextCol.HeaderText = "CLAVE"
                TextCol.Alignment = HorizontalAlignment.Center
                TextCol.Width = 130
                TextCol.NullText = ""
                .GridColumnStyles.Add(TextCol)

                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "nombre_conocimiento"
                TextCol.HeaderText = "DESCRIPCION"
                TextCol.Alignment = HorizontalAlignment.Left
                TextCol.Width = 325
                TextCol.NullText = ""
                .GridColumnStyles.Add(TextCol)


                ' The grid is read-only, so every change goes through the capture panel.
                .ReadOnly = True
                .RowHeadersVisible = False

            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub
    Public Function ValidaCampos() As Boolean

        Dim dtExisteClave As DataRow()
        ' Doubling single quotes keeps the filter valid; a key O'NEIL becomes CLAVE_CONOCIMIENTO =
        ' 'O''NEIL'. The lookup runs before the empty-field checks.
        dtExisteClave = dtCONOCIMIENTOS.Select("CLAVE_CONOCIMIENTO = '" & txtClave.Text.Trim.Replace("'", "''") & "'")

        If txtClave.Text.Trim = String.Empty Then
            MessageBox.Show("Se necesita Capturar la Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtClave.Focus()
            Return False
        ElseIf txtDescripcion.Text.Trim = String.Empty Then
            MessageBox.Show("Se necesita Capturar la Descripción", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtDescripcion.Focus()
            Return False
        ElseIf dtExisteClave.Length > 0 And _operacion = "A" Then
            MessageBox.Show("La Clave ya existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtClave.Text = ""
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Ignores the events raised while the combo is bound during Load.
        If lcontinua = True Then
            filtraporempresa()
        End If
    End Sub

    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        _operacion = "E"
        ' Loads the selected row's key and description into the capture panel.
        txtClave.Text = CStr(Me.dgDatos.Item(Me.dgDatos.CurrentRowIndex, 1))
        txtDescripcion.Text = CStr(Me.dgDatos.Item(Me.dgDatos.CurrentRowIndex, 2))
        txtClave.Enabled = False

        ' _operacion was just set to "E", so this text always reads EDITAR; opening the edit panel
        ' logs an entry, and saving logs another.
        _descripcionBITA = "CATALOGO DE CONOCIMIENTOS, Operacion: " & IIf(_operacion.Trim = "A", "ALTA", "EDITAR")
        _descripcionBITA += ", Empresa: " & cveempresa.Trim
        _descripcionBITA += ", Clave: " & txtClave.Text.Trim
        _descripcionBITA += ", Descripcion: " & txtDescripcion.Text.Trim
        CreaBitacora()

        dgDatos.Height = 240
        pnlCaptura.Visible = True
        pnlCaptura.BringToFront()
        txtClave.Focus()
    End Sub
    Private Sub CreaBitacora()
        Try
            Dim Bitacora As New CLS_PARAMETROS

            ' Keeps only the first 2000 characters; shorter text passes unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            With Bitacora
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(Date.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Windows.Forms.Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = _descripcionBITA
                ' Environ reads the COMPUTERNAME environment variable.
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With
        Catch ex As Exception
            ' The error is caught here, so a failed audit write does not stop the save or delete
            ' that called it.
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
End Class
End Namespace
