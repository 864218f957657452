' Reads a plain-text file, pulls the employer registration, lot folio and reception date out of
' it, and stores one movement row for each known worker whose affiliation number appears in it.
' The company chosen in cmbEmpresa sets FiltroEmpresa and dtREGISTROPAT. CargarArchivo then checks
' the file step by step, with each step needing the ones before it to succeed. It clears any
' earlier load with the same company, registration and folio, stores the new rows through
' CLS_CATALOGOS and shows them with TomaDatos. That company, registration and folio key is reused
' by btnAfectar to apply the load, by MostrarErrores to list its errors and by btnImprimir to
' print it. A separate helper writes the text of a PDF to a .txt file beside it.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.LAYOUTS.MOD_GLOBAL
Imports Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine
Imports System.ComponentModel
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser
Imports LORVAVEX.NL9J0010_R

Namespace ESPIRIT.LAYOUTS
Partial Public Class NL9J0012
    ''' <summary>
    ''' Rows read back from storage after a load; they are the grid's data source.
    ''' </summary>
    Private dtDATOS As DataTable
    Private dtCOMPANIAS As DataTable
    ''' <summary>
    ''' Employer registrations for the selected company, reloaded by FiltraPorEmpresa; CargarArchivo
    ''' searches the file's lines for each registro_patronal value.
    ''' </summary>
    Private dtREGISTROPAT As DataTable
    ''' <summary>
    ''' Workers of the selected company and registration; a file line is stored once for each worker
    ''' whose NUMERO_AFILIACION it contains.
    ''' </summary>
    Private dtTRABAJADORES As DataTable
    ''' <summary>
    ''' Selected company key, the first part of the company, registration and folio key sent to
    ''' every CLS_CATALOGOS call.
    ''' </summary>
    Private FiltroEmpresa As String
    ''' <summary>
    ''' Step flags for CargarArchivo, reset at the start of each load; _encontradoTrab also tells
    ''' the error handler whether stored rows must be deleted.
    ''' </summary>
    Dim _encontradoRP As Boolean = False
    Dim _encontradoFol As Boolean = False
    Dim _encontradoFec As Boolean = False
    Dim _encontradoTrab As Boolean = False
    Dim _ArchivoCorrecto As Boolean = False
    ''' <summary>
    ''' Registration matched in the file; later stores, deletes, apply and print calls all take it.
    ''' </summary>
    Dim _cveRegPat As String
    ''' <summary>
    ''' Stays False until Load has bound the combo and filtered once, so the SelectedIndexChanged
    ''' events raised while binding do not run FiltraPorEmpresa early.
    ''' </summary>
    Dim _lcontinua As Boolean = False

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub NL9J0012_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The catalogs go first: they fill the combo and dtREGISTROPAT, which a later file load
        ' needs.
        SetCatalogosGenerales_()
        SetTableStyle_()
        ' Print, errors and apply stay off until a file has loaded and been applied.
        btnImprimir.Enabled = False
        btnErrores.Enabled = False
        btnAfectar.Enabled = False
        _lcontinua = True
    End Sub
    Private Sub SetCatalogosGenerales_()
        ' Only companies returned for the logged-in user's login can be chosen. With none, the
        ' file controls are disabled.
        dtCOMPANIAS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' Choosing index 0 selects the first company. The explicit FiltraPorEmpresa call below
            ' loads its registrations, because the event handler is still held back by _lcontinua.
            cmbEmpresa.SelectedIndex = 0
            HabilitaDesa(True)
            FiltraPorEmpresa()
        Else
            HabilitaDesa(False)
        End If
    End Sub

    Private Sub NL9J0012_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Pressing Enter sends Tab, so it moves focus to the next control.
        If e.KeyCode = Keys.Enter Then SendKeys.Send("{TAB}")
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Disposing the form closes it.
        Me.Dispose(True)
    End Sub

    Private Sub btnExaminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExaminar.Click
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Filter = "txt Files (*.txt)|*.txt"
        OpenFileDialog1.FilterIndex = 1
        OpenFileDialog1.RestoreDirectory = True
        ' A chosen file is loaded at once. Cancelling only clears the path.
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            txtPath.Text = OpenFileDialog1.FileName
            CargarArchivo()
        Else
            txtPath.Text = ""
        End If
    End Sub
    Private Sub CargarArchivo()
        Dim filein As System.IO.StreamReader
        Dim sLine As String
        Dim sarrayList As System.Collections.ArrayList
        sarrayList = New System.Collections.ArrayList
        Dim pos, pos2 As Integer
        Dim dr As System.Data.DataRow
        Dim cvetra, nomtra, noma1, nomt1, noma2, nomt2, noma3, nomt3, noma4 As String
        Dim nomt4, afimov, fcha, Supervisor, cveasigt, descSup, cveSBC As String
        ' Trace file in the program's folder. It is deleted at each load and rewritten for every
        ' processed line.
        Dim ArchiveSalida2 As String = System.Windows.Forms.Application.StartupPath.Trim & "\carga_idse.txt"
        Dim Ilinea As Boolean
        Dim cfec As String
        Dim rc As Integer

        sLine = ""
        Try
            filein = New System.IO.StreamReader(txtPath.Text.Trim)
            If System.IO.File.Exists(ArchiveSalida2) Then
                System.IO.File.Delete(ArchiveSalida2)
            End If
            btnErrores.Enabled = False
            ' Browse stays disabled after a load starts. Only btnOtra_Click or HabilitaDesa(True)
            ' enable it again.
            btnExaminar.Enabled = False
            _encontradoRP = False
            _encontradoFol = False
            _encontradoFec = False
            _encontradoTrab = False
            _ArchivoCorrecto = False
            ' The whole file is read into memory first, because several passes are made over the
            ' same lines.
            Do
                sLine = filein.ReadLine()
                If Not sLine Is Nothing Then
                    sarrayList.Add(sLine)
                End If
            Loop Until sLine Is Nothing
            filein.Close()
            '###Valida si es el archivo adecuado
            _ArchivoCorrecto = True
            If _ArchivoCorrecto = False Then
                MessageBox.Show("Archivo no Valido para Cargar.", "Cargando Archivo", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            '###Evalua Registro Patronal
            For Each sLine In sarrayList
                If _encontradoRP = False Then
                    If Not dtREGISTROPAT.Rows Is Nothing Then
                        For rc = 0 To dtREGISTROPAT.Rows.Count - 1
                            dr = dtREGISTROPAT.Rows(rc)
                            cfec = dr.Item("registro_patronal")
                            If InStr(sLine.Trim(), cfec.Trim()) <> 0 Then
                                _cveRegPat = dr.Item("registro_patronal")
                                txtRegPat.Text = dr.Item("descripcion_registro")
                                _encontradoRP = True
                            End If
                        Next
                    End If
                End If
            Next
            If _encontradoRP = False Then
                btnAfectar.Enabled = False
                MessageBox.Show("No encontro Registro Patronal.", "Cargando Archivo", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                btnAfectar.Enabled = True
            End If

            '###Evalua Folio
            If _encontradoRP = True Then
                For Each sLine In sarrayList
                    If _encontradoFol = False Then
                        If InStr(sLine.Trim(), "de lote") <> 0 Then
                            pos = InStr(sLine.Trim(), "de lote")
                            ' The folio is the 15 characters starting at column 15 of the trimmed
                            ' first line containing "de lote". This assumes a fixed layout for
                            ' that line.
                            txtFolio.Text = Mid(sLine.Trim(), 15, 15)
                            _encontradoFol = True
                        End If
                    End If
                Next
                If _encontradoFol = False Then
                    btnAfectar.Enabled = False
                    MessageBox.Show("No encontro Folio.", "Cargando Archivo", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    btnAfectar.Enabled = True
                End If
            End If
            If _encontradoRP = True And _encontradoFol = True Then
                '###Evalua si ya existe el lote
                Dim res As String
                ' A folio already recorded for this company and registration is refused, so the
                ' same lot cannot be loaded twice.
                res = CLS_CATALOGOS.ValidaExisteCargaTrabajadoresIDSE(FiltroEmpresa.Trim, _cveRegPat.Trim, txtFolio.Text.Trim)
                If res = "SI" Then
                    btnErrores.Enabled = False
                    btnAfectar.Enabled = False
                    MessageBox.Show("El lote: " & txtFolio.Text.Trim & " del Registro Patronal: " & _cveRegPat.Trim & " ya existe.", "Cargando Archivo : NO SE PUEDE CARGAR ARCHIVO", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If

            '###Evalua Fecha
            If _encontradoRP = True And _encontradoFol = True Then
                For Each sLine In sarrayList
                    If _encontradoFec = False Then
                        If InStr(sLine.Trim(), "Fecha y hora de recep") <> 0 Then
                            pos = InStr(sLine.Trim(), "Fecha y hora de recep")
                            ' The reception date is taken as 20 characters starting at column 36
                            ' of the first matching line. The text is stored as is, not parsed.
                            txtFecha.Text = Mid(sLine.Trim(), 36, 20)
                            _encontradoFec = True
                        End If
                    End If
                Next
                If _encontradoFec = False Then
                    btnAfectar.Enabled = False
                    MessageBox.Show("No encontro Fecha.", "Cargando Archivo", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    btnAfectar.Enabled = True
                End If
            End If
            If _encontradoRP = True And _encontradoFol = True And _encontradoFec = True Then
                '###carga Tabla Temporal
                '###Borra Carga
                CLS_CATALOGOS.BorraCargaTrabajadoresIDSE(FiltroEmpresa.Trim, _cveRegPat.Trim, txtFolio.Text.Trim)
                dtTRABAJADORES = CLS_CATALOGOS.GetTrabajadoresEmpresaRegPatronalIDSE(FiltroEmpresa.Trim, _cveRegPat.Trim)

                Ilinea = False
                For Each sLine In sarrayList
                    ' StreamWriter(path) overwrites the file, so carga_idse.txt ends up holding
                    ' only the last line processed.
                    Dim sw As New System.IO.StreamWriter(ArchiveSalida2)
                    sw.WriteLine("Linea : " & sLine.Trim())
                    sw.Close()
                    ' Once a line contains "IDSE 04", that line and every line after it are
                    ' skipped, because Ilinea is never reset. Only lines before that marker can
                    ' produce movements.
                    If InStr(sLine.Trim(), "IDSE 04") <> 0 Then
                        Ilinea = True
                    End If
                    If Ilinea = False Then
                        If Not dtTRABAJADORES.Rows Is Nothing Then
                            For rc = 0 To dtTRABAJADORES.Rows.Count - 1
                                dr = dtTRABAJADORES.Rows(rc)
                                Try
                                    ' A value that cannot be turned into a String, such as a
                                    ' database null, stops the load here with a message naming the
                                    ' worker key.
                                    cvetra = dr.Item("CLAVE_TRABAJADOR")
                                    nomtra = dr.Item("NOMBRE")
                                    noma1 = dr.Item("NUMERO_AFILIACION")
                                Catch ex As Exception
                                    MessageBox.Show("Error en Trabajador : " & Convert.ToString(dr.Item("CLAVE_TRABAJADOR")).Trim(), "Cargando Archivo", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    btnAfectar.Enabled = False
                                    Exit Sub
                                End Try
                                ' This is a substring match, so one line can store rows for
                                ' several workers if their affiliation numbers occur in it. A
                                ' blank affiliation number never matches.
                                If noma1.Trim() <> "" AndAlso InStr(sLine.Trim(), noma1.Trim()) <> 0 Then

                                    ' The first character of the line is stored as the movement
                                    ' type.
                                    afimov = Mid(sLine.Trim(), 1, 1)
                                    pos = InStr(sLine.Trim, "/")
                                    ' The movement date is the 10 characters starting two before
                                    ' the first "/". A "/" at 20 gives Mid(line, 18, 10), for
                                    ' example "15/06/2016".
                                    fcha = Mid(sLine.Trim(), pos - 2, 10)
                                    ' The supervisor value is the single character 11 positions
                                    ' after that first "/".
                                    Supervisor = Mid(sLine.Trim(), pos + 11, 1)
                                    ' The salary runs from just after the first "$" to two
                                    ' characters past the first "." after it. For example, "$" at
                                    ' 40 and "." at 44 give Mid(line, 41, 6) = "350.75".
                                    pos = InStr(sLine.Trim(), "$") + 1
                                    pos2 = InStr(pos, sLine.Trim, ".") + 3
                                    noma2 = Mid(sLine.Trim(), pos, (pos2 - pos))
                                    ' If CDate or CDbl cannot parse the text, the outer Catch ends
                                    ' the whole load and deletes the rows already stored.
                                    CLS_CATALOGOS.CargaTrabajadoresIDSE(FiltroEmpresa.Trim, _cveRegPat.Trim, cvetra.Trim, nomtra.Trim, noma1, txtFolio.Text.Trim, txtFecha.Text.Trim, afimov.Trim(), CDate(fcha.Trim()), Supervisor.Trim, CDbl(noma2.Trim))
                                    _encontradoTrab = True
                                End If
                            Next
                        End If
                    End If
                Next
                ' Rows are read back and shown only when at least one worker matched. btnOtra
                ' stays disabled until the load is applied.
                If _encontradoTrab = False Then
                    btnAfectar.Enabled = False
                    MessageBox.Show("No encontro Trabajador.", "Cargando Archivo", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    btnAfectar.Enabled = True
                    btnOtra.Enabled = False
                    TomaDatos()
                End If
            End If

        Catch Exc As Exception
            btnAfectar.Enabled = False
            ' Rows are deleted again only if at least one was stored, so a load that fails leaves
            ' nothing half-stored for this key.
            If _encontradoTrab = True Then
                CLS_CATALOGOS.BorraCargaTrabajadoresIDSE(FiltroEmpresa.Trim, _cveRegPat.Trim, txtFolio.Text.Trim)
            End If
            MessageBox.Show("LayOut_ :" & Exc.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Path, browse and apply are switched together. Load passes False when the user has no
    ''' companies.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        txtPath.Enabled = Valor
        btnExaminar.Enabled = Valor
        btnAfectar.Enabled = Valor
    End Sub
    Private Sub FiltraPorEmpresa()
        txtPath.Text = ""
        txtRegPat.Text = ""
        ' Changing the company drops the current path and registration, so a file has to be loaded
        ' again before it can be applied.
        btnAfectar.Enabled = False

        ' SelectedValue is CLAVE_COMPANIA because of the ValueMember set in
        ' SetCatalogosGenerales_.
        FiltroEmpresa = CStr(cmbEmpresa.SelectedValue)
        dtREGISTROPAT = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoSucursalesRegPatronalPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
    End Sub
    Private Sub SetTableStyle_()
        Try
            dgDatos.AllowNavigation = True
            Dim tbc_CLAVE_EMPRESA As DataGridTextBoxColumn
            ' Adds columns to the first table style defined for dgDatos. If none exists, the
            ' exception is caught and only shown.
            Dim OBJ As DataGridTableStyle = dgDatos.TableStyles.Item(0)
            tbc_CLAVE_EMPRESA = New DataGridTextBoxColumn
            ' Each MappingName must match a column name in the table returned by
            ' GetCargaTrabajadoresIDSE, or that column stays empty.
            tbc_CLAVE_EMPRESA.MappingName = "CLAVE_TRABAJADOR"
            tbc_CLAVE_EMPRESA.HeaderText = "Clave"
            tbc_CLAVE_EMPRESA.Alignment = HorizontalAlignment.Left
            tbc_CLAVE_EMPRESA.Width = 57
            OBJ.GridColumnStyles.Add(tbc_CLAVE_EMPRESA)
            tbc_CLAVE_EMPRESA = New DataGridTextBoxColumn
            tbc_CLAVE_EMPRESA.MappingName = "NOMBRE"
            tbc_CLAVE_EMPRESA.HeaderText = "Nombre"
            tbc_CLAVE_EMPRESA.Alignment = HorizontalAlignment.Left
            tbc_CLAVE_EMPRESA.Width = 215
            tbc_CLAVE_EMPRESA.NullText = ""
            OBJ.GridColumnStyles.Add(tbc_CLAVE_EMPRESA)
            tbc_CLAVE_EMPRESA = New DataGridTextBoxColumn
            tbc_CLAVE_EMPRESA.MappingName = "AFILIACION"
            tbc_CLAVE_EMPRESA.HeaderText = "Afiliacion"
            tbc_CLAVE_EMPRESA.Alignment = HorizontalAlignment.Left
            tbc_CLAVE_EMPRESA.Width = 78
            tbc_CLAVE_EMPRESA.NullText = ""
            OBJ.GridColumnStyles.Add(tbc_CLAVE_EMPRESA)
            tbc_CLAVE_EMPRESA = New DataGridTextBoxColumn
            tbc_CLAVE_EMPRESA.MappingName = "TIPO_MOV"
            tbc_CLAVE_EMPRESA.HeaderText = "Movimiento"
            tbc_CLAVE_EMPRESA.Alignment = HorizontalAlignment.Left
            tbc_CLAVE_EMPRESA.Width = 76
            tbc_CLAVE_EMPRESA.NullText = ""
            OBJ.GridColumnStyles.Add(tbc_CLAVE_EMPRESA)
            tbc_CLAVE_EMPRESA = New DataGridTextBoxColumn
            tbc_CLAVE_EMPRESA.MappingName = "FECHA_MOV"
            tbc_CLAVE_EMPRESA.HeaderText = "Fecha Mov."
            tbc_CLAVE_EMPRESA.Alignment = HorizontalAlignment.Left
            tbc_CLAVE_EMPRESA.Width = 76
            tbc_CLAVE_EMPRESA.NullText = ""
            tbc_CLAVE_EMPRESA.Format = "dd/MM/yyyy"
            OBJ.GridColumnStyles.Add(tbc_CLAVE_EMPRESA)
            tbc_CLAVE_EMPRESA = New DataGridTextBoxColumn
            tbc_CLAVE_EMPRESA.MappingName = "SUELDO"
            tbc_CLAVE_EMPRESA.HeaderText = "Sueldo"
            tbc_CLAVE_EMPRESA.Alignment = HorizontalAlignment.Right
            tbc_CLAVE_EMPRESA.Width = 62
            tbc_CLAVE_EMPRESA.NullText = ""
            ' Sueldo is shown with thousands separators and two decimals. 1234.5 is shown as
            ' 1,234.50.
            tbc_CLAVE_EMPRESA.Format = "#,##0.00"
            OBJ.GridColumnStyles.Add(tbc_CLAVE_EMPRESA)
            tbc_CLAVE_EMPRESA = New DataGridTextBoxColumn
            tbc_CLAVE_EMPRESA.MappingName = "CAUSA_BAJA"
            tbc_CLAVE_EMPRESA.HeaderText = "Causa Baja"
            tbc_CLAVE_EMPRESA.Alignment = HorizontalAlignment.Left
            tbc_CLAVE_EMPRESA.Width = 74
            tbc_CLAVE_EMPRESA.NullText = ""
            OBJ.GridColumnStyles.Add(tbc_CLAVE_EMPRESA)
            ' The grid is read-only, so stored rows cannot be edited here.
            OBJ.ReadOnly = True
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub
    Private Sub TomaDatos()
        ' Reads back the rows just stored under the same three-part key, so the grid shows what
        ' was saved, not the raw file.
        dtDATOS = CLS_CATALOGOS.GetCargaTrabajadoresIDSE(FiltroEmpresa.Trim, _cveRegPat.Trim, txtFolio.Text.Trim)
        If Not dtDATOS Is Nothing AndAlso dtDATOS.Rows.Count > 0 Then
            btnAfectar.Enabled = True
            ' The count uses thousands separators. 1250 rows show as "Movimientos: 1,250".
            Label7.Text = "Movimientos: " & Format(dtDATOS.Rows.Count, "#,##0")
            dgDatos.DataSource = dtDATOS
            dgDatos.Select(0)
        Else
            btnAfectar.Enabled = False
            Label7.Text = "Movimientos: 0"
            dgDatos.DataSource = Nothing
        End If
    End Sub

    Private Sub btnAfectar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAfectar.Click
        ' Apply is disabled first so the same load cannot be applied twice. Print and "another
        ' file" become available at once.
        btnAfectar.Enabled = False
        btnImprimir.Enabled = True
        btnOtra.Enabled = True
        Dim errores As Integer
        ' The call returns how many rows failed. Any count above zero opens the errors dialog and
        ' enables the errors button for later viewing.
        errores = CLS_CATALOGOS.AfectaCargaTrabajadoresIDSE(FiltroEmpresa.Trim, _cveRegPat.Trim, txtFolio.Text.Trim)
        If errores > 0 Then
            btnErrores.Enabled = True
            MessageBox.Show("Se presentaron errores", "Cargando Archivo", MessageBoxButtons.OK, MessageBoxIcon.Error)
            MostrarErrores()
        Else
            MessageBox.Show("Afectacion realizada satisfactoriamente", "Cargando Archivo", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
    Private Sub MostrarErrores()
        ' The errors form gets the same key plus display text for its header. It is shown modally
        ' and disposed when closed.
        Dim frm_err As New NL9J0011
        frm_err.RegpatronalDesc = txtRegPat.Text.Trim
        frm_err.Folio = txtFolio.Text.Trim
        frm_err.Fecha = txtFecha.Text.Trim
        frm_err.Regpat = _cveRegPat.Trim
        frm_err.Cveemp = FiltroEmpresa.Trim
        frm_err.ShowDialog()
        frm_err.Dispose()
    End Sub

    Private Sub btnImprimir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnImprimir.Click
        Try

            Dim aceptado As String
            ' A header record for type "B" is created before the report opens. The report receives
            ' the same type and key as parameters.
            aceptado = CLS_CATALOGOS.CreaEncabezadoIDSE(FiltroEmpresa.Trim, _cveRegPat.Trim, txtFolio.Text.Trim, "B", txtFecha.Text.Trim)

            Dim report As NL9J0010_R
            report = New NL9J0010_R()

            Dim CR As New CR_VISOR
            ' ReporteLogon is called on the report before its parameters are set and it is shown.
            CR.ReporteLogon(report)
            report.SetParameterValue("@CLAVE_EMPRESA", FiltroEmpresa.Trim)
            report.SetParameterValue("@REGPATRONAL", _cveRegPat.Trim)
            report.SetParameterValue("@LOTE", txtFolio.Text.Trim)
            report.SetParameterValue("@LOTE_FECHA", txtFecha.Text.Trim)
            report.SetParameterValue("@TIPO", "B")

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

            ' The viewer is modal. The viewer and the report are both disposed only after it
            ' closes.
            CR.crvVisor.ReportSource = report
            CR.ShowDialog()
            CR.Dispose()
            report.Dispose()
        Catch ex As Exception
            MessageBox.Show("btnImprimir_Click :" & ex.Message)
        End Try
    End Sub

    Private Sub btnErrores_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnErrores.Click
        MostrarErrores()
    End Sub

    Private Sub btnOtra_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOtra.Click
        ' Resets the screen for a new file. The stored data and the company selection are left
        ' untouched.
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

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Reloads registrations only after Load has finished its own setup.
        If _lcontinua = True Then FiltraPorEmpresa()
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Converts a file at a fixed path. The returned text is not used.
        CvertPDFtoTEXTO("C:\OPERACION_ESPIRIT\Prueba_Idse\SKU-02-20160606 1612HRS_Lote_167638686.pdf")

    End Sub
    Private Function CvertPDFtoTEXTO(PdfFileName As String) As String
        Dim sText As String = ""
        ' Pages are 1-based in PdfReader, so the loop runs from 1 to NumberOfPages.
        Dim reader As New PdfReader(PdfFileName)
        Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()

        Dim sFileName As String = System.IO.Path.GetFileNameWithoutExtension(PdfFileName)
        Dim sDirectory As String = System.IO.Path.GetDirectoryName(PdfFileName)
        ' The output goes beside the PDF with its extension changed. For example, C:\x\lote.pdf
        ' gives C:\x\lote.txt, overwriting any file already there.
        sFileName = sDirectory & "\" & sFileName & ".txt"

        For page As Integer = 1 To reader.NumberOfPages
            ' A new strategy is made for each page because SimpleTextExtractionStrategy keeps
            ' accumulating text. Reusing one would repeat earlier pages in the output.
            strategy = New SimpleTextExtractionStrategy()
            ' Pages are joined with no separator added between them.
            sText += PdfTextExtractor.GetTextFromPage(reader, page, strategy)
        Next

        Dim writer As New System.IO.StreamWriter(sFileName)
        'Write a line of text
        writer.Write(sText)
        'Close the stream
        writer.Close()

        reader.Close()

        ' Returns the same text that was written to the .txt file.
        Return sText

    End Function

End Class
End Namespace
