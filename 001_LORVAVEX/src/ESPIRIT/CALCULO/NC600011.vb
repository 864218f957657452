' Computes, for each worker row of a net-salary table, the tax and a grossed-up amount in
' concepto_50 that covers tax plus deductions on top of the given net. It shows the rows in a grid
' and can post them to the payroll or export them to Excel. The caller sets DTSueldosNetos,
' ClaveEmpresa and ClaveNomina before the form loads. Load fetches the current period for that
' payroll and company, builds the grid columns, and SetNetos runs CalculaImpuestoG, which writes
' impuesto and concepto_50 into the rows in place. Posting is enabled only when that pass ends
' without an exception, and it sends every row of the table. The other calculation routines
' recompute tax on percepciones plus concepto_50 until the net meets a target; they share
' mIMPUESTO, whose ISPT and ImpuestoFavor are read right after each CalculoReglamento113 call, and
' the _difNetos field.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.Consultas
Imports LORVAVEX.ESPIRIT.Comunes
Imports LORVAVEX.ESPIRIT.Reglas
Imports LORVAVEX.ESPIRIT.CALCULO
Imports System.Data.OleDb
Imports System.Data.SqlClient
Namespace ESPIRIT.CALCULO
Public Class NC600011
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' CalculoReglamento113 leaves its results in ISPT and ImpuestoFavor on this instance, and
    ''' every caller reads them on the next line, so a call and its read must stay together with no
    ''' other tax call between them.
    ''' </summary>
    Private mIMPUESTO As LORVAVEX.ESPIRIT.CLS_IMPUESTOS
	''' <summary>
	''' Set in Load and read for Dias, Categoria and Tabla_Ispt by every calculation, so no
	''' calculation may run before Load.
	''' </summary>
	Private mPERIODO As CLS_PERIODO

	Private dtNETOS As DataTable
	''' <summary>
	''' Looked up by CLAVE_TRABAJADOR in CalculaImpuesto2Qna for the first fortnight's PGR1_ant and
	''' concepto51_ant; only the first matching row is used.
	''' </summary>
	Private dtIMPUESTO_ACUMULADO As DataTable
	Private _ClaveEmpresa As String
	Private _ClaveNomina As String
	''' <summary>
	''' The working concepto_50 in CalculaImpuesto2Qna and CalculaImpuestoMensual. It is reset to 0
	''' for each row, and its last value overwrites the row's concepto_50.
	''' </summary>
	Private _difNetos As Double

	''' <summary>
	''' Chosen per row in CalculaImpuestoG from the first letter of the period category; it keeps
	''' its previous value when no case matches.
	''' </summary>
	Private _TablaISR As String
	''' <summary>
	''' False at the start of each CalculaImpuestoG pass and set True only after every row finishes;
	''' SetNetos uses it to enable posting.
	''' </summary>
	Private _CalculoCompleto As Boolean

	''' <summary>
	''' The rows are changed in place, so the caller's table holds the computed impuesto and
	''' concepto_50. CalculaImpuestoG needs at least CLAVE_TRABAJADOR, sueldo_neto, deducciones,
	''' concepto_50 and impuesto.
	''' </summary>
	Public Property DTSueldosNetos() As DataTable
		Get
			Return dtNETOS
		End Get
		Set(ByVal Value As DataTable)
			dtNETOS = Value
		End Set
	End Property
	''' <summary>
	''' Load trims this and ClaveNomina, so both must be set before the form is shown or Trim throws
	''' on Nothing.
	''' </summary>
	Public Property ClaveEmpresa() As String
		Get
			Return _ClaveEmpresa
		End Get
		Set(ByVal Value As String)
			_ClaveEmpresa = Value
		End Set
	End Property
	Public Property ClaveNomina() As String
		Get
			Return _ClaveNomina
		End Get
		Set(ByVal Value As String)
			_ClaveNomina = Value
		End Set
	End Property

	''' <summary>
	''' mPERIODO must exist before SetNetos runs the tax pass, and the column styles are built
	''' before the table is bound.
	''' </summary>
	Private Sub NC600011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		mIMPUESTO = New LORVAVEX.ESPIRIT.CLS_IMPUESTOS
		mPERIODO = LORVAVEX.ESPIRIT.CLS_PERIODO.GetPeriodoActualEmpresa(_ClaveNomina.Trim, _ClaveEmpresa.Trim)
		SetTableStyle_()
		SetNetos()
	End Sub

	''' <summary>
	''' Public, so it can be called again to recompute; each call reruns CalculaImpuestoG on the
	''' values now in the rows. dtNETOS must be set; with zero rows both buttons are disabled and
	''' the grid is cleared.
	''' </summary>
	Public Sub SetNetos()
		If dtNETOS.Rows.Count > 0 Then
			CalculaImpuestoG(dtNETOS)
			dgDatos.DataSource = dtNETOS
			' Export needs only data, but posting waits for a tax pass that reached every row.
			btnAfectar.Enabled = _CalculoCompleto
			btnExportar.Enabled = True
			dgDatos.Select(0)
		Else
			btnAfectar.Enabled = False
			btnExportar.Enabled = False
			dgDatos.DataSource = Nothing
		End If
	End Sub

	''' <summary>
	''' Finds, for each row, a concepto_50 close to deducciones plus the tax on sueldo_neto plus
	''' concepto_50, using the tax table picked from the period category. The tax is the table tax
	''' minus the employment subsidy, and it is recomputed on the grown base until the gap closes.
	''' </summary>
	Private Sub CalculaImpuestoG(ByVal dt As DataTable)
		Dim row As DataRow
		Dim clave As String
		Dim IsQna2 As Integer = 0
		Dim bgclc As Double = 0
		Dim sueldo_neto As Double = 0
		Dim dias As Double = 0
		Dim impuesto As Double
		Dim difnetos As Double = 0

		_CalculoCompleto = False
		Try
			For Each row In dt.Rows
				clave = row("CLAVE_TRABAJADOR")
				Call gPARAMS02.LoadParametrosByTrabajador(clave.Trim, _ClaveEmpresa.Trim)
				' For a category starting with S, dias is the period's Dias plus one.
				IsQna2 = IIf(Mid(mPERIODO.Categoria.Trim, 1, 1) = "S", 1, 0)
				dias = mPERIODO.Dias + IsQna2

				sueldo_neto = row("sueldo_neto")
				bgclc = sueldo_neto

				' Only S, D, C, Q and M select a table code. On the first row _TablaISR is still
				' Nothing for any other letter, so the Trim below throws and the Catch reports it.
				Select Case Mid(mPERIODO.Categoria.Trim, 1, 1)
					Case "S" : _TablaISR = "22"
					Case "D" : _TablaISR = "33"
					Case "C" : _TablaISR = "44"
					Case "Q" : _TablaISR = "55"
					Case "M" : _TablaISR = "66"
				End Select
				' A base of zero or less skips the tables and gives zero tax.
				If bgclc > 0 Then
					Dim newimp As Double = LORVAVEX.ESPIRIT.CLS_IMPUESTOS.CalculoImpuestoSegunTabla(_TablaISR.Trim, bgclc)
					Dim sub_empleo As Double = LORVAVEX.ESPIRIT.CLS_IMPUESTOS.CalculoSubsidioSegunTabla(_TablaISR.Trim, bgclc)
					impuesto = newimp - sub_empleo
				Else
					impuesto = 0
				End If

				row("impuesto") = impuesto

				' Example: sueldo_neto 10000, deducciones 500 and a first tax of 1000 give
				' difnetos 8500. That is below 10000, so concepto_50 becomes 1500 and the base
				' rises to 11500 for the next tax.
				difnetos = sueldo_neto - (impuesto + row("deducciones"))
				If difnetos < row("sueldo_neto") Then
					row("concepto_50") = row("sueldo_neto") - difnetos
				End If
				bgclc = bgclc + row("concepto_50")

				'Impuesto
				Dim newimp2 As Double = LORVAVEX.ESPIRIT.CLS_IMPUESTOS.CalculoImpuestoSegunTabla(_TablaISR.Trim, bgclc)
				Dim sub_empleo2 As Double = LORVAVEX.ESPIRIT.CLS_IMPUESTOS.CalculoSubsidioSegunTabla(_TablaISR.Trim, bgclc)
				impuesto = newimp2 - sub_empleo2

				row("impuesto") = impuesto
				difnetos = sueldo_neto - (impuesto + row("deducciones"))

				' Each pass adds the gap between the current tax plus deductions and concepto_50
				' to both concepto_50 and the base. The loop ends once that gap is under a cent,
				' or tax plus deductions reaches sueldo_neto or falls to zero or below. The local
				' sueldo_neto never changes here.
				While difnetos > 0 And difnetos < row("sueldo_neto")
					'Impuesto
					newimp2 = LORVAVEX.ESPIRIT.CLS_IMPUESTOS.CalculoImpuestoSegunTabla(_TablaISR.Trim, bgclc)
					sub_empleo2 = LORVAVEX.ESPIRIT.CLS_IMPUESTOS.CalculoSubsidioSegunTabla(_TablaISR.Trim, bgclc)
					impuesto = newimp2 - sub_empleo2

					row("impuesto") = impuesto

					difnetos = sueldo_neto - (impuesto + row("deducciones"))
					If difnetos > 0 And difnetos < row("sueldo_neto") Then
						Dim faltante As Double = (row("sueldo_neto") - difnetos) - row("concepto_50")
						If Math.Round(faltante, 2) <= 0 Then Exit While
						row("concepto_50") += faltante
						bgclc += faltante
					End If
				End While
			Next
			' Reached only if no row threw.
			_CalculoCompleto = True
		Catch ex As Exception
			' A failure stops the loop at that row: earlier rows keep their new values, later rows
			' are untouched, and posting stays disabled.
			MessageBox.Show("CalculaImpuestoG : " & ex.Message)
		End Try
	End Sub

	''' <summary>
	''' First-fortnight routine. The target net is half the monthly USD salary at tipo_cambio plus
	''' importe_neto. CalculaImpuestoPercConcepto50 is then repeated until the net on percepciones
	''' plus concepto_50 reaches that target.
	''' </summary>
	Private Sub CalculaImpuesto1Qna(ByVal dt As DataTable)
		Dim row As DataRow
		Dim sueldo_neto As Double
		Dim dif_neto_conc50 As Double
		Dim clave As String

		Try
			For Each row In dt.Rows
				clave = row("CLAVE_TRABAJADOR")
				Call gPARAMS02.LoadParametrosByTrabajador(clave.Trim, _ClaveEmpresa.Trim)

				' importe_neto is added after the currency conversion, so it counts in MN.
				row("neto_dias_USD") = row("sueldo_mensual_USD") / 2
				row("neto_dias_MN") = row("neto_dias_USD") * row("tipo_cambio")
				row("neto_dias_MN") = row("neto_dias_MN") + row("importe_neto")

				row("sueldo_dias") = row("sueldo_diario") * mPERIODO.Dias
				row("percepciones_quincenal") = row("sueldo_dias") + row("otras_percepciones")
				' Scales the period's income to a 30.4166-day month. Example: 15 days at a
				' sueldo_diario of 100 with no other income gives 1500, and 1500 / 15 * 30.4166 =
				' 3041.66.
				row("percepciones_mensual") = (row("percepciones_quincenal") / mPERIODO.Dias) * 30.4166

				sueldo_neto = IIf(Not IsDBNull(row("percepciones_mensual")), row("percepciones_mensual"), 0)
				mIMPUESTO.CalculoReglamento113(sueldo_neto)
				' ISPT is used when positive, otherwise ImpuestoFavor. The monthly figure is then
				' prorated back to 15 of 30.4166 days.
				row("impuesto_perc_quincenal") = IIf(mIMPUESTO.ISPT > 0, mIMPUESTO.ISPT, mIMPUESTO.ImpuestoFavor)
				row("impuesto_perc_quincenal") = ((row("impuesto_perc_quincenal") / 30.4166) * 15)

				' The starting concepto_50 is the gap between the target net and the net now
				' obtained from percepciones.
				row("concepto_50") = row("neto_dias_MN") - ((row("percepciones_quincenal") - row("impuesto_perc_quincenal")) - row("otras_deducciones"))

				dif_neto_conc50 = CalculaImpuestoPercConcepto50(row)
				If dif_neto_conc50 <> 0 Then
					' The loop continues for a negative gap too, which lowers concepto_50. It
					' stops on a zero gap (in cents) or a gap at least as large as the target.
					While dif_neto_conc50 <> 0 And dif_neto_conc50 < row("neto_dias_MN")
						dif_neto_conc50 = CalculaImpuestoPercConcepto50(row)
					End While
				End If
			Next
		Catch ex As Exception
			MessageBox.Show("CalculaImpuesto1Qna : " & ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Second-fortnight routine. The tax base adds the first fortnight's income from
	''' dtIMPUESTO_ACUMULADO, and concepto_50 is adjusted until the net from
	''' CalculaImpuestoPercConceptoMensual equals importe_neto.
	''' </summary>
	Private Sub CalculaImpuesto2Qna(ByVal dt As DataTable)
		Dim row As DataRow
		Dim sueldo_neto As Double
		Dim dif_neto_conc50 As Double
		Dim clave As String
		Dim rowsPQna1_ant() As DataRow
		Dim pqn1_ant As Double, conc50_ant As Double
		Dim neto As Double

		Try
			For Each row In dt.Rows
				_difNetos = 0

				clave = row("CLAVE_TRABAJADOR")
				Call gPARAMS02.LoadParametrosByTrabajador(clave.Trim, _ClaveEmpresa.Trim)

				'Buscar percepciones 1ª Quincena del periodo
				pqn1_ant = 0 : conc50_ant = 0
				' Quotes in the key are doubled so the Select filter expression stays valid.
				rowsPQna1_ant = dtIMPUESTO_ACUMULADO.Select("CLAVE_TRABAJADOR = '" & row("CLAVE_TRABAJADOR").Trim.Replace("'", "''") & "'")
				If rowsPQna1_ant.Length > 0 Then
					pqn1_ant = rowsPQna1_ant(0)("PGR1_ant")
					conc50_ant = rowsPQna1_ant(0)("concepto51_ant")
				End If

				row("neto_dias_USD") = row("sueldo_mensual_USD") / 2
				row("neto_dias_MN") = row("neto_dias_USD") * row("tipo_cambio")

				row("sueldo_dias") = row("sueldo_diario") * mPERIODO.Dias
				row("percepciones_quincenal") = row("sueldo_dias") + row("otras_percepciones")
				' Both fortnights are joined and scaled by 30.4166/30. Example: 1500 now plus 1500
				' before gives 3000 / 30 * 30.4166 = 3041.66.
				row("percepciones_mensual") = ((row("percepciones_quincenal") + pqn1_ant) / 30) * 30.4166

				sueldo_neto = row("percepciones_mensual")

				' Table code "99" chooses the CalculoReglamento113 path; any other code goes
				' through d_51_ISPT_SegunTabla, which uses the period's own table.
				If mPERIODO.Tabla_Ispt.Trim = "99" Then
					mIMPUESTO.CalculoReglamento113(sueldo_neto)
					row("impuesto_perc_quincenal") = IIf(mIMPUESTO.ISPT > 0, mIMPUESTO.ISPT, mIMPUESTO.ImpuestoFavor)
				Else
					row("impuesto_perc_quincenal") = d_51_ISPT_SegunTabla(sueldo_neto)
				End If

				row("impuesto_perc_quincenal") = row("impuesto_perc_quincenal")
				' The starting concepto_50 here is the period's net after tax and other
				' deductions, not a gap.
				row("concepto_50") = (row("percepciones_quincenal") - row("impuesto_perc_quincenal")) - row("otras_deducciones")

				_difNetos = row("concepto_50")
				dif_neto_conc50 = CalculaImpuestoPercConceptoMensual(row)

				neto = row("importe_neto")
				' The returned net is compared with importe_neto: the first loop runs while the
				' net is above it, and the second while it is below.
				If (dif_neto_conc50 <> 0) And (dif_neto_conc50 > neto) Then
					While (dif_neto_conc50 <> 0) And (dif_neto_conc50 > neto)
						' Each pass lowers the working value by importe_neto plus the current net,
						' then recomputes with it.
						_difNetos = _difNetos - (neto + dif_neto_conc50)
						row("concepto_50") = _difNetos
						dif_neto_conc50 = CalculaImpuestoPercConceptoMensual(row)
					End While
				End If
				If (dif_neto_conc50 <> 0) And (dif_neto_conc50 < neto) Then
					While (dif_neto_conc50 <> 0) And (dif_neto_conc50 < neto)
						' Example: importe_neto 1000, working value 800 and a returned net of 900
						' raise the value to 900 before the next pass.
						_difNetos = _difNetos + (neto - dif_neto_conc50)
						row("concepto_50") = _difNetos
						dif_neto_conc50 = CalculaImpuestoPercConceptoMensual(row)
					End While
				End If
				' The helper also adds the net to concepto_50 on each call, so the final value is
				' taken from _difNetos and that addition is dropped.
				row("concepto_50") = _difNetos
			Next
		Catch ex As Exception
			' The message prefix is CalculaImpuestoSueldoMN, not this method's name.
			MessageBox.Show("CalculaImpuestoSueldoMN : " & ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Monthly routine. It matches CalculaImpuesto2Qna, except that the target uses the full
	''' monthly USD salary and no earlier income is looked up.
	''' </summary>
	Private Sub CalculaImpuestoMensual(ByVal dt As DataTable)
		Dim row As DataRow
		Dim clave As String
		Dim neto As Double
		Dim sueldo_neto As Double
		Dim dif_neto_conc50 As Double

		Try
			For Each row In dt.Rows
				_difNetos = 0

				clave = row("CLAVE_TRABAJADOR")
				Call gPARAMS02.LoadParametrosByTrabajador(clave.Trim, _ClaveEmpresa.Trim)

				row("neto_dias_USD") = row("sueldo_mensual_USD")
				row("neto_dias_MN") = row("neto_dias_USD") * row("tipo_cambio")

				row("sueldo_dias") = row("sueldo_diario") * mPERIODO.Dias
				row("percepciones_quincenal") = row("sueldo_dias") + row("otras_percepciones")
				' The period's income is used as the monthly base as is, with no day scaling.
				row("percepciones_mensual") = row("percepciones_quincenal")

				sueldo_neto = IIf(Not IsDBNull(row("percepciones_mensual")), row("percepciones_mensual"), 0)

				If mPERIODO.Tabla_Ispt.Trim = "99" Then
					mIMPUESTO.CalculoReglamento113(sueldo_neto)
					row("impuesto_perc_quincenal") = IIf(mIMPUESTO.ISPT > 0, mIMPUESTO.ISPT, mIMPUESTO.ImpuestoFavor)
				Else
					row("impuesto_perc_quincenal") = d_51_ISPT_SegunTabla(sueldo_neto)
				End If

				row("impuesto_perc_quincenal") = row("impuesto_perc_quincenal")
				row("concepto_50") = (row("percepciones_quincenal") - row("impuesto_perc_quincenal")) - row("otras_deducciones")

				_difNetos = row("concepto_50")
				dif_neto_conc50 = CalculaImpuestoPercConceptoMensual(row)

				neto = row("importe_neto")
				If (dif_neto_conc50 <> 0) And (dif_neto_conc50 > neto) Then
					While (dif_neto_conc50 <> 0) And (dif_neto_conc50 > neto)
						_difNetos = _difNetos - (neto + dif_neto_conc50)
						row("concepto_50") = _difNetos
						dif_neto_conc50 = CalculaImpuestoPercConceptoMensual(row)
					End While
				End If
				If (dif_neto_conc50 <> 0) And (dif_neto_conc50 < neto) Then
					While (dif_neto_conc50 <> 0) And (dif_neto_conc50 < neto)
						_difNetos = _difNetos + (neto - dif_neto_conc50)
						row("concepto_50") = _difNetos
						dif_neto_conc50 = CalculaImpuestoPercConceptoMensual(row)
					End While
				End If
				row("concepto_50") = _difNetos
			Next
		Catch ex As Exception
			MessageBox.Show("CalculaImpuestoMensual : " & ex.Message)
		End Try
	End Sub

	''' <summary>
	''' One step for the fortnight routine. It adds to concepto_50 the gap between neto_dias_MN and
	''' the net left after tax and other deductions on percepciones plus concepto_50, and returns
	''' that gap rounded to cents.
	''' </summary>
	Private Function CalculaImpuestoPercConcepto50(ByVal row As DataRow) As Double
		Try
			row("perc_quin_concepto_50") = row("percepciones_quincenal") + row("concepto_50")
			' Always scales from 15 days, whatever mPERIODO.Dias is.
			Dim sueldo_neto As Double = ((row("perc_quin_concepto_50") / 15) * 30.4166)
			mIMPUESTO.CalculoReglamento113(sueldo_neto)
			row("impuesto_pq_c50") = IIf(mIMPUESTO.ISPT > 0, mIMPUESTO.ISPT, mIMPUESTO.ImpuestoFavor)
			row("impuesto_pq_c50") = ((row("impuesto_pq_c50") / 30.4166) * 15) + row("otras_deducciones")
			row("sueldo_neto") = row("perc_quin_concepto_50") - row("impuesto_pq_c50")
			row("diferencia_netos") = row("neto_dias_MN") - row("sueldo_neto")
			Dim newval As Double = row("diferencia_netos")
			row("concepto_50") = row("concepto_50") + newval

			' On an exception the function ends without a Return and yields 0, which ends the
			' caller's loop.
			Return Math.Round(newval, 2)
		Catch ex As Exception
			MessageBox.Show("CalculaImpuestoPercConcepto50 : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Tax follows the same "99" rule as the callers. The return value is the net itself, rounded
	''' to cents. A failure returns 0, which ends the callers' loops through their zero tests.
	''' </summary>
	Private Function CalculaImpuestoPercConceptoMensual(ByVal row As DataRow) As Double
		Try
			row("perc_quin_concepto_50") = row("percepciones_quincenal") + row("concepto_50")
			Dim sueldo_neto As Double = row("perc_quin_concepto_50")
			If mPERIODO.Tabla_Ispt.Trim = "99" Then
				mIMPUESTO.CalculoReglamento113(sueldo_neto)
				row("impuesto_pq_c50") = IIf(mIMPUESTO.ISPT > 0, mIMPUESTO.ISPT, mIMPUESTO.ImpuestoFavor)
			Else
				row("impuesto_pq_c50") = d_51_ISPT_SegunTabla(sueldo_neto)
			End If
			row("impuesto_pq_c50") = row("impuesto_pq_c50") + row("otras_deducciones")

			row("sueldo_neto") = row("perc_quin_concepto_50") - row("impuesto_pq_c50")
			' Here diferencia_netos stores the net, not a gap to a target.
			row("diferencia_netos") = row("sueldo_neto")
			Dim newval As Double = row("diferencia_netos")
			row("concepto_50") = row("concepto_50") + newval

			Return Math.Round(newval, 2)
		Catch ex As Exception
			MessageBox.Show("CalculaImpuestoPercConceptoMensual : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same as CalculaImpuestoPercConceptoMensual, except that it always uses CalculoReglamento113
	''' whatever the period's table.
	''' </summary>
	Private Function CalculaImpuestoPercConceptoMensualResta(ByVal row As DataRow) As Double
		Try
			row("perc_quin_concepto_50") = row("percepciones_quincenal") + row("concepto_50")
			Dim sueldo_neto As Double = row("perc_quin_concepto_50")
			mIMPUESTO.CalculoReglamento113(sueldo_neto)
			row("impuesto_pq_c50") = IIf(mIMPUESTO.ISPT > 0, mIMPUESTO.ISPT, mIMPUESTO.ImpuestoFavor)
			row("impuesto_pq_c50") = row("impuesto_pq_c50") + row("otras_deducciones")

			row("sueldo_neto") = row("perc_quin_concepto_50") - row("impuesto_pq_c50")
			row("diferencia_netos") = row("sueldo_neto")
			Dim newval As Double = row("diferencia_netos")
			row("concepto_50") = row("concepto_50") + newval

			Return Math.Round(newval, 2)
		Catch ex As Exception
			MessageBox.Show("CalculaImpuestoPercConceptoMensualResta : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Sends each row's key with concepto_50, impuesto and deducciones to the payroll through
	''' CLS_NETOS.AfectaConcepto50NominaG, one call per worker.
	''' </summary>
	Private Sub SetConcepto50ToNomina()
		Dim row As DataRow
		Dim clave As String
		Dim concepto_50 As Double
		Dim impuesto As Double
		Dim deducciones As Double

		Try
			If Not dtNETOS Is Nothing Then
				' Rows is the whole table, so the txtClave filter does not limit what is posted.
				For Each row In dtNETOS.Rows
					clave = row("CLAVE_TRABAJADOR")
					concepto_50 = row("concepto_50")
					impuesto = row("impuesto")
					deducciones = row("deducciones")

					CLS_NETOS.AfectaConcepto50NominaG(clave, _ClaveEmpresa.Trim, _ClaveNomina.Trim, concepto_50, impuesto, deducciones)
				Next
			End If
		Catch ex As Exception
			' This loop does nothing to undo the calls made before a failure; the wrapped error
			' goes to btnAfectar_Click.
			Throw New Exception("SetConcepto50ToNomina : " & ex.Message, ex)
		End Try
	End Sub

	Private Sub txtClave_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
		Dim filtro As String
		' Blank text clears the filter and shows all rows.
		If txtClave.Text.Trim = "" Then
			filtro = ""
		Else
			' This is a prefix match on the key, with quotes doubled and wildcard characters
			' bracketed so the filter stays valid. It filters only DefaultView.
			filtro = "CLAVE_TRABAJADOR LIKE '" & System.Text.RegularExpressions.Regex.Replace(txtClave.Text.Trim, "[\[\]*%]", "[$0]").Replace("'", "''") & "%'"
		End If
		dtNETOS.DefaultView.RowFilter = filtro
		If dtNETOS.DefaultView.Count > 0 Then
			' Moves the grid to the first row that matches.
			dgDatos.Select(0)
		End If
	End Sub

	''' <summary>
	''' Posts only after a Yes, and reports success only if no exception came up.
	''' </summary>
	Private Sub btnAfectar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAfectar.Click
		Try
			If MessageBox.Show("Desea Aplicar el Concepto 50 en la Nómina?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
				' Disabling the form blocks a second click while posting runs.
				Me.Enabled = False
				SetConcepto50ToNomina()
				MessageBox.Show("Concepto 50 aplicado con exito.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
			End If
		Catch ex As Exception
			MessageBox.Show("btnAfectar_Click : " & ex.Message)
		Finally
			' Re-enabled after Yes, No or an error alike.
			Me.Enabled = True
		End Try
	End Sub

	''' <summary>
	''' Exports the bound table's rows in the column order of the grid style.
	''' </summary>
	Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
		'Exportando Datos a Excel
		Call ExportaDataGridToExcel(dgDatos)
	End Sub

	Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
		' Disposing the form closes it.
		Me.Dispose(True)
	End Sub

	Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
		Dim celda As DataGridCell
	End Sub

	''' <summary>
	''' Each call appends eleven column styles to tsNetos; Load calls it once. The numeric columns
	''' show two decimals with thousands separators, and NullText 0 is converted to the text "0".
	''' </summary>
	Private Sub SetTableStyle_()
		Try
			Dim ts As DataGridTableStyle = tsNetos
			Dim tc As DataGridTextBoxColumn

			tc = New DataGridTextBoxColumn
			tc.MappingName = "ID"
			tc.HeaderText = "Id"
			tc.Alignment = HorizontalAlignment.Left
			' Width 0 hides the column in the grid, but the export still writes it.
			tc.Width = 0
			tc.NullText = ""
			ts.GridColumnStyles.Add(tc)

			tc = New DataGridTextBoxColumn
			tc.MappingName = "CLAVE_TRABAJADOR"
			tc.HeaderText = "Clave"
			tc.Alignment = HorizontalAlignment.Center
			tc.Width = 50
			tc.NullText = ""
			ts.GridColumnStyles.Add(tc)

			tc = New DataGridTextBoxColumn
			tc.MappingName = "nombre_completo"
			tc.HeaderText = "Nombre"
			tc.Alignment = HorizontalAlignment.Left
			tc.Width = 200
			tc.NullText = ""
			ts.GridColumnStyles.Add(tc)

			tc = New DataGridTextBoxColumn
			tc.MappingName = "sueldo_mensual"
			tc.HeaderText = "Sueldo Mensual"
			tc.Alignment = HorizontalAlignment.Right
			tc.Width = 80
			tc.NullText = 0
			tc.Format = "###,###,##0.00"
			ts.GridColumnStyles.Add(tc)

			tc = New DataGridTextBoxColumn
			tc.MappingName = "sueldo_diario"
			tc.HeaderText = "S. D."
			tc.Alignment = HorizontalAlignment.Right
			tc.Width = 80
			tc.NullText = 0
			tc.Format = "###,###,##0.00"
			ts.GridColumnStyles.Add(tc)

			tc = New DataGridTextBoxColumn
			tc.MappingName = "percepciones"
			tc.HeaderText = "Percepciones"
			tc.Alignment = HorizontalAlignment.Right
			tc.Width = 90
			tc.NullText = 0
			tc.Format = "###,###,##0.00"
			ts.GridColumnStyles.Add(tc)

			tc = New DataGridTextBoxColumn
			tc.MappingName = "impuesto"
			tc.HeaderText = "Impuesto"
			tc.Alignment = HorizontalAlignment.Right
			tc.Width = 100
			tc.NullText = 0
			tc.Format = "###,###,##0.00"
			ts.GridColumnStyles.Add(tc)

			tc = New DataGridTextBoxColumn
			tc.MappingName = "deducciones"
			tc.HeaderText = "Deduccciones"
			tc.Alignment = HorizontalAlignment.Right
			tc.Width = 90
			tc.NullText = 0
			tc.Format = "###,###,##0.00"
			ts.GridColumnStyles.Add(tc)

			tc = New DataGridTextBoxColumn
			tc.MappingName = "concepto_50"
			tc.HeaderText = "Concepto 50"
			tc.Alignment = HorizontalAlignment.Right
			tc.Width = 80
			tc.NullText = 0
			tc.Format = "###,###,##0.00"
			ts.GridColumnStyles.Add(tc)

			tc = New DataGridTextBoxColumn
			tc.MappingName = "sueldo_neto"
			tc.HeaderText = "Sueldo Neto"
			tc.Alignment = HorizontalAlignment.Right
			tc.Width = 90
			tc.NullText = 0
			tc.Format = "###,###,##0.00"
			ts.GridColumnStyles.Add(tc)

			tc = New DataGridTextBoxColumn
			tc.MappingName = "diferencia_netos"
			tc.HeaderText = "Diferencia Netos"
			tc.Alignment = HorizontalAlignment.Right
			tc.Width = 120
			tc.NullText = 0
			tc.Format = "###,###,##0.00"
			ts.GridColumnStyles.Add(tc)

			' The grid is display-only; values change only through the calculations.
			ts.ReadOnly = True
			ts.RowHeadersVisible = False

		Catch ex As Exception
			MessageBox.Show("SetTableStyle_ : " & ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Writes the first table style's headers to row 1 of a new Excel sheet, then one row per table
	''' row. Excel is driven through late-bound COM, so it must be installed.
	''' </summary>
	Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)

		Dim objApp As Object

		Dim row As DataRow

		Dim col As DataColumn

		Dim j As Integer

		Dim fill As Integer

		Dim col2 As Integer

		Dim ts As DataGridTableStyle

		Dim tc As DataGridColumnStyle


		' The arrays hold at most 100 column styles.
		Dim Header(99) As String

		Dim Campos(99) As String

		Dim CountCol As Integer = 0


		Try

			If Datos.DataSource Is Nothing Then

				MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

				Exit Sub

			End If
			'Inicializando los valores de las variables

			fill = 1
			j = 0


			'Cargamos los nombres de las columnas a una matriz de nombre Header

			CountCol = 0


			' The export takes its columns and order from the style, not from the table.
			If Datos.TableStyles(0) Is Nothing Then
			Else
				ts = Datos.TableStyles(0)
				For Each tc In ts.GridColumnStyles
					Header(CountCol) = tc.HeaderText
					Campos(CountCol) = tc.MappingName
					CountCol = CountCol + 1
				Next

			End If

			'Asignando la variable a los objetos

			objApp = CreateObject("Excel.Application")


			With objApp

				'Agregando 1 hoja de Trabajo en el libro de trabajo

				.SheetsInNewWorkbook = 1

				'Agregando un libro de Trabajo

				.Workbooks.Add()

				'Cargando la Hoja

				.Worksheets(1).Select()
			End With
			' Each cell is a separate COM call, which is why the user is warned to wait.
			MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
			'Exportando los encabezados de Columna

			For j = 0 To CountCol - 1
				objApp.Cells(fill, j + 1).Value = Header(j)
			Next
			fill = fill + 1

			'Exportando contenido de la tabla

			For Each row In CType(Datos.DataSource, DataTable).Rows
				' Iterates the whole DataTable, so a txtClave filter does not reduce the export.
				j = 1
				col2 = 0
				For j = 0 To CountCol - 1
					objApp.Cells(fill, j + 1).Value = row.Item(Campos(j))
				Next
				fill = fill + 1
			Next

			objApp.Visible = True


		Catch ex As Exception


			MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
			' On failure Excel is closed without prompting to save.
			If objApp IsNot Nothing Then
				objApp.DisplayAlerts = False
				objApp.Quit()
			End If

		Finally

			If objApp IsNot Nothing Then
				' Only this reference is released. On success the Excel window stays open for the user.
				System.Runtime.InteropServices.Marshal.ReleaseComObject(objApp)
			End If


		End Try
	End Sub

	''' <summary>
	''' Tax minus employment subsidy for the period's Tabla_Ispt table on the given base. A base of
	''' zero or less gives 0.
	''' </summary>
	Public Function d_51_ISPT_SegunTabla(ByVal BaseGrav As Double) As Double
		Try
			Dim bgclc As Double = BaseGrav
			Dim impuesto As Double = 0
			Dim sub_empleo As Double = 0
			Dim importe As Double

			'=====================================================
			'IMPUESTO + SUBSIDIO A EMPLEO POR VALOR - PERIODICIDAD
			'=====================================================
			If bgclc > 0 Then
				impuesto = LORVAVEX.ESPIRIT.CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, bgclc)
				sub_empleo = LORVAVEX.ESPIRIT.CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, bgclc)
			End If

			'=================
			'ARMANDO EL IMPUESTO
			'=================
			importe = impuesto - sub_empleo

			' Negative when the subsidy exceeds the tax.
			Return importe

		Catch ex As Exception
			' After this message the function returns 0.
			MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
		End Try
	End Function
End Class
End Namespace
