' A form that works out a peso amount, concepto_50, for every worker row of a table the caller
' supplies. It shows the rows in a read-only grid. From there the user can filter by worker key,
' post the results with CLS_NETOS.AfectaConcepto50Nomina, or export the grid to Excel. The caller
' must set DTSueldosNetos, ClaveEmpresa and ClaveNomina before the form loads, because Load reads
' the current period from the two keys and then calculates at once. SetNetos picks one of three
' row calculations from the period. Each one writes its computed columns into the same rows in
' place and then calls a helper again and again, which retaxes perceptions plus concepto_50, until
' the returned amount meets the loop's stopping test.
Imports LORVAVEX.ESPIRIT

Namespace ESPIRIT.CALCULO
Public Class NC600010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Tax calculator created once in Load and shared by every row. CalculoReglamento113 fills ISPT
    ''' and ImpuestoFavor, so those two values must be read right after the call made for the same
    ''' base.
    ''' </summary>
    Dim mIMPUESTO As CLS_IMPUESTOS
    ''' <summary>
    ''' Current period for the payroll and company keys. Its Dias, Categoria, IsMesInicio,
    ''' FechaInicial and Tabla_Ispt steer every calculation below.
    ''' </summary>
    Dim mPERIODO As CLS_PERIODO

    ''' <summary>
    ''' The caller's table. The calculations overwrite its computed columns row by row, the grid
    ''' binds to it, and posting and export read all of its rows.
    ''' </summary>
    Dim dtNETOS As DataTable
    ''' <summary>
    ''' Filled only on the second-fortnight path. It holds each worker's PGR1_ant and
    ''' concepto51_ant, which are read by key in CalculaImpuesto2Qna.
    ''' </summary>
    Dim dtIMPUESTO_ACUMULADO As DataTable

    Dim _ClaveEmpresa As String
    Dim _ClaveNomina As String

    ''' <summary>
    ''' Running concepto_50 for the current row in CalculaImpuesto2Qna and CalculaImpuestoMensual.
    ''' Both reset it to 0 at the start of each row, and its last value becomes the row's final
    ''' concepto_50.
    ''' </summary>
    Dim _difNetos As Double

    ''' <summary>
    ''' Must be set before the form is shown, because Load calls SetNetos, which reads Rows.Count
    ''' straight away.
    ''' </summary>
    Public Property DTSueldosNetos() As DataTable
        Get
            Return dtNETOS
        End Get
        Set(B As DataTable)
            dtNETOS = B
        End Set
    End Property

    ''' <summary>
    ''' Trimmed wherever it is used. A Nothing value would make Load fail on .Trim.
    ''' </summary>
    Public Property ClaveEmpresa() As String
        Get
            ClaveEmpresa = _ClaveEmpresa
        End Get
        Set(B As String)
            _ClaveEmpresa = B
        End Set
    End Property

    ''' <summary>
    ''' Passed trimmed, together with the company key, to the period lookup and to the posting call.
    ''' </summary>
    Public Property ClaveNomina() As String
        Get
            ClaveNomina = _ClaveNomina
        End Get
        Set(B As String)
            _ClaveNomina = B
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    ''' <summary>
    ''' Order matters here: the calculator and period must exist before SetNetos uses them, and the
    ''' table style is built before the grid is bound.
    ''' </summary>
    Private Sub NC600010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        mIMPUESTO = New CLS_IMPUESTOS
        ' The payroll key goes first and the company key second in this lookup.
        mPERIODO = CLS_PERIODO.GetPeriodoActualEmpresa(_ClaveNomina.Trim, _ClaveEmpresa.Trim)

        SetTableStyle_()

        SetNetos()

    End Sub

    ''' <summary>
    ''' The first letter of the trimmed Categoria picks the path. For example, "Q…" with IsMesInicio
    ''' False loads accumulated taxes from FechaInicial and runs CalculaImpuesto2Qna, "Q…" at month
    ''' start runs CalculaImpuesto1Qna, and "M…" runs CalculaImpuestoMensual. The method is public
    ''' and can be called again; it recomputes from whatever the rows hold at that moment.
    ''' </summary>
    Public Sub SetNetos()

        If dtNETOS.Rows.Count > 0 Then
            If Mid(mPERIODO.Categoria.Trim, 1, 1) <> "M" Then
                If mPERIODO.IsMesInicio Then
                    Call CalculaImpuesto1Qna(dtNETOS)
                Else
                    ' Must run before CalculaImpuesto2Qna, which selects each worker's prior
                    ' amounts from this table.
                    dtIMPUESTO_ACUMULADO = CLS_NETOS.GetImpuestoAcumulados(mPERIODO.FechaInicial)
                    Call CalculaImpuesto2Qna(dtNETOS)
                End If
            ElseIf Mid(mPERIODO.Categoria.Trim, 1, 1) = "M" Then
                Call CalculaImpuestoMensual(dtNETOS)
            End If

            ' Bound after the calculation so the grid shows the computed columns.
            dgDatos.DataSource = dtNETOS

            btnAfectar.Enabled = True
            btnExportar.Enabled = True

            ' Highlights the first row. This is done only in the non-empty branch, where row 0
            ' exists.
            dgDatos.Select(0)
        Else
            ' With no rows, posting and export are disabled and the grid is unbound, so neither
            ' button can act on an empty table.
            btnAfectar.Enabled = False
            btnExportar.Enabled = False
            dgDatos.DataSource = Nothing
        End If

    End Sub

    ''' <summary>
    ''' First-fortnight path. The net target in pesos is half the monthly USD salary times
    ''' tipo_cambio, plus importe_neto. For example, 2000 USD at 17 with importe_neto 0 gives 17000.
    ''' Perceptions for the period are scaled to a month, taxed, and the tax is scaled back to 15
    ''' days. concepto_50 starts as the target minus (perceptions − tax − other deductions) and is
    ''' then refined by CalculaImpuestoPercConcepto50. A failing row shows a message and the loop
    ''' moves on, leaving that row partly computed.
    ''' </summary>
    Private Sub CalculaImpuesto1Qna(ByVal dt As DataTable)

        Dim dtrNeto As DataRow
        Dim dblBase, dblDif As Double
        Dim strClaveTrabajador As String

        For Each dtrNeto In dt.Rows
            Try
                strClaveTrabajador = dtrNeto.Item("CLAVE_TRABAJADOR")
                ' Loads this worker's parameters into gPARAMS02 before any tax work on the row.
                Call gPARAMS02.LoadParametrosByTrabajador(strClaveTrabajador.Trim, _ClaveEmpresa.Trim)

                dtrNeto.Item("neto_dias_USD") = dtrNeto.Item("sueldo_mensual_USD") / 2
                dtrNeto.Item("neto_dias_MN") = dtrNeto.Item("neto_dias_USD") * dtrNeto.Item("tipo_cambio")
                dtrNeto.Item("neto_dias_MN") = dtrNeto.Item("neto_dias_MN") + dtrNeto.Item("importe_neto")

                ' For example, sueldo_diario 300 over 15 days gives 4500; with 500 of other
                ' perceptions, percepciones_quincenal is 5000.
                dtrNeto.Item("sueldo_dias") = dtrNeto.Item("sueldo_diario") * mPERIODO.Dias
                dtrNeto.Item("percepciones_quincenal") = dtrNeto.Item("sueldo_dias") + dtrNeto.Item("otras_percepciones")

                ' Converts to a monthly base using 30.4166 days per month. For example, 5000 / 15
                ' × 30.4166 ≈ 10138.87.
                dtrNeto.Item("percepciones_mensual") = dtrNeto.Item("percepciones_quincenal") / mPERIODO.Dias * 30.4166

                ' A null monthly figure is taxed as a base of 0.
                dblBase = IIf(Not IsDBNull(dtrNeto.Item("percepciones_mensual")), dtrNeto.Item("percepciones_mensual"), 0)

                mIMPUESTO.CalculoReglamento113(dblBase)

                ' Takes ISPT when it is positive; otherwise it takes ImpuestoFavor.
                dtrNeto.Item("impuesto_perc_quincenal") = IIf(mIMPUESTO.ISPT > 0, mIMPUESTO.ISPT, mIMPUESTO.ImpuestoFavor)

                ' Scales the monthly tax back to 15 days. For example, 1000 / 30.4166 × 15 ≈
                ' 493.15.
                dtrNeto.Item("impuesto_perc_quincenal") = dtrNeto.Item("impuesto_perc_quincenal") / 30.4166 * 15

                'Ya que obtiene el ISPT para la 1ra. quincena, proceder a calcular el concepto 50
                dtrNeto.Item("concepto_50") = dtrNeto.Item("neto_dias_MN") - (dtrNeto.Item("percepciones_quincenal") - dtrNeto.Item("impuesto_perc_quincenal") - dtrNeto.Item("otras_deducciones"))

                'Proceder a calcular la diferencia
                dblDif = CalculaImpuestoPercConcepto50(dtrNeto)

                ' Each call has already added its difference to concepto_50. Looping stops once
                ' the difference rounds to 0.00 or reaches neto_dias_MN.
                Do While (Not dblDif = 0 And dblDif < dtrNeto.Item("neto_dias_MN"))
                    dblDif = CalculaImpuestoPercConcepto50(dtrNeto)
                Loop

            Catch ex As Exception
                MessageBox.Show("CalculaImpuesto1Qna : " & ex.Message)
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Second-fortnight path. The taxable base adds the earlier fortnight's perceptions (PGR1_ant)
    ''' before being spread to a month. The tax comes from CalculoReglamento113 when Tabla_Ispt is
    ''' "99", or from the table otherwise. The tax already counted earlier (concepto51_ant) is
    ''' subtracted. concepto_50 starts as the resulting net and is then moved by the two loops
    ''' toward importe_neto.
    ''' </summary>
    Private Sub CalculaImpuesto2Qna(ByVal dt As DataTable)
        Dim dtrNeto As DataRow
        Dim dblBase, dblDif As Double
        Dim rows() As DataRow
        Dim dblPGR1, dblC51 As Double
        Dim strClaveTrabajador As String
        Dim dblNetoDiasMN As Double

        For Each dtrNeto In dt.Rows
            Try

                ' Cleared for every row so one worker's running value never carries into the next.
                _difNetos = 0

                strClaveTrabajador = dtrNeto.Item("CLAVE_TRABAJADOR")
                Call gPARAMS02.LoadParametrosByTrabajador(strClaveTrabajador.Trim, _ClaveEmpresa.Trim)

                dblPGR1 = 0
                dblC51 = 0

                ' A worker with no accumulated row keeps PGR1 and C51 at 0 and is taxed as if
                ' there were no earlier fortnight.
                rows = dtIMPUESTO_ACUMULADO.Select("CLAVE_TRABAJADOR = '" & dtrNeto.Item("CLAVE_TRABAJADOR").TRIM & "'")

                If rows.Length > 0 Then
                    ' Only the first matching row is used.
                    dblPGR1 = rows(0).Item("PGR1_ant")
                    dblC51 = rows(0).Item("concepto51_ant")
                End If

                dtrNeto.Item("neto_dias_USD") = dtrNeto.Item("sueldo_mensual_USD") / 2
                ' Unlike the first fortnight, importe_neto is not added to neto_dias_MN here;
                ' importe_neto is used below as the target.
                dtrNeto.Item("neto_dias_MN") = dtrNeto.Item("neto_dias_USD") * dtrNeto.Item("tipo_cambio")

                dtrNeto.Item("sueldo_dias") = dtrNeto.Item("sueldo_diario") * mPERIODO.Dias
                dtrNeto.Item("percepciones_quincenal") = dtrNeto.Item("sueldo_dias") + dtrNeto.Item("otras_percepciones")

                ' For example, 5000 this fortnight plus 5000 earlier gives 10000 / 30 × 30.4166 ≈
                ' 10138.87.
                dtrNeto.Item("percepciones_mensual") = ((dtrNeto.Item("percepciones_quincenal") + dblPGR1) / 30) * 30.4166

                dblBase = dtrNeto.Item("percepciones_mensual")

                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    mIMPUESTO.CalculoReglamento113(dblBase)
                    dtrNeto.Item("impuesto_perc_quincenal") = IIf(mIMPUESTO.ISPT > 0, mIMPUESTO.ISPT, mIMPUESTO.ImpuestoFavor)
                Else
                    dtrNeto.Item("impuesto_perc_quincenal") = d_51_ISPT_SegunTabla(dblBase)
                End If

                ' The result is the tax still due for this fortnight once the amount counted in
                ' the earlier one is removed.
                dtrNeto.Item("impuesto_perc_quincenal") = dtrNeto.Item("impuesto_perc_quincenal") - dblC51
                dtrNeto.Item("concepto_50") = dtrNeto.Item("percepciones_quincenal") - dtrNeto.Item("impuesto_perc_quincenal") - dtrNeto.Item("otras_deducciones")

                ' Keeps the starting net. The helper call below adds its result onto the row's
                ' concepto_50 but not onto _difNetos.
                _difNetos = dtrNeto.Item("concepto_50")

                dblDif = CalculaImpuestoPercConceptoMensual(dtrNeto)

                ' The loops aim at importe_neto, not at neto_dias_MN.
                dblNetoDiasMN = dtrNeto.Item("importe_neto")

                ' While the retaxed net is above the target, _difNetos drops by target plus net.
                ' For example, with a target of 8000 and a net of 8500, it drops by 16500.
                If (Not dblDif = 0) And dblDif > dblNetoDiasMN Then
                    Do While (Not dblDif = 0 And dblDif > dblNetoDiasMN)
                        _difNetos = _difNetos - (dblNetoDiasMN + dblDif)
                        ' Rewriting the column before each helper call makes the helper start from
                        ' the running value rather than from its own previous addition.
                        dtrNeto.Item("concepto_50") = _difNetos
                        dblDif = CalculaImpuestoPercConceptoMensual(dtrNeto)
                    Loop
                End If

                ' While the retaxed net is below the target, _difNetos rises by the shortfall. For
                ' example, with a target of 8000 and a net of 7600, it rises by 400.
                If (Not dblDif = 0) And dblDif < dblNetoDiasMN Then
                    Do While (Not dblDif = 0 And dblDif < dblNetoDiasMN)
                        _difNetos = _difNetos + (dblNetoDiasMN - dblDif)
                        dtrNeto.Item("concepto_50") = _difNetos
                        dblDif = CalculaImpuestoPercConceptoMensual(dtrNeto)
                    Loop
                End If

                ' The final value is _difNetos, replacing whatever the last helper call added to
                ' the column.
                dtrNeto.Item("concepto_50") = _difNetos

            Catch ex As Exception
                MessageBox.Show("CalculaImpuestoSueldoMN : " & ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Monthly path. It uses the full monthly USD salary, treats the period's perceptions as
    ''' already monthly without scaling, and ignores accumulated amounts. Otherwise it follows the
    ''' same tax choice and the same two adjustment loops toward importe_neto as
    ''' CalculaImpuesto2Qna.
    ''' </summary>
    Private Sub CalculaImpuestoMensual(ByVal dt As DataTable)

        Dim dtrNeto As DataRow
        Dim dblBase, dblDif, dblNetoDiasMN As Double
        Dim strClaveTrabajador As String

        For Each dtrNeto In dt.Rows
            Try

                _difNetos = 0
                strClaveTrabajador = dtrNeto.Item("CLAVE_TRABAJADOR")
                Call gPARAMS02.LoadParametrosByTrabajador(strClaveTrabajador.Trim, _ClaveEmpresa.Trim)

                ' The whole month here, where the fortnight paths take half.
                dtrNeto.Item("neto_dias_USD") = dtrNeto.Item("sueldo_mensual_USD")
                dtrNeto.Item("neto_dias_MN") = dtrNeto.Item("neto_dias_USD") * dtrNeto.Item("tipo_cambio")

                dtrNeto.Item("sueldo_dias") = dtrNeto.Item("sueldo_diario") * mPERIODO.Dias
                dtrNeto.Item("percepciones_quincenal") = dtrNeto.Item("sueldo_dias") + dtrNeto.Item("otras_percepciones")

                ' No day scaling: the period's perceptions are taxed directly as the monthly base.
                dtrNeto.Item("percepciones_mensual") = dtrNeto.Item("percepciones_quincenal")

                dblBase = IIf(Not IsDBNull(dtrNeto.Item("percepciones_mensual")), dtrNeto.Item("percepciones_mensual"), 0)

                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    mIMPUESTO.CalculoReglamento113(dblBase)
                    dtrNeto.Item("impuesto_perc_quincenal") = IIf(mIMPUESTO.ISPT > 0, mIMPUESTO.ISPT, mIMPUESTO.ImpuestoFavor)
                Else
                    dtrNeto.Item("impuesto_perc_quincenal") = d_51_ISPT_SegunTabla(dblBase)
                End If

                dtrNeto.Item("impuesto_perc_quincenal") = dtrNeto.Item("impuesto_perc_quincenal")
                dtrNeto.Item("concepto_50") = dtrNeto.Item("percepciones_quincenal") - dtrNeto.Item("impuesto_perc_quincenal") - dtrNeto.Item("otras_deducciones")

                _difNetos = dtrNeto.Item("concepto_50")

                'Proceder a calcular la diferencia
                dblDif = CalculaImpuestoPercConceptoMensual(dtrNeto)

                dblNetoDiasMN = dtrNeto.Item("importe_neto")

                ' Same correction rule as the second fortnight. For example, with a target of 8000
                ' and a net of 8500, _difNetos drops by 16500.
                If (Not dblDif = 0) And dblDif > dblNetoDiasMN Then
                    Do While (Not dblDif = 0 And dblDif > dblNetoDiasMN)
                        _difNetos = _difNetos - (dblNetoDiasMN + dblDif)
                        dtrNeto.Item("concepto_50") = _difNetos
                        dblDif = CalculaImpuestoPercConceptoMensual(dtrNeto)
                    Loop
                End If

                ' For example, with a target of 8000 and a net of 7600, _difNetos rises by 400.
                If (Not dblDif = 0) And dblDif < dblNetoDiasMN Then
                    Do While (Not dblDif = 0 And dblDif < dblNetoDiasMN)
                        _difNetos = _difNetos + (dblNetoDiasMN - dblDif)
                        dtrNeto.Item("concepto_50") = _difNetos
                        dblDif = CalculaImpuestoPercConceptoMensual(dtrNeto)
                    Loop
                End If

                dtrNeto.Item("concepto_50") = _difNetos

            Catch ex As Exception
                MessageBox.Show("CalculaImpuestoMensual : " & ex.Message)
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Helper for the first fortnight. It taxes perceptions plus concepto_50 on a monthly base
    ''' built from a fixed 15 days. It then adds the 15-day share of that tax to other deductions,
    ''' takes the resulting net, and returns neto_dias_MN minus that net. For example, a target of
    ''' 17000 and a net of 16200 return 800, which is also added to concepto_50. On any error it
    ''' shows a message and returns 0, which ends the caller's loop.
    ''' </summary>
    Private Function CalculaImpuestoPercConcepto50(ByVal row As DataRow) As Double
        Dim dblBase, dblDif As Double
        Try
            row.Item("perc_quin_concepto_50") = row.Item("percepciones_quincenal") + row.Item("concepto_50")
            dblBase = row.Item("perc_quin_concepto_50") / 15 * 30.4166
            mIMPUESTO.CalculoReglamento113(dblBase)
            row.Item("impuesto_pq_c50") = IIf(mIMPUESTO.ISPT > 0, mIMPUESTO.ISPT, mIMPUESTO.ImpuestoFavor)
            ' Same 30.4166 / 15 scaling as the caller, so the tax compares with a 15-day net.
            row.Item("impuesto_pq_c50") = (row.Item("impuesto_pq_c50") / 30.4166 * 15) + row.Item("otras_deducciones")

            row.Item("sueldo_neto") = row.Item("perc_quin_concepto_50") - row.Item("impuesto_pq_c50")
            row.Item("diferencia_netos") = row.Item("neto_dias_MN") - row.Item("sueldo_neto")

            dblDif = row.Item("diferencia_netos")

            row.Item("concepto_50") = row.Item("concepto_50") + dblDif

            ' The unrounded difference has already been added to concepto_50. Only the returned
            ' value, which the caller's loop compares, is rounded to cents.
            Return Math.Round(dblDif, 2)
        Catch ex As Exception
            MessageBox.Show("CalculaImpuestoPercConcepto50 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Helper for the monthly and second-fortnight paths. It taxes perceptions plus concepto_50
    ''' directly as the base and picks the tax source by Tabla_Ispt. It stores the net after tax and
    ''' other deductions in both sueldo_neto and diferencia_netos, adds that net to concepto_50, and
    ''' returns it rounded to cents. The callers compare this net with importe_neto. On error it
    ''' returns 0.
    ''' </summary>
    Private Function CalculaImpuestoPercConceptoMensual(ByVal row As DataRow) As Double
        Dim dblBase, dblDif As Double
        Try
            row.Item("perc_quin_concepto_50") = row.Item("percepciones_quincenal") + row.Item("concepto_50")
            dblBase = row.Item("perc_quin_concepto_50")

            If mPERIODO.Tabla_Ispt.Trim = "99" Then
                mIMPUESTO.CalculoReglamento113(dblBase)
                row.Item("impuesto_pq_c50") = IIf(mIMPUESTO.ISPT > 0, mIMPUESTO.ISPT, mIMPUESTO.ImpuestoFavor)
            Else
                row.Item("impuesto_pq_c50") = d_51_ISPT_SegunTabla(dblBase)
            End If

            row.Item("impuesto_pq_c50") = row.Item("impuesto_pq_c50") + row.Item("otras_deducciones")

            row.Item("sueldo_neto") = row.Item("perc_quin_concepto_50") - row.Item("impuesto_pq_c50")
            row.Item("diferencia_netos") = row.Item("sueldo_neto")

            dblDif = row.Item("diferencia_netos")

            row.Item("concepto_50") = row.Item("concepto_50") + dblDif

            Return Math.Round(dblDif, 2)
        Catch ex As Exception
            MessageBox.Show("CalculaImpuestoPercConceptoMensual : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same steps as CalculaImpuestoPercConceptoMensual, except that the tax always comes from
    ''' CalculoReglamento113, whatever Tabla_Ispt says.
    ''' </summary>
    Private Function CalculaImpuestoPercConceptoMensualResta(ByVal row As DataRow) As Double
        Dim dblBase, dblDif As Double
        Try
            row.Item("perc_quin_concepto_50") = row.Item("percepciones_quincenal") + row.Item("concepto_50")
            dblBase = row.Item("perc_quin_concepto_50")
            mIMPUESTO.CalculoReglamento113(dblBase)

            row.Item("impuesto_pq_c50") = IIf(mIMPUESTO.ISPT > 0, mIMPUESTO.ISPT, mIMPUESTO.ImpuestoFavor)
            row.Item("impuesto_pq_c50") = row.Item("impuesto_pq_c50") + row.Item("otras_deducciones")

            row.Item("sueldo_neto") = row.Item("perc_quin_concepto_50") - row.Item("impuesto_pq_c50")
            row.Item("diferencia_netos") = row.Item("sueldo_neto")

            dblDif = row.Item("diferencia_netos")

            row.Item("concepto_50") = row.Item("concepto_50") + dblDif

            Return Math.Round(dblDif, 2)
        Catch ex As Exception
            MessageBox.Show("CalculaImpuestoPercConceptoMensualResta : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Posts every row of dtNETOS by reading its computed columns into Doubles and passing them,
    ''' with the trimmed company and payroll keys, to AfectaConcepto50Nomina. A null in any of these
    ''' columns fails the conversion and stops the loop. Rows before that one have already been
    ''' passed on. The error is rethrown to the button handler.
    ''' </summary>
    Private Sub SetConcepto50ToNomina()
        Dim row As DataRow
        Dim strClaveTrabajador As String
        Dim dblConcepto50, dblNeto_Dias_USD, dblNeto_Dias_MN, dblSueldo_Dias, dblPercepciones_Quincenal, dblPercepciones_Mensual, dblImpuesto_Perc_Quincenal, _
        dblPerc_Quin_Concepto_50, dblImpuesto_PQ_C50, dblSueldo_Neto, dblDiferencia_Netos, dblOtras_Deducciones As Double

        Try
            If Not (dtNETOS Is Nothing) Then
                For Each row In dtNETOS.Rows

                    ' The worker key is passed as stored, untrimmed, while the company and payroll
                    ' keys are trimmed.
                    strClaveTrabajador = row.Item("CLAVE_TRABAJADOR")

                    dblConcepto50 = row.Item("concepto_50")

                    dblNeto_Dias_USD = row.Item("neto_dias_USD")
                    dblNeto_Dias_MN = row.Item("neto_dias_MN")
                    dblSueldo_Dias = row.Item("sueldo_dias")
                    dblPercepciones_Quincenal = row.Item("percepciones_quincenal")
                    dblPercepciones_Mensual = row.Item("percepciones_mensual")
                    dblImpuesto_Perc_Quincenal = row.Item("impuesto_perc_quincenal")

                    dblPerc_Quin_Concepto_50 = row.Item("perc_quin_concepto_50")
                    dblImpuesto_PQ_C50 = row.Item("impuesto_pq_c50")
                    dblSueldo_Neto = row.Item("sueldo_neto")
                    dblDiferencia_Netos = row.Item("diferencia_netos")

                    dblOtras_Deducciones = row.Item("otras_deducciones")

                    If CLS_NETOS.AfectaConcepto50Nomina(strClaveTrabajador, _ClaveEmpresa.Trim, _ClaveNomina.Trim, dblConcepto50, dblNeto_Dias_USD, dblNeto_Dias_MN, dblSueldo_Dias, dblPercepciones_Quincenal, dblPercepciones_Mensual, dblImpuesto_Perc_Quincenal, dblPerc_Quin_Concepto_50, dblImpuesto_PQ_C50, dblSueldo_Neto, dblDiferencia_Netos, dblOtras_Deducciones) Then
                    End If

                Next
            End If
        Catch ex As Exception
            ' Prefixes the method name and keeps the original exception as the inner one.
            Throw New Exception("SetConcepto50ToNomina : " & ex.Message, ex)
        End Try
    End Sub

#Region " Controles "
    Private Sub txtClave_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        Dim pequis As String

        If txtClave.Text.Trim = "" Then
            pequis = ""
        Else
            ' Prefix match on the worker key, with single quotes doubled and wildcard characters
            ' bracketed so the filter expression stays valid. It changes only the view; posting
            ' and export read the whole table.
            pequis = "CLAVE_TRABAJADOR LIKE '" & System.Text.RegularExpressions.Regex.Replace(txtClave.Text.Trim, "[\[\]*%]", "[$0]").Replace("'", "''") & "%'"
        End If

        ' An empty string removes the filter and shows every row. For example, typing "5*" filters
        ' with CLAVE_TRABAJADOR LIKE '5[*]%'.
        dtNETOS.DefaultView.RowFilter = pequis

        ' Selects the first visible row only when the filter leaves at least one.
        If dtNETOS.DefaultView.Count > 0 Then
            dgDatos.Select(0)
        End If
    End Sub

    Private Sub btnAfectar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAfectar.Click
        Try
            ' Only a Yes answer posts; No leaves the table and payroll untouched.
            If MessageBox.Show("Desea Aplicar el Concepto 50 en la Nómina?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                ' The form is disabled while posting and re-enabled in Finally.
                ' SetConcepto50ToNomina passes its errors on, so the success message is shown
                ' only when posting completes.
                Enabled = False
                Call SetConcepto50ToNomina()
                MessageBox.Show("Concepto 50 aplicado con exito.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show("btnAfectar_Click : " & ex.Message)
        Finally
            Enabled = True
        End Try
    End Sub

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ' Exports the grid's current binding; ExportaDataGridToExcel warns and stops if nothing is
        ' bound.
        ExportaDataGridToExcel(dgDatos)
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Disposes the form, which also closes it.
        Dispose(True)
    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim aca As DataGridCell
    End Sub
#End Region

#Region " Procedimientos y Funciones de Control "

    ''' <summary>
    ''' Builds the grid's column layout in tsNetos by mapping name. Only these 17 columns appear, in
    ''' this order, and export follows the same list, so columns such as tipo_cambio or importe_neto
    ''' are neither shown nor exported. Load calls it once, before the grid is bound.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            With Me.tsNetos

                Dim tcID As New DataGridTextBoxColumn

                With tcID
                    .MappingName = "ID"
                    .HeaderText = "Id"
                    .Alignment = HorizontalAlignment.Left
                    ' Width 0 hides the column in the grid, but export still writes it under the
                    ' header "Id".
                    .Width = 0
                    .NullText = ""
                End With
                .GridColumnStyles.Add(tcID)

                Dim tcClave As New DataGridTextBoxColumn

                With tcClave
                    .MappingName = "CLAVE_TRABAJADOR"
                    .HeaderText = "Clave"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 50
                    .NullText = ""
                End With
                .GridColumnStyles.Add(tcClave)

                Dim tcNom As New DataGridTextBoxColumn

                With tcNom
                    .MappingName = "nombre_completo"
                    .HeaderText = "Nombre"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 200
                    .NullText = ""
                End With
                .GridColumnStyles.Add(tcNom)

                Dim tcSUSD As New DataGridTextBoxColumn

                With tcSUSD
                    .MappingName = "sueldo_mensual_USD"
                    .HeaderText = "Sueldo USD"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 80
                    ' NullText shows 0 for null amounts. The format shows 12345.6 as 12,345.60.
                    .NullText = 0
                    .Format = "###,###,##0.00"
                End With
                .GridColumnStyles.Add(tcSUSD)

                Dim tcNetoUSD As New DataGridTextBoxColumn

                With tcNetoUSD
                    .MappingName = "neto_dias_USD"
                    .HeaderText = "Neto Qna. USD"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 100
                    .NullText = 0
                    .Format = "###,###,##0.00"
                End With
                .GridColumnStyles.Add(tcNetoUSD)

                Dim tcNetoMN As New DataGridTextBoxColumn

                With tcNetoMN
                    .MappingName = "neto_dias_MN"
                    .HeaderText = "Neto Qna. MN"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 100
                    .NullText = 0
                    .Format = "###,###,##0.00"
                End With
                .GridColumnStyles.Add(tcNetoMN)

                Dim tcSD As New DataGridTextBoxColumn

                With tcSD
                    .MappingName = "sueldo_diario"
                    .HeaderText = "S. D."
                    .Alignment = HorizontalAlignment.Right
                    .Width = 80
                    .NullText = 0
                    .Format = "###,###,##0.00"
                End With
                .GridColumnStyles.Add(tcSD)

                Dim tcSD_MN As New DataGridTextBoxColumn

                With tcSD_MN
                    .MappingName = "sueldo_dias"
                    .HeaderText = "Sueldo Qna. MN"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 100
                    .NullText = 0
                    .Format = "###,###,##0.00"
                End With
                .GridColumnStyles.Add(tcSD_MN)

                Dim tcPercQ As New DataGridTextBoxColumn

                With tcPercQ
                    .MappingName = "percepciones_quincenal"
                    .HeaderText = "Perc. Quin."
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .NullText = 0
                    .Format = "###,###,##0.00"
                End With
                .GridColumnStyles.Add(tcPercQ)

                Dim tcPercM As New DataGridTextBoxColumn

                With tcPercM
                    .MappingName = "percepciones_mensual"
                    .HeaderText = "Perc. Men."
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .NullText = 0
                    .Format = "###,###,##0.00"
                End With
                .GridColumnStyles.Add(tcPercM)

                Dim tcImptoPercQ As New DataGridTextBoxColumn

                With tcImptoPercQ
                    .MappingName = "impuesto_perc_quincenal"
                    .HeaderText = "Impto. Perc. Q."
                    .Alignment = HorizontalAlignment.Right
                    .Width = 100
                    .NullText = 0
                    .Format = "###,###,##0.00"
                End With
                .GridColumnStyles.Add(tcImptoPercQ)

                Dim tcOtrasDeducc As New DataGridTextBoxColumn

                With tcOtrasDeducc
                    .MappingName = "otras_deducciones"
                    .HeaderText = "O. Deduc."
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .NullText = 0
                    .Format = "###,###,##0.00"
                End With
                .GridColumnStyles.Add(tcOtrasDeducc)

                Dim tcConcepto50 As New DataGridTextBoxColumn

                With tcConcepto50
                    .MappingName = "concepto_50"
                    .HeaderText = "Concepto 50"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 80
                    .NullText = 0
                    .Format = "###,###,##0.00"
                End With
                .GridColumnStyles.Add(tcConcepto50)

                Dim tcPercQI As New DataGridTextBoxColumn

                With tcPercQI
                    .MappingName = "perc_quin_concepto_50"
                    ' Despite the header, this column holds perceptions plus concepto_50 as
                    ' written by the helpers.
                    .HeaderText = "Base Mensual"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 100
                    .NullText = 0
                    .Format = "###,###,##0.00"
                End With
                .GridColumnStyles.Add(tcPercQI)

                Dim tcImptoQ2 As New DataGridTextBoxColumn

                With tcImptoQ2
                    .MappingName = "impuesto_pq_c50"
                    .HeaderText = "Impto. Base Men."
                    .Alignment = HorizontalAlignment.Right
                    .Width = 110
                    .NullText = 0
                    .Format = "###,###,##0.00"
                End With
                .GridColumnStyles.Add(tcImptoQ2)

                Dim tcSdoNeto As New DataGridTextBoxColumn

                With tcSdoNeto
                    .MappingName = "sueldo_neto"
                    .HeaderText = "Sueldo Neto"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 90
                    .NullText = 0
                    .Format = "###,###,##0.00"
                End With
                .GridColumnStyles.Add(tcSdoNeto)

                Dim tcDifNetos As New DataGridTextBoxColumn

                With tcDifNetos
                    .MappingName = "diferencia_netos"
                    .HeaderText = "Dif. Sueldos Netos"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 120
                    .NullText = 0
                    .Format = "###,###,##0.00"
                End With
                .GridColumnStyles.Add(tcDifNetos)

                ' The grid is read-only, so users cannot edit the computed values there.
                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Copies the grid to a new Excel workbook through late-bound COM. Headers and mapping names
    ''' come from the first table style, with room for up to 100 entries; this grid uses 17. Row 1
    ''' holds the headers and each DataTable row follows, written cell by cell. Because the rows
    ''' come from the DataTable itself, the text filter does not limit the export.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim r As Integer
        Dim rowS As DataRow
        Dim c As DataColumn
        Dim hoja As Object
        Dim filaS, filaD As Integer
        Dim reportesTableStyle As DataGridTableStyle
        Dim dtc As DataGridColumnStyle

        Dim arrDGC(99), arrDT(99) As String
        Dim contadorColumnas As Integer

        Try
            ' An unbound grid, as after SetNetos on an empty table, ends here with a warning.
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            r = 1
            filaS = 0
            contadorColumnas = 0

            If Not Datos.TableStyles(0) Is Nothing Then
                reportesTableStyle = Datos.TableStyles(0)
                For Each dtc In reportesTableStyle.GridColumnStyles
                    arrDGC(contadorColumnas) = dtc.HeaderText
                    arrDT(contadorColumnas) = dtc.MappingName
                    contadorColumnas = contadorColumnas + 1
                Next
            End If

            'Excel.
            hoja = CreateObject("Excel.Application")

            With hoja
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()  'Seleccione una o más hojas de cálculo que preceden a .Worksheets.

                ' The message appears before any data is written, so writing starts only after the
                ' user confirms.
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

                'Títulos.
                For filaS = 0 To (contadorColumnas - 1)
                    .Cells(r, (filaS + 1)).Value = arrDGC(filaS)
                Next

                r = r + 1

                ' The cast requires the DataSource to be a DataTable, which holds because SetNetos
                ' binds dtNETOS.
                For Each rowS In DirectCast(Datos.DataSource, System.Data.DataTable).Rows
                    filaS = 1
                    filaD = 0
                    'Datos. 
                    For filaS = 0 To (contadorColumnas - 1)
                        .Cells(r, (filaS + 1)).Value = rowS.Item(arrDT(filaS))
                    Next

                    r = r + 1
                Next

                ' Excel is shown only after every row is written, and it is left open for the
                ' user.
                hoja.Visible = True
            End With

        Catch ex As Exception
            ' Excel is closed without prompts only on error. On success it stays open and only the
            ' reference is released.
            If hoja IsNot Nothing Then
                hoja.DisplayAlerts = False
                hoja.Quit()
            End If
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            If hoja IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(hoja)
            End If
        End Try

    End Sub

#End Region

#Region " [ISPT de la tabla] "
    ''' <summary>
    ''' For a positive base, returns the table tax minus the table subsidy, both looked up by the
    ''' period's Tabla_Ispt. For example, a tax of 900 and a subsidy of 200 give 700. A zero or
    ''' negative base gives 0. The result goes negative when the subsidy exceeds the tax. On error
    ''' it shows a message and returns 0.
    ''' </summary>
    Public Function d_51_ISPT_SegunTabla(ByVal BaseGrav As Double) As Double
        'Recibe la Base Gravable y calcula el ISPT de la tabla
        Try
            Dim dblISPT, dblSubsidio, dblAux As Double

            dblAux = BaseGrav

            dblISPT = 0
            dblSubsidio = 0

            If dblAux > 0 Then
                dblISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, dblAux)
                dblSubsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, dblAux)
            End If

            '_____________ (Impuesto para la Base Gravable) - (Subsidio para la Base Gravable)
            Dim impFinal As Double = dblISPT - dblSubsidio
            Return impFinal
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function
#End Region

End Class
End Namespace
