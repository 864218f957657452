' Implements a form for choosing a group, then a company and then the clocks for that company,
' each list filled from the one before through CLS_CATALOGOS lookups, with every step logged to
' ListBox1. It also reads rows for a date range and a source company from an external SQL Server
' table, then deletes and reloads them locally and integrates them. The Inter* fields must be set
' by LoadPropiedades before SeleccionarOrigenPuntual uses them. dtREGORIGEN carries the selected
' rows from SeleccionarOrigenPuntual to CargaRegistrosPuntual. The ERROR* flags record whether
' each stage failed.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Imports MOD_GLOBAL
Imports System.EventArgs

Namespace ESPIRIT.LAYOUTS
Public Class NL730010

#Region "  Locales"
    Dim da As DataHelper
    Dim dt As DataTable
    Dim dtPROPIEDADES As DataTable
    Dim CONN_ESPIRIT As String
    Dim CONN_USUARIOS As String
    Dim CONN_MENU As String
    Dim mRESPALDOS As CLS_CATALOGOS
    ''' <summary>
    ''' Created once with the form and never cleared here. DataAdapter.Fill adds rows to whatever
    ''' the table already holds, and CargaRegistrosPuntual walks every row in it.
    ''' </summary>
    Dim dtREGORIGEN As New DataTable
    Dim dtEMPRESAS As DataTable

    'Parametros / Propiedades
    Private InterServidor As String
    Private InterBase As String
    Private InterUsuario As String
    Private InterPass As String
    Private InterTabla As String
    Private InterEmpresa As String
    Private ERRORConexion As Boolean
    Private ERRORSeleccion As Boolean
    Private ERRORCarga As Boolean
    Private FiltroEmpresa As String
    ''' <summary>
    ''' _fecdel and _fecal are turned into dates with CDate when rows are selected. A text that
    ''' cannot be read as a date throws inside that Try and is logged as a selection error.
    ''' </summary>
    Private _fecdel As String
    Private _fecal As String
    Private _mes As String
    Private _dia As String
    Private _anio As String
    Private _descripcionBITA As String
    Private dtGRUPOS As DataTable
    Private dtCOMPANIAS As DataTable
    Private dtRELOJES As DataTable
    Private FiltroGrupo As String
    ''' <summary>
    ''' Stays False until NL730010_Load has bound the catalogs. Until then,
    ''' cmbEmpresa_SelectedIndexChanged ignores the change events raised by data binding, so each
    ''' company's clocks load only once.
    ''' </summary>
    Private _continua As Boolean = False
#End Region

#Region "  Eventos"

    ''' <summary>
    ''' CargaCatalogos runs before the log is cleared and before _continua turns on, so the cascade
    ''' runs only through its explicit calls.
    ''' </summary>
    Private Sub NL730010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CargaCatalogos()

        ListBox1.Items.Clear()
        _continua = True
    End Sub

    ''' <summary>
    ''' If no groups come back, the combos keep their designer state and no company or clock list is
    ''' loaded.
    ''' </summary>
    Private Sub CargaCatalogos()
        dtGRUPOS = CLS_CATALOGOS.GetCatalogoGrupo("")
        If dtGRUPOS IsNot Nothing AndAlso dtGRUPOS.Rows.Count > 0 Then
            cmbGrupos.Enabled = True
            cmbGrupos.DataSource = dtGRUPOS
            cmbGrupos.DisplayMember = "DESCRIPCION"
            cmbGrupos.ValueMember = "CLAVE"
            ' Must come before FiltraPorGrupo, which reads SelectedValue to choose which companies
            ' to fetch.
            cmbGrupos.SelectedIndex = 0
            FiltraPorGrupo()
        End If
    End Sub
    Private Sub FiltraPorGrupo()
        ' SelectedValue is an Object holding the CLAVE column and is converted to String on
        ' assignment.
        FiltroGrupo = cmbGrupos.SelectedValue

        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasByGrupoPfl(gUSUARIO.Login.Trim, FiltroGrupo.Trim, "*")

        If dtCOMPANIAS IsNot Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.Enabled = True
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "descripcion_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' Any change event raised here is ignored while _continua is False, so the explicit
            ' call below does the loading during startup.
            cmbEmpresa.SelectedIndex = 0
            FiltraPorEmpresa()
        End If
    End Sub

    Private Sub FiltraPorEmpresa()
        FiltroEmpresa = cmbEmpresa.SelectedValue

        dtRELOJES = CLS_CATALOGOS.GetCatalogoRelojesByEmpresa(FiltroEmpresa.Trim)
        ' Having clocks enables both the list and the select-all toggle. An empty or failed lookup
        ' takes the Else branch and clears the list.
        If dtRELOJES IsNot Nothing AndAlso dtRELOJES.Rows.Count > 0 Then
            btnSeleccion.Enabled = True
            cklRelojes.Enabled = True
            cklRelojes.DataSource = dtRELOJES
            cklRelojes.DisplayMember = "desc_reloj"
            cklRelojes.ValueMember = "CLAVE_RELOJ"
            ' Every clock for the company starts checked.
            CheckListItems_(cklRelojes)
        Else
            btnSeleccion.Enabled = False
            cklRelojes.Enabled = False
            ' Unbinding leaves no checked items, so btnAceptar_Click logs nothing for a company
            ' without clocks.
            cklRelojes.DataSource = Nothing
        End If
    End Sub

    Private Sub NL730010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Turns Enter into Tab to move focus. Presses inside child controls reach this form
        ' handler only when the form's KeyPreview is True.
        If e.KeyCode = Keys.Enter Then SendKeys.Send("{TAB}")
    End Sub
#End Region

#Region "   Carga Bases de DAtos"
    Private Sub CargaBases()
        CONN_ESPIRIT = gCONFIG.CONN_STRING_SIST
        CONN_USUARIOS = gCONFIG.CONN_STRING_PASS
        CONN_MENU = gCONFIG.WelraviaConnectionString
    End Sub
#End Region

#Region "   Carga Propiedades"
    ''' <summary>
    ''' Resets both date pickers to today and rebinds cmbEmpresa to the user's full company list,
    ''' displayed by nombre_compania. It then loads the interface connection settings into the
    ''' Inter* fields.
    ''' </summary>
    Private Sub LoadPropiedades()
        dtpDel.Value = Now.Date
        dtpAl.Value = Now.Date

        dtEMPRESAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If dtEMPRESAS IsNot Nothing AndAlso dtEMPRESAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtEMPRESAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            FiltraPorEmpresa()
        End If
        dtPROPIEDADES = CLS_CATALOGOS.GetPropiedadesInterface
        Dim Fila As DataRow()
        If dtPROPIEDADES IsNot Nothing AndAlso dtPROPIEDADES.Rows.Count > 0 Then
            ' Only rows with a nonzero ID count, and only the first match is used.
            Fila = dtPROPIEDADES.Select("ID <> 0")
            If Fila.Length > 0 Then
                InterServidor = Fila(0)("SERVIDOR")
                InterBase = Fila(0)("BASEDATOS")
                InterUsuario = Fila(0)("USUARIO")
                InterPass = Fila(0)("PASSWORD")
                InterTabla = Fila(0)("TABREGISTROS")
                InterEmpresa = Fila(0)("EMPRESA_ORIGEN")

                ' Aceptar is disabled only when server, database and table are all blank. For
                ' example, a server name with a blank database and table still enables it.
                If ((InterServidor.Trim = String.Empty) And (InterBase.Trim = String.Empty)) And (InterTabla.Trim = String.Empty) Then
                    btnAceptar.Enabled = False
                Else
                    btnAceptar.Enabled = True
                End If

            End If
        End If
    End Sub
