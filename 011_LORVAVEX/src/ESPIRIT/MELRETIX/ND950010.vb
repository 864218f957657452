' Lets the user pick a company, a year and a set of employees, then produces an annual declaration
' either as a text file or as an on-screen report. On load it fills the company list for the
' current login. Each company change reloads that company's years, the state catalog, both
' employee grids and the fixed company and representative fields. FiltroEmpresa holds the chosen
' company key and feeds every later database call. Aceptar writes the included employee keys to a
' server work table, saves the header fields and hands off by year to Formulario2009,
' Formulario2010 or Formulario2011; lcontinua stays False during loading so combo events fired by
' setup do not reload data.
Imports System.Data.SqlClient
Namespace ESPIRIT.MELRETIX
Public Class ND950010
    Inherits System.Windows.Forms.Form

#Region " Código generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' Employees with accumulations for the chosen year and company. FiltraTrabAnual binds it to
    ''' dgTrabajadores2, so it starts as the full included list and loses rows as the user moves
    ''' workers out.
    ''' </summary>
    Dim dtTRABAJADORES As DataTable
    ''' <summary>
    ''' Companies for the current login, bound to cmbEmpresa; its ValueMember CLAVE_COMPANIA becomes
    ''' FiltroEmpresa.
    ''' </summary>
    Dim dtCOMPANIAS As DataTable 'No.001
    ''' <summary>
    ''' Guard for the year and company change handlers. It is False during ND950010_Load, so the
    ''' events raised while combos are bound and preselected do nothing. It turns True only at the
    ''' end of a load that threw nothing.
    ''' </summary>
    Dim lcontinua As Boolean = False
    Private _LineaEncabezado As String
    ''' <summary>
    ''' 'SI' or 'NO', set on each Aceptar click and passed to the 2010 and 2011 file generators.
    ''' </summary>
    Private _procedeEnca As String
    ''' <summary>
    ''' Company key read from cmbEmpresa.SelectedValue in FiltraPorEmpresa. Every year, employee,
    ''' fixed-data, file and report call filters by it, so it must be set before any of them run.
    ''' </summary>
    Dim FiltroEmpresa As String
    ''' <summary>
    ''' Folder chosen in Button4_Click after mod_path_; the generation routines read txtDirectorio
    ''' rather than this field.
    ''' </summary>
    Dim file_path As String
    ''' <summary>
    ''' Twelve month rows built by SetTablasMesBim and bound to chkMeses.
    ''' </summary>
    Dim dtMESES As DataTable

    Private Sub ND950010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' Both grid styles are added before any data source is bound, so each grid shows only
            ' the worker key column.
            SetTableStyle1_()
            SetTableStyle2_()
            txtDirectorio.Text = Application.StartupPath
            ' Binding and preselecting the company list raises the company and year change events,
            ' but lcontinua is still False. SetCatalogosGenerales therefore calls FiltraPorEmpresa
            ' itself, exactly once.
            SetCatalogosGenerales()
            Label23.Text = ""
            cmbOperacion.SelectedIndex = 0

            ' These run after FiltraPorEmpresa, so on first display Asimilados sits at index 0 and
            ' the type combo is disabled. A later company change sets Asimilados to index 1 again,
            ' which enables the type combo.
            cmbPagoPatron.SelectedIndex = 1
            cmbPagoSeparacion.SelectedIndex = 1
            cmbAsimilados.SelectedIndex = 0
            cmbTipoAsimilado.SelectedIndex = 0
            cmbTipoAsimilado.Enabled = False

            ' The negatives report button stays hidden until a 2011 file run finds negative data.
            btnRepNegativos.Visible = False

            lcontinua = True

        Catch ex As Exception
            ' If any step above throws, lcontinua stays False. Later year or company changes then
            ' leave the lists as they are.
            MessageBox.Show("ND950010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub ND950010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control in tab order, as Tab would.
            Me.ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Runs a whole generation. It works out the revision flag, refills the server work table with
    ''' the keys in dgTrabajadores2, stores the header fields and then picks the routine for the
    ''' year. The work table is filled before validaDatos runs inside those routines, so a run that
    ''' validation rejects still leaves the table reloaded.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click


        ' Reset on every click so a previous 'SI' does not carry over. 'SI' needs operation index
        ' 1 together with chkRevision ticked.
        _procedeEnca = "NO"

        If cmbOperacion.SelectedIndex = 1 And chkRevision.Checked = True Then
            _procedeEnca = "SI"

        End If

        Label23.ForeColor = Color.Blue
        Label23.Text = "Preparando Informacion ..."
        ' DoEvents repaints the status label before the blocking database work starts.
        System.Windows.Forms.Application.DoEvents()

        ' Llenar tabla con la informacion de los trabajadores seleccionados
        Dim cnSqlClient As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
        Dim cmSqlClient As New SqlClient.SqlCommand
        Dim nroceldas As Integer
        Try
        cnSqlClient.Open()
        cmSqlClient.Connection = cnSqlClient
        ' CommandTimeout is in seconds, so each call may run for up to 30000 seconds.
        cmSqlClient.CommandTimeout = 30000
        cmSqlClient.CommandType = CommandType.StoredProcedure
        cmSqlClient.CommandText = "sp_CLS_DECLARACION_CreaTablaTrabajadores_"
        ' The call with operation 'C' and an empty key comes first. The loop then calls the same
        ' procedure with 'I' once per included worker. Parameters are cleared after each call so
        ' the same names are never added twice to the command.
        cmSqlClient.Parameters.Add("@operacion", "C")
        cmSqlClient.Parameters.Add("@clave_trabajador", "")
        nroceldas = cmSqlClient.ExecuteNonQuery()
        cmSqlClient.Parameters.Clear()
        Dim dtr As DataRow
        Dim vClaveTrabajador As String
        ' Iterates every row of the table bound to dgTrabajadores2, whatever its view filter. With
        ' an empty list only the 'C' call is made.
        For Each dtr In CType(dgTrabajadores2.DataSource, DataTable).Rows
            vClaveTrabajador = dtr("CLAVE_TRABAJADOR")

            cmSqlClient.CommandType = CommandType.StoredProcedure
            cmSqlClient.CommandText = "sp_CLS_DECLARACION_CreaTablaTrabajadores_"
            cmSqlClient.Parameters.Add("@operacion", "I")
            cmSqlClient.Parameters.Add("@clave_trabajador", vClaveTrabajador)
            nroceldas = cmSqlClient.ExecuteNonQuery()
            cmSqlClient.Parameters.Clear()

        Next
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
            ' On any database error no declaration is produced, yet Finally still closes and
            ' disposes the command and connection.
            Exit Sub
        Finally
        cnSqlClient.Close()
        cmSqlClient.Dispose()
        cnSqlClient.Dispose()
        End Try

        ' Stores the six header fields, trimmed, for the current company before the year routine
        ' runs.
        CLS_DECLARACION.ActualizaDatosFijos(txtCompaniaNombre.Text.Trim, txtCompaniaRfc.Text.Trim, txtCompaniaCurp.Text.Trim, txtRepresentaNombre.Text.Trim, txtRepresentaRfc.Text.Trim, txtRepresentaCurp.Text.Trim, FiltroEmpresa.Trim)

        ' Year dispatch: 2009 and earlier use Formulario2009, 2010 uses Formulario2010, and 2011
        ' and later use Formulario2011. For example, 2008 goes to Formulario2009. CInt throws on
        ' year text that is not a number.
        If CInt(cmbEjercicio.Text.Trim) <= 2009 Then
            Formulario2009()
        ElseIf CInt(cmbEjercicio.Text.Trim) = 2010 Then
            Formulario2010()
        ElseIf CInt(cmbEjercicio.Text.Trim) >= 2011 Then
            Formulario2011()
        End If

    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Dispose releases the form and its controls directly instead of going through Close.
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Moves the current row of dgTrabajadores1 into dgTrabajadores2. ImportRow copies the row and
    ''' Remove then drops the original, so the key leaves the first table.
    ''' </summary>
    Private Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        Try
            Dim dtTRABAJADORES1 As DataTable = dgTrabajadores1.DataSource
            Dim dtTRABAJADORES2 As DataTable = dgTrabajadores2.DataSource

            If Not dtTRABAJADORES1 Is Nothing AndAlso dtTRABAJADORES1.Rows.Count > 0 Then
                Dim bmrTrabajadores1 As BindingManagerBase
                Dim dr_Trabajador1 As DataRow
                bmrTrabajadores1 = dgTrabajadores1.BindingContext(dgTrabajadores1.DataSource, dgTrabajadores1.DataMember)

                ' Current is the row the currency manager points at, which follows the view's
                ' active sort and filter.
                dr_Trabajador1 = CType(bmrTrabajadores1.Current, DataRowView).Row
                dtTRABAJADORES2.ImportRow(dr_Trabajador1)
                dtTRABAJADORES1.Rows.Remove(dr_Trabajador1)

                ' Clearing txtClave fires txtClave_TextChanged, which applies a match-all like
                ' filter. The line after it removes the filter outright, so the full list shows
                ' again.
                txtClave.Text = ""
                dtTRABAJADORES1.DefaultView.RowFilter = ""
                ' The counter shows how many rows dgTrabajadores2 now holds, which is the set that
                ' Aceptar sends.
                Label21.Text = "Empleados: " & Format(dtTRABAJADORES2.Rows.Count, "##,##0")
                txtClave.Focus()

            End If

        Catch ex As Exception
            MessageBox.Show("btnSelect_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of btnSelect_Click: the current included worker goes back to dgTrabajadores1 and the
    ''' counter drops by one.
    ''' </summary>
    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        Try
            Dim dtTRABAJADORES1 As DataTable = dgTrabajadores1.DataSource
            Dim dtTRABAJADORES2 As DataTable = dgTrabajadores2.DataSource

            If Not dtTRABAJADORES2 Is Nothing AndAlso dtTRABAJADORES2.Rows.Count > 0 Then
                Dim bmrTrabajadores2 As BindingManagerBase
                Dim dr_Trabajador2 As DataRow
                bmrTrabajadores2 = dgTrabajadores1.BindingContext(dgTrabajadores2.DataSource, dgTrabajadores2.DataMember)

                dr_Trabajador2 = CType(bmrTrabajadores2.Current, DataRowView).Row
                dtTRABAJADORES1.ImportRow(dr_Trabajador2)
                dtTRABAJADORES2.Rows.Remove(dr_Trabajador2)

                Label21.Text = "Empleados: " & Format(dtTRABAJADORES2.Rows.Count, "##,##0")
            End If
        Catch ex As Exception
            MessageBox.Show("btnBack_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the companies for the logged user. With at least one, it selects the first, enables
    ''' the inputs, builds the month list and loads that company's data. With none, every input is
    ''' disabled and no company data is read.
    ''' </summary>
    Private Sub SetCatalogosGenerales()
        Try

            'No.001
            dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
            If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
                cmbEmpresa.DataSource = dtCOMPANIAS
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                cmbEmpresa.SelectedIndex = 0

                HabilitaDesa(True)

                SetMeses()

                FiltraPorEmpresa()
            Else
                HabilitaDesa(False)
            End If
            'No.001

        Catch ex As Exception
            MessageBox.Show("SetCatalogosGenerales : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The month table must exist before it is bound. validameses then enables the list only when
    ''' chkAcumMeses is ticked.
    ''' </summary>
    Private Sub SetMeses()
        SetTablasMesBim()
        chkMeses.DataSource = dtMESES
        chkMeses.DisplayMember = "Descripcion"
        chkMeses.ValueMember = "Valor"
        validameses()
    End Sub

    ''' <summary>
    ''' Display text and value are the same Spanish month name, so armaCadenaSumaMeses sends names
    ''' such as 'Enero' rather than month numbers.
    ''' </summary>
    Private Sub SetTablasMesBim()
        dtMESES = New DataTable
        Dim dcn As New DataColumn("Descripcion")

        dcn.DataType = GetType(String)
        dtMESES.Columns.Add(dcn)

        dcn = New DataColumn("Valor")
        dcn.DataType = GetType(String)
        dtMESES.Columns.Add(dcn)

        Dim drMES As DataRow
        drMES = dtMESES.NewRow
        drMES("Descripcion") = "Enero"
        drMES("Valor") = "Enero"
        dtMESES.Rows.Add(drMES)

        drMES = dtMESES.NewRow
        drMES("Descripcion") = "Febrero"
        drMES("Valor") = "Febrero"
        dtMESES.Rows.Add(drMES)

        drMES = dtMESES.NewRow
        drMES("Descripcion") = "Marzo"
        drMES("Valor") = "Marzo"
        dtMESES.Rows.Add(drMES)


        drMES = dtMESES.NewRow
        drMES("Descripcion") = "Abril"
        drMES("Valor") = "Abril"
        dtMESES.Rows.Add(drMES)


        drMES = dtMESES.NewRow
        drMES("Descripcion") = "Mayo"
        drMES("Valor") = "Mayo"
        dtMESES.Rows.Add(drMES)

        drMES = dtMESES.NewRow
        drMES("Descripcion") = "Junio"
        drMES("Valor") = "Junio"
        dtMESES.Rows.Add(drMES)

        drMES = dtMESES.NewRow
        drMES("Descripcion") = "Julio"
        drMES("Valor") = "Julio"
        dtMESES.Rows.Add(drMES)

        drMES = dtMESES.NewRow
        drMES("Descripcion") = "Agosto"
        drMES("Valor") = "Agosto"
        dtMESES.Rows.Add(drMES)


        drMES = dtMESES.NewRow
        drMES("Descripcion") = "Septiembre"
        drMES("Valor") = "Septiembre"
        dtMESES.Rows.Add(drMES)

        drMES = dtMESES.NewRow
        drMES("Descripcion") = "Octubre"
        drMES("Valor") = "Octubre"
        dtMESES.Rows.Add(drMES)

        drMES = dtMESES.NewRow
        drMES("Descripcion") = "Noviembre"
        drMES("Valor") = "Noviembre"
        dtMESES.Rows.Add(drMES)

        drMES = dtMESES.NewRow
        drMES("Descripcion") = "Diciembre"
        drMES("Valor") = "Diciembre"
        dtMESES.Rows.Add(drMES)

    End Sub

    ''' <summary>
    ''' Fills the six header text boxes from the company's fixed data. The boxes are cleared first,
    ''' so a company with no data row shows blanks instead of the previous company's values.
    ''' </summary>
    Private Sub TomaDatosFijos()
        txtCompaniaNombre.Text = ""
        txtCompaniaRfc.Text = ""
        txtCompaniaCurp.Text = ""
        txtRepresentaNombre.Text = ""
        txtRepresentaRfc.Text = ""
        txtRepresentaCurp.Text = ""
        Dim rowsDatosFijos() As DataRow
        Dim drFijos As DataRow
        Dim dtDatosFijos As DataTable
        dtDatosFijos = CLS_DECLARACION.GetDatosFijos(FiltroEmpresa.Trim)
        If Not dtDatosFijos Is Nothing AndAlso dtDatosFijos.Rows.Count > 0 Then
            ' The filter matches every row, including one whose RAZON is null. Only the first match is used.
            rowsDatosFijos = dtDatosFijos.Select("(razon <> '') or (razon = '') or (razon is null)")
            drFijos = rowsDatosFijos(0)
            ' Each column falls back to an empty string when null; otherwise its trimmed text is
            ' shown.
            txtCompaniaNombre.Text = IIf(Not IsDBNull(drFijos("RAZON")), Trim(drFijos("RAZON").ToString), "")
            txtCompaniaRfc.Text = IIf(Not IsDBNull(drFijos("RFC_RS")), Trim(drFijos("RFC_RS").ToString), "")
            txtCompaniaCurp.Text = IIf(Not IsDBNull(drFijos("CURP_RS")), Trim(drFijos("CURP_RS").ToString), "")
            txtRepresentaNombre.Text = IIf(Not IsDBNull(drFijos("REPRESENTANTE")), Trim(drFijos("REPRESENTANTE").ToString), "")
            txtRepresentaRfc.Text = IIf(Not IsDBNull(drFijos("RFC_RL")), Trim(drFijos("RFC_RL").ToString), "")
            txtRepresentaCurp.Text = IIf(Not IsDBNull(drFijos("CURP_RL")), Trim(drFijos("CURP_RL").ToString), "")
        End If
    End Sub

    ''' <summary>
    ''' Takes the table style at index 0 of dgTrabajadores1 and adds one read-only CLAVE_TRABAJADOR
    ''' column, 130 pixels wide, with no row headers. If no style exists at that index, the error is
    ''' shown in a message box.
    ''' </summary>
    Private Sub SetTableStyle1_()
        Try
            Dim cs As DataGridTextBoxColumn
            Dim lts As DataGridTableStyle = dgTrabajadores1.TableStyles(0)

            'Clave del trabajador
            cs = New DataGridTextBoxColumn
            cs.MappingName = "CLAVE_TRABAJADOR"
            cs.HeaderText = "Trabajador"
            cs.Alignment = HorizontalAlignment.Left
            cs.Width = 130
            cs.NullText = ""
            lts.GridColumnStyles.Add(cs)

            lts.ReadOnly = True
            lts.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle1_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Gives dgTrabajadores2 the same layout, so both lists look identical and map the same column.
    ''' </summary>
    Private Sub SetTableStyle2_()
        Try
            Dim cs As DataGridTextBoxColumn
            Dim lts As DataGridTableStyle = dgTrabajadores2.TableStyles(0)

            'Clave del trabajador
            cs = New DataGridTextBoxColumn
            cs.MappingName = "CLAVE_TRABAJADOR"
            cs.HeaderText = "Trabajador"
            cs.Alignment = HorizontalAlignment.Left
            cs.Width = 130
            cs.NullText = ""
            lts.GridColumnStyles.Add(cs)

            lts.ReadOnly = True
            lts.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False, with a warning and focus on the field, when the included list has no rows or
    ''' the subsidy box is empty. A data source of Nothing passes the first check. The subsidy's
    ''' numeric form is not checked here.
    ''' </summary>
    Private Function validaDatos() As Boolean
        Dim dtTRABAJADORES2 As DataTable = dgTrabajadores2.DataSource

        If (Not dtTRABAJADORES2 Is Nothing AndAlso dtTRABAJADORES2.Rows.Count = 0) Then
            MessageBox.Show("Indique número de trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtClave.Focus()
            Return False
        ElseIf txtSubcidio.Text = String.Empty Then
            MessageBox.Show("Indique factor de subcidio aplicado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtSubcidio.Focus()
            Return False
        End If
        Return True
    End Function

    Private Sub cmbAsimilados_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAsimilados.SelectedIndexChanged
        ' The asimilado type can be edited only at index 1. Each routine also sends an empty type
        ' key unless that index is 1.
        If cmbAsimilados.SelectedIndex = 1 Then
            cmbTipoAsimilado.Enabled = True
        Else
            cmbTipoAsimilado.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Moves every visible row from dgTrabajadores1 to dgTrabajadores2, then updates the counter
    ''' once at the end.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            Dim dtTRABAJADORES1 As DataTable = dgTrabajadores1.DataSource
            Dim dtTRABAJADORES2 As DataTable = dgTrabajadores2.DataSource

            If Not dtTRABAJADORES1 Is Nothing AndAlso dtTRABAJADORES1.Rows.Count > 0 Then
                Dim bmrTrabajadores1 As BindingManagerBase
                Dim dr_Trabajador1 As DataRow
                Dim x As Integer

                ' The For bounds are read once, so the loop runs once per row shown in the list
                ' at the start, even as rows are removed. Each pass moves whatever row the binding
                ' manager reports as current, so the loop empties the list one current row at a
                ' time.
                For x = 0 To dtTRABAJADORES1.DefaultView.Count - 1
                    bmrTrabajadores1 = dgTrabajadores1.BindingContext(dgTrabajadores1.DataSource, dgTrabajadores1.DataMember)

                    dr_Trabajador1 = CType(bmrTrabajadores1.Current, DataRowView).Row
                    dtTRABAJADORES2.ImportRow(dr_Trabajador1)
                    dtTRABAJADORES1.Rows.Remove(dr_Trabajador1)
                Next x
                Label21.Text = "Empleados: " & Format(dtTRABAJADORES2.Rows.Count, "##,##0")
            End If
        Catch ex As Exception
            MessageBox.Show("Button1_Click : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Moves every row back from dgTrabajadores2 to dgTrabajadores1. The upper bound is that
    ''' table's row count, read once, so there is one pass per row present at the start. The counter
    ''' is refreshed on each pass.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            Dim dtTRABAJADORES1 As DataTable = dgTrabajadores1.DataSource
            Dim dtTRABAJADORES2 As DataTable = dgTrabajadores2.DataSource

            If Not dtTRABAJADORES2 Is Nothing AndAlso dtTRABAJADORES2.Rows.Count > 0 Then
                Dim bmrTrabajadores2 As BindingManagerBase
                Dim dr_Trabajador2 As DataRow
                Dim x As Integer

                For x = 0 To dtTRABAJADORES2.Rows.Count - 1
                    bmrTrabajadores2 = dgTrabajadores1.BindingContext(dgTrabajadores2.DataSource, dgTrabajadores2.DataMember)

                    dr_Trabajador2 = CType(bmrTrabajadores2.Current, DataRowView).Row
                    dtTRABAJADORES1.ImportRow(dr_Trabajador2)
                    dtTRABAJADORES2.Rows.Remove(dr_Trabajador2)

                    Label21.Text = "Empleados: " & Format(dtTRABAJADORES2.Rows.Count, "##,##0")
                Next x
            End If

        Catch ex As Exception
            MessageBox.Show("btnBack_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as Formulario2009 but with the Formulario2008_R report. Its file branch calls the
    ''' 2010 generator, passing the revision flag and the company key.
    ''' </summary>
    Private Function Formulario2008() As Integer

        Try
            ' When validation fails the function exits inside the Try, so Finally still runs and
            ' re-enables the buttons.
            If Not validaDatos() Then
                Exit Function
            End If
            btnAceptar.Enabled = False
            btnSalir.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            Dim rptFORM As LORVAVEX.Formulario2008_R
            Dim viewer As CR_VISOR
            Dim dtTRABAJADORES1 As DataTable
            Dim dtTRABAJADORES2 As DataTable
            Dim drTrab As DataRow
            Dim paramanual As String

            Dim aanual As String
            Dim zona As String
            Dim entidad As String
            Dim subcidio As Double
            Dim salida As String
            Dim pagopatron As Boolean
            Dim pagoseparacion As Boolean
            Dim asimilado As Boolean
            Dim claveasimilados As String

            Dim nombre As String
            Dim rfc As String
            Dim curp As String
            Dim rnombre As String
            Dim rrfc As String
            Dim rcurp As String

            aanual = cmbEjercicio.Text.Trim


            ' Zone letters A, B and C become '01', '02' and '03' for the file generator. Any other
            ' text leaves zona as Nothing.
            Select Case cmbZona.Text
                Case "A"
                    zona = "01"
                Case "B"
                    zona = "02"
                Case "C"
                    zona = "03"
            End Select


            ' Pads the entity key to two characters: 7 becomes '07' while 15 stays '15'.
            entidad = IIf(cmbEntidad.SelectedValue < 10, "0" & cmbEntidad.SelectedValue, cmbEntidad.SelectedValue)
            ' The subsidy text converts implicitly to Double. Text that is not a number throws,
            ' and the Catch below reports it.
            subcidio = txtSubcidio.Text
            pagopatron = IIf(cmbPagoPatron.SelectedIndex = 1, True, False)
            pagoseparacion = IIf(cmbPagoSeparacion.SelectedIndex = 1, True, False)
            asimilado = IIf(cmbAsimilados.SelectedIndex = 1, True, False)

            salida = PROCNASA.Funciones.mod_path_(txtDirectorio.Text.Trim) & "melretix.txt"
            ' Only the first character of the asimilado type text is sent, and only when
            ' Asimilados is at index 1; otherwise the key is empty.
            claveasimilados = IIf(cmbAsimilados.SelectedIndex = 1, Mid(cmbTipoAsimilado.Text.Trim, 1, 1), "")

            If cmbOperacion.SelectedIndex = 1 Then
                CLS_DECLARACION.GeneraArchivoMelretix2010(salida, aanual, zona, entidad, subcidio, pagopatron, pagoseparacion, asimilado, claveasimilados, CInt(txtDiasAnual.Text), _procedeEnca.Trim, FiltroEmpresa.Trim)
                ' Process.Start on a .txt path opens the file with the program the shell has
                ' associated with that extension.
                System.Diagnostics.Process.Start(salida)
            Else
                ' The report takes the zone letter itself, so it replaces the numeric code set
                ' above.
                zona = cmbZona.Text.Trim

                nombre = txtCompaniaNombre.Text
                rfc = txtCompaniaRfc.Text
                curp = txtCompaniaCurp.Text
                rnombre = txtRepresentaNombre.Text
                rrfc = txtRepresentaRfc.Text
                rcurp = txtRepresentaCurp.Text

                paramanual = ""
                dtTRABAJADORES1 = dgTrabajadores1.DataSource
                dtTRABAJADORES2 = dgTrabajadores2.DataSource
                ' The filter is built only when dgTrabajadores1 still holds rows, that is, when
                ' some workers were left out. For included keys ' 101' and '102' the loop gives
                ' '101','102', with a trailing comma that Mid removes, yielding the formula in
                ' ['101','102']. With nobody left out the formula stays empty and the report has
                ' no record filter.
                If dtTRABAJADORES1.Rows.Count > 0 Then
                    For Each drTrab In dtTRABAJADORES2.Rows
                        paramanual = paramanual & "'" & Trim(drTrab("CLAVE_TRABAJADOR")) & "'" & ","
                    Next
                    paramanual = Mid(paramanual, 1, Len(paramanual) - 1)
                    paramanual = "{sp_CLS_DECLARACION_CalculaDeclaracionAnual_;1.CLAVE_TRABAJADOR} in [" & paramanual & "]"
                End If

                rptFORM = New LORVAVEX.Formulario2008_R
                rptFORM.SetParameterValue("@anio", aanual)
                rptFORM.SetParameterValue("@zona", zona)
                rptFORM.SetParameterValue("@entidad", entidad)
                rptFORM.SetParameterValue("@subcidio", subcidio)
                rptFORM.SetParameterValue("@clave_asimilados", claveasimilados)
                rptFORM.SetParameterValue("@compania_nombre", nombre)
                rptFORM.SetParameterValue("@compania_rfc", rfc)
                rptFORM.SetParameterValue("@compania_curp", curp)
                rptFORM.SetParameterValue("@representa_nombre", rnombre)
                rptFORM.SetParameterValue("@representa_rfc", rrfc)
                rptFORM.SetParameterValue("@representa_curp", rcurp)
                rptFORM.RecordSelectionFormula = paramanual
                viewer = New CR_VISOR
                viewer.ReporteLogon(rptFORM)
                viewer.crvVisor.ReportSource = rptFORM
                ' ShowDialog blocks until the viewer closes. Finally then restores the cursor and
                ' the buttons.
                viewer.ShowDialog()
            End If

            ' Fin de If operacion 

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnSalir.Enabled = True
        End Try
    End Function

    ''' <summary>
    ''' Builds the declaration for 2009 and earlier years. Operation index 1 writes melretix.txt
    ''' with GeneraArchivoMelretix2009 and opens it. Any other operation shows Formulario2009_R
    ''' filtered to the included workers. Unlike the later routines, this generator receives neither
    ''' the revision flag nor the company key.
    ''' </summary>
    Private Function Formulario2009() As Integer

        Try
            If Not validaDatos() Then
                Exit Function
            End If
            btnAceptar.Enabled = False
            btnSalir.Enabled = False
            ' The buttons stay disabled while the routine works, so a second click cannot start
            ' another run. Finally re-enables them on every path.
            Cursor.Current = Cursors.WaitCursor

            Dim rptFORM As LORVAVEX.Formulario2009_R
            Dim viewer As CR_VISOR
            Dim dtTRABAJADORES1 As DataTable
            Dim dtTRABAJADORES2 As DataTable
            Dim drTrab As DataRow
            Dim paramanual As String

            Dim aanual As String
            Dim zona As String
            Dim entidad As String
            Dim subcidio As Double
            Dim salida As String
            Dim pagopatron As Boolean
            Dim pagoseparacion As Boolean
            Dim asimilado As Boolean
            Dim claveasimilados As String

            Dim nombre As String
            Dim rfc As String
            Dim curp As String
            Dim rnombre As String
            Dim rrfc As String
            Dim rcurp As String

            aanual = cmbEjercicio.Text.Trim


            Select Case cmbZona.Text
                Case "A"
                    zona = "01"
                Case "B"
                    zona = "02"
                Case "C"
                    zona = "03"
            End Select


            entidad = IIf(cmbEntidad.SelectedValue < 10, "0" & cmbEntidad.SelectedValue, cmbEntidad.SelectedValue)
            subcidio = txtSubcidio.Text
            pagopatron = IIf(cmbPagoPatron.SelectedIndex = 1, True, False)
            pagoseparacion = IIf(cmbPagoSeparacion.SelectedIndex = 1, True, False)
            asimilado = IIf(cmbAsimilados.SelectedIndex = 1, True, False)

            salida = PROCNASA.Funciones.mod_path_(txtDirectorio.Text.Trim) & "melretix.txt"
            claveasimilados = IIf(cmbAsimilados.SelectedIndex = 1, Mid(cmbTipoAsimilado.Text.Trim, 1, 1), "")

            If cmbOperacion.SelectedIndex = 1 Then
                ' The day count goes through CInt, so a blank or non-numeric txtDiasAnual throws
                ' before any file is written.
                CLS_DECLARACION.GeneraArchivoMelretix2009(salida, aanual, zona, entidad, subcidio, pagopatron, pagoseparacion, asimilado, claveasimilados, CInt(txtDiasAnual.Text))
                System.Diagnostics.Process.Start(salida)
            Else
                zona = cmbZona.Text.Trim

                nombre = txtCompaniaNombre.Text
                rfc = txtCompaniaRfc.Text
                curp = txtCompaniaCurp.Text
                rnombre = txtRepresentaNombre.Text
                rrfc = txtRepresentaRfc.Text
                rcurp = txtRepresentaCurp.Text

                paramanual = ""
                dtTRABAJADORES1 = dgTrabajadores1.DataSource
                dtTRABAJADORES2 = dgTrabajadores2.DataSource
                ' Same filter rule as in Formulario2008, tied to the CLAVE_TRABAJADOR field of the
                ' 2009 calculation procedure.
                If dtTRABAJADORES1.Rows.Count > 0 Then
                    For Each drTrab In dtTRABAJADORES2.Rows
                        paramanual = paramanual & "'" & Trim(drTrab("CLAVE_TRABAJADOR")) & "'" & ","
                    Next
                    paramanual = Mid(paramanual, 1, Len(paramanual) - 1)
                    paramanual = "{sp_CLS_DECLARACION_CalculaDeclaracionAnual_;1.CLAVE_TRABAJADOR} in [" & paramanual & "]"
                End If

                rptFORM = New LORVAVEX.Formulario2009_R
                ' Each parameter name must match one defined in Formulario2009_R, since Crystal
                ' Reports raises an error for an unknown name.
                rptFORM.SetParameterValue("@anio", aanual)
                rptFORM.SetParameterValue("@zona", zona)
                rptFORM.SetParameterValue("@entidad", entidad)
                rptFORM.SetParameterValue("@subcidio", subcidio)
                rptFORM.SetParameterValue("@clave_asimilados", claveasimilados)
                rptFORM.SetParameterValue("@compania_nombre", nombre)
                rptFORM.SetParameterValue("@compania_rfc", rfc)
                rptFORM.SetParameterValue("@compania_curp", curp)
                rptFORM.SetParameterValue("@representa_nombre", rnombre)
                rptFORM.SetParameterValue("@representa_rfc", rrfc)
                rptFORM.SetParameterValue("@representa_curp", rcurp)
                rptFORM.RecordSelectionFormula = paramanual
                viewer = New CR_VISOR
                viewer.ReporteLogon(rptFORM)
                viewer.crvVisor.ReportSource = rptFORM
                viewer.ShowDialog()
            End If

            ' Fin de If operacion 

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnSalir.Enabled = True
        End Try
    End Function

    ''' <summary>
    ''' Builds the 2010 declaration with the same validation and inputs as the 2009 routine. Here
    ''' the file generator also receives the revision flag and the company key. The report receives
    ''' the day count, the Asimilados and PagoPatron indexes and the company key instead of the
    ''' header fields.
    ''' </summary>
    Private Function Formulario2010() As Integer

        Try
            If Not validaDatos() Then
                Exit Function
            End If
            btnAceptar.Enabled = False
            btnSalir.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            Dim rptFORM As LORVAVEX.Formulario2010_R
            Dim viewer As CR_VISOR
            Dim dtTRABAJADORES1 As DataTable
            Dim dtTRABAJADORES2 As DataTable
            Dim drTrab As DataRow
            Dim paramanual As String

            Dim aanual As String
            Dim zona As String
            Dim entidad As String
            Dim subcidio As Double
            Dim salida As String
            Dim pagopatron As Boolean
            Dim pagoseparacion As Boolean
            Dim asimilado As Boolean
            Dim claveasimilados As String

            Dim nombre As String
            Dim rfc As String
            Dim curp As String
            Dim rnombre As String
            Dim rrfc As String
            Dim rcurp As String

            aanual = cmbEjercicio.Text.Trim


            Select Case cmbZona.Text
                Case "A"
                    zona = "01"
                Case "B"
                    zona = "02"
                Case "C"
                    zona = "03"
            End Select


            entidad = IIf(cmbEntidad.SelectedValue < 10, "0" & cmbEntidad.SelectedValue, cmbEntidad.SelectedValue)
            subcidio = txtSubcidio.Text
            pagopatron = IIf(cmbPagoPatron.SelectedIndex = 1, True, False)
            pagoseparacion = IIf(cmbPagoSeparacion.SelectedIndex = 1, True, False)
            asimilado = IIf(cmbAsimilados.SelectedIndex = 1, True, False)

            salida = PROCNASA.Funciones.mod_path_(txtDirectorio.Text.Trim) & "melretix.txt"
            claveasimilados = IIf(cmbAsimilados.SelectedIndex = 1, Mid(cmbTipoAsimilado.Text.Trim, 1, 1), "")

            If cmbOperacion.SelectedIndex = 1 Then
                ' The file name is fixed as melretix.txt, so a later run into the same folder
                ' overwrites it.
                CLS_DECLARACION.GeneraArchivoMelretix2010(salida, aanual, zona, entidad, subcidio, pagopatron, pagoseparacion, asimilado, claveasimilados, CInt(txtDiasAnual.Text), _procedeEnca.Trim, FiltroEmpresa.Trim)
                System.Diagnostics.Process.Start(salida)
            Else
                zona = cmbZona.Text.Trim

                nombre = txtCompaniaNombre.Text
                rfc = txtCompaniaRfc.Text
                curp = txtCompaniaCurp.Text
                rnombre = txtRepresentaNombre.Text
                rrfc = txtRepresentaRfc.Text
                rcurp = txtRepresentaCurp.Text

                paramanual = ""
                dtTRABAJADORES1 = dgTrabajadores1.DataSource
                dtTRABAJADORES2 = dgTrabajadores2.DataSource
                If dtTRABAJADORES1.Rows.Count > 0 Then
                    For Each drTrab In dtTRABAJADORES2.Rows
                        paramanual = paramanual & "'" & Trim(drTrab("CLAVE_TRABAJADOR")) & "'" & ","
                    Next
                    paramanual = Mid(paramanual, 1, Len(paramanual) - 1)
                    paramanual = "{sp_CLS_DECLARACION_CalculaDeclaracionAnual2010_;1.CLAVE_TRABAJADOR} in [" & paramanual & "]"
                End If

                rptFORM = New LORVAVEX.Formulario2010_R
                rptFORM.SetParameterValue("@anio", aanual)
                rptFORM.SetParameterValue("@zona", zona)
                rptFORM.SetParameterValue("@entidad", entidad)
                rptFORM.SetParameterValue("@subcidio", subcidio)
                rptFORM.SetParameterValue("@clave_asimilados", claveasimilados)
                ' CInt rounds decimals half to even, so '30.5' becomes 30 and '31.5' becomes 32.
                rptFORM.SetParameterValue("@diasanual", CInt(txtDiasAnual.Text.Trim))
                ' SelectedIndex is sent as an Integer, not as the combo text.
                rptFORM.SetParameterValue("@Asimilados", cmbAsimilados.SelectedIndex)
                rptFORM.SetParameterValue("@PagoPatron", cmbPagoPatron.SelectedIndex)
                rptFORM.SetParameterValue("@CVEEMPRESA", FiltroEmpresa.Trim)
                viewer = New CR_VISOR
                viewer.ReporteLogon(rptFORM)
                viewer.crvVisor.ReportSource = rptFORM
                viewer.ShowDialog()
            End If

            ' Fin de If operacion 

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnSalir.Enabled = True
        End Try
    End Function

    ''' <summary>
    ''' Builds declarations for 2011 and later. It adds optional month accumulation and names the
    ''' file after the year. After writing the file it runs a server-side check for negative values.
    ''' The file is opened only when that check returns 'N'; otherwise the negatives report button
    ''' appears. The report branch passes the month options together with the day count, the indexes
    ''' and the company key.
    ''' </summary>
    Private Function Formulario2011() As Integer
        Try
            If Not validaDatos() Then
                Exit Function
            End If
            btnAceptar.Enabled = False
            btnSalir.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            Dim rptFORM As LORVAVEX.Formulario2011_R
            Dim viewer As CR_VISOR
            Dim dtTRABAJADORES1 As DataTable
            Dim dtTRABAJADORES2 As DataTable
            Dim drTrab As DataRow
            Dim paramanual As String

            Dim aanual As String
            Dim zona As String
            Dim entidad As String
            Dim subcidio As Double
            Dim salida As String
            Dim pagopatron As Boolean
            Dim pagoseparacion As Boolean
            Dim asimilado As Boolean
            Dim claveasimilados As String

            Dim nombre As String
            Dim rfc As String
            Dim curp As String
            Dim rnombre As String
            Dim rrfc As String
            Dim rcurp As String
            Dim dtNegativos As DataTable
            Dim drN As DataRow

            Dim _acummeses As String
            Dim _sumameses As String

            ' The accumulation flag is 'SI' or 'NO'. The month string stays empty unless the box
            ' is ticked; with Enero and Febrero ticked it becomes 'Enero + Febrero' once trimmed.
            _acummeses = IIf(chkAcumMeses.Checked = True, "SI", "NO")
            _sumameses = ""
            If chkAcumMeses.Checked = True Then
                _sumameses = armaCadenaSumaMeses(chkMeses)
            End If

            aanual = cmbEjercicio.Text.Trim

            ' In this routine every zone letter maps to '01'. Any other text leaves zona as
            ' Nothing.
            Select Case cmbZona.Text
                Case "A"
                    zona = "01"
                Case "B"
                    zona = "01"
                Case "C"
                    zona = "01"
            End Select

            entidad = IIf(cmbEntidad.SelectedValue < 10, "0" & cmbEntidad.SelectedValue, cmbEntidad.SelectedValue)
            subcidio = txtSubcidio.Text
            pagopatron = IIf(cmbPagoPatron.SelectedIndex = 1, True, False)
            pagoseparacion = IIf(cmbPagoSeparacion.SelectedIndex = 1, True, False)
            asimilado = IIf(cmbAsimilados.SelectedIndex = 1, True, False)

            ' The file name carries the year, so the 2011 form writes melretix2011.txt. It is appended
            ' directly to what mod_path_ returns.
            salida = PROCNASA.Funciones.mod_path_(txtDirectorio.Text.Trim) & "melretix" & cmbEjercicio.Text.Trim & ".txt"
            claveasimilados = IIf(cmbAsimilados.SelectedIndex = 1, Mid(cmbTipoAsimilado.Text.Trim, 1, 1), "")

            If cmbOperacion.SelectedIndex = 1 Then

                Label23.ForeColor = Color.Blue
                Label23.Text = "Preparando Informacion ..."
                System.Windows.Forms.Application.DoEvents()

                ' The file is written before the negatives check, so it is on disk even when the
                ' check finds problems.
                CLS_DECLARACION.GeneraArchivoMelretix2011(salida, aanual, zona, entidad, subcidio, pagopatron, pagoseparacion, asimilado, claveasimilados, CInt(txtDiasAnual.Text), _procedeEnca.Trim, FiltroEmpresa.Trim, _acummeses.Trim, _sumameses.Trim)

                Label23.ForeColor = Color.Blue
                Label23.Text = "Validando Informacion Negativa ..."
                System.Windows.Forms.Application.DoEvents()

                ' The check returns a table whose first row has an errores column equal to 'N'
                ' when nothing negative was found. If the table is empty, Rows(0) throws and the
                ' Catch reports the error.
                dtNegativos = CLS_DECLARACION.ValidaNegativosMelretix2011(FiltroEmpresa.Trim)
                drN = dtNegativos.Rows(0)

                If Trim(drN("errores")) = "N" Then
                    Label23.Text = ""
                    System.Windows.Forms.Application.DoEvents()

                    System.Diagnostics.Process.Start(salida)
                Else
                    ' With negatives the file is not opened. The status line turns red and
                    ' btnRepNegativos becomes visible; only ND950010_Load hides that button again.
                    Label23.ForeColor = Color.Red
                    Label23.Text = "Existe Informacion Negativa ... Ver Reporte"
                    btnRepNegativos.Visible = True
                    System.Windows.Forms.Application.DoEvents()
                End If

            Else

                ' Clears any status text left from an earlier file run before the report opens.
                Label23.Text = ""
                System.Windows.Forms.Application.DoEvents()


                zona = cmbZona.Text.Trim

                nombre = txtCompaniaNombre.Text
                rfc = txtCompaniaRfc.Text
                curp = txtCompaniaCurp.Text
                rnombre = txtRepresentaNombre.Text
                rrfc = txtRepresentaRfc.Text
                rcurp = txtRepresentaCurp.Text

                paramanual = ""
                dtTRABAJADORES1 = dgTrabajadores1.DataSource
                dtTRABAJADORES2 = dgTrabajadores2.DataSource
                If dtTRABAJADORES1.Rows.Count > 0 Then
                    For Each drTrab In dtTRABAJADORES2.Rows
                        paramanual = paramanual & "'" & Trim(drTrab("CLAVE_TRABAJADOR")) & "'" & ","
                    Next
                    paramanual = Mid(paramanual, 1, Len(paramanual) - 1)
                    paramanual = "{sp_CLS_DECLARACION_CalculaDeclaracionAnual2011_;1.CLAVE_TRABAJADOR} in [" & paramanual & "]"
                End If

                rptFORM = New LORVAVEX.Formulario2011_R
                rptFORM.SetParameterValue("@subcidio", subcidio)
                rptFORM.SetParameterValue("@anio", aanual)
                rptFORM.SetParameterValue("@diasanual", CInt(txtDiasAnual.Text.Trim))
                ' These pass the combo index, which follows the designer item order NO=0, SI=1.
                ' Reordering the items would norberia the values.
                rptFORM.SetParameterValue("@Asimilados", cmbAsimilados.SelectedIndex)
                rptFORM.SetParameterValue("@PagoPatron", cmbPagoPatron.SelectedIndex)
                rptFORM.SetParameterValue("@CVEEMPRESA", FiltroEmpresa.Trim)
                rptFORM.SetParameterValue("@acummeses", _acummeses.Trim)
                rptFORM.SetParameterValue("@sumameses", _sumameses.Trim)

                viewer = New CR_VISOR
                viewer.ReporteLogon(rptFORM)
                viewer.crvVisor.ReportSource = rptFORM
                viewer.ShowDialog()

            End If
            ' Fin de If operacion 

        Catch ex As Exception
            MessageBox.Show("Formulario2011 : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnSalir.Enabled = True
        End Try

    End Function

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Opens the help file named by HelpProvider1's HelpNamespace, with the form as its parent.
        Help.ShowHelp(Me, HelpProvider1.HelpNamespace)
    End Sub

    ''' <summary>
    ''' Fills cmbEjercicio with eight years counting down from the current year Y, that is Y through
    ''' Y-7, and selects Y.
    ''' </summary>
    Private Sub CargaEjercicios()
        Dim kkey As Integer
        Dim x As Integer

        cmbEjercicio.Items.Clear()
        kkey = Date.Now.Year
        For x = 1 To 8 Step +1
            cmbEjercicio.Items.Add(kkey)
            kkey -= 1
        Next
        cmbEjercicio.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' A live prefix filter on dgTrabajadores1. Typing 12 sets CLAVE_TRABAJADOR like '12%'. Single
    ''' quotes are doubled, so O'B becomes 'O''B%'. When any row matches, the first visible row is
    ''' highlighted.
    ''' </summary>
    Private Sub txtClave_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        Dim nroRows As Integer
        Try
            Dim dtTRABAJADORES1 As DataTable = dgTrabajadores1.DataSource
            dtTRABAJADORES1.DefaultView.RowFilter = "CLAVE_TRABAJADOR like '" & Replace(txtClave.Text, "'", "''") & "%'"
            nroRows = dtTRABAJADORES1.DefaultView.Count
            If nroRows > 0 Then
                dgTrabajadores1.Select(0)
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_TextChanged : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads both lists for the chosen year and company. All employees start in dgTrabajadores2,
    ''' the included list. dgTrabajadores1 gets an empty table with the same columns from Clone, so
    ''' nobody starts out excluded. Aceptar is enabled only when at least one employee exists.
    ''' </summary>
    Private Sub FiltraTrabAnual()
        Dim dtTRABAJADORES2 As DataTable
        Try
            ' A company with no accumulated years has no employees to list.
            If cmbEjercicio.Items.Count = 0 Then
                dgTrabajadores1.DataSource = Nothing
                dgTrabajadores2.DataSource = Nothing
                btnAceptar.Enabled = False
                Label21.Text = "Empleados: 0"
                Exit Sub
            End If

            dtTRABAJADORES = CLS_DECLARACION.GetTrabajadoresAcumuladosEmp(cmbEjercicio.Text.Trim, FiltroEmpresa.Trim)
            ' Sorting by key keeps the grid ordered. AllowNew False stops the grid from offering a
            ' blank row for new entries.
            dtTRABAJADORES.DefaultView.Sort = "CLAVE_TRABAJADOR"
            dtTRABAJADORES.DefaultView.AllowNew = False

            If Not dtTRABAJADORES Is Nothing AndAlso dtTRABAJADORES.Rows.Count > 0 Then
                dtTRABAJADORES2 = dtTRABAJADORES.Clone
                dtTRABAJADORES2.DefaultView.Sort = "CLAVE_TRABAJADOR"
                dtTRABAJADORES2.DefaultView.AllowNew = False

                dgTrabajadores1.DataSource = dtTRABAJADORES2
                dgTrabajadores2.DataSource = dtTRABAJADORES
                btnAceptar.Enabled = True
            Else
                dgTrabajadores1.DataSource = Nothing
                dgTrabajadores2.DataSource = Nothing
                btnAceptar.Enabled = False
            End If
            Label21.Text = "Empleados: " & Format(dtTRABAJADORES.Rows.Count, "##,##0")
        Catch ex As Exception
            MessageBox.Show("FiltraTrabAnual : " & ex.Message)
        End Try
    End Sub

    Private Sub cmbEjercicio_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEjercicio.SelectedIndexChanged
        ' Skipped while the form is still loading; see lcontinua.
        If lcontinua = True Then
            FiltraTrabAnual()
        End If
    End Sub

    Private Sub cmbOperacion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbOperacion.SelectedIndexChanged
        ' Revision can be ticked only at operation index 1. btnAceptar_Click also checks the
        ' index, so a box left ticked while disabled has no effect.
        If cmbOperacion.SelectedIndex = 1 Then
            chkRevision.Enabled = True
        Else
            chkRevision.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Refreshes everything that depends on the company. It reads the key, loads the years with
    ''' accumulations, binds the state catalog and resets the defaults, then reloads the employees
    ''' and the header fields. FiltraTrabAnual must come after the year binding because it reads
    ''' cmbEjercicio.
    ''' </summary>
    Private Sub FiltraPorEmpresa()

        FiltroEmpresa = cmbEmpresa.SelectedValue

        Dim dtEjercicios As DataTable

        dtEjercicios = CLS_DECLARACION.GetEjerciciosAcumuladosEmp(FiltroEmpresa.Trim)
        cmbEjercicio.DataSource = dtEjercicios
        cmbEjercicio.DisplayMember = "ejercicio"
        cmbEjercicio.ValueMember = "ejercicio"
        ' SelectedIndex 0 is set only when there is at least one year row.
        If Not dtEjercicios Is Nothing AndAlso dtEjercicios.Rows.Count > 0 Then
            cmbEjercicio.SelectedIndex = 0
        End If

        cmbEntidad.DataSource = CLS_CATALOGOS.GetCatalogoEstados()
        cmbEntidad.DisplayMember = "nombre"
        cmbEntidad.ValueMember = "CLAVE_ENTIDAD"
        ' Defaults are reset on each company change: the first zone, plus index 1 for calculation,
        ' patron payment, separation payment and asimilados. The asimilados change enables the
        ' type combo through its own handler.
        cmbZona.SelectedIndex = 0
        cmbRealizoCalculo.SelectedIndex = 1
        cmbPagoPatron.SelectedIndex = 1
        cmbPagoSeparacion.SelectedIndex = 1
        cmbAsimilados.SelectedIndex = 1

        FiltraTrabAnual()
        ' Header fields load last, once the employee lists are in place.
        TomaDatosFijos()

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Skipped while the form is still loading; see lcontinua.
        If lcontinua = True Then
            FiltraPorEmpresa()
        End If
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' The picker opens at the current folder. On OK the path returned by mod_path_ replaces
        ' txtDirectorio, which every generation routine reads.
        FolderBrowserDialog1.SelectedPath = txtDirectorio.Text
        If (FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            file_path = PROCNASA.Funciones.mod_path_(FolderBrowserDialog1.SelectedPath)
            txtDirectorio.Text = file_path.Trim
        End If
    End Sub

    ''' <summary>
    ''' Enables or disables all the data-entry and action controls together. It is called with False
    ''' when the user has no companies. btnSalir and Button3 are not in the list.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)

        cmbEmpresa.Enabled = Valor
        cmbOperacion.Enabled = Valor
        cmbEjercicio.Enabled = Valor
        chkRevision.Enabled = Valor
        cmbZona.Enabled = Valor
        cmbRealizoCalculo.Enabled = Valor
        txtDiasAnual.Enabled = Valor
        txtSubcidio.Enabled = Valor
        cmbEntidad.Enabled = Valor
        cmbPagoPatron.Enabled = Valor
        cmbPagoSeparacion.Enabled = Valor
        cmbAsimilados.Enabled = Valor
        cmbTipoAsimilado.Enabled = Valor
        Button4.Enabled = Valor
        txtClave.Enabled = Valor
        Button1.Enabled = Valor
        btnSelect.Enabled = Valor
        btnBack.Enabled = Valor
        Button2.Enabled = Valor
        btnAceptar.Enabled = Valor
        txtCompaniaNombre.Enabled = Valor
        txtCompaniaRfc.Enabled = Valor
        txtCompaniaCurp.Enabled = Valor
        txtRepresentaNombre.Enabled = Valor
        txtRepresentaRfc.Enabled = Valor
        txtRepresentaCurp.Enabled = Valor

        ' The employee counter is cleared either way, and FiltraTrabAnual sets it again after
        ' loading.
        Label21.Text = ""

    End Sub

    ''' <summary>
    ''' Shows ND950011_R in the report viewer; the button opening it appears only after a 2011 file
    ''' run reports negatives. Finally clears the status line and re-enables Aceptar and Salir.
    ''' </summary>
    Private Sub btnRepNegativos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRepNegativos.Click
        Try
            Dim rptFORMN As LORVAVEX.ND950011_R
            Dim viewer As CR_VISOR


            rptFORMN = New LORVAVEX.ND950011_R
            viewer = New CR_VISOR
            viewer.ReporteLogon(rptFORMN)
            viewer.crvVisor.ReportSource = rptFORMN
            viewer.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("btnRepNegativos_Click : " & ex.Message)
        Finally
            Label23.Text = ""
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnSalir.Enabled = True
        End Try

    End Sub

    Private Sub chkAcumMeses_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAcumMeses.CheckedChanged
        ' Keeps chkMeses enabled only while month accumulation is ticked.
        validameses()
    End Sub

    Private Sub validameses()
        chkMeses.Enabled = chkAcumMeses.Checked
    End Sub

    ''' <summary>
    ''' Joins the Valor of each checked month with ' + '. Setting SelectedItem is how SelectedValue
    ''' is read for each item, so the list's selection ends on the last checked month. With no
    ''' checked items the result is an empty string.
    ''' </summary>
    Private Function armaCadenaSumaMeses(ByVal clb As CheckedListBox) As String

        Dim cadena As String = ""

        If clb.CheckedItems.Count > 0 Then
            With clb.CheckedItems
                For i As Integer = 0 To .Count - 1
                    clb.SelectedItem = .Item(i)
                    cadena = cadena & clb.SelectedValue.ToString.Trim & " + "
                Next
            End With
            ' For Enero and Marzo the loop gives 'Enero + Marzo + '. Trim makes it 'Enero + Marzo
            ' +', and Mid drops the final '+', leaving 'Enero + Marzo ' for the caller to trim.
            cadena = Mid(cadena.Trim, 1, Len(cadena.Trim) - 1)
        End If

        Return cadena

    End Function

End Class
End Namespace
