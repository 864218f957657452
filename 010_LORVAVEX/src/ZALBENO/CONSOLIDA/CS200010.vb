' Runs a one-shot consolidation that copies configured tables from every origin database into a
' single destination database and records each step in an optional text log. On load, the form
' reads the configuration and the origin and destination lists from CLS_GENERAL. It binds those
' lists to two read-only grids and enables Button5 only when the log path checks out and both
' lists have rows. Button5 drives Proseso_Consolida through nine fixed steps: purge, log cleanup,
' four migration kinds, payroll backups, profile setup and a final log cleanup. Every step shares
' _HUBOERROR, _etiqueta and _cadenaError and writes through llenalog. Each CLS_GENERAL call that
' returns True is treated as a failure, which is flagged and logged, and the run moves on.
Namespace ZALBENO.CONSOLIDA
''' <summary>
''' Holds the origin and destination lists loaded once in TomaCatalogo, plus the run-wide error flag
''' that Proseso_Consolida resets and every step may set.
''' </summary>
Public Class CS200010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Origin databases, one row per base with a "bases" column. Every migration step loops over
    ''' these rows, so an empty table makes those steps do nothing.
    ''' </summary>
    Dim dtORIGEN As New DataTable
    ''' <summary>
    ''' Destination rows. Only the first row with a non-empty "bases" value is used, and it is
    ''' copied into _base_destino.
    ''' </summary>
    Dim dtDESTINO As New DataTable
    ''' <summary>
    ''' Table catalogue refilled by DepuraBaseDatos on every run. It supplies the TABLA, TIPO,
    ''' DESCRIPCION and INICIALISA columns.
    ''' </summary>
    Dim dtTABLAS As New DataTable
    ''' <summary>
    ''' Configuration read in TomaCatalogo. Only row 0 is consulted, for the CREA_LOG and RUTA_LOG
    ''' columns.
    ''' </summary>
    Dim dtCONFIG As New DataTable
    Dim _usuario As String
    Public Property usuario() As String
        Get
            Return _usuario
        End Get

        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property
    ''' <summary>
    ''' Name of the destination database, trimmed wherever it is used. Proseso_Consolida calls .Trim
    ''' on it directly, so a run needs TomaCatalogo to have found a destination row.
    ''' </summary>
    Dim _base_destino As String
    ''' <summary>
    ''' Scratch text reused by every step to build the line it is about to log. It carries nothing
    ''' from one step to the next.
    ''' </summary>
    Dim _etiqueta As String
    Dim _CreaLOG As Boolean
    Dim _RutaLOG As String
    ''' <summary>
    ''' Text of the most recent failure, rebuilt and logged at each failure. Only the final result
    ''' of the run is kept in _HUBOERROR.
    ''' </summary>
    Dim _cadenaError As String
    ''' <summary>
    ''' Set to False at the start of Proseso_Consolida and set True by any failed call in any step.
    ''' When it is True at the end of the run, Label4 is shown.
    ''' </summary>
    Dim _HUBOERROR As Boolean

