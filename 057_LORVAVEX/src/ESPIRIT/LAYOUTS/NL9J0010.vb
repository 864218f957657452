' Loads a text file of worker movements into staging storage for a chosen company and employer
' registration, shows the staged rows, then applies them and can print a report or open an error
' list. On load the company catalog fills the combo, and FiltraPorEmpresa stores the company key
' and that company's registration catalog. Choosing a file runs CargarArchivo, which checks the
' file, pulls the registration, lot number and date out of header lines, and then matches worker
' affiliation numbers line by line. The company key, _cveRegPat and the folio and date text boxes
' are shared state that the apply, print and error-list actions all pass to CLS_CATALOGOS, so
' those actions rely on a completed load. btnOtra clears the screen for another file.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports LORVAVEX.NL9J0010_R
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.CR_VISOR
Imports System.IO

Namespace ESPIRIT.LAYOUTS
Public Class NL9J0010
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Staged rows read back by TomaDatos after a load and bound to the grid.
    ''' </summary>
    Dim dtDATOS As DataTable
    Dim dtCOMPANIAS As DataTable
    ''' <summary>
    ''' Registration catalog of the selected company, refilled by FiltraPorEmpresa; CargarArchivo
    ''' looks for its registro_patronal values inside the file lines.
    ''' </summary>
    Dim dtREGISTROPAT As DataTable
    ''' <summary>
    ''' Workers of the current company and registration, fetched again on each load before the lines
    ''' are matched.
    ''' </summary>
    Dim dtTRABAJADORES As DataTable
    ''' <summary>
    ''' Company key taken from the combo's ValueMember (CLAVE_COMPANIA); every catalog call on this
    ''' form is filtered by it.
    ''' </summary>
    Dim FiltroEmpresa As String
    ''' <summary>
    ''' Progress flags for the steps of CargarArchivo, reset at the start of each load;
    ''' _encontradoTrab also decides whether the final Catch removes staged rows.
    ''' </summary>
    Dim _encontradoRP As Boolean = False
    Dim _encontradoFol As Boolean = False
    Dim _encontradoFec As Boolean = False
    Dim _encontradoTrab As Boolean = False
    Dim _ArchivoCorrecto As Boolean = False
    ''' <summary>
    ''' Registration key found in the file, while txtRegPat only shows its description.
    ''' </summary>
    Dim _cveRegPat As String

