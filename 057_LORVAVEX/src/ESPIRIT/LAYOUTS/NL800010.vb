' Copies daily time records (a key, a date, entry/exit pairs e1..s4, hour totals and overtime)
' from a remote SQL Server table into local storage through CLS_CATALOGOS, then integrates them
' for the company chosen in cmbEmpresa, and writes one audit entry per run. Connection settings
' and the automatic schedule come from the stored interface properties that LoadPropiedades reads
' into controls and the Inter* fields. A run goes IniciaProceso, ConfigFechas, LeeInfoOrigen, then
' SeleccionarOrigenPuntual, CargaRegistrosPuntual and IntegrarRegistrosPuntual, gated by the
' ERRORConexion, ERRORSeleccion and ERRORCarga flags, and ends in CreaBitacora. In mode "A" a
' 30-second timer starts the run at the saved hour on the checked weekdays.
Imports Puntual = Espirit.Puntual
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.FileIO
Imports System.Data.SqlClient

Namespace ESPIRIT.LAYOUTS
Public Class NL800010
    Inherits System.Windows.Forms.Form

    Private da As PROCNASA.DataAccess.DataHelper
    Private dt As DataTable
    Private dtPROPIEDADES As DataTable
    Private CONN_ESPIRIT As String
    Private CONN_USUARIOS As String
    Private CONN_MENU As String
    Private mRESPALDOS As CLS_CATALOGOS
    ''' <summary>
    ''' Rows read from the source table; SeleccionarOrigenPuntual clears and refills it,
    ''' CargaRegistrosPuntual walks it, and LeeInfoOrigen logs its row count.
    ''' </summary>
    Private dtREGORIGEN As New DataTable
    Private dtEMPRESAS As DataTable
    ''' <summary>
    ''' Saved connection settings captured by LoadPropiedades; a run uses these, not the editable
    ''' text boxes, so edits count only after btnActualizar saves and reloads them.
    ''' </summary>
    Private InterServidor As String
    Private InterBase As String
    Private InterUsuario As String
    Private InterPass As String
    Private InterTabla As String
    Private InterEmpresa As String
    ''' <summary>
    ''' Step results shared across the run: True means that step failed and the later steps are
    ''' skipped.
    ''' </summary>
    Private ERRORConexion As Boolean
    Private ERRORSeleccion As Boolean
    Private ERRORCarga As Boolean
    Private FiltroEmpresa As String
    ''' <summary>
    ''' Range bounds as "MM/dd/yyyy" text, built by ConfigFechas and parsed back by FechaMDY.
    ''' </summary>
    Private _fecdel As String
    Private _fecal As String
    ''' <summary>
    ''' Scratch parts used by ConfigFechas to assemble the two date strings.
    ''' </summary>
    Private _mes As String
    Private _dia As String
    Private _anio As String
    Private _descripcionBITA As String
    ''' <summary>
    ''' "M" runs manually; "A" locks the screen and runs from Timer1. Other values show as
    ''' AUTOMATICO in the status text but leave the timer off.
    ''' </summary>
    Private _ModoOperacion As String
    ''' <summary>
    ''' Today's date plus the minute of the last automatic run, so one minute can trigger at most
    ''' one run.
    ''' </summary>
    Private _UltimaCorrida As String
    ''' <summary>
    ''' Must be set before the form loads, because NL800010_Load reads it through LoadPropiedades
    ''' and ValidaModoOperacion.
    ''' </summary>
    Public Property ModoOperacion() As String
        Get
            Return _ModoOperacion
        End Get
        Set(ByVal Value As String)
            _ModoOperacion = Value
        End Set
    End Property

    ''' <summary>
    ''' LoadPropiedades runs first so chkActivar holds its saved value before ValidaModoOperacion
    ''' decides whether to show Label18 and start the timer.
    ''' </summary>
    Private Sub NL800010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadPropiedades()
        ValidaModoOperacion()
        CargaBases()
        ListBox1.Items.Clear()
    End Sub

    ''' <summary>
    ''' The only manual entry point for a run; in mode "A" this button stays disabled and
    ''' Timer1_Tick calls IniciaProceso instead.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        IniciaProceso()
    End Sub

    ''' <summary>
    ''' Fills _fecdel and _fecal only when the first source type is selected; for any other index
    ''' they keep their earlier values.
    ''' </summary>
    Private Sub ConfigFechas()
        If cmbSoftwareOrigen.SelectedIndex = 0 Then
            _fecdel = dtpDel.Value.ToShortDateString
            _fecal = dtpAl.Value.ToShortDateString

            _mes = dtpDel.Value.Month.ToString
            _dia = dtpDel.Value.Day.ToString
            _anio = dtpDel.Value.Year.ToString
            ' Pads to two digits, so month 3 becomes "03" while 12 stays "12"; the result always
            ' fits the "MM/dd/yyyy" pattern FechaMDY expects.
            _mes = CType(IIf(Len(_mes.Trim) < 2, "0" + _mes.Trim, _mes.Trim), String)
            _dia = CType(IIf(Len(_dia.Trim) < 2, "0" + _dia.Trim, _dia.Trim), String)
            ' Replaces the culture-dependent short date set above with a fixed month/day/year
            ' string.
            _fecdel = _mes + "/" + _dia + "/" + _anio

            _mes = dtpAl.Value.Month.ToString
            _dia = dtpAl.Value.Day.ToString
            _anio = dtpAl.Value.Year.ToString
            _mes = CType(IIf(Len(_mes.Trim) < 2, "0" + _mes.Trim, _mes.Trim), String)
            _dia = CType(IIf(Len(_dia.Trim) < 2, "0" + _dia.Trim, _dia.Trim), String)
            _fecal = _mes + "/" + _dia + "/" + _anio
        End If
    End Sub

    ''' <summary>
    ''' In manual mode the start button is disabled for the run so it cannot be pressed again; in
    ''' automatic mode the window is maximized while it works and minimized afterwards.
    ''' </summary>
    Private Sub IniciaProceso()
        Try
            ConfigFechas()
            If _ModoOperacion = "M" Then
                btnAceptar.Enabled = False
            Else
                WindowState = FormWindowState.Maximized
            End If
            LeeInfoOrigen()
            If _ModoOperacion = "M" Then
                btnAceptar.Enabled = True
            Else
                WindowState = FormWindowState.Minimized
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Makes Enter move focus like Tab; the form receives keys typed in its child controls only
    ''' while its KeyPreview property is on.
    ''' </summary>
    Private Sub NL800010_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If
    End Sub

    ''' <summary>
    ''' Copies the three global connection strings; nothing else in this form reads them.
    ''' </summary>
    Private Sub CargaBases()
        CONN_ESPIRIT = gCONFIG.CONN_STRING_SIST
        CONN_USUARIOS = gCONFIG.CONN_STRING_PASS
        CONN_MENU = gCONFIG.WelraviaConnectionString
    End Sub

    ''' <summary>
    ''' Runs at load, after a save and on every enabled timer tick, so it also resets both date
    ''' pickers to today and the company combo to its first entry.
    ''' </summary>
    Private Sub LoadPropiedades()
        dtpDel.Value = Now.Date
        dtpAl.Value = Now.Date
        cmbSoftwareOrigen.SelectedIndex = 0
        Label14.Visible = False
        Label5.Visible = False

        ' Companies come from the current user's profile; with none, the combo stays unbound and
        ' FiltroEmpresa stays unset.
        dtEMPRESAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If dtEMPRESAS IsNot Nothing AndAlso dtEMPRESAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtEMPRESAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0

            FiltraPorEmpresa()

        End If

        dtPROPIEDADES = CLS_CATALOGOS.GetPropiedadesInterface()
        If dtPROPIEDADES IsNot Nothing AndAlso dtPROPIEDADES.Rows.Count > 0 Then
            ' Uses only the first row whose ID is not zero; further rows are ignored and nothing
            ' is loaded if there is none.
            Dim drx() As DataRow = dtPROPIEDADES.Select("ID <> 0")
            If drx.Length > 0 Then
                ' SOFTORIGEN is stored as the combo index, so 0 selects the source handled by
                ' ConfigFechas and LeeInfoOrigen.
                cmbSoftwareOrigen.SelectedIndex = drx(0).Item("SOFTORIGEN")
                txtServidor.Text = drx(0).Item("SERVIDOR")
                txtBaseDatos.Text = drx(0).Item("BASEDATOS")
                txtUsuario.Text = drx(0).Item("USUARIO")
                txtPassword.Text = drx(0).Item("PASSWORD")
                txtTablaReg.Text = drx(0).Item("TABREGISTROS")
                txtEmpresaOrigen.Text = drx(0).Item("EMPRESA_ORIGEN")
                dtpHora.Value = drx(0).Item("HORA")
                chkActivar.Checked = drx(0).Item("ACTIVARAUT")
                chkTodosDias.Checked = drx(0).Item("TODOSDIAS")
                chkLun.Checked = drx(0).Item("LUN")
                chkMar.Checked = drx(0).Item("MAR")
                chkMie.Checked = drx(0).Item("MIE")
                chkJue.Checked = drx(0).Item("JUE")
                chkVie.Checked = drx(0).Item("VIE")
                chkSab.Checked = drx(0).Item("SAB")
                chkDom.Checked = drx(0).Item("DOM")
                NumDiasAtras.Value = CType(drx(0).Item("DIASATRAS"), Decimal)

                ' The same values are kept in fields so that later edits to the text boxes do not
                ' change a run until they are saved.
                InterServidor = drx(0).Item("SERVIDOR")
                InterBase = drx(0).Item("BASEDATOS")
                InterUsuario = drx(0).Item("USUARIO")
                InterPass = drx(0).Item("PASSWORD")
                InterTabla = drx(0).Item("TABREGISTROS")
                InterEmpresa = drx(0).Item("EMPRESA_ORIGEN")

                txtInterServidor.Text = InterServidor.Trim
                txtInterBase.Text = InterBase.Trim
                txtInterTabla.Text = InterTabla.Trim
                txtInterEmpresa.Text = InterEmpresa.Trim

                ' Start is disabled when server, database and table are all blank. Otherwise it is
                ' enabled, except in automatic mode, where the screen stays locked.
                If InterServidor.Trim = String.Empty And InterBase.Trim = String.Empty And InterTabla.Trim = String.Empty Then
                    btnAceptar.Enabled = False
                ElseIf _ModoOperacion <> "A" Then
                    btnAceptar.Enabled = True
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Validates in a fixed order and stops at the first blank field, disabling start and focusing
    ''' that field. The password may be blank, and at least one weekday must be checked.
    ''' </summary>
    Private Sub btnActualizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnActualizar.Click
        Try
            If txtServidor.Text.Trim = "" Then
                btnAceptar.Enabled = False
                MessageBox.Show("Debe especificar nombre del Servidor")
                txtServidor.Focus()
            ElseIf txtBaseDatos.Text.Trim = "" Then
                btnAceptar.Enabled = False
                MessageBox.Show("Debe especificar Base de Datos")
                txtBaseDatos.Focus()
            ElseIf txtUsuario.Text.Trim = "" Then
                btnAceptar.Enabled = False
                MessageBox.Show("Debe especificar Usuario")
                txtUsuario.Focus()
            ElseIf txtTablaReg.Text.Trim = "" Then
                btnAceptar.Enabled = False
                MessageBox.Show("Debe especificar Tabla de Registros")
                txtTablaReg.Focus()
            ElseIf txtEmpresaOrigen.Text.Trim = "" Then
                btnAceptar.Enabled = False
                MessageBox.Show("Debe especificar Clave Empresa de Origen")
                txtEmpresaOrigen.Focus()
            ElseIf chkLun.Checked = False And chkMar.Checked = False And chkMie.Checked = False And chkJue.Checked = False And chkVie.Checked = False And chkSab.Checked = False And chkDom.Checked = False Then
                btnAceptar.Enabled = False
                MessageBox.Show("Debe especificar un dia de interface por lo menos")
                chkLun.Focus()
            Else
                ' A fresh CLS_CATALOGOS carries the form values into
                ' ActualizaPropiedadesInterface, which stores them.
                mRESPALDOS = New CLS_CATALOGOS
                With mRESPALDOS
                    .SoftOrigen = cmbSoftwareOrigen.SelectedIndex
                    .Servidor = txtServidor.Text.Trim
                    .BaseDatos = txtBaseDatos.Text.Trim
                    .Usuario = txtUsuario.Text.Trim
                    .Password = txtPassword.Text.Trim
                    .TabRegistros = txtTablaReg.Text.Trim
                    .EmpresaOrigen = txtEmpresaOrigen.Text.Trim
                    .ActivarAut = chkActivar.Checked
                    .hora = dtpHora.Value
                    .Todos = chkTodosDias.Checked
                    .Lun = chkLun.Checked
                    .Mar = chkMar.Checked
                    .Mie = chkMie.Checked
                    .Jue = chkJue.Checked
                    .Vie = chkVie.Checked
                    .Sab = chkSab.Checked
                    .Dom = chkDom.Checked
                    .DiasAtras = CType(NumDiasAtras.Value, Integer)
                    .ActualizaPropiedadesInterface()
                End With
                btnAceptar.Enabled = True
                MessageBox.Show("Registro Actualizado")
                ' Reloading refreshes the Inter* fields, so the next run uses the values just
                ' saved.
                LoadPropiedades()
            End If
        Catch ex As Exception
            MessageBox.Show("Error al Actualizar : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Tests the values typed in the text boxes, not the saved ones: first a plain open and close,
    ''' then a query against the table. Label14 reports the connection, Label5 the table.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim connString As String
        Dim SQLconn As New SqlConnection
        Dim SQLcmd As SqlCommand
        Dim seleccion As String

        Dim servidor As String = txtServidor.Text.Trim
        Dim usuario As String = txtUsuario.Text.Trim
        Dim pass As String = txtPassword.Text.Trim
        Dim basedatos As String = txtBaseDatos.Text.Trim
        Dim tablaRegistros As String = txtTablaReg.Text.Trim

        Label14.Text = "Conectando ..."
        Label14.ForeColor = Color.Black
        Label14.Visible = True

        Label5.Visible = False
        Label5.Text = ""
        Label5.ForeColor = Color.Black
        ' Lets the status labels repaint before the blocking open.
        Application.DoEvents()

        Dim HayError As Boolean
        Try
            connString = "server=" + servidor + ";uid=" + usuario + ";pwd=" + pass + ";database=" + basedatos.Trim + ";"
            SQLconn = New SqlConnection(connString)
            SQLconn.Open()
            SQLconn.Close()

            Label14.Text = "Conexion Satisfactoria"
            Label14.ForeColor = Color.Green
            HayError = False

        Catch ex As Exception
            HayError = True
            Label14.Text = "ERROR en conexion"
            Label14.ForeColor = Color.Red
        Finally
            SQLconn.Dispose()
        End Try

        ' The table check runs only after the connection test succeeds.
        If HayError = False Then
            Label5.Text = "Revisando Tabla : " + tablaRegistros
            Label5.ForeColor = Color.Black
            Label5.Visible = True
            Application.DoEvents()

            If cmbSoftwareOrigen.SelectedIndex = 0 Then
                seleccion = "CLAVE"
            End If
            Try
                SQLconn = New SqlConnection(connString)
                SQLconn.Open()
                SQLcmd = New SqlCommand
                SQLcmd.Connection = SQLconn
                ' CommandTimeout is in seconds, so this allows a very long wait.
                SQLcmd.CommandTimeout = 30000
                SQLcmd.CommandType = CommandType.Text
                ' Succeeds only if the table exists and has a CLAVE column; any exception counts
                ' as a table error.
                SQLcmd.CommandText = "SELECT " + seleccion + " FROM " + NombreTabla(tablaRegistros) + " GROUP BY " + seleccion
                SQLcmd.ExecuteNonQuery()
                SQLcmd.Dispose()
                SQLconn.Dispose()

                Label5.Text = "Tabla : " + tablaRegistros + " OK"
                Label5.ForeColor = Color.Green
            Catch ex As Exception
                Label5.Text = "ERROR Tabla : " + tablaRegistros
                Label5.ForeColor = Color.Red
            Finally
                If SQLcmd IsNot Nothing Then SQLcmd.Dispose()
                SQLconn.Dispose()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Each step runs only when the previous ones reported no failure, yet the audit entry below is
    ''' written every time, even when a step failed or another source type is selected.
    ''' </summary>
    Private Sub LeeInfoOrigen()
        If cmbSoftwareOrigen.SelectedIndex = 0 Then
            SeleccionarOrigenPuntual()
            If ERRORConexion = False And ERRORSeleccion = False Then

                CargaRegistrosPuntual()

                If ERRORCarga = False Then

                    IntegrarRegistrosPuntual()

                End If
            End If

        End If
        ' The entry records the saved settings shown in the txtInter* boxes, the affected company
        ' and the picker dates; CreaBitacora later cuts it to 2000 characters.
        Dim ModoOperacionTXT As String = IIf(_ModoOperacion = "M", "MANUAL", "AUTOMATICO")
        _descripcionBITA = "INTERFACE RELOJ, Modo Operacion: " & IIf(_ModoOperacion = "M", "MANUAL", "AUTOMATICO")
        _descripcionBITA += ", Software Origen : " & cmbSoftwareOrigen.Text.Trim
        _descripcionBITA += ", Servidor : " & txtInterServidor.Text.Trim
        _descripcionBITA += ", Base de Datos : " & txtInterBase.Text.Trim
        _descripcionBITA += ", Tabla : " & txtInterTabla.Text.Trim
        _descripcionBITA += ", Filtro Empresa : " & txtInterEmpresa.Text.Trim
        _descripcionBITA &= ", Empresa Afecta : " & cmbEmpresa.SelectedValue
        _descripcionBITA += ", Del : " & dtpDel.Value.ToShortDateString
        _descripcionBITA += ", Al : " & dtpAl.Value.ToShortDateString
        _descripcionBITA += ", Registros : " & Format(dtREGORIGEN.Rows.Count, "#,##0")

        CreaBitacora()
    End Sub

    ''' <summary>
    ''' Uses the saved Inter* settings, opens the connection once, and on success the selection step
    ''' disposes it; both failure paths log and return with their flag set.
    ''' </summary>
    Private Sub SeleccionarOrigenPuntual()
        Dim connString As String
        Dim SQLconn As New SqlConnection
        Dim SQLcmd As SqlCommand
        Dim SQLadapter As SqlDataAdapter
        Dim query As String

        LineaLog("Iniciando Interface")
        LineaLog("Conectando a Base de Origen")
        LineaLog("Servidor: " + InterServidor.Trim)
        LineaLog("Base de Datos: " + InterBase.Trim)
        LineaLog("Tabla: " + InterTabla.Trim)

        Try
            connString = "server=" + InterServidor.Trim + ";uid=" + InterUsuario.Trim + ";pwd=" + InterPass.Trim + ";database=" + InterBase.Trim + ";"
            SQLconn = New SqlConnection(connString)
            SQLconn.Open()
            ERRORConexion = False
            LineaLog("Conexion OK")
        Catch ex As Exception
            ERRORConexion = True
            LineaLog("ERROR en Conexion")
            LineaLog("Proceso ABORTADO")
            Exit Sub
        End Try

        If ERRORConexion = False Then

            Try
                ' The logged dates are read from _fecdel and _fecal as month/day/year.
                LineaLog("Seleccionando Registros de la Empresa " & InterEmpresa.Trim & "   Del: " & FechaMDY(_fecdel) & " Al " & FechaMDY(_fecal))
                ' Table names cannot be parameters, so the name goes through NombreTabla while
                ' dates and company are passed as parameters.
                query = "SELECT *" & _
                " FROM " & NombreTabla(InterTabla) & " WHERE (FECHA >= @fecdel) AND (FECHA <= @fecal) AND (CVEEMPRESA = @empresa)"

                SQLcmd = New SqlCommand
                SQLcmd.Connection = SQLconn
                SQLcmd.CommandTimeout = 30000
                SQLcmd.CommandType = CommandType.Text
                SQLcmd.CommandText = query.Trim
                ' The strings are turned back into Date values, so the server compares dates, not
                ' text.
                SQLcmd.Parameters.AddWithValue("@fecdel", FechaMDY(_fecdel))
                SQLcmd.Parameters.AddWithValue("@fecal", FechaMDY(_fecal))
                SQLcmd.Parameters.AddWithValue("@empresa", InterEmpresa.Trim)
                SQLcmd.ExecuteNonQuery()
                SQLadapter = New SqlDataAdapter(SQLcmd)
                ' Clearing first keeps rows from a previous run out of this one.
                dtREGORIGEN.Clear()
                SQLadapter.Fill(dtREGORIGEN)
                SQLcmd.Dispose()
                SQLconn.Dispose()
                LineaLog("Registros Seleccionados de Origen: " & Format(dtREGORIGEN.Rows.Count, "#,##0"))
                LineaLog("Seleccion de Registros Terminada")
                ERRORSeleccion = False
            Catch ex As Exception
                SQLconn.Dispose()
                ERRORSeleccion = True
                LineaLog("ERROR en Seleccion de Registros")
                LineaLog("Proceso ABORTADO")
                Exit Sub
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Deletes the local rows of the picker range for the source company first, then loads each
    ''' source row through one reused CLS_CATALOGOS; rows with a null clave are skipped.
    ''' </summary>
    Private Sub CargaRegistrosPuntual()
        Dim myROW As DataRow
        Dim [myclass] As CLS_CATALOGOS = New CLS_CATALOGOS
        Dim ERRORCLAVE As String
        Dim ERRORFECHA As String

        Try
            LineaLog("Borrando Registros en ESPIRIT del " & dtpDel.Value.ToShortDateString & " al " & dtpAl.Value.ToShortDateString)
            ' Round-tripping through the short date string drops the time part of each picker
            ' value.
            [myclass].BorraRegistrosPuntual(CDate(dtpDel.Value.ToShortDateString), CDate(dtpAl.Value.ToShortDateString), InterEmpresa.Trim)
            LineaLog("Borrado OK")

            LineaLog("Iniciando Carga")
            For Each myROW In dtREGORIGEN.Rows
                With [myclass]
                    If Not IsDBNull(myROW("clave")) Then
                        ' Kept outside the object so the catch block can log which key and date
                        ' were being loaded when an exception hit.
                        ERRORCLAVE = myROW("clave")
                        ERRORFECHA = myROW("fecha").ToShortDateString

                        .clave = myROW("clave")
                        .fecha = CDate(myROW("fecha"))
                        ' Null text columns become an empty string and null numeric columns become
                        ' 0 before conversion.
                        .e1 = CStr(IIf(IsDBNull(myROW("e1")), "", myROW("e1")))
                        .s1 = CStr(IIf(IsDBNull(myROW("s1")), "", myROW("s1")))
                        .e2 = CStr(IIf(IsDBNull(myROW("e2")), "", myROW("e2")))
                        .s2 = CStr(IIf(IsDBNull(myROW("s2")), "", myROW("s2")))
                        .e3 = CStr(IIf(IsDBNull(myROW("e3")), "", myROW("e3")))
                        .s3 = CStr(IIf(IsDBNull(myROW("s3")), "", myROW("s3")))
                        .e4 = CStr(IIf(IsDBNull(myROW("e4")), "", myROW("e4")))
                        .s4 = CStr(IIf(IsDBNull(myROW("s4")), "", myROW("s4")))
                        .tot_horas = CStr(IIf(IsDBNull(myROW("tot_horas")), "", myROW("tot_horas")))
                        .calificacion = CStr(IIf(IsDBNull(myROW("calificacion")), "", myROW("calificacion")))
                        .revisado = CStr(IIf(IsDBNull(myROW("revisado")), "", myROW("revisado")))
                        .justificacion = CStr(IIf(IsDBNull(myROW("justificacion")), "", myROW("justificacion")))
                        .tot_hj = CStr(IIf(IsDBNull(myROW("tot_hj")), "", myROW("tot_hj")))
                        .tiempoextra = CStr(IIf(IsDBNull(myROW("tiempoextra")), "", myROW("tiempoextra")))
                        .textradoble = CStr(IIf(IsDBNull(myROW("textradoble")), "", myROW("textradoble")))
                        .textratriple = CStr(IIf(IsDBNull(myROW("textratriple")), "", myROW("textratriple")))
                        .procesar = CStr(IIf(IsDBNull(myROW("procesar")), "", myROW("procesar")))
                        .autorizo = CStr(IIf(IsDBNull(myROW("autorizo")), "", myROW("autorizo")))
                        .teah = CDbl(IIf(IsDBNull(myROW("teah")), 0, myROW("teah")))
                        .tedh = CDbl(IIf(IsDBNull(myROW("tedh")), 0, myROW("tedh")))
                        .horario = CStr(IIf(IsDBNull(myROW("horario")), "", myROW("horario")))
                        .folio_just = CInt(IIf(IsDBNull(myROW("folio_just")), 0, myROW("folio_just")))
                        .cve_just = CInt(IIf(IsDBNull(myROW("cve_just")), 0, myROW("cve_just")))
                        ' The same object is reused for every row, so each property must be
                        ' assigned on each pass, or the previous row's value would be written
                        ' again.
                        .cveempresa = CStr(IIf(IsDBNull(myROW("cveempresa")), "", myROW("cveempresa")))
                        ' AfectaRegistrosPuntual's result is used as an error flag: True aborts
                        ' the load at this row.
                        ERRORCarga = .AfectaRegistrosPuntual
                        If ERRORCarga = True Then
                            LineaLog("ERROR en Carga")
                            LineaLog("Proceso ABORTADO")
                            Exit Sub
                        End If
                    End If

                End With
            Next
            ERRORCarga = False
            LineaLog("Carga Completa")
        Catch ex As Exception
            ERRORCarga = True
            LineaLog("Error en Carga   Clave: " + ERRORCLAVE + "   Fecha: " + ERRORFECHA)
        End Try

    End Sub

    ''' <summary>
    ''' Quotes each dot-separated part of a table name, unquoting bracketed parts first so they are
    ''' not quoted twice. For example, "dbo.[Reg]" becomes "[dbo].[Reg]"; an empty part, as in
    ''' "a..b", stays empty.
    ''' </summary>
    Private Function NombreTabla(ByVal tabla As String) As String
        Using builder As New SqlCommandBuilder
            Dim partes() As String = tabla.Trim.Split("."c)
            For i As Integer = 0 To partes.Length - 1
                Dim parte As String = partes(i).Trim
                If parte.Length > 1 AndAlso parte.StartsWith("[") AndAlso parte.EndsWith("]") Then
                    parte = builder.UnquoteIdentifier(parte)
                End If
                If parte.Length > 0 Then
                    partes(i) = builder.QuoteIdentifier(parte)
                Else
                    partes(i) = parte
                End If
            Next
            Return String.Join(".", partes)
        End Using
    End Function

    ''' <summary>
    ''' Accepts only "MM/dd/yyyy" under the invariant culture; any other text throws, and the
    ''' caller's Try block treats that as a failed step.
    ''' </summary>
    Private Function FechaMDY(ByVal fecha As String) As Date
        Return Date.ParseExact(fecha, "MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Adds a blank spacer line before each entry and selects the last line so the list scrolls to
    ''' it.
    ''' </summary>
    Private Sub LineaLog(ByVal linea As String)
        ListBox1.Items.Add(" ")
        ListBox1.Items.Add(linea)
        ListBox1.Refresh()
        ListBox1.SelectedIndex = ListBox1.Items.Count - 1
    End Sub

    ''' <summary>
    ''' Set from LoadPropiedades and again before each integration, so it follows cmbEmpresa.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        FiltroEmpresa = CStr(cmbEmpresa.SelectedValue)
    End Sub

    ''' <summary>
    ''' FiltroEmpresa is refreshed from the combo just before the call; the source company code goes
    ''' alongside it, and a False result means success.
    ''' </summary>
    Private Sub IntegrarRegistrosPuntual()
        Dim [myclass] As CLS_CATALOGOS = New CLS_CATALOGOS
        LineaLog("Integra Registros a ESPIRIT")
        FiltraPorEmpresa()
        If [myclass].IntegraRegistrosPuntual(dtpDel.Value, dtpAl.Value, FiltroEmpresa.Trim, InterEmpresa.Trim) = False Then
            LineaLog("Integracion de Registros en ESPIRIT Terminada OK")
        Else
            LineaLog("ERROR en la Integracion de Registros en ESPIRIT")
        End If
    End Sub

    ''' <summary>
    ''' Checking "all days" checks and locks the seven day boxes; unchecking clears and unlocks
    ''' them.
    ''' </summary>
    Private Sub chkTodosDias_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTodosDias.CheckedChanged
        chkLun.Checked = chkTodosDias.Checked
        chkMar.Checked = chkTodosDias.Checked
        chkMie.Checked = chkTodosDias.Checked
        chkJue.Checked = chkTodosDias.Checked
        chkVie.Checked = chkTodosDias.Checked
        chkSab.Checked = chkTodosDias.Checked
        chkDom.Checked = chkTodosDias.Checked

        chkLun.Enabled = Not chkTodosDias.Checked
        chkMar.Enabled = Not chkTodosDias.Checked
        chkMie.Enabled = Not chkTodosDias.Checked
        chkJue.Enabled = Not chkTodosDias.Checked
        chkVie.Enabled = Not chkTodosDias.Checked
        chkSab.Enabled = Not chkTodosDias.Checked
        chkDom.Enabled = Not chkTodosDias.Checked
    End Sub

    ''' <summary>
    ''' Mode "A" shows Label18 when automatic runs are off, starts a 30-second timer and disables
    ''' every input and button, so the screen is read-only. Any other mode stops the timer.
    ''' </summary>
    Private Sub ValidaModoOperacion()
        sbpMensaje.Text = "Modo Operacion : " & IIf(_ModoOperacion = "M", "MANUAL", "AUTOMATICO")
        If _ModoOperacion = "A" Then
            If Not chkActivar.Checked Then
                Label18.Visible = True
            End If

            Timer1.Interval = 30000
            Timer1.Enabled = True

            '***BLOQUEA OBJETOS **
            Label1.Enabled = False
            Label2.Enabled = False
            Label3.Enabled = False
            Label16.Enabled = False
            txtInterServidor.Enabled = False
            txtInterBase.Enabled = False
            txtInterTabla.Enabled = False
            txtInterEmpresa.Enabled = False
            dtpDel.Enabled = False
            dtpAl.Enabled = False
            Label15.Enabled = False
            cmbEmpresa.Enabled = False
            cmbSoftwareOrigen.Enabled = False
            Label6.Enabled = False
            Label10.Enabled = False
            txtEmpresaOrigen.Enabled = False
            Label7.Enabled = False
            Label8.Enabled = False
            Label11.Enabled = False
            Label12.Enabled = False
            Label13.Enabled = False
            Label14.Enabled = False
            Label5.Enabled = False
            Button1.Enabled = False
            txtServidor.Enabled = False
            txtBaseDatos.Enabled = False
            txtUsuario.Enabled = False
            txtPassword.Enabled = False
            txtTablaReg.Enabled = False
            chkActivar.Enabled = False
            Label17.Enabled = False
            dtpHora.Enabled = False
            chkTodosDias.Enabled = False
            chkLun.Enabled = False
            chkMar.Enabled = False
            chkMie.Enabled = False
            chkJue.Enabled = False
            chkVie.Enabled = False
            chkSab.Enabled = False
            chkDom.Enabled = False
            btnActualizar.Enabled = False
            btnAceptar.Enabled = False

            chkTodosDias.Enabled = False
            chkLun.Enabled = False
            chkMar.Enabled = False
            chkMie.Enabled = False
            chkJue.Enabled = False
            chkVie.Enabled = False
            chkSab.Enabled = False
            chkDom.Enabled = False

            dtpHora.Enabled = False
            btnActualizar.Enabled = False

        Else
            Timer1.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Reloads the saved settings on each tick, then starts a run when today's weekday box is
    ''' checked and the current minute equals the saved hour. The picker range becomes today, or a
    ''' single day NumDiasAtras days back.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If chkActivar.Checked = False Then Exit Sub
        sbpMensaje.Text = "Modo Operacion : " & IIf(_ModoOperacion = "M", "MANUAL", "AUTOMATICO") & " Cargando Propiedades ..."
        LoadPropiedades()
        sbpMensaje.Text = "Modo Operacion : " & IIf(_ModoOperacion = "M", "MANUAL", "AUTOMATICO")
        Dim Hora1 As String
        Dim Hora2 As String
        Dim dia As String
        Dim procesar As Boolean
        Hora1 = dtpHora.Value.ToShortTimeString
        Hora2 = Now.ToShortTimeString
        ' The weekday name depends on the current culture, so the tests below accept both Spanish
        ' and English three-letter forms, accents included.
        dia = Date.Today.ToString("ddddd")
        dia = UCase(Mid(dia, 1, 3))

        procesar = False
        If chkLun.Checked = True And (dia = "LUN" Or dia = "MON") Then
            procesar = True
        End If
        If chkMar.Checked = True And (dia = "MAR" Or dia = "TUE") Then
            procesar = True
        End If
        If chkMie.Checked = True And (dia = "MIÉ" Or dia = "WED") Then
            procesar = True
        End If
        If chkJue.Checked = True And (dia = "JUE" Or dia = "THU") Then
            procesar = True
        End If
        If chkVie.Checked = True And (dia = "VIE" Or dia = "FRI") Then
            procesar = True
        End If
        If chkSab.Checked = True And (dia = "SÁB" Or dia = "SAT") Then
            procesar = True
        End If
        If chkDom.Checked = True And (dia = "DOM" Or dia = "SUN") Then
            procesar = True
        End If

        If procesar = True Then
            ' Ticks come every 30 seconds and the times compare to the minute, so about two ticks
            ' match; the first stores today plus that minute and the second finds it equal and
            ' skips.
            If Hora1.Trim = Hora2.Trim And _UltimaCorrida <> Date.Today.ToShortDateString & " " & Hora2.Trim Then
                _UltimaCorrida = Date.Today.ToShortDateString & " " & Hora2.Trim
                ' The timer is off during the run so ticks cannot overlap it, and it is turned
                ' back on when IniciaProceso returns.
                Timer1.Enabled = False
                dtpDel.Value = Now.Date
                dtpAl.Value = Now.Date
                If NumDiasAtras.Value > 0 Then
                    ' With a value of 2, both bounds become two days before today, giving a
                    ' one-day range.
                    dtpDel.Value = Now.Date.AddDays(NumDiasAtras.Value * -1)
                    dtpAl.Value = Now.Date.AddDays(NumDiasAtras.Value * -1)
                End If
                IniciaProceso()
                Timer1.Enabled = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Enables the schedule controls only while automatic runs are on; it does not look at
    ''' chkTodosDias.
    ''' </summary>
    Private Sub chkActivar_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkActivar.CheckedChanged
        chkTodosDias.Enabled = chkActivar.Checked
        chkLun.Enabled = chkActivar.Checked
        chkMar.Enabled = chkActivar.Checked
        chkMie.Enabled = chkActivar.Checked
        chkJue.Enabled = chkActivar.Checked
        chkVie.Enabled = chkActivar.Checked
        chkSab.Enabled = chkActivar.Checked
        chkDom.Enabled = chkActivar.Checked

        dtpHora.Enabled = chkActivar.Checked
        Label17.Enabled = chkActivar.Checked
    End Sub

    ''' <summary>
    ''' Mid is 1-based, so this keeps the first 2000 characters; the time is stored as 24-hour
    ''' HH:mm:ss and the machine name comes from the environment.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim mCLS As New CLS_PARAMETROS
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            With mCLS
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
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

    ''' <summary>
    ''' Wired to the tray icon's double-click but runs nothing, so it does not bring back the window
    ''' IniciaProceso minimizes in automatic mode.
    ''' </summary>
    Private Sub NotifyIcon1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyIcon1.DoubleClick

    End Sub

    ''' <summary>
    ''' Runs nothing, so the window-state changes made by IniciaProceso pass through here without
    ''' effect.
    ''' </summary>
    Private Sub NL800010_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

    End Sub


End Class
End Namespace
