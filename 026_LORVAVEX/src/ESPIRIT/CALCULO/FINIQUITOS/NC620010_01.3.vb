' Windows Forms screen for calculating a worker's settlement (finiquito). LoadTrabajador fills
' labels from mTRABAJADOR as of the date in dtpFechaBaja, and the follow-up lookups then read
' those same labels as query parameters. CalculaAnioMesDia_ turns the two dates into years, months
' and days and picks the matching integration-factor row, so label text is shared state whose
' order of filling matters. The calculate button first checks for an existing payroll calculation
' through a stored procedure, offering to delete it. It then validates the required keys, calls
' grabar_finiquito, writes an audit entry and runs mFINIQUITO.CalculoFiniquito. Finally it runs an
' integrity check whose error rows are shown in an NC560012 dialog.
Option Explicit On

Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess.SqlHelper
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.PROCNASA.Funciones

Imports System.Data.SqlClient

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Namespace ESPIRIT.CALCULO.FINIQUITOS
Partial Public Class NC620010_01
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblNombreDepto As System.Windows.Forms.Label
    Friend WithEvents txtClaveTrabajador As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Text shows the daily wage and Tag carries the integrated wage, also as a formatted string.
    ''' Both are set in LoadTrabajador, reset to "0.00" in LimpiaCampos_ and copied into the audit
    ''' text.
    ''' </summary>
    Friend WithEvents lblSueldoDiario As System.Windows.Forms.Label
    ''' <summary>
    ''' Holds the days left over after whole 365-day years and 30-day months are taken out in
    ''' CalculaAnioMesDia_.
    ''' </summary>
    Friend WithEvents lblDias As System.Windows.Forms.Label

    ''' <summary>
    ''' Loads the worker for the given key and fills the header labels, then resolves company,
    ''' department and position names. Any exception is shown with the method name as a prefix, and
    ''' labels already filled keep their new values.
    ''' </summary>
    Private Sub LoadTrabajador(ByVal ClaveTrabajador As String)

        Try

            mTRABAJADOR.Clave = ClaveTrabajador
            ' The kardex is read as of the termination date currently in the picker, before that
            ' picker is overwritten from .FechaBaja below.
            mTRABAJADOR.LoadKardexBasicoByFecha(dtpFechaBaja.Value)

            mTRABAJADOR.GetTrabajadorDatosNomina()

            With mTRABAJADOR

                lblNombreTrabajador.Text = .Paterno.Trim + " " + .Materno.Trim + " " + .Nombre.Trim
                lblRFC.Text = .RFC
                lblClaveCompania.Text = .ClaveCompania
                lblClaveSucursal.Text = .ClaveSucursal
                lblClaveDepto.Text = .ClaveDepartamento
                lblClavePuesto.Text = .ClavePuesto
                lblClaveIntegracion.Text = .TipoFactor
                ' For example 1.5 becomes "1.5000"; four decimals are always shown.
                lblFactor.Text = Format(.FactorIntegracion, "#0.0000")
                dtpFechaIngreso.Value = .FechaIngreso
                ' For example 1234.5 becomes "1,234.50".
                lblSueldoDiario.Text = Format(.SueldoDiario, "#,###,##0.00")
                lblSueldoDiario.Tag = Format(.SueldoIntegrado, "#,###,##0.00")
                ' A failed assignment, such as a date outside the picker's MinDate..MaxDate range,
                ' is swallowed. The picker then keeps the date that was used for the kardex load.
                Try
                    dtpFechaBaja.Value = .FechaBaja
                Catch : End Try
                txtCheque.Text = "0"

                chkAplicaSubs.Checked = .AplicaPagoSubs

                picFoto.Image = .GetFotografia

            End With

            ' Must come after the labels above are filled, because its queries take the company,
            ' department and position keys from those labels.
            Call GetDescripcionesDatos_()

        Catch EX As Exception
            MessageBox.Show("LoadTrabajador : " & EX.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Puts dates back to Now and every display label back to empty or zero text.
    ''' txtClaveTrabajador, chkAplicaSubs and cmbConcFijos are left as they are.
    ''' </summary>
    Private Sub LimpiaCampos_()

        dtpFechaBaja.Value = Now
        dtpFechaIngreso.Value = Now

        dtpFiniquito.Value = Now
        dtpFechaPago.Value = Now

        lblNombreTrabajador.Text = ""
        lblRFC.Text = ""
        lblClaveCompania.Text = ""
        lblClaveSucursal.Text = ""
        lblNombreCompania.Text = ""
        lblClaveDepto.Text = ""
        lblNombreDepto.Text = ""
        lblClavePuesto.Text = ""
        lblNombrePuesto.Text = ""
        lblClaveIntegracion.Text = ""
        lblNombreIntegracion.Text = ""

        lblSueldoDiario.Text = "0.00"
        lblSueldoDiario.Tag = "0.00"
        lblPercepcion.Text = "0.00"
        lblISPT.Text = "0.00"
        lblFactor.Text = "0.0000"

        lblDiasAguinaldo.Text = ""
        lblDiasVacaciones.Text = ""
        lblPorcentajePrima.Text = ""

        lblAnios.Text = ""
        lblMeses.Text = ""
        lblDias.Text = ""
        lblTotalDias.Text = ""

        txtClaveFiniquito.Text = ""
        lblNombreFiniquito.Text = ""
        txtClaveCausa.Text = ""

        txtCheque.Text = "0"

        chkConsideraNomina.Checked = False

        picFoto.Image = Nothing
    End Sub

    ''' <summary>
    ''' Loads the three tables that the F4 help lookups browse; the worker list is limited to the
    ''' trimmed _ClaveEmpresa. If a load fails, the message is shown and the tables keep whatever
    ''' they held before.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()

        Try

            dtLIQUIDACIONES = CLS_CATALOGOS.GetCatalogoLiquidaciones()
            dtCAUSAS = CLS_CATALOGOS.GetCatalogoCausasRenuncia()

            dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresTodosEmpresaPfl(_ClaveEmpresa.Trim)

        Catch EX As Exception
            MessageBox.Show("SetCatalogosGenerales_ : " & EX.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Runs three parameterized lookups and keeps only the first row of each; when a query returns
    ''' no row, that name becomes "". The three labels are written only at the end, so an error in
    ''' any query leaves the previous names on screen.
    ''' </summary>
    Private Sub GetDescripcionesDatos_()
        ' Obtener descripcion de : Compañia / Depto / Puesto

        Dim sql As String
        Dim dt As DataTable
        Dim nomempresa As String = ""
        Dim nomdepto As String = ""
        Dim nompuest As String = ""
        Dim nomfactor As String = ""

        Try

            sql = "SELECT txt204 AS empresa " & _
                  "FROM dbo.dbENC102 " & _
                  "WHERE (NUM_DOC>0) AND (cve153 = @compania)"

            dt = New DataTable
            Using da As New SqlDataAdapter(sql, gCONFIG.CONN_STRING_BOOK)
                da.SelectCommand.Parameters.AddWithValue("@compania", lblClaveCompania.Text.Trim)
                da.Fill(dt)
            End Using
            If dt.Rows.Count > 0 Then
                ' Assigning the Object item to a String converts implicitly; a DBNull value would
                ' throw here and be reported by the Catch.
                nomempresa = dt.Rows(0).Item("empresa")
            End If

            '........................................................................................................................ DEPTO
            sql = "SELECT txt2 AS depto " & _
                  "FROM dbo.dbENC2 " & _
                  "WHERE (cve3 = @depto) AND (NUM_DOC > 0) AND (clave_empresa = @compania)"

            dt = New DataTable
            Using da As New SqlDataAdapter(sql, gCONFIG.CONN_STRING_BOOK)
                da.SelectCommand.Parameters.AddWithValue("@depto", lblClaveDepto.Text.Trim)
                da.SelectCommand.Parameters.AddWithValue("@compania", lblClaveCompania.Text.Trim)
                da.Fill(dt)
            End Using
            If dt.Rows.Count > 0 Then
                nomdepto = dt.Rows(0).Item("depto")
            End If

            '........................................................................................................................ PUESTO
            sql = "SELECT txt6 AS puesto " & _
                  "FROM dbo.dbENC5 " & _
                  "WHERE (cve10 = @puesto) AND (NUM_DOC > 0) AND (clave_empresa = @compania) AND (CLAVE_DEPTO = @depto)"

            dt = New DataTable
            Using da As New SqlDataAdapter(sql, gCONFIG.CONN_STRING_BOOK)
                da.SelectCommand.Parameters.AddWithValue("@puesto", lblClavePuesto.Text.Trim)
                da.SelectCommand.Parameters.AddWithValue("@compania", lblClaveCompania.Text.Trim)
                da.SelectCommand.Parameters.AddWithValue("@depto", lblClaveDepto.Text.Trim)
                da.Fill(dt)
            End Using
            If dt.Rows.Count > 0 Then
                nompuest = dt.Rows(0).Item("puesto")
            End If


            lblNombreCompania.Text = nomempresa
            lblNombreDepto.Text = nomdepto
            lblNombrePuesto.Text = nompuest

        Catch EX As Exception
            MessageBox.Show("GetDescripcionesDatos_ : " & EX.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Picks the first detail row of the worker's factor whose seniority key, read as an integer,
    ''' is greater than the completed years in lblAnios. With 3 completed years and rows 1 to 5, the
    ''' row for year 4 is used. If no row matches, the labels keep their prior values.
    ''' </summary>
    Private Sub SetDatosFactorIntegracion_()

        Try

            Dim sql As String
            Dim dt As DataTable
            Dim antiguedad As String

            Dim row As DataRow
            ' lblAnios must already hold the value computed by CalculaAnioMesDia_; the string is
            ' sent as the parameter and compared against the integer-converted key.
            antiguedad = lblAnios.Text

            sql = "SELECT FIE.cve6 AS CLAVE_FACTOR, " & _
                  "FIE.txt4 AS descripcion, " & _
                  "FID.cve9 AS antiguedad, " & _
                  "FID.num2 AS dias_aguinaldo, " & _
                  "FID.num3 AS dias_vacaciones, " & _
                  "FID.num4 AS porcentaje_prima " & _
                  "FROM dbo.dbENC4 FIE INNER JOIN dbo.dbDET4 FID ON FIE.NUM_DOC = FID.NUM_DOC " & _
                  "WHERE (FIE.cve6 = @factor) AND " & _
                  "      (FIE.clave_empresa = @compania) AND " & _
                  "      (CONVERT (int,FID.cve9) > @antiguedad)" & _
                  "ORDER BY FIE.cve6, FIE.clave_empresa, CONVERT (int,FID.cve9)"

            dt = New DataTable
            Using da As New SqlDataAdapter(sql, gCONFIG.CONN_STRING_BOOK)
                da.SelectCommand.Parameters.AddWithValue("@factor", lblClaveIntegracion.Text.Trim)
                da.SelectCommand.Parameters.AddWithValue("@compania", lblClaveCompania.Text.Trim)
                da.SelectCommand.Parameters.AddWithValue("@antiguedad", antiguedad)
                da.Fill(dt)
            End Using

            If dt.Rows.Count > 0 Then

                row = dt.Rows(0)

                ' A DBNull column is shown as "" for the description and as "0" for the numeric
                ' values.
                lblNombreIntegracion.Text = IIf(Not IsDBNull(row.Item("descripcion")), row.Item("descripcion"), "")
                lblDiasAguinaldo.Text = IIf(Not IsDBNull(row.Item("dias_aguinaldo")), row.Item("dias_aguinaldo").ToString(), "0")
                lblDiasVacaciones.Text = IIf(Not IsDBNull(row.Item("dias_vacaciones")), row.Item("dias_vacaciones").ToString(), "0")
                lblPorcentajePrima.Text = IIf(Not IsDBNull(row.Item("porcentaje_prima")), row.Item("porcentaje_prima"), "0")

            End If

        Catch EX As Exception
            MessageBox.Show("SetDatosFactorIntegracion_ : " & EX.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the help dialog over dtTRABAJADORES, listing name and key columns. A selected row
    ''' writes its trimmed key into txtClaveTrabajador; Nothing, returned when no row is chosen,
    ''' leaves the text box unchanged.
    ''' </summary>
    Private Sub ayudaTrabajadores_()
        Try

            Dim fila As DataRow
            fila = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtTRABAJADORES, "", "Ayuda trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")

            If Not fila Is Nothing Then
                txtClaveTrabajador.Text = Trim(fila.Item("CLAVE_TRABAJADOR"))
            End If

        Catch EX As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & EX.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The current finiquito key is passed in as the dialog's starting value. A selection fills
    ''' both the key and its description label.
    ''' </summary>
    Private Sub ayudaLiquidaciones_()
        Try

            Dim fila As DataRow
            fila = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtLIQUIDACIONES, txtClaveFiniquito.Text, "Ayuda trabajadores", "CLAVE_FINIQUITO", "Tipo", "descripcion", "Descripcion", "", "", "", "")

            If Not fila Is Nothing Then
                txtClaveFiniquito.Text = Trim(fila.Item("CLAVE_FINIQUITO"))
                lblNombreFiniquito.Text = Trim(fila.Item("descripcion"))
            End If

        Catch EX As Exception
            MessageBox.Show("ayudaLiquidaciones_ : " & EX.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the finiquito help, but only the cause key is copied back.
    ''' </summary>
    Private Sub ayudaCausas_()
        Try

            Dim fila As DataRow
            fila = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtCAUSAS, txtClaveCausa.Text, "Ayuda trabajadores", "CLAVE_CAUSA", "Clave", "descripcion", "Descripción", "", "", "", "")

            If Not fila Is Nothing Then
                txtClaveCausa.Text = Trim(fila.Item("CLAVE_CAUSA"))
            End If

        Catch EX As Exception
            MessageBox.Show("ayudaCausas_ : " & EX.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Checks worker, finiquito and cause keys in that order. The first empty one gets a warning
    ''' and the focus, and the function returns False. An empty cheque is not rejected: "  " is
    ''' replaced by "0" and the result is True.
    ''' </summary>
    Private Function ValidaCampos_() As Boolean

        If txtClaveTrabajador.Text.Trim = String.Empty Then
            MessageBox.Show("Ingrese clave trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtClaveTrabajador.Focus()
            Return False
        End If

        If txtClaveFiniquito.Text.Trim = String.Empty Then
            MessageBox.Show("Ingrese clave de finiquito", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtClaveFiniquito.Focus()
            Return False
        End If

        If txtClaveCausa.Text.Trim = String.Empty Then
            MessageBox.Show("Ingrese clave de causa retiro", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtClaveCausa.Focus()
            Return False
        End If

        If txtCheque.Text.Trim = String.Empty Then
            txtCheque.Text = "0"
            Return True
        End If

        Return True

    End Function

    ''' <summary>
    ''' Asks the stored procedure whether a payroll calculation exists for the worker. If one does,
    ''' two confirmations (both defaulting to No) must be answered Yes before it is deleted and the
    ''' deletion is logged. Every path, including the Catch, returns True.
    ''' </summary>
    Private Function ValidaCalculoNomina_() As Boolean

        Dim cn As SqlClient.SqlConnection = Nothing
        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Dim sql As String
            Dim dt As New DataTable
            Dim cmd As SqlClient.SqlCommand
            Dim res As Boolean

            cn.Open()
            cmd = New SqlClient.SqlCommand

            With cmd
                .Connection = cn
                ' SqlCommand.CommandTimeout is measured in seconds.
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_FIN_FiniquitoValidaCalculoNomina_"

                .Parameters.Add("@CLAVE_TRABAJADOR", txtClaveTrabajador.Text.Trim)

                ' The scalar result is converted to Boolean implicitly, so the procedure's single
                ' value decides whether the deletion prompts appear.
                res = .ExecuteScalar


                If res = True Then

                    If MessageBox.Show("¿Existe Calculo De Nomina ... Desea borrar los registros del Trabajador?     " & txtClaveTrabajador.Text.Trim, "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then

                        If MessageBox.Show("¿Realmente desea borrar el calculo de la nomina actual del trabajador  " & txtClaveTrabajador.Text.Trim, "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                            ' CODIGO DE BORRAR
                            CLS_TRABAJADORc.FiniquitoBorraCalculoNomina(txtClaveTrabajador.Text.Trim)
                            MessageBox.Show("Registros Eliminados Exitosamente")

                            ' The audit text is assembled in the shared _descripcion field just
                            ' before CreaBitacora is called. mFINIQUITO.Id is whatever finiquito
                            ' the form currently holds.
                            _descripcion = "FINIQUITOS Operacion : BORRAR NOMINA"
                            _descripcion &= ", Empresa: " & lblClaveCompania.Text.Trim
                            _descripcion &= ", ID : " & mFINIQUITO.Id
                            _descripcion &= ", Trabajador : " & txtClaveTrabajador.Text.Trim
                            _descripcion &= ", Sucursal : " & lblClaveSucursal.Text.Trim
                            _descripcion &= ", Departamento : " & lblClaveDepto.Text.Trim
                            _descripcion &= ", Puesto : " & lblClavePuesto.Text.Trim
                            _descripcion &= ", Tipo Factor : " & lblClaveIntegracion.Text.Trim
                            _descripcion &= ", Factor : " & lblFactor.Text.Trim
                            _descripcion &= ", Sueldo Diario : " & lblSueldoDiario.Text.Trim
                            _descripcion &= ", Sueldo Integrado : " & lblSueldoDiario.Tag
                            _descripcion &= ", Fecha Ingreso : " & dtpFechaIngreso.Value.ToShortDateString
                            _descripcion &= ", Fecha Baja : " & dtpFechaBaja.Value.ToShortDateString
                            _descripcion &= ", Clave Finiquito : " & txtClaveFiniquito.Text.Trim
                            _descripcion &= ", Causa Finiquito : " & txtClaveCausa.Text.Trim
                            _descripcion &= ", Concidera Nomina : " & IIf(chkConsideraNomina.Checked, "SI", "NO")
                            _descripcion &= ", Fecha Aplicacion : " & dtpFiniquito.Value.ToShortDateString
                            CreaBitacora()
                        End If
                    End If
                End If

                Return True

            End With

        Catch EX As Exception
            MessageBox.Show("ValidaCalculoNomina_ : " & EX.Message)
            Return True
        Finally
            ' Runs after either Return, so the connection is released on success and on error.
            If cn IsNot Nothing Then cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Requires a cheque number. On success it disables txtCheque, so the number can no longer be
    ''' edited.
    ''' </summary>
    Private Function ValidaCamposCierre_() As Boolean

        If txtCheque.Text.Trim = String.Empty Then
            MessageBox.Show("Ingrese número de cheque", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtCheque.Focus()
            Return False
        End If

        txtCheque.Enabled = False

        Return True

    End Function

    ''' <summary>
    ''' Days are counted inclusively (+1), then split using 365-day years and 30-day months. For
    ''' example, 800 days gives 2 years (730), 70 left gives 2 months (60), and 10 days remain.
    ''' </summary>
    Private Sub CalculaAnioMesDia_()

        Dim fecha_ingreso As Date
        Dim fecha_baja As Date

        Dim totaldias, anios, meses, dias As Integer

        fecha_ingreso = dtpFechaIngreso.Value
        fecha_baja = dtpFechaBaja.Value

        ' The first-day-of-week and first-week arguments have no effect on a Day interval.
        totaldias = DateDiff(DateInterval.Day, fecha_ingreso, fecha_baja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1

        lblTotalDias.Text = totaldias.ToString

        anios = (totaldias \ 365)
        totaldias = totaldias Mod 365
        meses = totaldias \ 30
        totaldias = totaldias Mod 30

        lblAnios.Text = anios.ToString
        lblMeses.Text = meses.ToString
        lblDias.Text = totaldias.ToString

        ' Called last because it reads lblAnios, which is set just above.
        SetDatosFactorIntegracion_()

    End Sub

    ''' <summary>
    ''' Runs the payroll check, field validation, save, audit log, calculation and integrity check
    ''' in sequence, then shows the result on the payment tab. Any exception jumps to the Catch and
    ''' skips the tab switch and the success message.
    ''' </summary>
    Private Sub btnCalcularFiniquito_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalcularFiniquito.Click

        Try
            If ValidaCalculoNomina_() Then

                If ValidaCampos_() Then

                    _mostrarmensaje = False

                    grabar_finiquito()

                    _descripcion = "FINIQUITOS Operacion : CALCULAR"
                    _descripcion &= ", Empresa: " & lblClaveCompania.Text.Trim
                    _descripcion &= ", ID : " & mFINIQUITO.Id
                    _descripcion &= ", Trabajador : " & txtClaveTrabajador.Text.Trim
                    _descripcion &= ", Sucursal : " & lblClaveSucursal.Text.Trim
                    _descripcion &= ", Departamento : " & lblClaveDepto.Text.Trim
                    _descripcion &= ", Puesto : " & lblClavePuesto.Text.Trim
                    _descripcion &= ", Tipo Factor : " & lblClaveIntegracion.Text.Trim
                    _descripcion &= ", Factor : " & lblFactor.Text.Trim
                    _descripcion &= ", Sueldo Diario : " & lblSueldoDiario.Text.Trim
                    _descripcion &= ", Sueldo Integrado : " & lblSueldoDiario.Tag
                    _descripcion &= ", Fecha Ingreso : " & dtpFechaIngreso.Value.ToShortDateString
                    _descripcion &= ", Fecha Baja : " & dtpFechaBaja.Value.ToShortDateString
                    _descripcion &= ", Clave Finiquito : " & txtClaveFiniquito.Text.Trim
                    _descripcion &= ", Causa Finiquito : " & txtClaveCausa.Text.Trim
                    _descripcion &= ", Concidera Nomina : " & IIf(chkConsideraNomina.Checked, "SI", "NO")
                    _descripcion &= ", Fecha Aplicacion : " & dtpFiniquito.Value.ToShortDateString
                    _descripcion &= ", Con. Fijos : " & cmbConcFijos.Text.Trim
                    _descripcion &= ", Aplica Pago Subs : " & IIf(chkAplicaSubs.Checked, "SI", "NO")

                    ' This audit entry adds the fixed-concepts selection and the subsidy flag to
                    ' the fields used by the deletion entry.
                    CreaBitacora()

                    Dim Calcular As Boolean
                    Calcular = True

                    ' The company key comes from the label filled by LoadTrabajador, so a worker
                    ' must have been loaded first.
                    mFINIQUITO.CalculoFiniquito(Calcular, lblClaveCompania.Text.Trim)

                    ' Integridad
                    Dim dtintegridad As DataTable

                    ' Any returned row counts as an integrity error. The rows are shown in
                    ' NC560012 under operation "RI" with its filter keys left blank, and the
                    ' calculation is not undone.
                    dtintegridad = ExecutaValidaIntegridadFiniquito_(mFINIQUITO.Id)

                    If dtintegridad.Rows.Count > 0 Then

                        MessageBox.Show("ERRORES DE INTEGRIDAD", "Presiona el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Dim NC56_0012 As New NC560012

                        NC56_0012.Operacion = "RI"
                        NC56_0012.CveEmp = ""
                        NC56_0012.CveNom = ""
                        NC56_0012.FilSuc = ""
                        NC56_0012.CvePer = ""
                        NC56_0012.dtDatatable = dtintegridad
                        NC56_0012.ShowDialog()
                        NC56_0012.Dispose()

                    End If


                    ' After the calculation (and any error dialog), the notice label is hidden and
                    ' printing is enabled.
                    Label26.Visible = False
                    btnImprimir1.Enabled = True

                Else
                    ' A failed field validation ends the handler here, before the result is shown
                    ' and before the success message.
                    Exit Sub
                End If

            End If

            ' Reached whenever ValidaCalculoNomina_ returns True and validation passes. The result
            ' is displayed and the payment tab is brought forward.
            Call ShowFiniquitoCalculado()

            tabControl.SelectedTab = tpPago

            MessageBox.Show("Finiquito calculado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch EX As Exception
            MessageBox.Show("btnCalcularFiniquito_Click : " & EX.Message)
        End Try

    End Sub

End Class

End Namespace
