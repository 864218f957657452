' Windows form that shows per-worker bimonthly IMSS figures for one company and employer
' registration, and lets the user apply them, print a report, export them to Excel or open one
' worker's detail. The caller fills the properties before showing it. On Load the form passes
' those values to a CLS_IMSS instance, runs its calculation, loads the movement rows into
' dtVARIABILIDAD and binds them to the grid. It then checks a lock flag and a later-salary flag
' that can disable or hide the apply button. The movements combo reloads the table for its index,
' the key box filters the loaded view by prefix, and each action first fills _descripcion and
' writes an audit entry through CreaBitacora.
Imports System.Data.SqlClient

Namespace ZALBENO.IMSS
Public Class NC420010
    ''' <summary>
    ''' The caller must set these through the properties before the form loads. CveEmpresa, regpat,
    ''' NomEmp, Bajas and AuseAPlica are later trimmed without a Nothing check, so leaving any of
    ''' them unset makes Load or the action handlers throw.
    ''' </summary>
    Private _fecha_inicio As Date
    Private _fecha_fin As Date
    Private _fecha_aplica As Date
    Private _bimestre As Integer
    Private _bajas As String
    Private _regpat As String
    Private _AuseAPlica As String
    Private _IncaAPlica As String
    Private _ejercicio As Integer
    Private _Aplica As String
    ''' <summary>
    ''' Lock value read from the bimonthly validation table in SetVariabilidad_. It starts as "NO",
    ''' and "SI" disables the apply button.
    ''' </summary>
    Private _AplicaCandado As String

    Private _CveEmpresa As String
    ''' <summary>
    ''' Scratch text for the audit log. Each action overwrites it completely and then calls
    ''' CreaBitacora, which cuts it to 4000 characters and stores it.
    ''' </summary>
    Private _descripcion As String
    Private _NomEmp As String
    Private _basedias As Integer
    ''' <summary>
    ''' Set only when the later-salary query returns a non-empty sueldopos value. Otherwise it stays
    ''' Nothing, and in VB Nothing = "SI" is False, so no warning appears.
    ''' </summary>
    Private _AplicaSueldoPos As String
    ''' <summary>
    ''' Copied into CLS_IMSS.BaseDias before the calculation runs, so a change made after Load has
    ''' no effect on the figures already shown.
    ''' </summary>
    Public Property BaseDias() As Integer
        Get
            Return _basedias
        End Get
        Set(ByVal Value As Integer)
            _basedias = Value
        End Set
    End Property
    Public Property NomEmp() As String
        Get
            Return _NomEmp
        End Get
        Set(ByVal Value As String)
            _NomEmp = Value
        End Set
    End Property
    Public Property CveEmpresa() As String
        Get
            Return _CveEmpresa
        End Get
        Set(ByVal Value As String)
            _CveEmpresa = Value
        End Set
    End Property
    Public Property FechaInicial() As Date
        Get
            Return _fecha_inicio
        End Get
        Set(ByVal Value As Date)
            _fecha_inicio = Value
        End Set
    End Property
    Public Property FechaFinal() As Date
        Get
            Return _fecha_fin
        End Get
        Set(ByVal Value As Date)
            _fecha_fin = Value
        End Set
    End Property
    ''' <summary>
    ''' Handed to CLS_IMSS and written into every audit description. This form does not use it in
    ''' any other way.
    ''' </summary>
    Public Property FechaAplicacion() As Date
        Get
            Return _fecha_aplica
        End Get
        Set(ByVal Value As Date)
            _fecha_aplica = Value
        End Set
    End Property
    Public Property Bimestre() As Integer
        Get
            Return _bimestre
        End Get
        Set(ByVal Value As Integer)
            _bimestre = Value
        End Set
    End Property
    Public Property Bajas() As String
        Get
            Return _bajas
        End Get
        Set(ByVal Value As String)
            _bajas = Value
        End Set
    End Property
    ''' <summary>
    ''' SetVariabilidad_ rewrites the backing field after copying the raw value into CLS_IMSS, so
    ''' reading this property after Load returns the rewritten text.
    ''' </summary>
    Public Property regpat() As String
        Get
            Return _regpat
        End Get
        Set(ByVal Value As String)
            _regpat = Value
        End Set
    End Property
    Public Property AuseAPlica() As String
        Get
            Return _AuseAPlica
        End Get
        Set(ByVal Value As String)
            _AuseAPlica = Value
        End Set
    End Property
    Public Property IncaAPlica() As String
        Get
            Return _IncaAPlica
        End Get
        Set(ByVal Value As String)
            _IncaAPlica = Value
        End Set
    End Property
    Public Property Ejercicio() As Integer
        Get
            Return _ejercicio
        End Get
        Set(ByVal Value As Integer)
            _ejercicio = Value
        End Set
    End Property
    ''' <summary>
    ''' Compared case-sensitively with "NO" on Load. Only that exact value disables the apply button
    ''' and shows the open-periods button.
    ''' </summary>
    Public Property Aplica() As String
        Get
            Return _Aplica
        End Get
        Set(ByVal Value As String)
            _Aplica = Value
        End Set
    End Property
    ''' <summary>
    ''' Created once in SetVariabilidad_ during Load and reused by apply, print and Excel export, so
    ''' those actions work on the same calculation the grid was built from.
    ''' </summary>
    Private mVARIABILIDAD As CLS_IMSS

    ''' <summary>
    ''' Current movement rows bound to dgDatos. FiltraMovimientos replaces the whole table on every
    ''' reload, and the key filter and F4 help work on whichever table is current.
    ''' </summary>
    Dim dtVARIABILIDAD As DataTable
    Dim dtValidacionVariable As DataTable
    Dim lContinua As Boolean = True

    ''' <summary>
    ''' Stays False until Load has set the combo's starting index. This keeps the
    ''' SelectedIndexChanged raised by that assignment from querying movements before the
    ''' calculation has run.
    ''' </summary>
    Dim lContinua2 As Boolean = False

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

