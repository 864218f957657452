' Lets the user pick a company and a payroll type, shows that payroll's current period, and opens
' a report comparing the current period with the previous one. On load, the companies allowed for
' the logged-in user fill the company list. Each company change stores its key in FiltroEmpresa
' and reloads the payroll types, whose rows also feed the period labels. On accept, SetPeriodos_
' resolves the current and previous period objects from the selected payroll and the period label.
' The click handler then passes their keys, the payroll type and the company key to the report
' viewer.
Imports MinetraPresentation.CLS_CONTROLES_GRID
Imports LORVAVEX.PROCNASA.DataAccess.DataHelper
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA
Namespace ESPIRIT.REPNOM
Public Class NR710010

    ''' <summary>
    ''' Current and previous period, filled by SetPeriodos_ and read by the accept handler; both are
    ''' reset to Nothing when the lookup throws.
    ''' </summary>
    Private mPERIODO_ACT As CLS_PERIODO
    Private mPERIODO_ANT As CLS_PERIODO
    ''' <summary>
    ''' Headcount and ordinary base of the previous period, written by GetDatosBaseAnterior_.
    ''' </summary>
    Private _trabajadores_ant As Integer
    Private _ordinario_ant As Double
    Private _altas As Integer
    Private _altas_monto As Double
    Private _modif As Integer
    Private _modif_monto As Double
    Private _bajas As Integer
    Private _bajas_monto As Double
    Private _trabajadores_new As Integer
    Private _ordinario_new As Double

    Private dt As DataTable
    Private da As LORVAVEX.PROCNASA.DataAccess.DataHelper
    Private dtCOMPANIAS As DataTable
    ''' <summary>
    ''' Stays False until load has bound and filtered the company list, so selection changes raised
    ''' while binding do not reload payroll types early.
    ''' </summary>
    Private lContinua As Boolean = False
    Private FiltroEmpresa As String

    Private Sub NR710010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not (dtCOMPANIAS Is Nothing) AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.Enabled = True
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            cmbNomina.Enabled = True
            btnAceptar.Enabled = True
            ' Called directly because lContinua is still False here, so the selection event did
            ' not do it.
            Me.FiltraPorEmpresa()
            lContinua = True
        Else
            ' With no companies, the labels are cleared and the controls disabled, so accept
            ' cannot run without a company filter.
            lblPeriodo.Text = ""
            lblFechaI.Text = ""
            lblFechaF.Text = ""
            lblEstado.Text = ""
            cmbEmpresa.Enabled = False
            cmbNomina.Enabled = False
            btnAceptar.Enabled = False
        End If
    End Sub

    Private Sub NR710010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus forward to the next control, as Tab would.
            Me.ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            ' Both buttons stay disabled while the report is prepared; the Finally block
            ' re-enables them on every exit, including the early Exit Sub paths.
            Me.btnAceptar.Enabled = False
            Me.btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            SetPeriodos_()
            ' SetPeriodos_ has already shown its own message when it failed, so this exit is
            ' silent.
            If mPERIODO_ACT Is Nothing Then Exit Sub
            If mPERIODO_ANT Is Nothing Then
                MessageBox.Show("btnAceptar_Click : No existe el periodo anterior")
                Exit Sub
            End If

            Dim r As New NR710011_R
            Dim v As New CR_VISOR
            v.ReporteLogon(r)
            r.SetParameterValue("@PERIODO_ACTUAL", mPERIODO_ACT.Clave.Trim)
            r.SetParameterValue("@PERIODO_ANTERIOR", mPERIODO_ANT.Clave.Trim)
            r.SetParameterValue("@TIPONOMINA", cmbNomina.SelectedValue)
            r.SetParameterValue("@CVEEMPRESA", FiltroEmpresa.Trim)
            v.crvVisor.ReportSource = r
            ' The viewer is modal, so the viewer and report are released only after the user
            ' closes it.
            v.ShowDialog()
            v.Dispose()
            r.Close()
            r.Dispose()

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
            Exit Sub
        Finally
            Cursor.Current = Cursors.Default
            Me.btnAceptar.Enabled = True
            Me.btnCancelar.Enabled = True
        End Try
    End Sub


    Private Sub GetTipoNominas_()
        Try
            ' Earlier bindings must be removed because this runs on every company change, and a
            ' second binding on the same Text property throws.
            lblPeriodo.DataBindings.Clear()
            lblFechaI.DataBindings.Clear()
            lblFechaF.DataBindings.Clear()
            lblEstado.DataBindings.Clear()


            ' Joins header and detail on document number and on the header's period key, so each
            ' row is one payroll with its current period; quotes in the company key are doubled.
            Dim SQL As String = "" & _
            "SELECT E.cve63 AS CLAVE_NOMINA, E.txt60 AS descripcion, E.txt61 AS CLAVE_PERIODO, D.fha64 AS fecha_inicial, D.fha65 AS fecha_final, D.num48 AS dias,D .txt388 AS estado, E.CATEGORIA AS categoria FROM dbo.dbENC46 E INNER JOIN dbo.dbDET46 D ON E.NUM_DOC = D.NUM_DOC AND E.txt61 = D.cve64 where (E.clave_empresa = '" & FiltroEmpresa.Trim.Replace("'", "''") & "')"

            Dim dtNomina As DataTable = SqlHelper.ExecuteDatatable(SQL, gCONFIG.CONN_STRING_BOOK)

            Me.cmbNomina.DataSource = dtNomina
            Me.cmbNomina.DisplayMember = "descripcion"
            Me.cmbNomina.ValueMember = "CLAVE_NOMINA"

            ' Because the labels are bound to the same DataTable as the combo, they share its
            ' position and follow the selected payroll's period, dates and state.
            lblPeriodo.DataBindings.Add("Text", dtNomina, "CLAVE_PERIODO")
            lblFechaI.DataBindings.Add("Text", dtNomina, "fecha_inicial")
            lblFechaF.DataBindings.Add("Text", dtNomina, "fecha_final")
            lblEstado.DataBindings.Add("Text", dtNomina, "estado")

        Catch ex As Exception
            MessageBox.Show("GetTipoNominas_ : " & ex.Message)
            Exit Sub
        End Try
    End Sub


    Private Sub SetPeriodos_()
        Try

            ' Looks up the current period from the selected payroll, the period key shown in the
            ' label and the company.
            mPERIODO_ACT = CLS_CATALOGOS.GetPeriodoByClaveFromBookEmpresa_(cmbNomina.SelectedValue, Me.lblPeriodo.Text.Trim, FiltroEmpresa.Trim)

            mPERIODO_ACT.TipoNomina = cmbNomina.SelectedValue
            ' The category comes from the selected combo row and decides the last period number
            ' used below.
            mPERIODO_ACT.categoria = CType(cmbNomina.SelectedItem, DataRowView)("categoria").ToString.Trim

            Dim codeejerci, codeper, clpa As String, anterior As Integer
            If mPERIODO_ACT.AnioInicio Then
                codeejerci = mPERIODO_ACT.Ejercicio
                Select Case mPERIODO_ACT.categoria
                    Case "SEMANAL"
                        codeper = 52
                    Case "DECENAL"
                        codeper = 36
                    Case "CATORCENAL"
                        codeper = 25
                    Case "QUINCENAL"
                        codeper = 24
                    Case "MENSUAL"
                        codeper = 12
                End Select
                ' The previous key is the last period of the previous year, for example "202601"
                ' on a biweekly payroll gives "202524".
                clpa = CStr(CInt(Mid(mPERIODO_ACT.Clave.Trim, 1, Len(mPERIODO_ACT.Clave.Trim) - 2)) - 1) & Format(CInt(codeper), "00")
            Else
                ' Outside the first period of the year, the whole key is treated as a number minus
                ' one, e.g. "202507" gives 202506.
                anterior = CInt(mPERIODO_ACT.Clave.Trim) - 1
                clpa = anterior
            End If

            ' The result may be Nothing when that key does not exist; the click handler reports
            ' that case.
            mPERIODO_ANT = CLS_CATALOGOS.GetPeriodoByClaveFromBookEmpresa_(cmbNomina.SelectedValue, clpa.Trim, FiltroEmpresa.Trim)


        Catch ex As Exception
            ' Clearing both periods makes the click handler stop before building the report.
            mPERIODO_ACT = Nothing
            mPERIODO_ANT = Nothing
            MessageBox.Show(" : " & ex.Message)
            Exit Sub
        End Try
    End Sub


    Private Sub GetDatosResumen_()
        Try
            ' The previous base is read before the movements.
            GetDatosBaseAnterior_()
            GetDetalleMovimientos_()
        Catch ex As Exception
            MessageBox.Show("GetDatosResumen_ : " & ex.Message)
            Exit Sub
        End Try
    End Sub

    Private Sub GetDatosBaseAnterior_()
        Try
            Dim SQL As String
            Dim STR_NOMINA As String = cmbNomina.SelectedValue
            ' Filters on the payroll key only, not on the company.
            SQL = "" & _
            "SELECT E.cve63 AS CLAVE_NOMINA, E.txt60 AS descripcion, E.txt61 AS CLAVE_PERIODO, D.fha64 AS fecha_inicial, D.fha65 AS fecha_final, D.num48 AS dias,D .txt388 AS estado FROM   dbo.dbENC46 E INNER JOIN dbo.dbDET46 D ON E.NUM_DOC = D.NUM_DOC AND E.txt61 = D.cve64 WHERE  (E.cve63 = '" & STR_NOMINA.Trim.Replace("'", "''") & "')"

            Dim dtper As DataTable = SqlHelper.ExecuteDatatable(SQL, gCONFIG.CONN_STRING_BOOK)

            Dim rowper As DataRow
            Dim STR_clave_periodo As String
            Dim fha_inicial, fha_final As Date
            Dim num_dias As Integer

            ' Only the first row is used, with today's date and zero days as defaults. With no
            ' row, the key stays empty and the conversion below throws into the catch.
            If dtper.Rows.Count > 0 Then
                rowper = dtper.Rows(0)
                STR_clave_periodo = IIf(Not IsDBNull(rowper("CLAVE_PERIODO")), rowper("CLAVE_PERIODO"), "")
                fha_inicial = IIf(Not IsDBNull(rowper("fecha_inicial")), rowper("fecha_inicial"), Date.Now)
                fha_final = IIf(Not IsDBNull(rowper("fecha_final")), rowper("fecha_final"), Date.Now)
                num_dias = IIf(Not IsDBNull(rowper("dias")), rowper("dias"), 0)
            End If


            ' Takes the digits after the first two characters, e.g. "1507" gives 7.
            Dim corrige_NoPeriodo As Integer = CInt(Mid(STR_clave_periodo, 3))
            ' Period 1 is replaced by a value chosen per payroll key: "1" gives 52, "2" gives 24
            ' and "4" gives 12. Key "3" has an empty case, so it stays 1.
            If corrige_NoPeriodo = 1 Then
                Select Case STR_NOMINA.Trim
                    Case "1"
                        corrige_NoPeriodo = 52
                    Case "2"
                        corrige_NoPeriodo = 24
                    Case "3"
                    Case "4"
                        corrige_NoPeriodo = 12
                End Select
            End If

            ' Keeps the first two characters and appends the number minus one, e.g. "1507" gives
            ' "1506", and "1501" on payroll "1" gives "1551".
            Dim STR_periodo As String = Mid(STR_clave_periodo, 1, 2) & Format(corrige_NoPeriodo - 1, "0#")

            ' The day count is written into the SQL text, so the ordinary base is the sum of daily
            ' wages times the days of the period.
            SQL = "" & _
            "SELECT  COUNT(CLAVE_TRABAJADOR) AS no_trabajadores, SUM(sueldo_diario) * " & num_dias.ToString() & " AS base_ordinario FROM    dbTRABAJAD_HIST WHERE   CLAVE_PERIODO = '" & STR_periodo.Replace("'", "''") & "'"

            dtper = SqlHelper.ExecuteDatatable(SQL, gCONFIG.CONN_STRING_BOOK)

            ' The aggregate query returns one row. When no history rows match, SUM is NULL, CDbl
            ' cannot convert it, and the catch shows the error.
            If dtper.Rows.Count > 0 Then
                rowper = dtper.Rows(0)
                _trabajadores_ant = CInt(rowper("no_trabajadores"))
                _ordinario_ant = CDbl(rowper("base_ordinario"))
            End If

        Catch ex As Exception
            MessageBox.Show("GetDatosBaseAnterior_ : " & ex.Message)
            Exit Sub
        End Try
    End Sub

    Private Sub GetDetalleMovimientos_()
        Dim mostrarTotalBase As Boolean = True
    End Sub

    Private Sub FiltraPorEmpresa()
        ' Stores the selected company key before reloading the payroll types that depend on it.
        FiltroEmpresa = Me.cmbEmpresa.SelectedValue

        GetTipoNominas_()

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Ignores selection changes raised while the load handler is still binding the list.
        If lContinua Then
            Me.FiltraPorEmpresa()
        End If
    End Sub
End Class
End Namespace
