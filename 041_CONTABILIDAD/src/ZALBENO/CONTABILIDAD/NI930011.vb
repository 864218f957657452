' Builds a payroll accounting entry for the company, payroll type and period set through the
' properties, then shows it in two grids and can export it to an Excel workbook. On load, the form
' styles both grids and calls CLS_CONTABILIDAD.GeneraPolizaElectronica. It then reads back a
' worker/UUID table and an entry-line table, and shows the totals and differences taken from the
' first row of each. When there is no error flag it also finds or creates a UUID group and records
' it against the entry. The buttons are enabled only when there is no error and both differences
' are zero. Every property must be set before the form is shown, because Load reads them all.
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices 'Excel
Imports LORVAVEX.Zalbeno.BusinessLayer

Namespace ZALBENO.CONTABILIDAD
    Public Class NI930011

        ''' <summary>
        ''' Input parameters copied in through the properties. Load calls Trim on every string one,
        ''' including _DesNom, because IIf evaluates both branches. A Nothing value in any of them
        ''' therefore throws as soon as the form loads.
        ''' </summary>
        Private _CveEmp As String
        Private _DesEmp As String
        Private _TipNom As String
        Private _DesNom As String
        Private _CvePer As String
        Private _CadSuc As String
        Private _Agrupa As String
        ''' <summary>
        ''' This user-entered range is used when _TipNom is "F". Otherwise _FecIniPer/_FecFinPer are
        ''' sent to generation, while this range still appears in the titles whenever _CvePer is
        ''' blank.
        ''' </summary>
        Private _FecIni As Date
        Private _FecFin As Date

        ''' <summary>
        ''' Chooses the output layout. Only value 0 (the XLS layout) is handled, both in Load and in
        ''' btnGenerar_Click.
        ''' </summary>
        Private _Interfase As Integer
        Private _FecPol As Date
        ''' <summary>
        ''' Worker rows returned after generation. Row 0 also carries SUMA_NOMINA, SUMA_UUID,
        ''' SUMA_DIFERENCIA, ERROR and ID_RECIBONET, which drive the labels and the validation.
        ''' </summary>
        Private dtTRAB As DataTable
        ''' <summary>
        ''' Entry lines returned after generation. Row 0 also carries TOTAL_CARGO, TOTAL_CREDITO and
        ''' TOTAL_DIFERENCIA. This is the table exported to Excel through dgPoliza.
        ''' </summary>
        Private dtPOLIZA As DataTable
        ''' <summary>
        ''' The long title is shown in lblPoliza and sent as the group description. The short one is
        ''' cut to 50 characters when it is sent as the group name.
        ''' </summary>
        Private _TituloPoliza As String
        Private _TituloCorto As String

        ''' <summary>
        ''' Number of entry lines. It is used as the "of N" part of the export progress text.
        ''' </summary>
        Private _Registros As Integer
        Private _FecIniPer As Date
        Private _FecFinPer As Date
        Private _FecPago As Date

#Region " Properties "

        ''' <summary>
        ''' Must be assigned before Show, since the Load handler branches on it to pick grid columns
        ''' and the save filter.
        ''' </summary>
        Public Property Interfase() As Integer
            Get
                Return _Interfase
            End Get
            Set(ByVal Value As Integer)
                _Interfase = Value
            End Set
        End Property

        Public Property CveEmp() As String
            Get
                Return _CveEmp
            End Get
            Set(ByVal Value As String)
                _CveEmp = Value
            End Set
        End Property

        Public Property DesEmp() As String
            Get
                Return _DesEmp
            End Get
            Set(ByVal Value As String)
                _DesEmp = Value
            End Set
        End Property

        Public Property TipNom() As String
            Get
                Return _TipNom
            End Get
            Set(ByVal Value As String)
                _TipNom = Value
            End Set
        End Property

        Public Property DesNom() As String
            Get
                Return _DesNom
            End Get
            Set(ByVal Value As String)
                _DesNom = Value
            End Set
        End Property

        Public Property CvePer() As String
            Get
                Return _CvePer
            End Get
            Set(ByVal Value As String)
                _CvePer = Value
            End Set
        End Property

        Public Property CadSuc() As String
            Get
                Return _CadSuc
            End Get
            Set(ByVal Value As String)
                _CadSuc = Value
            End Set
        End Property

        Public Property Agrupa() As String
            Get
                Return _Agrupa
            End Get
            Set(ByVal Value As String)
                _Agrupa = Value
            End Set
        End Property

        Public Property FecIni() As Date
            Get
                Return _FecIni
            End Get
            Set(ByVal Value As Date)
                _FecIni = Value
            End Set
        End Property

        Public Property FecFin() As Date
            Get
                Return _FecFin
            End Get
            Set(ByVal Value As Date)
                _FecFin = Value
            End Set
        End Property

        Public Property FecIniPer() As Date
            Get
                Return _FecIniPer
            End Get
            Set(ByVal Value As Date)
                _FecIniPer = Value
            End Set
        End Property

        Public Property FecFinPer() As Date
            Get
                Return _FecFinPer
            End Get
            Set(ByVal Value As Date)
                _FecFinPer = Value
            End Set
        End Property

        Public Property FecPol() As Date
            Get
                Return _FecPol
            End Get
            Set(ByVal Value As Date)
                _FecPol = Value
            End Set
        End Property

        ''' <summary>
        ''' Payment date that is forwarded only to GeneraPolizaElectronica.
        ''' </summary>
        Public Property Fecpago() As Date
            Get
                Return _FecPago
            End Get
            Set(ByVal Value As Date)
                _FecPago = Value
            End Set
        End Property