#Region " Código generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' Show is called first so the form is on screen while the catalogue queries run and any error
    ''' boxes appear. The grid styles must be added before TomaCatalogo binds the data, so their
    ''' "bases" columns apply when rows arrive.
    ''' </summary>
    Private Sub CS200010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Me.Show()
            SetTableStyleO_()
            SetTableStyleD_()
            Label4.Visible = False
            ProgressBar1.Visible = False
            Label5.Visible = False
            ' Any exception from TomaCatalogo is caught there, so this handler only catches
            ' failures in the UI setup above.
            SetCatalogosGenerales()
        Catch ex As Exception
            MessageBox.Show("CS200010_Load : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Disposing the form closes it. Proseso_Consolida disables this button for the length of a
    ''' run, so the form cannot be torn down mid-consolidation.
    ''' </summary>
    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCerrar.Click
        Dispose(True)
    End Sub

    Private Sub SetCatalogosGenerales()
        TomaCatalogo()
    End Sub

    ''' <summary>
    ''' Both log settings must be read before ValidaRUTA, because that check uses _CreaLOG and
    ''' _RutaLOG. If the configuration has no rows, Rows(0) throws, and the error is shown by the
    ''' Catch below with nothing bound.
    ''' </summary>
    Private Sub TomaCatalogo()
        Try
            dtCONFIG = CLS_GENERAL.GetConfig
            _CreaLOG = dtCONFIG.Rows(0)("CREA_LOG")
            _RutaLOG = dtCONFIG.Rows(0)("RUTA_LOG")

            Label3.Text = ""
            ' When the path check fails, neither grid is bound and ValidaReg is not called.
            ' Button5 then stays disabled, because ValidaRUTA has already turned it off.
            If ValidaRUTA() Then

                ' The directory from configuration becomes a fixed file name. For example,
                ' RUTA_LOG "C:\logs " becomes "C:\logs\log_consolida.txt" after the trim. When
                ' logging is off, this path is still built but llenalog never writes to it.
                _RutaLOG = _RutaLOG.Trim & "\log_consolida.txt"

                Label3.Text = "Salida LOG : " & _RutaLOG.Trim

                RichTextBox1.Enabled = _CreaLOG
                RichTextBox1.Clear()
                ' Label2 is visible only when logging is off, and the log box is enabled only when
                ' logging is on.
                Label2.Visible = Not _CreaLOG

                ' "O" and "D" select the origin and destination lists from CLS_GENERAL. Each grid
                ' is bound only when its list has rows, leaving an empty grid otherwise.
                dtORIGEN = CLS_GENERAL.GetBases("O")
                dtDESTINO = CLS_GENERAL.GetBases("D")

                If Not dtORIGEN Is Nothing AndAlso dtORIGEN.Rows.Count > 0 Then
                    dgOrigen.DataSource = dtORIGEN
                    dgOrigen.Select(0)
                End If
                If Not dtDESTINO Is Nothing AndAlso dtDESTINO.Rows.Count > 0 Then
                    dgDestino.DataSource = dtDESTINO
                    dgDestino.Select(0)
                    'buscamos la base de destino
                    Dim dr() As System.Data.DataRow = dtDESTINO.Select("bases <> ''")
                    ' Picks the first destination row whose bases is not the empty string. If none
                    ' matches, _base_destino keeps its previous value, which on first load is
                    ' Nothing.
                    If dr.Length > 0 Then _base_destino = dr(0)("bases")
                End If
                ' Runs only after both tables are loaded, so it can decide from their row counts
                ' whether consolidation may start.
                ValidaReg()

            End If

        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Adds one read-only "Bases" column to the origin grid. The column relies on the grid already
    ''' having a table style at index 0. If it has none, the exception is reported in a message box
    ''' and the grid keeps its default layout.
    ''' </summary>
    Private Sub SetTableStyleO_()
        Try
            dgOrigen.AllowNavigation = True

            Dim ts1 As DataGridTableStyle
            Dim c1 As DataGridTextBoxColumn

            ts1 = dgOrigen.TableStyles(0)
            c1 = New DataGridTextBoxColumn
            ' The mapping name must match the column that GetBases returns. The consolidation
            ' loops read the same "bases" column.
            c1.MappingName = "bases"
            c1.HeaderText = "Bases"
            c1.Alignment = HorizontalAlignment.Left
            c1.Width = 200
            ts1.GridColumnStyles.Add(c1)
            ts1.ReadOnly = True

        Catch ex As Exception
            MessageBox.Show("SetTableStyleO_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same layout as SetTableStyleO_, applied to the destination grid through its own table style
    ''' at index 0.
    ''' </summary>
    Private Sub SetTableStyleD_()
        Try
            dgDestino.AllowNavigation = True

            Dim ts2 As DataGridTableStyle
            Dim c2 As DataGridTextBoxColumn

            ts2 = dgDestino.TableStyles(0)
            c2 = New DataGridTextBoxColumn
            c2.MappingName = "bases"
            c2.HeaderText = "Bases"
            c2.Alignment = HorizontalAlignment.Left
            c2.Width = 200
            ts2.GridColumnStyles.Add(c2)
            ts2.ReadOnly = True

        Catch ex As Exception
            MessageBox.Show("SetTableStyleD_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Enables the run button only when both the origin and the destination lists have at least one
    ''' row. Otherwise it warns the user that the database configuration needs checking.
    ''' </summary>
    Private Sub ValidaReg()
        Dim origen, destino As Integer

        ' IIf yields 1 or 0 here, so the bitwise And below acts as a logical And. For example, 1
        ' And 1 is 1 (True) and enables Button5, while 1 And 0 is 0 (False) disables it and shows
        ' the warning.
        origen = IIf(Not dtORIGEN Is Nothing AndAlso dtORIGEN.Rows.Count > 0, 1, 0)
        destino = IIf(Not dtDESTINO Is Nothing AndAlso dtDESTINO.Rows.Count > 0, 1, 0)

        If origen And destino Then
            Button5.Enabled = True
        Else
            Button5.Enabled = False
            MessageBox.Show("Revisar configuracion de bases", "Presione el botón para continuar", _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)

        End If
    End Sub

    ''' <summary>
    ''' Returns True without any checks when logging is off. With logging on, it fails when the
    ''' trimmed path is empty or the directory does not exist. On failure it also disables Button5
    ''' and shows the reason.
    ''' </summary>
    Public Function ValidaRUTA() As Boolean
        ValidaRUTA = True
        If _CreaLOG Then
            If Len(_RutaLOG.Trim) = 0 Then
                Button5.Enabled = False
                ValidaRUTA = False
                MessageBox.Show("Debe asignar ruta para archivo LOG", "Presione el botón para continuar", _
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                If Not System.IO.Directory.Exists(_RutaLOG.Trim) Then
                    Button5.Enabled = False
                    ValidaRUTA = False
                    MessageBox.Show("NO EXISTE La ruta " & _RutaLOG.Trim & " del archivo LOG", "Presione el botón para continuar", _
                                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Any exception that escapes a step ends the whole run here. The progress indicators are
    ''' hidden and closing is allowed again, but Button5 stays disabled, so another run needs the
    ''' form to be reopened.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Try
            Proseso_Consolida()
        Catch ex As Exception
            ProgressBar1.Visible = False
            Label5.Visible = False
            btnCerrar.Enabled = True
            MessageBox.Show("Proseso_Consolida : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Steps run strictly in order on the UI thread, and each step loops over every origin base. A
    ''' step that reports a failure does not stop the run, because failures only set _HUBOERROR. An
    ''' exception, however, skips all remaining steps and the final message, unless it is raised
    ''' inside ConsolidaConfiguraPerfiles, which catches its own.
    ''' </summary>
    Private Sub Proseso_Consolida()

        ' Both buttons are locked for the length of the run. Only btnCerrar is re-enabled at the
        ' end, so the consolidation can run once per opening of the form.
        Button5.Enabled = False
        btnCerrar.Enabled = False
        ProgressBar1.Visible = True
        Label5.Visible = True
        ' The flag is reset here so that Label4 at the end reflects this run only.
        _HUBOERROR = False

        llenalog("Iniciando")
        llenalog("")

        'paso 01: Depuracion de Base de datos
        Label5.Text = "Depuracion de Base de Datos (1/9)"
        llenalog("")
        llenalog("Depuracion de Base de Datos : " & _base_destino.Trim)
        llenalog("")

        ' The destination tables are purged before anything is copied into them.
        DepuraBaseDatos()

        ProgressBar1.Value = 1

        'paso 02: Depuracion de Archivo LOG
        Label5.Text = "Depuracion de Archivo LOG (2/9)"
        llenalog("")
        llenalog("Depuracion de Archivo LOG Inicio : " & _base_destino.Trim)
        llenalog("")
        ' The log cleanup for the destination database runs twice: here before any data is
        ' migrated, and again as step 9 after the profile configuration.
        If CLS_GENERAL.DepuracionLog(_base_destino.Trim, "E") Then
            _HUBOERROR = True
            _cadenaError = "** ERROR ** DepuracionLog Base Destino : " & _base_destino.Trim
            llenalog(_cadenaError)
        End If

        ProgressBar1.Value = 2

        'paso 03: Consolidacion de Books Directos
        Label5.Text = "Consolidacion de Books Directos (3/9)"
        llenalog("")
        llenalog("Consolidacion de Books Directos")
        llenalog("")

        ' Each migration step below calls CLS_GENERAL.GetTablasMigrar with a different pair of
        ' codes, which selects the table list for that step. The pairs are "B","T"; "T","T";
        ' "B","S"; and "T","S".
        ConsolidaBookDirectos()

        ProgressBar1.Value = 3

        'paso 04: Consolidacion de Tablas Directas
        Label5.Text = "Consolidacion de Tablas Directas (4/9)"
        llenalog("")
        llenalog("Consolidacion de Tablas Directas")
        llenalog("")

        ConsolidaTablasDirectas()

        ProgressBar1.Value = 4

        'paso 05: Consolidacion de Books Detallados
        Label5.Text = "Consolidacion de Books Detallados (5/9)"
        llenalog("")
        llenalog("Consolidacion de Books Detallados")
        llenalog("")

        ' Detailed books are dispatched by table code to specific CLS_GENERAL routines, unlike the
        ' direct books, which all go through MigrarTabla.
        ConsolidaBookDetallados()

        ProgressBar1.Value = 5

        'paso 06: Consolidacion de Tablas Detalladas
        Label5.Text = "Consolidacion de Tablas Detalladas (6/9)"
        llenalog("")
        llenalog("Consolidacion de Tablas Detalladas")
        llenalog("")

        ConsolidaTablasDetalladas()

        ProgressBar1.Value = 6

        'paso 07: Consolidacion de Tablas de Respaldos
        Label5.Text = "Consolidacion de Tablas Respaldos DT (7/9)"
        llenalog("")
        llenalog("Consolidacion de Tablas Respaldos DT")
        llenalog("")

        ' Payroll backup tables are discovered per origin from its periods rather than read from
        ' the migration catalogue.
        ConsolidaTablasDTTRABNOMI()

        ProgressBar1.Value = 7

        'paso 08: Configuracion de Perfiles
        Label5.Text = "Configura Perfiles (8/9)"
        llenalog("")
        llenalog("Configura Perfiles")
        llenalog("")

        ' This step takes no origin base. It runs once per consolidation, after every origin has
        ' been migrated.
        ConsolidaConfiguraPerfiles()

        ProgressBar1.Value = 8

        'paso 09: Depuracion de LOG
        Label5.Text = "Depuracion de Archivo LOG (9/9)"
        llenalog("")
        llenalog("Depuracion de Archivo LOG Final : " & _base_destino.Trim)
        llenalog("")
        If CLS_GENERAL.DepuracionLog(_base_destino.Trim, "E") Then
            _HUBOERROR = True
            _cadenaError = "** ERROR ** DepuracionLog Base Destino : " & _base_destino.Trim
            llenalog(_cadenaError)
        End If

        ProgressBar1.Value = 9

        llenalog("")
        llenalog("Terminado")
        llenalog("")

        ' The indicators are hidden on every successful finish. When a failure was flagged, Label4
        ' is shown as well, before the completion message appears.
        ProgressBar1.Visible = False
        Label5.Visible = False

        If _HUBOERROR Then
            ProgressBar1.Visible = False
            Label5.Visible = False
            Label4.Visible = True
        End If
        MessageBox.Show("Consolidacion Terminada")
        btnCerrar.Enabled = True

    End Sub

    ''' <summary>
    ''' Appends one line to RichTextBox1 and rewrites the whole log file from the box's contents, so
    ''' the file always matches the box. Nothing happens when logging is off. Empty strings become
    ''' blank separator lines without a timestamp.
    ''' </summary>
    Private Sub llenalog(ByVal cadena As String)
        If _CreaLOG Then
            ' A non-empty line gets the date and time appended after two spaces. For example,
            ' "Iniciando" becomes "Iniciando  <short date>  14:05:09", using the local short-date
            ' format and a 24-hour clock.
            If cadena.Trim <> "" Then
                cadena = cadena.Trim & "  " & Now.Date.ToShortDateString & "  " & Format(DateTime.Now, "HH:mm:ss")
            End If
            ' After appending, the caret moves to the end and the box takes focus, which keeps the
            ' newest line in view.
            RichTextBox1.AppendText(cadena & vbCrLf)
            RichTextBox1.SelectionStart = Len(RichTextBox1.Text)
            RichTextBox1.Focus()
            ' The run is synchronous on the UI thread, so processing pending messages here is what
            ' lets the box and progress bar repaint between steps.
            Application.DoEvents()
            ' SaveFile writes the full text each time rather than appending to the file. Each call
            ' therefore costs more as the log grows, and an earlier file at the same path is
            ' replaced on the first logged line.
            RichTextBox1.SaveFile(_RutaLOG, RichTextBoxStreamType.PlainText)
        End If
    End Sub

    ''' <summary>
    ''' Purges destination tables listed by GetTablas according to TIPO. "B" rows purge a pair of
    ''' tables and "T" rows purge one table. Rows of any other type are passed over without a log
    ''' entry.
    ''' </summary>
    Private Sub DepuraBaseDatos()
        Dim _tabla, _inicialisa, _nombre, _TIPO, _nombre_etq As String

        dtTABLAS = CLS_GENERAL.GetTablas

        If Not dtTABLAS Is Nothing AndAlso dtTABLAS.Rows.Count > 0 Then
            For Each dr0 As DataRow In dtTABLAS.Rows
                _tabla = dr0("TABLA")
                _TIPO = dr0("TIPO")
                _nombre = dr0("DESCRIPCION")
                _inicialisa = dr0("INICIALISA")


                ' For example, TABLA "46" with TIPO "B" purges "dbENC46" and "dbDET46". With
                ' DESCRIPCION "X" the log label reads "dbENC46(X)", and with an empty description
                ' it reads "dbENC46".
                Select Case _TIPO.Trim
                    Case "B"
                        _nombre_etq = "dbENC" & _tabla.Trim
                        _etiqueta = _nombre_etq & IIf(_nombre.Trim <> "", "(" & _nombre.Trim & ")", "")
                        llenalog("   Depurando: " & _etiqueta)
                        If CLS_GENERAL.Depura_Tabla(_nombre_etq.Trim, _inicialisa.Trim, _TIPO.Trim, _tabla.Trim) Then
                            _HUBOERROR = True
                            _cadenaError = "** ERROR ** DepuraBaseDatos " & _nombre_etq.Trim
                            llenalog(_cadenaError)
                        End If
                        _nombre_etq = "dbDET" & _tabla.Trim
                        _etiqueta = _nombre_etq & IIf(_nombre.Trim <> "", "(" & _nombre.Trim & ")", "")
                        llenalog("   Depurando: " & _etiqueta)
                        ' The second table of a book pair is purged with an empty type and table
                        ' number. Only the dbENC table receives the TIPO and TABLA values.
                        If CLS_GENERAL.Depura_Tabla(_nombre_etq.Trim, _inicialisa.Trim, "", "") Then
                            _HUBOERROR = True
                            _cadenaError = "** ERROR ** DepuraBaseDatos " & _nombre_etq.Trim
                            llenalog(_cadenaError)
                        End If
                    ' A "T" row names the physical table directly, so no prefix is added.
                    Case "T"
                        _nombre_etq = _tabla.Trim
                        _etiqueta = _nombre_etq & IIf(_nombre.Trim <> "", "(" & _nombre.Trim & ")", "")
                        llenalog("   Depurando: " & _etiqueta)
                        If CLS_GENERAL.Depura_Tabla(_nombre_etq.Trim, _inicialisa.Trim, _TIPO.Trim, "") Then
                            _HUBOERROR = True
                            _cadenaError = "** ERROR ** DepuraBaseDatos " & _nombre_etq.Trim
                            llenalog(_cadenaError)
                        End If
                End Select
            Next dr0
        End If

    End Sub

    ''' <summary>
    ''' Copies every direct book table (catalogue codes "B","T") from each origin into the
    ''' destination through MigrarTabla, using the name "dbENC" plus TABLA. Once all origins are
    ''' done, it calls AfectaCONFBLOQ once per table.
    ''' </summary>
    Private Sub ConsolidaBookDirectos()
        Dim _base, _tabla, _nom_corto, _unavez As String

        'se recuperan tablas a migrar de books directos
        Dim dt0 As DataTable = CLS_GENERAL.GetTablasMigrar("B", "T")

        ' Origins form the outer loop, so one origin's tables are all migrated before the next
        ' origin starts. UNAVEZ is passed through to MigrarTabla unchanged.
        If Not dtORIGEN Is Nothing AndAlso dtORIGEN.Rows.Count > 0 Then
            For Each drDES As DataRow In dtORIGEN.Rows
                _base = drDES("bases")
                llenalog("")
                llenalog("Origen: " & _base)
                llenalog("")

                If Not dt0 Is Nothing AndAlso dt0.Rows.Count > 0 Then
                    For Each dr As DataRow In dt0.Rows
                        _tabla = dr("TABLA")
                        _unavez = dr("UNAVEZ")
                        _nom_corto = "dbENC" & _tabla.Trim
                        _etiqueta = _base.Trim & " - " & _nom_corto.Trim & " en " & _base_destino.Trim
                        llenalog(_etiqueta)
                        If CLS_GENERAL.MigrarTabla(_base.Trim, _nom_corto.Trim, _unavez.Trim) Then
                            _HUBOERROR = True
                            _cadenaError = "** ERROR ** ConsolidaBookDirectos : " & _base.Trim & " - " & _nom_corto.Trim
                            llenalog(_cadenaError)
                        End If
                    Next dr
                End If
            Next drDES
        End If


        'Ahora afecta la tabla de Configuracion de bloqueos
        llenalog("")
        ' This loop runs once per catalogue table, however many origins there are. In its error
        ' text, _base holds whatever the origin loop assigned last.
        If Not dt0 Is Nothing AndAlso dt0.Rows.Count > 0 Then
            For Each dr As DataRow In dt0.Rows
                _tabla = dr("TABLA")
                _nom_corto = "dbENC" & _tabla.Trim
                _etiqueta = "Afectando CONF_BLOQ : " & _nom_corto.Trim
                llenalog(_etiqueta)
                If CLS_GENERAL.AfectaCONFBLOQ(_tabla.Trim) Then
                    _HUBOERROR = True
                    _cadenaError = "** ERROR ** ConsolidaBookDirectos Actualiza NUM_DOC: " & _base.Trim & " - " & _nom_corto.Trim
                    llenalog(_cadenaError)
                End If
            Next dr
        End If

    End Sub

    ''' <summary>
    ''' Migrates detailed books (catalogue codes "B","S") per origin. Each table code must have its
    ''' own Case below. A code that the catalogue returns without a Case is flagged as an error and
    ''' not migrated.
    ''' </summary>
    Private Sub ConsolidaBookDetallados()
        Dim _base, _tabla, _nom_corto, _unavez As String

        'se recuperan tablas a migrar de books detallados
        Dim dt0 As DataTable = CLS_GENERAL.GetTablasMigrar("B", "S")

        If Not dtORIGEN Is Nothing AndAlso dtORIGEN.Rows.Count > 0 Then
            For Each drOri As DataRow In dtORIGEN.Rows
                _base = drOri("bases")
                llenalog("")
                llenalog("Origen: " & _base)
                llenalog("")

                If Not dt0 Is Nothing AndAlso dt0.Rows.Count > 0 Then
                    For Each dr As DataRow In dt0.Rows
                        _tabla = dr("TABLA")
                        _unavez = dr("UNAVEZ")
                        _nom_corto = "dbENC" & _tabla.Trim
                        _etiqueta = _base.Trim & " - " & _nom_corto.Trim & " en " & _base_destino.Trim
                        llenalog(_etiqueta)
                        ' The dispatch uses the raw TABLA code, although the log label above shows
                        ' it with the "dbENC" prefix.
                        Select Case _tabla.Trim
                            Case "4" 'Factores de Integracion
                                If CLS_GENERAL.MigrarTablaDetalle(_base.Trim, _tabla.Trim, _unavez.Trim) Then
                                    _HUBOERROR = True
                                    _cadenaError = "** ERROR ** ConsolidaBookDetallados / MigrarTablaDetalle : " & _base.Trim & " - " & _tabla.Trim
                                    llenalog(_cadenaError)
                                End If
                            ' Code "46" goes to MigraTiposNomina, which receives only the origin
                            ' base, without the table code or UNAVEZ.
                            Case "46" 'Tipos de Nomina
                                If CLS_GENERAL.MigraTiposNomina(_base.Trim) Then
                                    _HUBOERROR = True
                                    _cadenaError = "** ERROR ** ConsolidaBookDetallados / MigraTiposNomina : " & _base.Trim
                                    llenalog(_cadenaError)
                                End If
                            ' Code "77" goes to MigraABCTrabajadores, which likewise takes only
                            ' the origin base.
                            Case "77" 'Fonacot
                                If CLS_GENERAL.MigraABCTrabajadores(_base.Trim) Then
                                    _HUBOERROR = True
                                    _cadenaError = "** ERROR ** ConsolidaBookDetallados / MigraABCTrabajadores : " & _base.Trim
                                    llenalog(_cadenaError)
                                End If

                            Case "89" 'Vales
                                If CLS_GENERAL.MigrarTablaDetalle(_base.Trim, _tabla.Trim, _unavez.Trim) Then
                                    _HUBOERROR = True
                                    _cadenaError = "** ERROR ** ConsolidaBookDetallados / MigrarTablaDetalle : " & _base.Trim & " - " & _tabla.Trim
                                    llenalog(_cadenaError)
                                End If
                            Case "97" 'Bajas
                                If CLS_GENERAL.MigrarTablaDetalle(_base.Trim, _tabla.Trim, _unavez.Trim) Then
                                    _HUBOERROR = True
                                    _cadenaError = "** ERROR ** ConsolidaBookDetallados / MigrarTablaDetalle : " & _base.Trim & " - " & _tabla.Trim
                                    llenalog(_cadenaError)
                                End If
                            Case "121" 'Confia
                                If CLS_GENERAL.MigrarTablaDetalle(_base.Trim, _tabla.Trim, _unavez.Trim) Then
                                    _HUBOERROR = True
                                    _cadenaError = "** ERROR ** ConsolidaBookDetallados / MigrarTablaDetalle : " & _base.Trim & " - " & _tabla.Trim
                                    llenalog(_cadenaError)
                                End If
                            Case "122" 'Movimientos Percepciones
                                If CLS_GENERAL.MigrarTablaDetalle(_base.Trim, _tabla.Trim, _unavez.Trim) Then
                                    _HUBOERROR = True
                                    _cadenaError = "** ERROR ** ConsolidaBookDetallados / MigrarTablaDetalle : " & _base.Trim & " - " & _tabla.Trim
                                    llenalog(_cadenaError)
                                End If
                            Case "123" 'Movimientos Deducciones
                                If CLS_GENERAL.MigrarTablaDetalle(_base.Trim, _tabla.Trim, _unavez.Trim) Then
                                    _HUBOERROR = True
                                    _cadenaError = "** ERROR ** ConsolidaBookDetallados / MigrarTablaDetalle : " & _base.Trim & " - " & _tabla.Trim
                                    llenalog(_cadenaError)
                                End If
                            Case "196" 'Movimientos de Cursos de capacitacion
                                If CLS_GENERAL.MigrarTablaDetalle(_base.Trim, _tabla.Trim, _unavez.Trim) Then
                                    _HUBOERROR = True
                                    _cadenaError = "** ERROR ** ConsolidaBookDetallados / MigrarTablaDetalle : " & _base.Trim & " - " & _tabla.Trim
                                    llenalog(_cadenaError)
                                End If
                            ' Any other code counts as a failure, so adding a detailed book to the
                            ' catalogue also requires adding a Case here.
                            Case Else
                                _HUBOERROR = True
                                _cadenaError = "** ERROR ** ConsolidaBookDetallados / En Book : " & _base.Trim & " - " & _tabla.Trim
                                llenalog(_cadenaError)
                        End Select

                    Next dr
                End If
            Next drOri
        End If

    End Sub

    ''' <summary>
    ''' Migrates master/detail table pairs (catalogue codes "T","S") per origin. Each known master
    ''' table is mapped to its detail table and to the key columns that link the two, for example
    ''' dbFINIQUITOS.id to dbRESFINIQUITO.id_finiquito.
    ''' </summary>
    Private Sub ConsolidaTablasDetalladas()
        Dim _base, _tabla, _nom_corto, _unavez As String

        'se recuperan tablas a migrar 
        Dim dt0 As DataTable = CLS_GENERAL.GetTablasMigrar("T", "S")

        If Not dtORIGEN Is Nothing AndAlso dtORIGEN.Rows.Count > 0 Then
            For Each drDES As DataRow In dtORIGEN.Rows
                _base = drDES("bases")
                llenalog("")
                llenalog("Origen: " & _base)
                llenalog("")

                If Not dt0 Is Nothing AndAlso dt0.Rows.Count > 0 Then
                    For Each dr As DataRow In dt0.Rows
                        _tabla = dr("TABLA")
                        _unavez = dr("UNAVEZ")
                        _nom_corto = _tabla.Trim
                        _etiqueta = _base.Trim & " - " & _nom_corto.Trim & " en " & _base_destino.Trim
                        llenalog(_etiqueta)
                        ' Matching is on the exact trimmed table name and is case-sensitive. A
                        ' catalogue entry that names none of the three masters is flagged as an
                        ' error without being migrated.
                        Select Case _tabla.Trim
                            Case "dbFINIQUITOS"
                                If CLS_GENERAL.MigrarTablasMAEDET(_base.Trim, "dbFINIQUITOS", "id", "dbRESFINIQUITO", "id_finiquito") Then
                                    _HUBOERROR = True
                                    _cadenaError = "** ERROR ** ConsolidaTablasDetalladas / MigrarTablasMAEDET : " & _base.Trim & " -  dbFINIQUITOS - dbRESFINIQUITO"
                                    llenalog(_cadenaError)
                                End If
                            Case "dbHORARIO"
                                If CLS_GENERAL.MigrarTablasMAEDET(_base.Trim, "dbHORARIO", "id", "dbHORARIOS", "id_horario") Then
                                    _HUBOERROR = True
                                    _cadenaError = "** ERROR ** ConsolidaTablasDetalladas / MigrarTablasMAEDET : " & _base.Trim & " -  dbHORARIO - dbHORARIOS"
                                    llenalog(_cadenaError)
                                End If
                            Case "dbTRABPRESTAMO"
                                If CLS_GENERAL.MigrarTablasMAEDET(_base.Trim, "dbTRABPRESTAMO", "id", "dbTRABPRESTAMO_ABONO", "id_prestamo") Then
                                    _HUBOERROR = True
                                    _cadenaError = "** ERROR ** ConsolidaTablasDetalladas / MigrarTablasMAEDET : " & _base.Trim & " -  dbTRABPRESTAMO - dbTRABPRESTAMO_ABONO"
                                    llenalog(_cadenaError)
                                End If
                            Case Else
                                _HUBOERROR = True
                                _cadenaError = "** ERROR ** ConsolidaTablasDetalladas / MigrarTablasMAEDET : " & _base.Trim & " - " & _tabla.Trim
                                llenalog(_cadenaError)
                        End Select

                    Next dr
                End If
            Next drDES
        End If

    End Sub

    ''' <summary>
    ''' Copies each plain table (catalogue codes "T","T") from every origin under its own name
    ''' through MigrarTabla, passing UNAVEZ unchanged.
    ''' </summary>
    Private Sub ConsolidaTablasDirectas()
        Dim _base, _tabla, _unavez As String

        'se recuperan tablas a migrar 
        Dim dt0 As DataTable = CLS_GENERAL.GetTablasMigrar("T", "T")

        If Not dtORIGEN Is Nothing AndAlso dtORIGEN.Rows.Count > 0 Then
            For Each drDES As DataRow In dtORIGEN.Rows
                _base = drDES("bases")
                llenalog("")
                llenalog("Origen: " & _base)
                llenalog("")

                If Not dt0 Is Nothing AndAlso dt0.Rows.Count > 0 Then
                    For Each dr As DataRow In dt0.Rows
                        _tabla = dr("TABLA")
                        _unavez = dr("UNAVEZ")
                        _etiqueta = _base.Trim & " - " & _tabla.Trim & " en " & _base_destino.Trim
                        llenalog(_etiqueta)
                        If CLS_GENERAL.MigrarTabla(_base.Trim, _tabla.Trim, _unavez.Trim) Then
                            _HUBOERROR = True
                            _cadenaError = "** ERROR ** ConsolidaTablasDirectas : " & _base.Trim & " - " & _tabla.Trim
                            llenalog(_cadenaError)
                        End If
                    Next dr
                End If
            Next drDES
        End If

    End Sub

    ''' <summary>
    ''' For each origin, reads its periods and backs up two tables per period through
    ''' MigraDTTRABNOMI. An origin with no periods gets only its header lines in the log.
    ''' </summary>
    Private Sub ConsolidaTablasDTTRABNOMI()
        Dim _base, _tabla, _periodo As String
        Dim dtPeriodos As DataTable

        If Not dtORIGEN Is Nothing AndAlso dtORIGEN.Rows.Count > 0 Then
            For Each drDES As DataRow In dtORIGEN.Rows
                _base = drDES("bases")
                llenalog("")
                llenalog("Origen: " & _base)
                llenalog("")
                'primero detectamos los periodos de la base
                dtPeriodos = CLS_GENERAL.GetPeriodos(_base.Trim)
                If Not dtPeriodos Is Nothing AndAlso dtPeriodos.Rows.Count > 0 Then
                    For Each dr As DataRow In dtPeriodos.Rows
                        _periodo = dr("periodo")
                        ' Table names are built from the trimmed period. For example, period "P1"
                        ' gives "dtP1TRAB" here and "dtP1NOMI" below. The base name is passed to
                        ' MigraDTTRABNOMI without trimming, unlike in the other steps.
                        _tabla = "dt" & _periodo.Trim & "TRAB"
                        _etiqueta = _base & " - " & _tabla
                        llenalog("Respaldo Nomina: " & _etiqueta)
                        If CLS_GENERAL.MigraDTTRABNOMI(_base, _tabla.Trim) Then
                            _HUBOERROR = True
                            _cadenaError = "** ERROR ** ConsolidaTablasDTTRABNOMI : " & _base.Trim & " - " & _tabla.Trim
                            llenalog(_cadenaError)
                        End If
                        _tabla = "dt" & _periodo.Trim & "NOMI"
                        _etiqueta = _base & " - " & _tabla
                        llenalog("Respaldo Nomina: " & _etiqueta)
                        If CLS_GENERAL.MigraDTTRABNOMI(_base, _tabla.Trim) Then
                            _HUBOERROR = True
                            _cadenaError = "** ERROR ** ConsolidaTablasDTTRABNOMI : " & _base.Trim & " - " & _tabla.Trim
                            llenalog(_cadenaError)
                        End If
                    Next dr
                End If
            Next drDES
        End If
    End Sub

    ''' <summary>
    ''' Builds the profile configuration in a fixed sequence: one RefUnica initialization, then
    ''' RefUnica assignment for each catalogue code, then the profile integration calls. A failed
    ''' call is flagged and logged, and the sequence continues.
    ''' </summary>
    Private Sub ConsolidaConfiguraPerfiles()

        ' This is the only step that traps its own exceptions. An exception here skips the remaining
        ' perfil calls, is flagged and logged, shows a message box, and the run then continues with
        ' step 9. Exceptions in the other steps end the run and are reported by Button5_Click.
        Try
            'Inicializamos RefUnica y la asignamos a los catálogos perfilables

            llenalog("")
            llenalog("Inicializa RefUnica")
            ' Initialization comes before the assignment calls that follow it. Its failure is only
            ' flagged, so the assignments still run.
            If CLS_GENERAL.MigraInicializaRefUnica() Then
                _HUBOERROR = True
                _cadenaError = "** ERROR ** ConsolidaConfiguraPerfiles / Inicializa RefUnica"
                llenalog(_cadenaError)
            End If
            llenalog("")
            llenalog("RefUnica de Centros de Costo")
            ' The string argument is a catalogue code. Codes "4" and "46" are the same codes that
            ' ConsolidaBookDetallados dispatches as detailed books.
            If CLS_GENERAL.MigraAsignaRefUnica("1") Then
                _HUBOERROR = True
                _cadenaError = "** ERROR ** ConsolidaConfiguraPerfiles / RefUnica de Centros de Costo"
                llenalog(_cadenaError)
            End If
            llenalog("")
            llenalog("RefUnica de Departamentos")
            If CLS_GENERAL.MigraAsignaRefUnica("2") Then
                _HUBOERROR = True
                _cadenaError = "** ERROR ** ConsolidaConfiguraPerfiles / RefUnica de Departamentos"
                llenalog(_cadenaError)
            End If
            llenalog("")
            llenalog("RefUnica de Factores de Integracion")
            If CLS_GENERAL.MigraAsignaRefUnica("4") Then
                _HUBOERROR = True
                _cadenaError = "** ERROR ** ConsolidaConfiguraPerfiles / RefUnica de Factores de Integracion"
                llenalog(_cadenaError)
            End If
            llenalog("")
            llenalog("RefUnica de Puestos")
            If CLS_GENERAL.MigraAsignaRefUnica("5") Then
                _HUBOERROR = True
                _cadenaError = "** ERROR ** ConsolidaConfiguraPerfiles / RefUnica de Puestos"
                llenalog(_cadenaError)
            End If
            llenalog("")
            llenalog("RefUnica de Sucursales")
            If CLS_GENERAL.MigraAsignaRefUnica("7") Then
                _HUBOERROR = True
                _cadenaError = "** ERROR ** ConsolidaConfiguraPerfiles / RefUnica de Sucursales"
                llenalog(_cadenaError)
            End If
            llenalog("")
            llenalog("RefUnica de Tipos de Nomina")
            If CLS_GENERAL.MigraAsignaRefUnica("46") Then
                _HUBOERROR = True
                _cadenaError = "** ERROR ** ConsolidaConfiguraPerfiles / RefUnica de Tipos de Nomina"
                llenalog(_cadenaError)
            End If
            llenalog("")
            llenalog("RefUnica de Empresas")
            If CLS_GENERAL.MigraAsignaRefUnica("102") Then
                _HUBOERROR = True
                _cadenaError = "** ERROR ** ConsolidaConfiguraPerfiles / RefUnica de Empresas"
                llenalog(_cadenaError)
            End If
            llenalog("")
            llenalog("RefUnica de Registros Patronales")
            If CLS_GENERAL.MigraAsignaRefUnica("128") Then
                _HUBOERROR = True
                _cadenaError = "** ERROR ** ConsolidaConfiguraPerfiles / RefUnica de Registros Patronales"
                llenalog(_cadenaError)
            End If
            llenalog("")
            llenalog("Integra Perfil de Empresas")
            ' The profile integrations run after every RefUnica assignment, one routine per
            ' catalogue, none of them taking arguments.
            If CLS_GENERAL.MigraPerfilEmpresas() Then
                _HUBOERROR = True
                _cadenaError = "** ERROR ** ConsolidaConfiguraPerfiles / MigraPerfilEmpresas"
                llenalog(_cadenaError)
            End If
            llenalog("")
            llenalog("Integra Perfil de Sucursales")
            If CLS_GENERAL.MigraPerfilSucursales() Then
                _HUBOERROR = True
                _cadenaError = "** ERROR ** ConsolidaConfiguraPerfiles / MigraPerfilSucursales"
                llenalog(_cadenaError)
            End If
            llenalog("")
            llenalog("Integra Perfil de Factores Integracion")
            If CLS_GENERAL.MigraPerfilFactores() Then
                _HUBOERROR = True
                _cadenaError = "** ERROR ** ConsolidaConfiguraPerfiles / MigraPerfilFactores"
                llenalog(_cadenaError)
            End If
            llenalog("")
            llenalog("Integra Perfil de Tipos de Nomina")
            If CLS_GENERAL.MigraPerfilTiposNomina() Then
                _HUBOERROR = True
                _cadenaError = "** ERROR ** ConsolidaConfiguraPerfiles / MigraPerfilTiposNomina"
                llenalog(_cadenaError)
            End If
            llenalog("")
            llenalog("Integra Perfil de Departamentos")
            If CLS_GENERAL.MigraPerfilDeptos() Then
                _HUBOERROR = True
                _cadenaError = "** ERROR ** ConsolidaConfiguraPerfiles / MigraPerfilDeptos"
                llenalog(_cadenaError)
            End If
            llenalog("")
            llenalog("Integra Perfil de Puestos")
            If CLS_GENERAL.MigraPerfilPuestos() Then
                _HUBOERROR = True
                _cadenaError = "** ERROR ** ConsolidaConfiguraPerfiles / MigraPerfilPuestos"
                llenalog(_cadenaError)
            End If
        Catch ex As Exception
            ' The flag is set before the message box, so step 9 and the final Label4 still report
            ' this failure after the run continues.
            _HUBOERROR = True
            MessageBox.Show("Error en : ConsolidaConfiguraPerfiles", "Presione el botón para continuar", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)
            _cadenaError = "** ERROR ** ConsolidaConfiguraPerfiles : " & ex.Message
            llenalog(_cadenaError)
        End Try

    End Sub
End Class
End Namespace