#End Region

#Region "Eventos"
    ''' <summary>
    ''' Order matters here. Controls are reset and the combo is set to index 0 while lContinua2 is
    ''' still False, so no reload happens yet. Then the grid columns are styled and SetVariabilidad_
    ''' calculates, loads and validates.
    ''' </summary>
    Private Sub NC410010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblMensaje.Visible = False
        btnMostrarPeriodos.Visible = False
        btnAfectar.Enabled = True

        Label4.Text = _NomEmp.Trim()

        cmbMovimientos.SelectedIndex = 0

        ' The open-periods message and button are shown only in this case. SetVariabilidad_ may
        ' hide the button again if the bimester lock is found.
        If _Aplica = "NO" Then
            btnAfectar.Enabled = False
            lblMensaje.Text = "Existen periodos abiertos, la afectacion no procede"
            lblMensaje.Visible = True
            btnMostrarPeriodos.Visible = True
        End If

        lContinua2 = True
        SetTableStyle_()
        SetVariabilidad_()
    End Sub
    ''' <summary>
    ''' Status-bar hint for the F4 help that KeyDown and DoubleClick open.
    ''' </summary>
    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus
        sbpMensajes.Text = "<F4> Ayuda Trabajadores"
    End Sub
    Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaTrabajadores_()
            lContinua = True
        End If

    End Sub
    Private Sub txtClave_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.DoubleClick
        lContinua = False
        ayudaTrabajadores_()
        lContinua = True
    End Sub
    ''' <summary>
    ''' Filters the view of the rows already loaded and does not query the database. A later reload
    ''' creates a new table whose view starts with no filter.
    ''' </summary>
    Private Sub txtClave_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        Dim filtro As String
        Dim contador As Integer

        If txtClave.Text.Trim() = "" Then
            filtro = ""
        Else
            ' Prefix match on the key. Single quotes are doubled so the text stays inside the
            ' DataView string literal, and * % [ ] are wrapped in [] so they match literally.
            ' Typing A12 gives CLAVE_TRABAJADOR LIKE 'A12*'.
            filtro = "CLAVE_TRABAJADOR LIKE '" & EscapaLike_(txtClave.Text) & "*'"
        End If

        ' Nothing is filtered while dtVARIABILIDAD, which FiltraMovimientos creates on load, is
        ' not loaded.
        If dtVARIABILIDAD Is Nothing Then Exit Sub
        dtVARIABILIDAD.DefaultView.RowFilter = filtro
        contador = dtVARIABILIDAD.DefaultView.Count
        ' Moves the selection to the first remaining row so the detail button acts on a visible
        ' worker. With zero matches nothing is selected.
        If contador > 0 Then
            dgDatos.Select(0)
        Else

        End If

    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Dispose(True) closes the form and releases its controls.
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Opens the detail form for the grid's current row after logging the request. With an empty
    ''' table nothing happens. A DataSource that is not a DataTable makes CType or the Rows access
    ''' throw, and the catch reports it.
    ''' </summary>
    Private Sub btnDetalle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDetalle.Click
        Dim CveTrab, NomTrab As String
        Dim dtTemp As DataTable
        Dim _Total As Double
        Dim dr_ As DataRow
        Dim bms As BindingManagerBase
        Dim _NC420010Detalle As NC430010

        Try
            dtTemp = CType(dgDatos.DataSource, DataTable)
            If dtTemp.Rows.Count > 0 Then

                ' Grid positions 0 and 1 line up with the Clave and Nombre columns, which
                ' SetTableStyle_ adds first. Reordering those styles would send the wrong values
                ' to the detail form.
                CveTrab = dgDatos.Item(dgDatos.CurrentRowIndex, 0)
                NomTrab = dgDatos.Item(dgDatos.CurrentRowIndex, 1)

                _descripcion = "VARIABILIDAD Operacion : Detalle, Trabajador: " & CveTrab.Trim()
                _descripcion += ", Empresa: " & _CveEmpresa.Trim()
                _descripcion += ", Registro Patronal: " & _regpat.Trim()
                _descripcion += ", Ausentismos : " & _AuseAPlica.Trim()
                _descripcion += ", Ejercicio : " & _ejercicio.ToString().Trim()
                _descripcion += ", Bimestre : " & _bimestre.ToString().Trim()
                _descripcion += ", FInicio : " & _fecha_inicio.ToString().Trim()
                _descripcion += ", FFinal : " & _fecha_fin.ToString().Trim()
                _descripcion += ", FAplica : " & _fecha_aplica.ToString().Trim()
                _descripcion += ", Inclcuye Baja : " & _bajas.Trim()

                CreaBitacora()

                _NC420010Detalle = New NC430010

                With _NC420010Detalle
                    .ClaveTrabajador = CveTrab
                    .Bimestre = _bimestre
                    ' The detail form receives only the year of the start date, so a range that
                    ' crosses a year boundary is reported under the start year.
                    .Anio = _fecha_inicio.Year
                    .Nombre = NomTrab

                    .ShowDialog()
                End With

            End If
        Catch ex As Exception
            MessageBox.Show("btnDetalle_Click : " & ex.Message)
        Finally
            ' Runs whether or not ShowDialog succeeded. It disposes the detail form only if it was
            ' created, which does not happen when the table is empty.
            If Not _NC420010Detalle Is Nothing Then _NC420010Detalle.Dispose()
        End Try
    End Sub

    Private Sub btnAfectar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAfectar.Click
        Try

            AfectacionVariabilidad_()

        Catch ex As Exception
            MessageBox.Show("btnAfectar_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Forces the current cell back to column 0 and highlights the whole row, so clicking any cell
    ''' behaves as a row selection.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim _Cell As DataGridCell
        _Cell.RowNumber = dgDatos.CurrentRowIndex
        _Cell.ColumnNumber = 0
        dgDatos.CurrentCell = _Cell
        dgDatos.Select(_Cell.RowNumber)
    End Sub