#End Region ' Properties

        ''' <summary>
        ''' InitializeComponent creates the grids, labels and dialog that Load and the style methods
        ''' use, so it has to run before the form loads.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            'El Diseñador de Windows Forms requiere esta llamada.
            InitializeComponent()

        End Sub

#Region " Otros Procedimientos y Funciones "

        ''' <summary>
        ''' The order matters here. Both grids receive their column styles before
        ''' SetCatalogosGenerales_ binds data to them, so the bound tables display through those
        ''' styles.
        ''' </summary>
        Private Sub NI930011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            ' Hides the progress controls. btnGenerar is enabled here, but SetCatalogosGenerales_
            ' recomputes it at the end of Load.
            HabilitaGenerando(False)
            SetTableStyle_Trabajadores()

            ' Any value other than 0 leaves dgPoliza without added column styles and
            ' SaveFileDialog1 without a filter.
            Select Case _Interfase

                Case 0
                    SetTableStyle_SINF_XLS() 'XLS SINF
                    ' Both filter entries match *.xls only.
                    SaveFileDialog1.Filter = "xls files (*.xls)|*.xls|All files (*.xls)|*.xls"

            End Select

            SetCatalogosGenerales_()

        End Sub

        ''' <summary>
        ''' Generates the entry and loads the results. If the error flag is "NO", it links the UUID
        ''' list to a group. Finally it enables or disables the two buttons from the error flag and
        ''' the two differences.
        ''' </summary>
        Private Sub SetCatalogosGenerales_()

            Dim dr As DataRow
            Dim dClave As Double
            Dim dRegistros As Double
            Dim sError As String
            Dim lstUUID As New List(Of String)
            Dim strIdUUID As String
            Dim iIdGuardata As Integer
            Dim iIdReciboNet As Integer

            Dim oGruposComprobantesBAL As New CLS_GruposComprobantesBAL

            lblEmpresa.Text = "Empresa: " & _CveEmp.Trim & " - " & _DesEmp.Trim
            ' Worked example: with TipNom "Q", DesNom "SEMANAL" and CvePer "05", the title is
            ' "NOMINA SEMANAL Periodo: 05 (start al end)". With TipNom "F" the first word is
            ' "FINIQUITOS" instead. With a blank CvePer the text becomes "Del start al end", built
            ' from _FecIni/_FecFin.
            _TituloPoliza = IIf(_TipNom.Trim = "F", "FINIQUITOS", "NOMINA") & " " & IIf(_CvePer.Trim = "", "Del " & _FecIni.ToString("dd/MM/yyyy") & " al " & _FecFin.ToString("dd/MM/yyyy"), _DesNom.Trim & " Periodo: " & _CvePer.Trim & " (" & _FecIniPer.ToString("dd/MM/yyyy") & " al " & _FecFinPer.ToString("dd/MM/yyyy") & ")")
            ' With CvePer "05" this gives "NOMINA  Periodo 05", with two spaces, because the
            ' branch text already starts with a space.
            _TituloCorto = IIf(_TipNom.Trim = "F", "FINIQUITOS", "NOMINA") & " " & IIf(_CvePer.Trim = "", "Del " & _FecIni.ToString("dd/MM/yyyy") & " al " & _FecFin.ToString("dd/MM/yyyy"), " Periodo " & _CvePer.Trim)
            lblPoliza.Text = _TituloPoliza.Trim

            ' Finiquitos ("F") use the user-entered range, and every other payroll type uses the
            ' period's range. Both dates are then passed to generation and to the UUID group
            ' lookup and update.
            Dim dtFecIni As Date = IIf(_TipNom.Trim = "F", _FecIni, _FecIniPer)
            Dim dtFecFin As Date = IIf(_TipNom.Trim = "F", _FecFin, _FecFinPer)

            ' The two getters below take no arguments, so they must be called after this call,
            ' which is the only one that receives the selection parameters.
            CLS_CONTABILIDAD.GeneraPolizaElectronica(_CveEmp.Trim, _TipNom.Trim, _CvePer.Trim, _CadSuc.Trim, dtFecIni, dtFecFin, _Agrupa.Trim, _Interfase, _FecPol, _FecPago)

            dtTRAB = CLS_CONTABILIDAD.GetPolizaElectronicaTrabajadores

            ' A Nothing or empty worker table falls to the Else branch. That branch forces sError
            ' to "SI", which later disables both buttons.
            If Not (dtTRAB Is Nothing) AndAlso (dtTRAB.Rows.Count > 0) Then
                Me.dgTrabajadores.DataSource = dtTRAB
                Me.dgTrabajadores.Select(0)
                lblRegistros.Text = "Registros : " & Format(dtTRAB.Rows.Count, "###,###,##0")

                ' The totals and flags are taken from the first worker row only.
                dr = dtTRAB.Rows(0)

                lblTotalNomina.Text = "Total Nomina : " & _
                                      Format(IIf(Not (IsDBNull(dr("SUMA_NOMINA"))), dr("SUMA_NOMINA"), 0), "###,###,##0.00")
                lblTotalUUID.Text = "Total UUID : " & _
                                    Format(IIf(Not (IsDBNull(dr("SUMA_UUID"))), dr("SUMA_UUID"), 0), "###,###,##0.00")
                ' dClave holds the payroll-versus-UUID difference, not a key, and it defaults to 0
                ' when null. Any nonzero value later keeps both buttons disabled.
                dClave = IIf(Not (IsDBNull(dr("SUMA_DIFERENCIA"))), dr("SUMA_DIFERENCIA"), 0)

                ' Only a trimmed "NO" lets the UUID group step run. A null ERROR is treated as
                ' "NO".
                sError = IIf(Not (IsDBNull(dr("ERROR"))), dr("ERROR"), "NO")

                ' One text entry per worker row, in table order. Duplicates are kept.
                lstUUID = CreaListaUUID(dtTRAB)
                ' The first row's ID_RECIBONET (0 when null) is turned into the id passed to group
                ' creation.
                iIdReciboNet = IIf(Not (IsDBNull(dr("ID_RECIBONET"))), dr("ID_RECIBONET"), 0)
                iIdGuardata = oGruposComprobantesBAL.GetRecibosIdGuardata(iIdReciboNet)

                If sError.Trim = "NO" Then

                    ' Looks for a group already recorded for this same selection and entry date. A
                    ' result of "0" or "-1" means none was found, so a new group is created below.
                    strIdUUID = CLS_CONTABILIDAD.BuscaGpoUUIDPolizaElectronica(_CveEmp.Trim, _TipNom.Trim, _CvePer.Trim, dtFecIni, dtFecFin, _FecPol, _Agrupa.Trim)

                    If strIdUUID = "0" Or strIdUUID = "-1" Then
                        ' The reply holds the new id before the first "|". For example, "123|..."
                        ' keeps "123". The reply must contain a "|", because with none InStr
                        ' returns 0 and Mid is asked for a length of -1, which throws.
                        strIdUUID = oGruposComprobantesBAL.GetIDGruposUUID(0, Mid(_TituloCorto, 1, 50), _TituloPoliza, lstUUID, iIdGuardata)
                        strIdUUID = Mid(strIdUUID, 1, InStr(strIdUUID, "|") - 1)
                        ' A new-group id of "-1" marks a failure and sets sError to "SI". That
                        ' disables both buttons at the end of this method.
                        sError = IIf(strIdUUID.Trim = "-1", "SI", "NO")
                    End If

                    ' CInt requires the id text to be numeric. The group id is stored against the
                    ' same selection keys used in the lookup above.
                    CLS_CONTABILIDAD.AfectaGpoUUIDPolizaElectronica(_CveEmp.Trim, _TipNom.Trim, _CvePer.Trim, dtFecIni, dtFecFin, _FecPol, _Agrupa.Trim, CInt(strIdUUID))

                End If
            Else
                ' With no worker data the labels are reset and the error flag is forced, so
                ' nothing can be generated.
                Me.dgTrabajadores.DataSource = Nothing
                lblRegistros.Text = "Registros : 0"
                lblTotalNomina.Text = "Total Nomina : 0"
                lblTotalUUID.Text = "Total UUID : 0"
                dClave = 0
                sError = "SI"
            End If

            dtPOLIZA = CLS_CONTABILIDAD.GetPolizaElectronicaPoliza

            If Not (dtPOLIZA Is Nothing) AndAlso (dtPOLIZA.Rows.Count > 0) Then
                Me.dgPoliza.DataSource = dtPOLIZA
                Me.dgPoliza.Select(0)
                ' Stored for ExportaDataGridToExcel's progress text.
                _Registros = dtPOLIZA.Rows.Count
                lblRegistrosPol.Text = "Registros : " & Format(_Registros, "###,###,##0")

                dr = dtPOLIZA.Rows(0)

                lblCargos.Text = "Cargos : " & _
                                      Format(IIf(Not (IsDBNull(dr("TOTAL_CARGO"))), dr("TOTAL_CARGO"), 0), "###,###,##0.00")
                lblCreditos.Text = "Creditos : " & _
                                      Format(IIf(Not (IsDBNull(dr("TOTAL_CREDITO"))), dr("TOTAL_CREDITO"), 0), "###,###,##0.00")
                ' dRegistros holds the entry's difference total, not a count, and defaults to 0
                ' when null.
                dRegistros = IIf(Not (IsDBNull(dr("TOTAL_DIFERENCIA"))), dr("TOTAL_DIFERENCIA"), 0)

                PbProgreso.Value = 0
                ' The export sets Value to 1 through the row count, so Maximum must equal the row
                ' count. It is only set when there are entry lines.
                PbProgreso.Maximum = dtPOLIZA.Rows.Count
            Else
                Me.dgPoliza.DataSource = Nothing
                lblRegistrosPol.Text = "Registros : 0"
                lblCargos.Text = "Cargos : 0"
                lblCreditos.Text = "Creditos : 0"
                dRegistros = 0
            End If

            lblDiferencia.Text = "Diferencia : " & Format(dClave, "###,###,##0.00")
            lblDiferenciaPol.Text = "Diferencia : " & Format(dRegistros, "###,###,##0.00")

            ' On error both buttons are disabled. Otherwise both are enabled only when both
            ' differences are zero; for example, dClave 0.00 and dRegistros 12.50 disables both.
            ' btnGenerar is then recomputed from the file path alone, so on first load, with an
            ' empty path, it stays disabled until btnArchivo supplies a path.
            If sError = "SI" Then
                btnGenerar.Enabled = IIf(sError = "SI", False, True)
                btnArchivo.Enabled = IIf(sError = "SI", False, True)
            Else
                btnGenerar.Enabled = IIf(dClave <> 0 Or dRegistros <> 0, False, True)
                btnArchivo.Enabled = IIf(dClave <> 0 Or dRegistros <> 0, False, True)

                btnGenerar.Enabled = IIf(txtRutaArchivo.Text.Trim = "", False, True)
            End If

        End Sub

        ''' <summary>
        ''' btnArchivo is only reachable when validation passed. Cancelling the dialog keeps any
        ''' previous path.
        ''' </summary>
        Private Sub btnArchivo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnArchivo.Click
            Dim result As DialogResult = Me.SaveFileDialog1.ShowDialog()     ' Show the dialog.

            If (result = DialogResult.OK) Then
                txtRutaArchivo.Text = SaveFileDialog1.FileName
            End If

            ' The path alone now decides btnGenerar, so a non-blank path enables it.
            btnGenerar.Enabled = IIf(txtRutaArchivo.Text.Trim = "", False, True)

        End Sub

        ''' <summary>
        ''' Shows the progress controls and disables btnGenerar for the export. The export calls
        ''' HabilitaGenerando(False) when it finishes or fails. Its early exit for an unbound grid
        ''' does not, so the progress controls stay visible and btnGenerar stays disabled.
        ''' </summary>
        Private Sub btnGenerar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGenerar.Click

            HabilitaGenerando(True)

            Select Case _Interfase

                Case 0
                    ExportaDataGridToExcel(Me.dgPoliza)

            End Select

        End Sub

        ''' <summary>
        ''' True shows the progress label and bar and disables btnGenerar. False hides them and
        ''' re-enables btnGenerar, whatever the validation had decided.
        ''' </summary>
        Private Sub HabilitaGenerando(ByVal Valor As Boolean)
            lblGenerando.Visible = Valor
            PbProgreso.Visible = Valor
            btnGenerar.Enabled = Not (Valor)
        End Sub

        ''' <summary>
        ''' Requires a UUID column in dt. Each row's value is formatted as text and added in row
        ''' order.
        ''' </summary>
        Private Function CreaListaUUID(ByVal dt As DataTable) As List(Of String)
            Dim lstUUID As New List(Of String)
            Dim fila As DataRow

            For Each fila In dt.Rows
                lstUUID.Add(String.Format("{0}", fila("UUID")))
            Next

            Return lstUUID
        End Function

        ''' <summary>
        ''' Writes the grid's bound table to a new Excel workbook through late-bound COM automation.
        ''' Column order, headers and source columns all come from the grid's first table style. Row
        ''' 1 holds the headers, and each DataTable row follows from row 2. The workbook is then
        ''' saved to the chosen path and left open.
        ''' </summary>
        Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
            Dim objXL As Object
            Dim iTitulo As Integer = 0
            Dim tCel As Integer = 0
            Dim CellText As String
            Dim r As Integer = 1 'Renglón , aquí empezó a escribir el renglón 1
            Dim indexcolumn As Integer = 0
            ' Each array holds 201 entries (indexes 0 to 200). A style with more columns than that
            ' would throw, and the catch block below reports it.
            Dim aTituloColumnas(200) As String
            Dim aNombreColumnas(200) As String

            Dim rw As DataRow
            Dim rMaximo As Integer
            Dim col As Integer
            Dim dc As DataColumn
            Dim sTitulo As String
            Dim FMT As Long = -4143

            Try

                ' When the grid is unbound the method returns without restoring the controls set
                ' by HabilitaGenerando(True).
                If Datos.DataSource Is Nothing Then
                    MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                Else
                    ' This message box blocks until the user confirms, and only then does Excel
                    ' start.
                    MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

                rMaximo = 1
                tCel = 0
                indexcolumn = 0

                ' Each column style contributes a header (written to row 1) and a mapping name
                ' (used to read the row value). Only these styled columns are exported.
                If Not Datos.TableStyles(0) Is Nothing Then
                    With Datos.TableStyles(0)
                        Dim dgcs As DataGridColumnStyle
                        For Each dgcs In .GridColumnStyles
                            aTituloColumnas(indexcolumn) = dgcs.HeaderText
                            aNombreColumnas(indexcolumn) = dgcs.MappingName
                            indexcolumn += 1
                        Next
                    End With
                End If

                ' Starts Excel through late binding, so Excel must be installed. Every call on
                ' objXL below is resolved at run time.
                objXL = CreateObject("Excel.Application")
                ' The thread culture is switched to en-US before values are written into cells and
                ' is not restored. Later Format calls on this thread use en-US as well.
                Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

                With objXL
                    .SheetsInNewWorkbook = 1
                    .Workbooks.Add
                    .Worksheets(1).Select

                    ' Excel columns are 1-based, hence the +1.
                    For tCel = 0 To indexcolumn - 1
                        sTitulo = aTituloColumnas(tCel)
                        .Cells(r, tCel + 1).Value = sTitulo
                    Next

                    r += 1
                    ' DataSource must be a DataTable for this cast. Values come from the table
                    ' itself, not from the grid's formatted display.
                    For Each rw In CType(Datos.DataSource, DataTable).Rows
                        iTitulo = 1
                        tCel = 0

                        ' For 3 data rows, r runs 2, 3, 4, so Value runs 1, 2, 3 and the text ends
                        ' at "Generando 3 / 3". This matches Maximum set in
                        ' SetCatalogosGenerales_.
                        Me.PbProgreso.Value = r - 1
                        Me.lblGenerando.Text = "Generando " & Format(Me.PbProgreso.Value, "###,###,##0") & " / " & Format(Me._Registros, "###,###,##0")

                        For col = 0 To indexcolumn - 1
                            ' Each mapping name must match a column of the bound table. A missing
                            ' name throws, which jumps to the catch block that quits Excel.
                            .Cells(r, col + 1).Value = rw(aNombreColumnas(col).Trim)
                        Next
                        r += 1
                    Next

                    ' Excel is made visible before saving, and on success the workbook stays open
                    ' for the user.
                    objXL.Visible = True 'True para demostrar que si lo generó y lo dejo abierto
                    ' Saves to the path from txtRutaArchivo with empty passwords and no backup. An
                    ' invalid path throws into the catch block.
                    objXL.ActiveWorkbook.SaveAs(fileName:=txtRutaArchivo.Text.Trim, FileFormat:=FMT, Password:="", WriteResPassword:="", ReadOnlyRecommended:=False, CreateBackup:=False)

                End With

                HabilitaGenerando(False)

            Catch ex As Exception
                ' On failure, alerts are turned off so Quit does not prompt to save. Any error
                ' from quitting is ignored so that the original message is still shown.
                HabilitaGenerando(False)
                If objXL IsNot Nothing Then
                    Try
                        objXL.DisplayAlerts = False
                        objXL.Quit()
                    Catch
                    End Try
                End If
                MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
            Finally
                If objXL IsNot Nothing Then
                    ' Runs on success and failure alike. On success Excel keeps running because
                    ' Quit is not called; only this process's COM reference is released.
                    Marshal.ReleaseComObject(objXL)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Appends six columns to the grid's existing first table style. Their mapping names must
        ''' match the worker table's columns. The grid is then made read-only. Running this twice
        ''' would add the columns again. Errors are shown in a message box instead of being raised.
        ''' </summary>
        Private Sub SetTableStyle_Trabajadores()
            '  Parametrizamos los estilos de tabla
            Try
                Dim columna As DataGridTextBoxColumn 'columnas del datagrid
                dgTrabajadores.AllowNavigation = True
                With dgTrabajadores.TableStyles.Item(0)
                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "CLAVE_TRABAJADOR"
                    columna.HeaderText = "Clave"
                    columna.Alignment = HorizontalAlignment.Left
                    columna.Width = 60
                    .GridColumnStyles.Add(columna)

                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "NOM_TRB"
                    columna.HeaderText = "Nombre"
                    columna.Alignment = HorizontalAlignment.Left
                    columna.Width = 260
                    columna.NullText = ""
                    .GridColumnStyles.Add(columna)

                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "TOTAL_PAGADO"
                    columna.HeaderText = "Pago Nomina"
                    columna.Alignment = HorizontalAlignment.Right
                    columna.Width = 80
                    columna.NullText = ""
                    ' Format only affects how the grid displays the value, and the underlying
                    ' decimal is unchanged.
                    columna.Format = "###,##0.00"
                    .GridColumnStyles.Add(columna)

                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "UUID"
                    columna.HeaderText = "UUID"
                    columna.Alignment = HorizontalAlignment.Left
                    columna.Width = 255
                    columna.NullText = ""
                    .GridColumnStyles.Add(columna)

                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "UUID_PAGADO"
                    columna.HeaderText = "Pago UUID"
                    columna.Alignment = HorizontalAlignment.Right
                    columna.Width = 80
                    columna.NullText = ""
                    columna.Format = "###,##0.00"
                    .GridColumnStyles.Add(columna)

                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "DIFERENCIA"
                    columna.HeaderText = "Diferencia"
                    columna.Alignment = HorizontalAlignment.Right
                    columna.Width = 75
                    columna.NullText = ""
                    columna.Format = "###,##0.00"
                    .GridColumnStyles.Add(columna)

                    .ReadOnly = True
                End With

            Catch ex As Exception
                MessageBox.Show("SetTableStyle_ : " & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Alternate entry-line layout with eleven columns, where CARGOS and CREDITOS come right
        ''' after CUENTA. It follows the same append-to-first-style pattern as the other style
        ''' methods.
        ''' </summary>
        Private Sub SetTableStyle_SINF_DBF()
            '  Parametrizamos los estilos de tabla
            Try
                Dim columna As DataGridTextBoxColumn 'columnas del datagrid
                dgPoliza.AllowNavigation = True
                With dgPoliza.TableStyles.Item(0)
                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "FECHA"
                    columna.HeaderText = "FECHA"
                    columna.Alignment = HorizontalAlignment.Left
                    columna.Width = 60
                    .GridColumnStyles.Add(columna)

                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "CUENTA"
                    columna.HeaderText = "CUENTA"
                    columna.Alignment = HorizontalAlignment.Left
                    columna.Width = 100
                    columna.NullText = ""
                    .GridColumnStyles.Add(columna)

                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "CARGOS"
                    columna.HeaderText = "CARGOS"
                    columna.Alignment = HorizontalAlignment.Right
                    columna.Width = 80
                    columna.NullText = ""
                    columna.Format = "###,##0.00"
                    .GridColumnStyles.Add(columna)

                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "CREDITOS"
                    columna.HeaderText = "CREDITOS"
                    columna.Alignment = HorizontalAlignment.Right
                    columna.Width = 80
                    columna.NullText = ""
                    columna.Format = "###,##0.00"
                    .GridColumnStyles.Add(columna)

                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "DEPTO"
                    columna.HeaderText = "DEPTO"
                    columna.Alignment = HorizontalAlignment.Left
                    columna.Width = 70
                    columna.NullText = ""
                    .GridColumnStyles.Add(columna)

                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "ORIGEN"
                    columna.HeaderText = "ORIGEN"
                    columna.Alignment = HorizontalAlignment.Left
                    columna.Width = 70
                    columna.NullText = ""
                    .GridColumnStyles.Add(columna)

                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "REFERN"
                    columna.HeaderText = "REFERN"
                    columna.Alignment = HorizontalAlignment.Left
                    columna.Width = 70
                    columna.NullText = ""
                    .GridColumnStyles.Add(columna)

                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "FHAPAGO"
                    columna.HeaderText = "FHAPAGO"
                    columna.Alignment = HorizontalAlignment.Left
                    columna.Width = 70
                    columna.NullText = ""
                    .GridColumnStyles.Add(columna)

                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "REFERC"
                    columna.HeaderText = "REFERC"
                    columna.Alignment = HorizontalAlignment.Left
                    columna.Width = 200
                    columna.NullText = ""
                    .GridColumnStyles.Add(columna)

                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "MONIVA"
                    columna.HeaderText = "MONIVA"
                    columna.Alignment = HorizontalAlignment.Left
                    columna.Width = 70
                    columna.NullText = ""
                    .GridColumnStyles.Add(columna)

                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "TOTFAC"
                    columna.HeaderText = "TOTFAC"
                    columna.Alignment = HorizontalAlignment.Left
                    columna.Width = 70
                    columna.NullText = ""
                    .GridColumnStyles.Add(columna)

                    .ReadOnly = True
                End With

            Catch ex As Exception
                MessageBox.Show("SetTableStyle_SINF_DBF : " & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' XLS layout for the entry grid, with thirteen columns. Because the export reads the
        ''' grid's first table style, this order also fixes the Excel column order. Since each
        ''' header equals its mapping name, the Excel header row shows the table's column names.
        ''' </summary>
        Private Sub SetTableStyle_SINF_XLS()
            '  Parametrizamos los estilos de tabla
            Try
                Dim columna As DataGridTextBoxColumn 'columnas del datagrid
                dgPoliza.AllowNavigation = True
                With dgPoliza.TableStyles.Item(0)
                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "FECHA"
                    columna.HeaderText = "FECHA"
                    columna.Alignment = HorizontalAlignment.Left
                    columna.Width = 60
                    .GridColumnStyles.Add(columna)

                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "CUENTA"
                    columna.HeaderText = "CUENTA"
                    columna.Alignment = HorizontalAlignment.Left
                    columna.Width = 100
                    columna.NullText = ""
                    .GridColumnStyles.Add(columna)

                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "DEPTO"
                    columna.HeaderText = "DEPTO"
                    columna.Alignment = HorizontalAlignment.Left
                    columna.Width = 70
                    columna.NullText = ""
                    .GridColumnStyles.Add(columna)

                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "ReferenciaDescripcion"
                    columna.HeaderText = "ReferenciaDescripcion"
                    columna.Alignment = HorizontalAlignment.Left
                    columna.Width = 200
                    columna.NullText = ""
                    .GridColumnStyles.Add(columna)

                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "CARGOS"
                    columna.HeaderText = "CARGOS"
                    columna.Alignment = HorizontalAlignment.Right
                    columna.Width = 80
                    columna.NullText = ""
                    ' The number format only applies on screen, and Excel receives the raw value.
                    columna.Format = "###,##0.00"
                    .GridColumnStyles.Add(columna)

                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "CREDITOS"
                    columna.HeaderText = "CREDITOS"
                    columna.Alignment = HorizontalAlignment.Right
                    columna.Width = 80
                    columna.NullText = ""
                    columna.Format = "###,##0.00"
                    .GridColumnStyles.Add(columna)

                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "ReferenciaNumerica"
                    columna.HeaderText = "ReferenciaNumerica"
                    columna.Alignment = HorizontalAlignment.Right
                    columna.Width = 80
                    columna.NullText = ""
                    .GridColumnStyles.Add(columna)

                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "FechaPagoFactura"
                    columna.HeaderText = "FechaPagoFactura"
                    columna.Alignment = HorizontalAlignment.Right
                    columna.Width = 80
                    columna.NullText = ""
                    .GridColumnStyles.Add(columna)

                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "SerieReferencia"
                    columna.HeaderText = "SerieReferencia"
                    columna.Alignment = HorizontalAlignment.Right
                    columna.Width = 80
                    columna.NullText = ""
                    .GridColumnStyles.Add(columna)

                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "OrigenPoliza"
                    columna.HeaderText = "OrigenPoliza"
                    columna.Alignment = HorizontalAlignment.Left
                    columna.Width = 70
                    columna.NullText = ""
                    .GridColumnStyles.Add(columna)

                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "MONIVA"
                    columna.HeaderText = "MONIVA"
                    columna.Alignment = HorizontalAlignment.Left
                    columna.Width = 70
                    columna.NullText = ""
                    .GridColumnStyles.Add(columna)

                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "TOTFAC"
                    columna.HeaderText = "TOTFAC"
                    columna.Alignment = HorizontalAlignment.Left
                    columna.Width = 70
                    columna.NullText = ""
                    .GridColumnStyles.Add(columna)

                    columna = New DataGridTextBoxColumn
                    columna.MappingName = "UUID"
                    columna.HeaderText = "UUID"
                    columna.Alignment = HorizontalAlignment.Left
                    columna.Width = 250
                    columna.NullText = ""
                    .GridColumnStyles.Add(columna)

                    ' Read-only keeps the displayed entry lines from being edited before export.
                    .ReadOnly = True
                End With

            Catch ex As Exception
                MessageBox.Show("SetTableStyle_SINF_XLS : " & ex.Message)
            End Try

        End Sub

#End Region ' Otros Procedimientos y Funciones


    End Class
End Namespace