#End Region

#Region "   Seleccion Puntual"
    ''' <summary>
    ''' Opens a SQL Server connection with a user and password built from the Inter* fields, then
    ''' fills dtREGORIGEN. Each failure sets its ERROR flag, logs "Proceso ABORTADO" and returns
    ''' early.
    ''' </summary>
    Private Sub SeleccionarOrigenPuntual()
        Dim SqlConn As New SqlClient.SqlConnection
        Dim SqlCmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim connStr As String
        Dim sql As String
        LineaLog("Iniciando Interface")
        LineaLog("Conectando a Base de Origen")
        LineaLog("Servidor: " & InterServidor.Trim)
        LineaLog("Base de Datos: " & InterBase.Trim)
        LineaLog("Tabla: " & InterTabla.Trim)
        'Conecta a SQLSERVER
        Try
            connStr = "server=" & InterServidor.Trim & ";uid=" & InterUsuario.Trim _
            & ";pwd=" & InterPass.Trim & ";database=" & InterBase.Trim & ";"
            SqlConn = New SqlClient.SqlConnection(connStr)
            SqlConn.Open()
            ERRORConexion = False
            LineaLog("Conexion OK")
        Catch ex As Exception
            ERRORConexion = True
            LineaLog("ERROR en Conexion")
            LineaLog("Proceso ABORTADO")
            Return
        End Try
        'Selecciona Registros del Periodo
        If Not ERRORConexion Then
            Try
                LineaLog("Seleccionando Registros de la Empresa " & InterEmpresa.Trim & "   Del: " & CDate(_fecdel) & " Al " & CDate(_fecal))
                'Query con Fecha Interfase
                sql = "SELECT * FROM " & InterTabla.Trim & " WHERE (FECHA >= @fecdel" & _
                    ") AND (FECHA <= @fecal) AND (CVEEMPRESA = @cveempresa)"

                ' The table name is pasted into the SQL text because parameters can only carry
                ' values. The dates and the company travel as parameters, and both date bounds are
                ' inclusive.
                SqlCmd = New SqlCommand
                SqlCmd.Connection = SqlConn
                ' CommandTimeout is in seconds, so queries can run for a long time before timing
                ' out.
                SqlCmd.CommandTimeout = 30000
                SqlCmd.CommandType = CommandType.Text
                SqlCmd.CommandText = sql.Trim
                SqlCmd.Parameters.AddWithValue("@fecdel", CDate(_fecdel))
                SqlCmd.Parameters.AddWithValue("@fecal", CDate(_fecal))
                SqlCmd.Parameters.AddWithValue("@cveempresa", InterEmpresa.Trim)
                Call SqlCmd.ExecuteNonQuery()
                ' The adapter takes SqlCmd as its SelectCommand and runs it again. The connection
                ' is already open, so Fill leaves it open until the Dispose calls below.
                da = New SqlDataAdapter(SqlCmd)
                Call da.Fill(dtREGORIGEN)
                SqlCmd.Dispose()
                SqlConn.Dispose()
                ' Formats the count with thousands separators, for example 12345 becomes "12,345".
                LineaLog("Registros Seleccionados de Origen: " & Format(dtREGORIGEN.Rows.Count, "#,##0"))
                LineaLog("Seleccion de Registros Terminada")
                ERRORSeleccion = False
            Catch ex As Exception
                ERRORSeleccion = True
                SqlConn.Dispose()
                LineaLog("ERROR en Seleccion de Registros")
                LineaLog("Proceso ABORTADO")
                Return
            End Try
        End If
    End Sub
#End Region

#Region "   Carga Puntual"
    ''' <summary>
    ''' Deletes the local rows for the picker range and InterEmpresa first, then writes each source
    ''' row through CLS_CATALOGOS. It stops at the first row whose write reports an error, so rows
    ''' written before that stay in place.
    ''' </summary>
    Private Sub CargaRegistrosPuntual()
        Dim RowOrigen As DataRow
        Dim mCatalogos As New CLS_CATALOGOS
        Dim fec As String
        Dim cve As String
        Try
            LineaLog("Borrando Registros en ESPIRIT del " & Me.dtpDel.Value.ToShortDateString & " al " & Me.dtpAl.Value.ToShortDateString)
            ' The round trip through ToShortDateString and CDate drops the time of day, so the
            ' deletion bounds fall at midnight.
            mCatalogos.BorraRegistrosPuntual(CDate(Me.dtpDel.Value.ToShortDateString), CDate(Me.dtpAl.Value.ToShortDateString), InterEmpresa.Trim)
            LineaLog("Borrado OK")
            LineaLog("Iniciando Carga")
            For Each RowOrigen In dtREGORIGEN.Rows
                With mCatalogos
                    ' Rows with a null clave are skipped without any log entry.
                    If Not IsDBNull(RowOrigen("clave")) Then
                        cve = RowOrigen("clave")
                        ' cve and fec are kept only so the Catch below can name the row that
                        ' failed.
                        fec = RowOrigen("fecha").ToShortDateString
                        .clave = RowOrigen("clave")
                        .fecha = RowOrigen("fecha")
                        ' Null text columns become "", while teah, tedh, folio_just and cve_just
                        ' become 0. IIf evaluates both branches, which is harmless here because
                        ' reading a DBNull column does not throw.
                        .e1 = IIf(IsDBNull(RowOrigen("e1")), "", RowOrigen("e1"))
                        .s1 = IIf(IsDBNull(RowOrigen("s1")), "", RowOrigen("s1"))
                        .e2 = IIf(IsDBNull(RowOrigen("e2")), "", RowOrigen("e2"))
                        .s2 = IIf(IsDBNull(RowOrigen("s2")), "", RowOrigen("s2"))
                        .e3 = IIf(IsDBNull(RowOrigen("e3")), "", RowOrigen("e3"))
                        .s3 = IIf(IsDBNull(RowOrigen("s3")), "", RowOrigen("s3"))
                        .e4 = IIf(IsDBNull(RowOrigen("e4")), "", RowOrigen("e4"))
                        .s4 = IIf(IsDBNull(RowOrigen("s4")), "", RowOrigen("s4"))
                        .tot_horas = IIf(IsDBNull(RowOrigen("tot_horas")), "", RowOrigen("tot_horas"))
                        .calificacion = IIf(IsDBNull(RowOrigen("calificacion")), "", RowOrigen("calificacion"))
                        .revisado = IIf(IsDBNull(RowOrigen("revisado")), "", RowOrigen("revisado"))
                        .justificacion = IIf(IsDBNull(RowOrigen("justificacion")), "", RowOrigen("justificacion"))
                        .tot_hj = IIf(IsDBNull(RowOrigen("tot_hj")), "", RowOrigen("tot_hj"))
                        .tiempoextra = IIf(IsDBNull(RowOrigen("tiempoextra")), "", RowOrigen("tiempoextra"))
                        .textradoble = IIf(IsDBNull(RowOrigen("textradoble")), "", RowOrigen("textradoble"))
                        .textratriple = IIf(IsDBNull(RowOrigen("textratriple")), "", RowOrigen("textratriple"))
                        .procesar = IIf(IsDBNull(RowOrigen("procesar")), "", RowOrigen("procesar"))
                        .autorizo = IIf(IsDBNull(RowOrigen("autorizo")), "", RowOrigen("autorizo"))
                        .teah = IIf(IsDBNull(RowOrigen("teah")), 0, RowOrigen("teah"))
                        .tedh = IIf(IsDBNull(RowOrigen("tedh")), 0, RowOrigen("tedh"))
                        .horario = IIf(IsDBNull(RowOrigen("horario")), "", RowOrigen("horario"))
                        .folio_just = IIf(IsDBNull(RowOrigen("folio_just")), 0, RowOrigen("folio_just"))
                        .cve_just = IIf(IsDBNull(RowOrigen("cve_just")), 0, RowOrigen("cve_just"))
                        .cveempresa = IIf(IsDBNull(RowOrigen("cveempresa")), "", RowOrigen("cveempresa"))
                        ' A True result from AfectaRegistrosPuntual is treated as failure and ends
                        ' the load.
                        ERRORCarga = .AfectaRegistrosPuntual
                        If ERRORCarga Then
                            LineaLog("ERROR en Carga")
                            LineaLog("Proceso ABORTADO")
                            Return
                        End If
                    End If
                End With
            Next
            ERRORCarga = False
            LineaLog("Carga Completa")
        Catch ex As Exception
            ERRORCarga = True
            ' Raised exceptions end up here. cve and fec hold the last row that got past the
            ' null-clave check.
            LineaLog("Error en Carga   Clave: " & cve & "   Fecha: " & fec)
        End Try
    End Sub

    ''' <summary>
    ''' Each call adds two entries, a blank spacer and then the text. Refresh repaints the list
    ''' while long synchronous work continues, and selecting the last entry scrolls it into view.
    ''' </summary>
    Private Sub LineaLog(ByVal linea As String)
        ListBox1.Items.Add(" ")
        ListBox1.Items.Add(linea)
        ListBox1.Refresh()
        ListBox1.SelectedIndex = ListBox1.Items.Count - 1
    End Sub