#End Region

#Region "Procedimientos y Funciones"
    ''' <summary>
    ''' Appends one column style per field to the grid's first existing table style, and the add
    ''' order is the display order. If the grid has no table style, TableStyles(0) throws and only a
    ''' message is shown.
    ''' </summary>
    Private Sub SetTableStyle_()
        Dim _Style As DataGridTableStyle
        Dim _TextBoxColumn As New DataGridTextBoxColumn

        Try

            _Style = dgDatos.TableStyles(0)

            _TextBoxColumn = New DataGridTextBoxColumn
            With _TextBoxColumn
                .MappingName = "CLAVE_TRABAJADOR"
                .HeaderText = "Clave"
                .Alignment = HorizontalAlignment.Left
                .Width = 50
                .NullText = ""
            End With
            _Style.GridColumnStyles.Add(_TextBoxColumn)

            _TextBoxColumn = New DataGridTextBoxColumn
            With _TextBoxColumn
                .MappingName = "nombre_completo"
                .HeaderText = "Nombre"
                .Alignment = HorizontalAlignment.Left
                .NullText = ""
                .Width = 254
            End With
            _Style.GridColumnStyles.Add(_TextBoxColumn)

            _TextBoxColumn = New DataGridTextBoxColumn
            With _TextBoxColumn
                .MappingName = "sucursal"
                .HeaderText = "Sucursal"
                .Alignment = HorizontalAlignment.Left
                .NullText = ""
                .Width = 60
            End With
            _Style.GridColumnStyles.Add(_TextBoxColumn)

            _TextBoxColumn = New DataGridTextBoxColumn
            With _TextBoxColumn
                .MappingName = "dessucursal"
                .HeaderText = "Descripcion Sucursal"
                .Alignment = HorizontalAlignment.Left
                .NullText = ""
                .Width = 85
            End With
            _Style.GridColumnStyles.Add(_TextBoxColumn)

            _TextBoxColumn = New DataGridTextBoxColumn
            With _TextBoxColumn
                .MappingName = "numero_afiliacion"
                .HeaderText = "Reg.Imss"
                .Alignment = HorizontalAlignment.Left
                .NullText = ""
                .Width = 85
            End With
            _Style.GridColumnStyles.Add(_TextBoxColumn)

            _TextBoxColumn = New DataGridTextBoxColumn
            With _TextBoxColumn
                .MappingName = "fecha_ingreso"
                .HeaderText = "Ingreso"
                .Alignment = HorizontalAlignment.Center
                .Width = 70
                .NullText = ""
                .Format = "dd/MM/yyyy"
            End With
            _Style.GridColumnStyles.Add(_TextBoxColumn)

            _TextBoxColumn = New DataGridTextBoxColumn
            With _TextBoxColumn
                .MappingName = "tiponomina"
                .HeaderText = "Nomina"
                .Alignment = HorizontalAlignment.Left
                .NullText = ""
                .Width = 70
            End With
            _Style.GridColumnStyles.Add(_TextBoxColumn)

            _TextBoxColumn = New DataGridTextBoxColumn
            With _TextBoxColumn
                .MappingName = "tipo_factor"
                .HeaderText = "Tipo"
                .Alignment = HorizontalAlignment.Center
                .NullText = ""
                .Width = 55
            End With
            _Style.GridColumnStyles.Add(_TextBoxColumn)

            _TextBoxColumn = New DataGridTextBoxColumn
            With _TextBoxColumn
                .MappingName = "antiguedad"
                .HeaderText = "Ant"
                .Alignment = HorizontalAlignment.Right
                .Width = 40
                ' Numeric columns show "0" for nulls and use a fixed number of decimals. For
                ' example, a factor of 1.04521 displays as 1.0452 under "#0.0000", and a salary of
                ' 12345.6 displays as 12,345.60.
                .NullText = "0"
                .Format = "#0.00"
            End With
            _Style.GridColumnStyles.Add(_TextBoxColumn)

            _TextBoxColumn = New DataGridTextBoxColumn
            With _TextBoxColumn
                .MappingName = "nuevo_factor"
                .HeaderText = "Factor"
                .Alignment = HorizontalAlignment.Right
                .NullText = "0"
                .Width = 50
                .Format = "#0.0000"
            End With
            _Style.GridColumnStyles.Add(_TextBoxColumn)

            _TextBoxColumn = New DataGridTextBoxColumn
            With _TextBoxColumn
                .MappingName = "dias_bimestre"
                .HeaderText = "D.Bim."
                .Alignment = HorizontalAlignment.Right
                .NullText = "0"
                .Width = 40
                .Format = "#0.00"
            End With
            _Style.GridColumnStyles.Add(_TextBoxColumn)

            _TextBoxColumn = New DataGridTextBoxColumn
            With _TextBoxColumn
                .MappingName = "total_ausentismos"
                .HeaderText = "D.Aus."
                .Alignment = HorizontalAlignment.Right
                .NullText = "0"
                .Width = 40
                .Format = "#0.00"
            End With
            _Style.GridColumnStyles.Add(_TextBoxColumn)

            _TextBoxColumn = New DataGridTextBoxColumn
            With _TextBoxColumn
                .MappingName = "total_incapacidades"
                .HeaderText = "D.Inca."
                .Alignment = HorizontalAlignment.Right
                .NullText = "0"
                .Width = 40
                .Format = "#0.00"
            End With
            _Style.GridColumnStyles.Add(_TextBoxColumn)

            _TextBoxColumn = New DataGridTextBoxColumn
            With _TextBoxColumn
                .MappingName = "dias_aplicar"
                .HeaderText = "D.Apli."
                .Alignment = HorizontalAlignment.Right
                .NullText = "0"
                .Width = 40
                .Format = "#0.00"
            End With
            _Style.GridColumnStyles.Add(_TextBoxColumn)

            _TextBoxColumn = New DataGridTextBoxColumn
            With _TextBoxColumn
                .MappingName = "salario_diario"
                .HeaderText = "S. Diario"
                .Alignment = HorizontalAlignment.Right
                .NullText = "0"
                .Width = 70
                .Format = "##,##0.00"
            End With
            _Style.GridColumnStyles.Add(_TextBoxColumn)

            _TextBoxColumn = New DataGridTextBoxColumn
            With _TextBoxColumn
                .MappingName = "total_variabilidad"
                .HeaderText = "Tot. Var."
                .Alignment = HorizontalAlignment.Right
                .NullText = "0"
                .Width = 70
                .Format = "##,##0.00"
            End With
            _Style.GridColumnStyles.Add(_TextBoxColumn)

            _TextBoxColumn = New DataGridTextBoxColumn
            With _TextBoxColumn
                .MappingName = "total_prevision"
                .HeaderText = "Prev. Soc."
                .Alignment = HorizontalAlignment.Right
                .NullText = "0"
                .Width = 70
                .Format = "##,##0.00"
            End With
            _Style.GridColumnStyles.Add(_TextBoxColumn)

            _TextBoxColumn = New DataGridTextBoxColumn
            With _TextBoxColumn
                .MappingName = "nuevo_variable"
                .HeaderText = "Var. Dia."
                .Alignment = HorizontalAlignment.Right
                .NullText = "0"
                .Width = 70
                .Format = "##,##0.00"
            End With
            _Style.GridColumnStyles.Add(_TextBoxColumn)

            _TextBoxColumn = New DataGridTextBoxColumn
            With _TextBoxColumn
                .MappingName = "nuevo_integrado"
                .HeaderText = "SDI"
                .Alignment = HorizontalAlignment.Right
                .NullText = "0"
                .Width = 70
                .Format = "##,##0.00"
            End With
            _Style.GridColumnStyles.Add(_TextBoxColumn)

            _TextBoxColumn = New DataGridTextBoxColumn
            With _TextBoxColumn
                .MappingName = "nuevo_infonavit"
                .HeaderText = "SDInf."
                .Alignment = HorizontalAlignment.Right
                .NullText = "0"
                .Width = 66
                .Format = "##,##0.00"
            End With
            _Style.GridColumnStyles.Add(_TextBoxColumn)

            ' Read-only with no row headers, so the grid only displays data and the table cannot
            ' be edited through it.
            _Style.ReadOnly = True
            _Style.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the search helper over the rows currently loaded, listing name and key. Writing the
    ''' chosen key into txtClave raises TextChanged, which applies the prefix filter. For example,
    ''' choosing key 105 also keeps a worker keyed 1050 visible.
    ''' </summary>
    Private Sub ayudaTrabajadores_()
        Dim _Ayuda As DataRow = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtVARIABILIDAD, _
                                                                    "", _
                                                                    "Catalogo Trabajadores", _
                                                                    "nombre_completo", "Nombre", _
                                                                    "clave_trabajador", "Clave", _
                                                                    "", _
                                                                    "", _
                                                                    "", _
                                                                    "")
        If Not _Ayuda Is Nothing Then txtClave.Text = Trim(_Ayuda("CLAVE_TRABAJADOR"))
    End Sub
    ''' <summary>
    ''' Builds the calculation object from the form's properties, recalculates, loads movement index
    ''' 0 and then checks the lock and later-salary flags. Any exception stops the remaining steps
    ''' and is only reported, which leaves the grid possibly empty and the apply button enabled.
    ''' </summary>
    Private Sub SetVariabilidad_()
        Try
            Dim _dtBimestres As DataTable
            Dim _drBimestres() As DataRow

            Dim _dtBimestresSueldoPos As DataTable
            Dim _drBimestresSueldoPos() As DataRow

            mVARIABILIDAD = New CLS_IMSS
            With mVARIABILIDAD
                .CveEmpresa = _CveEmpresa.Trim()
                .regpat = _regpat
                .Bimestre = _bimestre
                .Ejercicio = _ejercicio
                .FechaInicial = _fecha_inicio
                .FechaFinal = _fecha_fin
                .FechaAplicacion = _fecha_aplica
                .Baja = _bajas
                .AuseAPlica = _AuseAPlica
                .IncaAPlica = _IncaAPlica
                .BaseDias = _basedias
            End With

            ' CLS_IMSS has already received the unmodified registration text. Only the queries
            ' below and the audit descriptions use this rewritten form, which removes every "AND"
            ' substring and renames "s.txt163" to "regpat".
            _regpat = _regpat.Replace("AND", "")
            _regpat = _regpat.Replace("s.txt163", "regpat")

            mVARIABILIDAD.CalculoVariablesImss()
            FiltraMovimientos(_ejercicio, _bimestre, _regpat.Trim(), _CveEmpresa.Trim(), 0)

            _AplicaCandado = "NO"
            _dtBimestres = CLS_IMSS.GetValidaCandadoBimestrales(_ejercicio, _bimestre, _regpat.Trim(), _CveEmpresa.Trim())
            ' Takes the first row with a non-empty candado. An empty result leaves the default
            ' "NO", so the apply button stays as Load left it.
            _drBimestres = _dtBimestres.Select("candado <> ''")
            If _drBimestres.Length > 0 Then
                _AplicaCandado = _drBimestres(0).Item("candado").Trim()
            End If

            ' The lock also hides the open-periods button, even when Load showed it because Aplica
            ' was "NO", so only the recalculation message remains.
            If _AplicaCandado = "SI" Then
                btnAfectar.Enabled = False
                btnMostrarPeriodos.Visible = False
                lblMensaje.Text = "Re-Calculo de bimestre, la afectacion no procede"
                lblMensaje.Visible = True
            End If


            'Validaciones de Sueldos Posteriores
            _dtBimestresSueldoPos = CLS_IMSS.GetValidaSueldoPosteriorBimestral(_ejercicio, _bimestre, _regpat.Trim(), _CveEmpresa.Trim())
            _drBimestresSueldoPos = _dtBimestresSueldoPos.Select("sueldopos <> ''")
            If _drBimestresSueldoPos.Length > 0 Then
                _AplicaSueldoPos = _drBimestresSueldoPos(0).Item("sueldopos").Trim()
            End If

            If _AplicaSueldoPos = "SI" Then

                MessageBox.Show("Existen Trabajadores con Modificacion de Sueldo Posterior a fecha de Aplicacion", "Seleccione una opción", MessageBoxButtons.OK, MessageBoxIcon.Error)

                ' lContinua2 is already True here, so setting index 2 raises SelectedIndexChanged.
                ' That hides the apply button and reloads the grid with movement 2 in place of the
                ' index 0 rows just loaded.
                cmbMovimientos.Visible = True
                cmbMovimientos.SelectedIndex = 2

            End If

        Catch ex As Exception
            MessageBox.Show("SetVariabilidad : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs only after the user answers Yes. The button is disabled before any work starts, so a
    ''' second click cannot start a second run while this one is running. If a later step throws,
    ''' the button stays disabled and only the message reports it.
    ''' </summary>
    Private Sub AfectacionVariabilidad_()
        Try
            Dim _regreso As DialogResult

            _regreso = MessageBox.Show("Desea realizar la afectación de Variabilidad del Bimestre " & _bimestre.ToString() & "?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If _regreso = System.Windows.Forms.DialogResult.Yes Then


                btnAfectar.Enabled = False

                _descripcion = "VARIABILIDAD Operacion : Afectar"
                _descripcion += ", Empresa: " & _CveEmpresa.Trim()
                _descripcion += ", Registro Patronal: " & _regpat.Trim()
                _descripcion += ", Ausentismos : " & _AuseAPlica.Trim()
                _descripcion += ", Ejercicio : " & _ejercicio.ToString().Trim()
                _descripcion += ", Bimestre : " & _bimestre.ToString().Trim()
                _descripcion += ", FInicio : " & _fecha_inicio.ToString().Trim()
                _descripcion += ", FFinal : " & _fecha_fin.ToString().Trim()
                _descripcion += ", FAplica : " & _fecha_aplica.ToString().Trim()
                _descripcion += ", Inclcuye Baja : " & _bajas.Trim()

                ' CreaBitacora handles its own errors, so a failed audit insert shows a message
                ' but does not stop the update that follows.
                CreaBitacora()


                mVARIABILIDAD.AfectaVariablesImss(_CveEmpresa.Trim())
                MessageBox.Show("Variabilidad efectuada con exito.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)


                MessageBox.Show("Se procede a generar el archivo de EXCEL")
                ' The export runs only after AfectaVariablesImss returns without an exception,
                ' which means the spreadsheet reflects the state after the update.
                GeneraExcel()
            End If
        Catch ex As Exception
            MessageBox.Show("AfectacionVariabilidad_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Logs the request and then rebuilds and exports the validation view. The export does not
    ''' depend on the apply step having run first.
    ''' </summary>
    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        _descripcion = "VARIABILIDAD Operacion : Generar EXCEL"
        _descripcion += ", Empresa: " & _CveEmpresa.Trim()
        _descripcion += ", Registro Patronal: " & _regpat.Trim()
        _descripcion += ", Ausentismos : " & _AuseAPlica.Trim()
        _descripcion += ", Ejercicio : " & _ejercicio.ToString().Trim()
        _descripcion += ", Bimestre : " & _bimestre.ToString().Trim()
        _descripcion += ", FInicio : " & _fecha_inicio.ToString().Trim()
        _descripcion += ", FFinal : " & _fecha_fin.ToString().Trim()
        _descripcion += ", FAplica : " & _fecha_aplica.ToString().Trim()
        _descripcion += ", Inclcuye Baja : " & _bajas.Trim()

        CreaBitacora()
        GeneraExcel()
    End Sub

    Private Sub btnImprimir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImprimir.Click
        _descripcion = "VARIABILIDAD Operacion : Reporte"
        _descripcion += ", Empresa: " & _CveEmpresa.Trim()
        _descripcion += ", Registro Patronal: " & _regpat.Trim()
        _descripcion += ", Ausentismos : " & _AuseAPlica.Trim()
        _descripcion += ", Ejercicio : " & _ejercicio.ToString().Trim()
        _descripcion += ", Bimestre : " & _bimestre.ToString().Trim()
        _descripcion += ", FInicio : " & _fecha_inicio.ToString().Trim()
        _descripcion += ", FFinal : " & _fecha_fin.ToString().Trim()
        _descripcion += ", FAplica : " & _fecha_aplica.ToString().Trim()
        _descripcion += ", Inclcuye Baja : " & _bajas.Trim()

        CreaBitacora()

        ' Uses the CLS_IMSS instance built on Load, so the report reflects the bimester, dates and
        ' flags that were current at that time.
        mVARIABILIDAD.ReporteVariablesAplicadas()
    End Sub

    ''' <summary>
    ''' Prepares the temporary table in three stages: step 1 first, step 2 once per concept, then
    ''' step 3. It then asks CLS_IMSS for the validation data using the concept lists built here,
    ''' binds the result to dgDatosDx and exports that grid to a spreadsheet that is then opened.
    ''' </summary>
    Private Sub GeneraExcel()
        CLS_IMSS.CreaTablaTemporal(1, "", "")

        Dim _dtConceptos As DataTable
        Dim _drConcepto As DataRow
        Dim _cve, _descConcepto, _ColumnsScript, _desc, _ColumnsPivot As String

        Dim _conn As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
        _conn.Open()
        Dim _sqlCmd As New SqlClient.SqlCommand
        _sqlCmd.Connection = _conn
        _sqlCmd.CommandType = CommandType.Text
        _sqlCmd.CommandText = "select cve93 from dbENC49 where cve93='DIAS'"
        ' A CommandTimeout of 0 lets the query run with no time limit.
        _sqlCmd.CommandTimeout = 0

        _desc = Trim(_sqlCmd.ExecuteScalar())
        _conn.Close()
        _sqlCmd.Dispose()
        _conn.Dispose()

        ' The query can only return 'DIAS' or no row. With no row ExecuteScalar gives Nothing and
        ' Trim turns it into "", so the fallback applies.
        If _desc.Trim() = "" Then
            _desc = "DVAC"
        End If

        _ColumnsScript = "("
        _ColumnsPivot = ""

        _dtConceptos = CLS_IMSS.GetConceptosVariables()
        ' Builds two lists from the concept keys. For keys P01 and P05 the loop produces
        ' "('P01','P05'," and "[P01],[P05],", and the lines after it drop the trailing comma.
        ' Descriptions lose their dots and have spaces turned into underscores, so "Prima Dom."
        ' becomes Prima_Dom.
        For Each _drConcepto In _dtConceptos.Rows
            _cve = _drConcepto("clave_concepto").Trim()
            _descConcepto = _drConcepto("descripcion").Trim()
            _descConcepto = _descConcepto.Replace(".", "")
            _descConcepto = _descConcepto.Replace(" ", "_")
            _ColumnsScript &= "'" & _cve & "',"
            _ColumnsPivot &= "[" & _cve & "],"
            CLS_IMSS.CreaTablaTemporal(2, _cve, _descConcepto)
        Next

        _ColumnsScript = Mid(_ColumnsScript, 1, Len(_ColumnsScript) - 1) + ")"
        _ColumnsPivot = Mid(_ColumnsPivot, 1, Len(_ColumnsPivot) - 1)

        CLS_IMSS.CreaTablaTemporal(3, "", "")

        dtValidacionVariable = mVARIABILIDAD.ValidacionVariable(_ColumnsScript, _ColumnsPivot, _CveEmpresa.Trim())

        dgDatosDx.DataSource = dtValidacionVariable
        ' Turning off automatic column width keeps each column at its own width, so a wide set of
        ' concept columns is not squeezed into the visible grid before export.
        GridView1.OptionsView.ColumnAutoWidth = False
        LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_Excel.ExportAndOpenExcelFile(dgDatosDx)
    End Sub

    ''' <summary>
    ''' Writes one audit row with the current _descripcion, date, 24-hour time, user login,
    ''' executable path with form name, and the machine name from the COMPUTERNAME variable. Errors
    ''' are shown and swallowed, so callers always carry on.
    ''' </summary>
    Private Sub CreaBitacora()

        Try
            Dim _CLS_PARAMETROS As New CLS_PARAMETROS

            ' Mid from position 1 for 4000 characters leaves shorter text unchanged and cuts
            ' longer text to its first 4000 characters.
            _descripcion = Mid(_descripcion, 1, 4000)


            With _CLS_PARAMETROS
                .Bita_Fecha = Now.Date()
                .Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim()
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = _descripcion
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With

            _CLS_PARAMETROS = Nothing

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the open-periods form modally for this company and disposes it once the dialog closes.
    ''' </summary>
    Private Sub btnMostrarPeriodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMostrarPeriodos.Click
        Dim _NC420011 As NC420011

        _NC420011 = New NC420011
        _NC420011.CveEmpresa = _CveEmpresa.Trim()
        _NC420011.ShowDialog()
        _NC420011.Dispose()
    End Sub

    ''' <summary>
    ''' Replaces dtVARIABILIDAD with a fresh query for the given movement index, which is 0 from
    ''' Load and the combo index otherwise. AllowNew False removes the grid's empty new-row line.
    ''' Clearing DataSource before assigning it forces the grid to rebind to the new table.
    ''' </summary>
    Private Sub FiltraMovimientos(ByVal ejercicio As Integer, ByVal bimestre As Integer, ByVal Registros As String, ByVal CveEmp As String, ByVal Mov As Integer)
        dtVARIABILIDAD = CLS_IMSS.GetMovimientoBimestre(ejercicio, bimestre, Registros.Trim(), CveEmp.Trim(), Mov)
        dtVARIABILIDAD.DefaultView.AllowNew = False

        dgDatos.DataSource = Nothing
        dgDatos.DataSource = dtVARIABILIDAD


        If dtVARIABILIDAD.DefaultView.Count > 0 Then
            dgDatos.Select(0)
        End If

        ' Counts the unfiltered view of the table just loaded, so this label does not change when
        ' txtClave later filters the grid.
        Label2.Text = "Empleados : " & dtVARIABILIDAD.DefaultView.Count
    End Sub


#End Region

    ''' <summary>
    ''' Index 2 hides the apply button and any other index shows it again. The reload runs only once
    ''' Load has set lContinua2.
    ''' </summary>
    Private Sub cmbMovimientos_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbMovimientos.SelectedIndexChanged

        btnAfectar.Visible = IIf(cmbMovimientos.SelectedIndex = 2, False, True)

        If lContinua2 Then
            FiltraMovimientos(_ejercicio, _bimestre, _regpat.Trim(), _CveEmpresa.Trim(), cmbMovimientos.SelectedIndex)
        End If

    End Sub

End Class
End Namespace