#Region " Procedimientos del Formulario "
    ''' <summary>
    ''' Catalogs load before the grid style is set. The three action buttons are disabled last,
    ''' which overrides the btnAfectar enable done by HabilitaDesa(True) inside
    ''' SetCatalogosGenerales_.
    ''' </summary>
    Private Sub NL9J0010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call SetCatalogosGenerales_()
        Call SetTableStyle_()
        btnImprimir.Enabled = False
        btnErrores.Enabled = False
        btnAfectar.Enabled = False
    End Sub

    ''' <summary>
    ''' With no companies for the user, the file inputs stay disabled and FiltroEmpresa is never
    ''' set.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' Selecting the first row before FiltraPorEmpresa makes SelectedValue hold that
            ' company's key.
            cmbEmpresa.SelectedIndex = 0
            Call HabilitaDesa(True)
            Call FiltraPorEmpresa()
        Else
            Call HabilitaDesa(False)
        End If
    End Sub

    Private Sub NL9J0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control by sending a Tab keystroke.
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Dispose(True)
    End Sub

    Private Sub btnExaminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExaminar.Click
        ' Only .txt files are offered; cancelling empties the path but leaves the fields from any
        ' earlier load.
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Filter = "txt Files (*.txt)|*.txt"
        OpenFileDialog1.FilterIndex = 1
        OpenFileDialog1.RestoreDirectory = True

        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtPath.Text = OpenFileDialog1.FileName
            CargarArchivo()

        Else
            txtPath.Text = ""
        End If

    End Sub

    Private Sub CargarArchivo()
        ' The reader is opened inside the Try, so an open failure is handled by the Catch at the
        ' end.
        Dim ArchivoLeer As StreamReader
        Dim Cadena As String = ""
        Dim i As Integer
        Dim k As Integer                    'Guarda la posicion del punto del sueldo
        Dim Posicion As Integer             'Posicion del texto buscado en la linea
        Dim CurrentRow As DataRow
        Dim Palabra1 As String
        Dim cveTrab, nomTrab As String
        Dim afiliacion, movimiento, fechamov, codigobaja, sueldo As String
        Dim Arreglo As New ArrayList
        ' Scratch file next to the executable, rewritten while worker lines are parsed.
        Dim ArchivoAnterior As String = System.Windows.Forms.Application.StartupPath.Trim + "\carga_idse.txt"

        Try
            ArchivoLeer = New StreamReader(txtPath.Text.Trim)
            'Se borra archivo anterior
            If File.Exists(ArchivoAnterior) Then
                File.Delete(ArchivoAnterior) 'borra archivo
            End If

            ' Browsing stays disabled after this point whatever the outcome; only btnOtra enables
            ' it again.
            btnErrores.Enabled = False
            btnExaminar.Enabled = False

            _encontradoRP = False
            _encontradoFol = False
            _encontradoFec = False
            _encontradoTrab = False
            _ArchivoCorrecto = False

            ' The whole file is read into Arreglo first, so each step below can rescan every line
            ' from the top.
            Do
                Cadena = ArchivoLeer.ReadLine
                If Not Cadena Is Nothing Then
                    Arreglo.Add(Cadena) 'se guarda en el arreglo
                End If
            Loop Until Cadena Is Nothing
            ArchivoLeer.Close()

            'Valida si archivo tiene registros
            For Each Cadena In Arreglo
                ' The marker may appear anywhere in any line; one hit is enough to accept the
                ' file.
                If InStr(Cadena.Trim, "AFIL06") <> 0 Then
                    _ArchivoCorrecto = True
                End If
            Next

            'Se revisa si encontro titulo correcto en archivo
            If _ArchivoCorrecto = False Then
                System.Windows.Forms.MessageBox.Show("Archivo no Valido para Cargar.", "Cargando Archivo", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            'Para Obtener Datos RP
            For Each Cadena In Arreglo
                ' Once a line yields a match, later lines are skipped, but every matching catalog
                ' row on that line is applied, so the last matching row sets _cveRegPat and the
                ' description.
                If _encontradoRP = False Then
                    If Not dtREGISTROPAT.Rows Is Nothing Then
                        For i = 0 To dtREGISTROPAT.Rows.Count - 1
                            CurrentRow = dtREGISTROPAT.Rows(i)
                            Palabra1 = CurrentRow.Item("registro_patronal")
                            If InStr(Cadena.Trim, Palabra1.Trim) <> 0 Then
                                _cveRegPat = CurrentRow.Item("registro_patronal")
                                txtRegPat.Text = CurrentRow.Item("descripcion_registro")
                                _encontradoRP = True
                            End If
                        Next
                    End If
                End If
            Next

            'si no encontro registro patronal pasa a error
            If _encontradoRP = False Then
                btnAfectar.Enabled = False
                System.Windows.Forms.MessageBox.Show("No encontro Registro Patronal.", "Cargando Archivo", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                btnAfectar.Enabled = True
            End If

            'Para Obtener Folio
            If _encontradoRP = True Then
                For Each Cadena In Arreglo
                    If _encontradoFol = False Then
                        ' The lot number is taken from fixed positions: characters 16 to 30 of the
                        ' trimmed first line containing "de lote:".
                        If InStr(Cadena.Trim, "de lote:") <> 0 Then
                            Posicion = InStr(Cadena.Trim, "de lote:")
                            txtFolio.Text = Mid(Cadena.Trim, 16, 15)
                            _encontradoFol = True
                        End If
                    End If
                Next

                'si no encontro folio
                If _encontradoFol = False Then
                    btnAfectar.Enabled = False
                    System.Windows.Forms.MessageBox.Show("No encontro Folio.", "Cargando Archivo", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    btnAfectar.Enabled = True
                End If
            End If

            'Valida si Lote ya fue cargado
            If _encontradoRP = True And _encontradoFol = True Then
                ' The answer "SI" means this company, registration and lot were loaded before, and
                ' the load stops here; any other answer lets it continue.
                Dim ValidaInformacion As String = CLS_CATALOGOS.ValidaExisteCargaTrabajadoresIDSE(FiltroEmpresa.Trim, _cveRegPat.Trim, txtFolio.Text.Trim)
                If ValidaInformacion = "SI" Then
                    btnErrores.Enabled = False
                    btnAfectar.Enabled = False
                    System.Windows.Forms.MessageBox.Show("El lote: " + txtFolio.Text.Trim + " del Registro Patronal: " + _cveRegPat.Trim + " ya existe.", "Cargando Archivo : NO SE PUEDE CARGAR ARCHIVO", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If

            'Para Obtener Fecha
            If _encontradoRP = True And _encontradoFol = True Then
                For Each Cadena In Arreglo
                    If _encontradoFec = False Then
                        ' Matching on the partial text "Fecha de transmisi" finds the label
                        ' whatever follows it; the date is characters 21 to 40 of the trimmed
                        ' line.
                        If InStr(Cadena.Trim, "Fecha de transmisi") <> 0 Then
                            Posicion = InStr(Cadena.Trim, "Fecha de transmisi")
                            txtFecha.Text = Mid(Cadena.Trim, 21, 20)
                            _encontradoFec = True
                        End If
                    End If
                Next

                'si no encontro fecha
                If _encontradoFec = False Then
                    btnAfectar.Enabled = False
                    System.Windows.Forms.MessageBox.Show("No encontro Fecha.", "Cargando Archivo", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    btnAfectar.Enabled = True
                End If
            End If

            'Para Obtener Trabajadores
            If _encontradoRP = True And _encontradoFol = True And _encontradoFec = True Then
                'Se borra carga anterior
                Call CLS_CATALOGOS.BorraCargaTrabajadoresIDSE(FiltroEmpresa.Trim, _cveRegPat.Trim, txtFolio.Text.Trim)

                'Se obtiene informacion de trabajadores
                dtTRABAJADORES = CLS_CATALOGOS.GetTrabajadoresEmpresaRegPatronalIDSE(FiltroEmpresa.Trim, _cveRegPat.Trim)

                ' Set on the first line containing "IDSE 04"; that line and every line after it
                ' are not searched for workers.
                Dim valida_ch04 As Boolean = False
                For Each Cadena In Arreglo
                    'Se escribe variable archivo 
                    Dim objWriter As New System.IO.StreamWriter(ArchivoAnterior)
                    objWriter.WriteLine("Linea : " + Cadena.Trim)
                    objWriter.Close()

                    If InStr(Cadena.Trim, "IDSE 04") <> 0 Then
                        valida_ch04 = True
                    End If
                    If valida_ch04 = False Then
                        If Not dtTRABAJADORES.Rows Is Nothing Then
                            ' Every worker is tested against every line, and a worker whose
                            ' affiliation appears on several lines is staged once per line.
                            For i = 0 To dtTRABAJADORES.Rows.Count - 1
                                CurrentRow = dtTRABAJADORES.Rows(i)
                                ' A DBNull in any of these columns makes the string assignment
                                ' throw; the worker's key is shown and the load stops.
                                Try
                                    cveTrab = CurrentRow.Item("CLAVE_TRABAJADOR")
                                    nomTrab = CurrentRow.Item("NOMBRE")
                                    afiliacion = CurrentRow.Item("NUMERO_AFILIACION")
                                Catch ex As Exception
                                    System.Windows.Forms.MessageBox.Show("Error en Trabajador : " + Convert.ToString(CurrentRow.Item("CLAVE_TRABAJADOR")).Trim(), "Cargando Archivo", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    btnAfectar.Enabled = False
                                    Exit Sub
                                End Try

                                ' The blank check is needed because InStr with an empty search
                                ' string returns 1, which would match every line.
                                If afiliacion.Trim <> "" AndAlso InStr(Cadena.Trim, afiliacion.Trim) <> 0 Then
                                    ' The movement type is the first character of the trimmed
                                    ' line.
                                    movimiento = Mid(Cadena.Trim, 1, 1)
                                    Posicion = InStr(Cadena.Trim, "/")
                                    ' The date is the 10 characters starting two before the first
                                    ' "/"; with "/" at 12 it is characters 10 to 19, and the drop
                                    ' code is the single character 23.
                                    fechamov = Mid(Cadena.Trim, Posicion - 2, 10)
                                    codigobaja = Mid(Cadena.Trim, Posicion + 11, 1)

                                    ' The salary runs from just after the first "$" through two
                                    ' digits past the first "." after it. For example,
                                    ' "$" at 60 and "." at 65 give characters 61–67. Periods
                                    ' before the "$" do not shift this end point.
                                    Posicion = InStr(Cadena.Trim, "$") + 1
                                    k = InStr(Posicion, Cadena.Trim, ".") + 3
                                    sueldo = Mid(Cadena.Trim, Posicion, k - Posicion)

                                    ' A date or amount that CDate or CDbl cannot convert throws
                                    ' into the outer Catch.
                                    Call CLS_CATALOGOS.CargaTrabajadoresIDSE(FiltroEmpresa.Trim, _cveRegPat.Trim, cveTrab.Trim, nomTrab.Trim, afiliacion, txtFolio.Text.Trim, txtFecha.Text.Trim, movimiento.Trim, CDate(fechamov.Trim), codigobaja.Trim, CDbl(sueldo.Trim))
                                    _encontradoTrab = True
                                End If
                            Next
                        End If
                    End If
                Next

                If _encontradoTrab = False Then
                    btnAfectar.Enabled = False
                    System.Windows.Forms.MessageBox.Show("No encontro Trabajador.", "Cargando Archivo", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    btnAfectar.Enabled = True
                    btnOtra.Enabled = False
                    ' Staged rows are read back from storage rather than from the parsed lines, so
                    ' the grid shows what was actually saved.
                    Call TomaDatos()
                End If
            End If

        Catch ex As Exception
            ' Staged rows are removed only if at least one worker was staged before the error.
            btnAfectar.Enabled = False
            If _encontradoTrab = True Then
                Call CLS_CATALOGOS.BorraCargaTrabajadoresIDSE(FiltroEmpresa.Trim, _cveRegPat.Trim, txtFolio.Text.Trim)
            End If
            System.Windows.Forms.MessageBox.Show("LayOut_ :" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Enables or disables the path box, browse button and apply button together.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        txtPath.Enabled = Valor
        btnExaminar.Enabled = Valor
        btnAfectar.Enabled = Valor
    End Sub

    ''' <summary>
    ''' Clears the path and registration text because an earlier registration belongs to another
    ''' company.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        txtPath.Text = ""
        txtRegPat.Text = ""

        FiltroEmpresa = CStr(cmbEmpresa.SelectedValue)
        dtREGISTROPAT = CLS_CATALOGOS.GetCatalogoSucursalesRegPatronalPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
    End Sub

    ''' <summary>
    ''' Adds columns to the designer's first table style; if that style is missing, the exception is
    ''' caught and shown. MappingName values must match the column names returned by
    ''' GetCargaTrabajadoresIDSE.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            Dim col As DataGridTextBoxColumn
            dgDatos.AllowNavigation = True
            Dim GridTableStyle As DataGridTableStyle
            GridTableStyle = dgDatos.TableStyles(0)

            col = New DataGridTextBoxColumn
            col.MappingName = "CLAVE_TRABAJADOR"
            col.HeaderText = "Clave"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 57
            GridTableStyle.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "NOMBRE"
            col.HeaderText = "Nombre"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 215
            col.NullText = ""
            GridTableStyle.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "AFILIACION"
            col.HeaderText = "Afiliacion"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 78
            col.NullText = ""
            GridTableStyle.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "TIPO_MOV"
            col.HeaderText = "Movimiento"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 76
            col.NullText = ""
            GridTableStyle.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "FECHA_MOV"
            col.HeaderText = "Fecha Mov."
            col.Alignment = HorizontalAlignment.Left
            col.Width = 76
            col.NullText = ""
            ' The date is shown day first, and the amount below with thousands separators and two
            ' decimals.
            col.Format = "dd/MM/yyyy"
            GridTableStyle.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "SUELDO"
            col.HeaderText = "Sueldo"
            col.Alignment = HorizontalAlignment.Right
            col.Width = 62
            col.NullText = ""
            col.Format = "#,##0.00"
            GridTableStyle.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "CAUSA_BAJA"
            col.HeaderText = "Causa Baja"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 74
            col.NullText = ""
            GridTableStyle.GridColumnStyles.Add(col)

            ' The grid is display only; staged data changes only through CLS_CATALOGOS.
            GridTableStyle.ReadOnly = True
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the staged rows for the current company, registration and lot. Apply is enabled only
    ''' when at least one row came back.
    ''' </summary>
    Private Sub TomaDatos()
        dtDATOS = CLS_CATALOGOS.GetCargaTrabajadoresIDSE(FiltroEmpresa.Trim, _cveRegPat.Trim, txtFolio.Text.Trim)
        If Not dtDATOS Is Nothing AndAlso dtDATOS.Rows.Count > 0 Then
            btnAfectar.Enabled = True
            Label7.Text = "Movimientos: " + Format(dtDATOS.Rows.Count, "#,##0")
            dgDatos.DataSource = dtDATOS
            ' Highlights the first row so the grid opens on a visible selection.
            dgDatos.Select(0)
        Else
            btnAfectar.Enabled = False
            Label7.Text = "Movimientos: 0"
            dgDatos.DataSource = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Apply disables itself so the same lot is not applied twice from this screen, and it enables
    ''' printing and loading another file.
    ''' </summary>
    Private Sub btnAfectar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAfectar.Click
        btnAfectar.Enabled = False
        btnImprimir.Enabled = True
        btnOtra.Enabled = True

        ' The returned count of errors drives which message is shown and whether the error list
        ' opens.
        Dim errores As Integer = CLS_CATALOGOS.AfectaCargaTrabajadoresIDSE(FiltroEmpresa.Trim, _cveRegPat.Trim, txtFolio.Text.Trim)
        If errores > 0 Then
            btnErrores.Enabled = True
            System.Windows.Forms.MessageBox.Show("Se presentaron errores", "Cargando Archivo", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Call MostrarErrores()
        Else
            System.Windows.Forms.MessageBox.Show("Afectacion realizada satisfactoriamente", "Cargando Archivo", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Passes the same keys and header texts as the other actions. ShowDialog blocks until the
    ''' error form closes, and it is disposed right after.
    ''' </summary>
    Private Sub MostrarErrores()
        Dim frmerrores As New NL9J0011
        frmerrores.RegpatronalDesc = txtRegPat.Text.Trim
        frmerrores.Folio = txtFolio.Text.Trim
        frmerrores.Fecha = txtFecha.Text.Trim
        frmerrores.Regpat = _cveRegPat.Trim
        frmerrores.Cveemp = FiltroEmpresa.Trim
        frmerrores.ShowDialog()
        frmerrores.Dispose()
    End Sub

    ''' <summary>
    ''' The report header is created first with type "B" and the lot date, then the report receives
    ''' the same values as parameters.
    ''' </summary>
    Private Sub btnImprimir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImprimir.Click
        Try
            CLS_CATALOGOS.CreaEncabezadoIDSE(FiltroEmpresa.Trim, _cveRegPat.Trim, txtFolio.Text.Trim, "B", txtFecha.Text.Trim)

            Dim oReporte As New LORVAVEX.NL9J0010_R
            Dim oVisor As New CR_VISOR

            ' Logon details are applied to the report before any parameter is set.
            oVisor.ReporteLogon(oReporte)
            oReporte.SetParameterValue("@CLAVE_EMPRESA", FiltroEmpresa.Trim)
            oReporte.SetParameterValue("@REGPATRONAL", _cveRegPat.Trim)
            oReporte.SetParameterValue("@LOTE", txtFolio.Text.Trim)
            oReporte.SetParameterValue("@LOTE_FECHA", txtFecha.Text.Trim)
            oReporte.SetParameterValue("@TIPO", "B") 'carga para bajas

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            oVisor.crvVisor.ReportSource = oReporte
            oVisor.ShowDialog()

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("btnImprimir_Click :" + ex.Message)
        End Try
    End Sub

    Private Sub btnErrores_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnErrores.Click
        Call MostrarErrores()
    End Sub

    ''' <summary>
    ''' Resets the screen for another file but keeps FiltroEmpresa and _cveRegPat, which the next
    ''' load sets again.
    ''' </summary>
    Private Sub btnOtra_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOtra.Click
        btnExaminar.Enabled = True
        btnAfectar.Enabled = False
        btnImprimir.Enabled = False
        btnErrores.Enabled = False
        txtPath.Text = ""
        txtRegPat.Text = ""
        txtFolio.Text = ""
        txtFecha.Text = ""
        Label7.Text = "Movimientos: 0"
        dgDatos.DataSource = Nothing
    End Sub
#End Region

End Class
End Namespace