#End Region

#Region " Integra Puntual"
    Private Sub IntegrarRegistrosPuntual()
        Dim mCatalogos As New CLS_CATALOGOS
        Dim ERRORIntegra As Boolean
        LineaLog("Integra Registros a ESPIRIT")
        ' Passes the picker values with their time part, plus two companies: the destination from
        ' cmbEmpresa and the source company from the interface settings. True means failure.
        ERRORIntegra = mCatalogos.IntegraRegistrosPuntual(dtpDel.Value, dtpAl.Value, FiltroEmpresa.Trim, InterEmpresa.Trim)
        If Not ERRORIntegra Then
            LineaLog("Integracion de Registros en ESPIRIT Terminada OK")
        Else
            LineaLog("ERROR en la Integracion de Registros en ESPIRIT")
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Writes an audit row for the current user and machine. Failures go to a message box instead
    ''' of reaching the caller.
    ''' </summary>
    Private Sub CreaBitacora()
        Dim oBita As CLS_PARAMETROS
        Try
            oBita = New CLS_PARAMETROS
            ' Mid keeps at most the first 2000 characters of the description.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            With oBita
                .Bita_Fecha = Now.Date
                ' "HH" gives a 24-hour clock time, for example 14:05:09.
                .Bita_Hora = Format(Now(), "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath + "   forma : " + Me.Name
                .Bita_Descripcion = _descripcionBITA
                .Bita_NombrePc = Environ$("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    Private Sub NotifyIcon1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyIcon1.DoubleClick

    End Sub

    Private Sub NL730010_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

    End Sub

    ''' <summary>
    ''' Reloads the clocks only after startup binding is done, as _continua governs.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If _continua Then
            FiltraPorEmpresa()
        End If
    End Sub

    Private Sub btnSeleccion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion.Click
        selecdeselec(Me.cklRelojes, Me.btnSeleccion, 1)
    End Sub
    ''' <summary>
    ''' Decides between check-all and uncheck-all from the button's first letter, or checks all if
    ''' nothing is checked. For a caption like "Seleccionar", it checks everything and the caption
    ''' becomes "Deseleccionar". The next click unchecks everything and turns the caption back.
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim letra As String
        letra = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or letra = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    ''' <summary>
    ''' Walks every index and sets both the check state and the checked flag to checked.
    ''' </summary>
    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim ItemCount As Integer
        For ItemCount = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(ItemCount, CheckState.Checked)
            chkList.SetItemChecked(ItemCount, True)
        Next
    End Sub
    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim ItemCount As Integer
        For ItemCount = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(ItemCount, CheckState.Unchecked)
            chkList.SetItemChecked(ItemCount, False)

        Next
    End Sub

    ''' <summary>
    ''' For each checked clock, it makes that item the selection so that SelectedValue returns its
    ''' CLAVE_RELOJ, then logs that key. This moves the list's visible selection as a side effect.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        Dim mycheckedItems As CheckedListBox.CheckedItemCollection = Me.cklRelojes.CheckedItems
        If mycheckedItems.Count > 0 Then
            Dim IndexCount As Integer
            For IndexCount = 0 To mycheckedItems.Count - 1
                Me.cklRelojes.SelectedItem = mycheckedItems.Item(IndexCount)
                Dim clave As String = Me.cklRelojes.SelectedValue.ToString.Trim
                LineaLog("Cargando Reloj : " & clave)
            Next
        End If
    End Sub
End Class
End Namespace
