' Computes one worker's payroll provisions and totals for one period. Each method reads amounts
' from a shared concept collection, keyed by short codes, and writes its results back into other
' entries of that same collection. None of the functions sets a return value, so the collection is
' the only output. Later methods read what earlier ones wrote: c_CHEQ_NOMINA_ELECTRONICA2_ uses
' PERC and DEDU, so c_PERC_PERCEPCIONES_ and c_DEDU_DEDUCCIONES_ must run before it. Each method
' catches its own errors, shows a message box and keeps whatever entries it had already written.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic

Partial Public Class CLS_DISENOS
	Implements I_FORMULARIO

	''' <summary>
	''' Builds the IMSS employer provision from two sources: the rates in the newest dbPORCIMSS row
	''' and the worker's risk rate. Most parts are multiplied by a day count made of period days,
	''' plus wPS, plus the compensation day, minus DINCAP.
	''' </summary>
	Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim wPERIODO As CLS_PERIODO = mPERIODO
			Dim wTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

			' Caps and bases hang off this one parameter. With wSBC = 100, w25SBC = 2500 and w3SBC
			' = 300.
			Dim wSBC As Double = gPARAMS02.SalarioMinimoDf
			Dim w25SBC As Double = wSBC * 25
			Dim w3SBC As Double = wSBC * 3

			' Periods whose category starts with "S" get one more day in every day count below.
			Dim wPS As Integer = IIf(Mid(wPERIODO.Categoria, 1, 1) = "S", 1, 0)

			Dim mDIAS_MES_ As Integer = Date.DaysInMonth(Year(wPERIODO.FechaInicial), Month(wPERIODO.FechaInicial))

			' Because VB And does not short-circuit, all five tests below are evaluated every
			' time. TipoTrabajador.Trim therefore runs even when the month is not 31 days long.
			Dim mCOMP_PAGO_QUINCENAL As Integer = 0

			'*** Revisar si se paga compensacion a quincenales
			If mDIAS_MES_ = 31 And Mid(wPERIODO.Categoria, 1, 1) = "Q" And wPERIODO.IsMesFin And Mid(wTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
				' The extra day applies only to a 31-day month, category "Q", month-end period,
				' worker type starting with "C", and PagoConfianza set.
				mCOMP_PAGO_QUINCENAL = 1
			End If

			Dim wAGUINALDO As Integer
			Dim wANTIGUEDAD_AGUI As Integer
			Dim wIMSS_PAT As Double
			Dim dtrPORCIMSS As DataRow
			Dim mcfp As Double
			Dim mcpp As Double
			Dim mpdp As Double
			Dim mcrpp As Double
			Dim miAPOR As Double
			Dim miCV As Double
			Dim miIV As Double
			Dim miGUARDER As Double
			Dim mGuard As Double
			Dim mCuotFija As Double
			Dim mCuotPatr As Double
			Dim mprestaDinero As Double
			Dim mGuarderias As Double
			Dim mRiesgos As Double
			Dim mPrestSocEst As Double
			Dim mCVOtros As Double
			Dim mExcedente As Double
			Dim dr() As DataRow
			' Picks the newest rate row dated no later than the period's start date. If no row
			' exists, every rate stays 0 and all the contributions come out 0.
			dr = dbPORCIMSS.Select("FECHA<=#" & wPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
			If dr.Length > 0 Then
				dtrPORCIMSS = dr(0)
				mcfp = dtrPORCIMSS("cfp")
				mcpp = dtrPORCIMSS("cpp")
				mpdp = dtrPORCIMSS("pdp")
				mcrpp = dtrPORCIMSS("crpp")
				miAPOR = dtrPORCIMSS("ivp")
				miGUARDER = dtrPORCIMSS("guard")
				mPrestSocEst = dtrPORCIMSS("ivst")
				' Only retiro, cvp and APINF fall back to 0 on DBNull. A null in any other column
				' throws, and the catch reports it.
				mExcedente = IIf(Not IsDBNull(dtrPORCIMSS("retiro")), dtrPORCIMSS("retiro"), 0)
				mCVOtros = IIf(Not IsDBNull(dtrPORCIMSS("cvp")), dtrPORCIMSS("cvp"), 0)
				mCuotPatr = IIf(Not IsDBNull(dtrPORCIMSS("APINF")), dtrPORCIMSS("APINF"), 0)
			End If

			' DAUS minus DINCAP is stored in an Integer, so a fractional result is rounded to the
			' nearest whole number, ties to even.
			wAGUINALDO = wCONCEPTOS("DAUS").Total - wCONCEPTOS("DINCAP").Total
			wANTIGUEDAD_AGUI = wCONCEPTOS("DINCAP").Total

			' The risk rate is found by worker key. If no row matches, wIMSS_PAT is 0 and so
			' mRiesgos is 0.
			dr = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
			If dr.Length > 0 Then
				dtrPORCIMSS = dr(0)
				wIMSS_PAT = dtrPORCIMSS("RIESGO_TRABAJO")
			Else
				wIMSS_PAT = 0
			End If

			' Example: wSBC 100, Dias 15, wPS 0, no compensation day and DINCAP 2 give 13 days.
			' With mcfp 20 the result is 100 × 13 × 0.20 = 260.
			mCuotFija = wSBC * (wPERIODO.Dias + wPS + mCOMP_PAGO_QUINCENAL - wANTIGUEDAD_AGUI) * (mcfp / 100)
			If mTRABAJADOR.SueldoIntegrado > w3SBC Then
				' Only the part of SueldoIntegrado above 3× the base counts. SueldoIntegrado 500
				' against 300 gives 200 × days × cpp/100. This overwrites the value loaded from
				' retiro.
				mExcedente = (mTRABAJADOR.SueldoIntegrado - w3SBC) * (wPERIODO.Dias + wPS + mCOMP_PAGO_QUINCENAL - wANTIGUEDAD_AGUI) * (mcpp / 100)
			Else
				mExcedente = 0
			End If
			mprestaDinero = mTRABAJADOR.SueldoIntegrado * (wPERIODO.Dias + wPS + mCOMP_PAGO_QUINCENAL - wANTIGUEDAD_AGUI) * (mpdp / 100)
			mGuarderias = mTRABAJADOR.SueldoIntegrado * (wPERIODO.Dias + wPS + mCOMP_PAGO_QUINCENAL - wANTIGUEDAD_AGUI) * (mcrpp / 100)
			' From here on the day count subtracts both DINCAP and wAGUINALDO, which together come
			' to the DAUS total up to rounding.
			mRiesgos = mTRABAJADOR.SueldoIntegrado * (wPERIODO.Dias + wPS + mCOMP_PAGO_QUINCENAL - (wANTIGUEDAD_AGUI + wAGUINALDO)) * (wIMSS_PAT / 100)

			' At or above 25× the base, the base becomes wSBC × mPrestSocEst instead of
			' SueldoIntegrado. The day count in this branch has no compensation day.
			If mTRABAJADOR.SueldoIntegrado >= w25SBC Then
				miIV = wSBC * mPrestSocEst * (wPERIODO.Dias + wPS - (wANTIGUEDAD_AGUI + wAGUINALDO)) * (miAPOR / 100)
			Else
				miIV = mTRABAJADOR.SueldoIntegrado * (wPERIODO.Dias + wPS + mCOMP_PAGO_QUINCENAL - (wANTIGUEDAD_AGUI + wAGUINALDO)) * (miAPOR / 100)
			End If
			mGuard = mTRABAJADOR.SueldoIntegrado * (wPERIODO.Dias + wPS + mCOMP_PAGO_QUINCENAL - (wANTIGUEDAD_AGUI + wAGUINALDO)) * (miGUARDER / 100)
			If mTRABAJADOR.SueldoIntegrado >= w25SBC Then
				miCV = wSBC * mPrestSocEst * (wPERIODO.Dias + wPS + mCOMP_PAGO_QUINCENAL - (wANTIGUEDAD_AGUI + wAGUINALDO)) * (mCVOtros / 100)
				' This recomputes miAPOR with the APINF rate on a different day basis: the DNOM,
				' SEPD and DPEND totals plus the compensation day.
				miAPOR = wSBC * mPrestSocEst * (wCONCEPTOS("DNOM").Total + wCONCEPTOS("SEPD").Total + wCONCEPTOS("DPEND").Total + mCOMP_PAGO_QUINCENAL) * (mCuotPatr / 100)
			Else
				miCV = mTRABAJADOR.SueldoIntegrado * (wPERIODO.Dias + wPS + mCOMP_PAGO_QUINCENAL - (wANTIGUEDAD_AGUI + wAGUINALDO)) * (mCVOtros / 100)
				miAPOR = mTRABAJADOR.SueldoIntegrado * (wCONCEPTOS("DNOM").Total + wCONCEPTOS("SEPD").Total + wCONCEPTOS("DPEND").Total + mCOMP_PAGO_QUINCENAL) * (mCuotPatr / 100)
			End If

			' PROIV and PROCV receive their own parts. PIMSP gets the sum of eight parts, which
			' includes those two.
			wCONCEPTOS("PROIV").Total = miIV
			wCONCEPTOS("PROCV").Total = miCV
			wCONCEPTOS("PIMSP").Total = mCuotFija + mExcedente + mprestaDinero + mGuarderias + mRiesgos + miIV + mGuard + miCV
		Catch ex As Exception
			MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' INFONAVIT provision at a fixed 5%. For example, SueldoIntegrado 400 over 15 days with no
	''' DAUS gives 400 × 15 × 0.05 = 300.
	''' </summary>
	Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim wTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim wPERIODO As CLS_PERIODO = mPERIODO

			Dim wPS As Integer = IIf(Mid(wPERIODO.Categoria, 1, 1) = "S", 1, 0)

			Dim mDIAS_MES_ As Integer = Date.DaysInMonth(Year(wPERIODO.FechaInicial), Month(wPERIODO.FechaInicial))
			Dim mCOMP_PAGO_QUINCENAL As Integer = 0

			'*** Revisar si se paga compensacion a quincenales
			If mDIAS_MES_ = 31 And Mid(wPERIODO.Categoria, 1, 1) = "Q" And wPERIODO.IsMesFin And Mid(wTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
				mCOMP_PAGO_QUINCENAL = 1
			End If

			' Unlike the IMSS method, the whole DAUS total is subtracted here, with no split for
			' DINCAP.
			Dim wAGUINALDO As Integer = wCONCEPTOS("DAUS").Total

			wCONCEPTOS("PINFP").Total = wTRABAJADOR.SueldoIntegrado * (wPERIODO.Dias + wPS + mCOMP_PAGO_QUINCENAL - wAGUINALDO) * 0.05
		Catch ex As Exception
			MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Aguinaldo provision: a yearly day allowance is prorated to the days actually paid, then
	''' priced at SueldoDiario.
	''' </summary>
	Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim wTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim wPERIODO As CLS_PERIODO = mPERIODO
			Dim wPS As Integer = IIf(Mid(wPERIODO.Categoria, 1, 1) = "S", 1, 0)

			Dim mDIAS_MES_ As Integer = Date.DaysInMonth(Year(wPERIODO.FechaInicial), Month(wPERIODO.FechaInicial))
			Dim mCOMP_PAGO_QUINCENAL As Integer = 0

			'*** Revisar si se paga compensacion a quincenales
			If mDIAS_MES_ = 31 And Mid(wPERIODO.Categoria, 1, 1) = "Q" And wPERIODO.IsMesFin And Mid(wTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
				mCOMP_PAGO_QUINCENAL = 1
			End If

			' DateDiff by year counts calendar-year boundaries crossed, not full years. A hire in
			' December with a period ending the next January gives 1 + 1 = 2.
			Dim mANTIGUEDAD As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

			Dim dr() As DataRow
			' Seniority is matched as quoted text against the antiguedad column. If no row
			' matches, wAGUI stays 0.
			dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")

			Dim wAGUI As Double = 0
			If dr.Length > 0 Then
				Dim mDIAS_AGUI As Integer = dr(0)("dias_aguinaldo")
				' Example: 15 aguinaldo days, 15 paid days and SueldoDiario 300 give 15/365 × 15 ×
				' 300 ≈ 184.93.
				wAGUI = ((mDIAS_AGUI / 365) * (wCONCEPTOS("DNOM").Total + wCONCEPTOS("SEPD").Total + wCONCEPTOS("DPEND").Total + mCOMP_PAGO_QUINCENAL)) * mTRABAJADOR.SueldoDiario
			End If
			wCONCEPTOS("AGUI").Total = wAGUI
		Catch ex As Exception
			MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Vacation provision, built the same way as the aguinaldo one but using dias_vacaciones from
	''' the same seniority row.
	''' </summary>
	Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim wTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim wPERIODO As CLS_PERIODO = mPERIODO
			Dim wPS As Integer = IIf(Mid(wPERIODO.Categoria, 1, 1) = "S", 1, 0)

			Dim wDIAS_MES_ As Integer = Date.DaysInMonth(Year(wPERIODO.FechaInicial), Month(wPERIODO.FechaInicial))
			Dim mCOMP_PAGO_QUINCENAL As Integer = 0

			'*** Revisar si se paga compensacion a quincenales
			If wDIAS_MES_ = 31 And Mid(wPERIODO.Categoria, 1, 1) = "Q" And wPERIODO.IsMesFin And Mid(wTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
				mCOMP_PAGO_QUINCENAL = 1
			End If

			Dim wANTIGUEDAD As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

			Dim dr() As DataRow
			' If no row matches this worker type and seniority, mVACAS stays 0 and PVAC is set to
			' 0.
			dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & wANTIGUEDAD & "'")

			Dim mVACAS As Double = 0
			If dr.Length > 0 Then
				Dim wDIAS_VACACIONES As Integer = dr(0)("dias_vacaciones")
				mVACAS = (wDIAS_VACACIONES / 365) * (wCONCEPTOS("DNOM").Total + wCONCEPTOS("SEPD").Total + wCONCEPTOS("DPEND").Total + mCOMP_PAGO_QUINCENAL) * mTRABAJADOR.SueldoDiario
			End If
			wCONCEPTOS("PVAC").Total = mVACAS
		Catch ex As Exception
			MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' SAR provision at 2%. For example, SueldoIntegrado 400 over 15 days with no DAUS gives 120.
	''' The day count here has no wPS term.
	''' </summary>
	Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim wTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim wPERIODO As CLS_PERIODO = mPERIODO

			Dim mDIAS_MES_ As Integer = Date.DaysInMonth(Year(wPERIODO.FechaInicial), Month(wPERIODO.FechaInicial))
			Dim mCOMP_PAGO_QUINCENAL As Integer = 0

			'*** Revisar si se paga compensacion a quincenales
			If mDIAS_MES_ = 31 And Mid(wPERIODO.Categoria, 1, 1) = "Q" And wPERIODO.IsMesFin And Mid(wTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
				mCOMP_PAGO_QUINCENAL = 1
			End If

			Dim wAGUINALDO As Integer = wCONCEPTOS("DAUS").Total
			Dim mSAR As Double = wTRABAJADOR.SueldoIntegrado * (wPERIODO.Dias + mCOMP_PAGO_QUINCENAL - wAGUINALDO) * 0.02
			wCONCEPTOS("SAR").Total = mSAR
		Catch ex As Exception
			MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Vacation premium provision: prorated vacation days times SueldoDiario times
	''' porcentaje_prima. No compensation day is added.
	''' </summary>
	Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim wPS As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
			Dim ANTIGUEDAD_PV As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

			Dim dr() As DataRow
			dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD_PV & "'")

			Dim wDIAS_VACACIONES As Integer
			Dim wPORCENTAJE_PRIMA As Double
			Dim mPROVISION_PRIMAV As Double = 0
			If dr.Length > 0 Then
				wDIAS_VACACIONES = dr(0)("dias_vacaciones")
				wPORCENTAJE_PRIMA = dr(0)("porcentaje_prima")
				' Example: 12 vacation days, 15 paid days, SueldoDiario 300 and a 25% premium give
				' 12/365 × 15 × 300 × 0.25 ≈ 36.99.
				mPROVISION_PRIMAV = (wDIAS_VACACIONES / 365) * (wCONCEPTOS("DNOM").Total + wCONCEPTOS("SEPD").Total + wCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (wPORCENTAJE_PRIMA / 100)
			End If

			wCONCEPTOS("PROPV").Total = mPROVISION_PRIMAV
		Catch ex As Exception
			MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Rebuilds three accumulators from zero on every call, so running it twice does not double
	''' them. 2%SN is the payroll tax on listed perceptions, B2%N is its base, and BIETU is the sum
	''' of the listed concepts.
	''' </summary>
	Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			mCONCEPTOS("2%SN").Total = 0
			mCONCEPTOS("B2%N").Total = 0
			mCONCEPTOS("BIETU").Total = 0
			For Each wCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
				Dim mCLAVE As String = wCONCEPTO.Clave.Trim & ","
				' The key and Conceptos2pSn, its blanks dropped, are wrapped in commas, so only a
				' whole entry matches. InStr returns a position, and under Option Strict Off the And
				' still works because a true Boolean converts to -1.
				If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & mCLAVE) And wCONCEPTO.TipoConcepto.Trim = "P" And wCONCEPTO.Total <> 0 And wCONCEPTO.Totaliza Then
					mCONCEPTOS("2%SN").Total += wCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
					mCONCEPTOS("B2%N").Total += wCONCEPTO.Total
				End If
				' The list, its blanks dropped, and the key are both wrapped in commas, so only a
				' whole entry in ConceptosIETU counts.
				If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & wCONCEPTO.Clave.Trim & ",") Then
					mCONCEPTOS("BIETU").Total += wCONCEPTO.Total
				End If
			Next wCONCEPTO

		Catch ex As Exception
			MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Rebuilds three totals over all concepts: PERC (perceptions that total), NOGR (perceptions of
	''' class AJUSTE) and PSIN (fiscal social-welfare perceptions, only when the worker has
	''' Aplica_PsFiscal).
	''' </summary>
	Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			mCONCEPTOS("PERC").Total = 0
			mCONCEPTOS("NOGR").Total = 0
			mCONCEPTOS("PSIN").Total = 0
			For Each wCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
				If wCONCEPTO.TipoConcepto.Trim = "P" And wCONCEPTO.Totaliza Then
					mCONCEPTOS("PERC").Total += wCONCEPTO.Total
				End If
				If wCONCEPTO.TipoConcepto.Trim = "P" And wCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
					mCONCEPTOS("NOGR").Total += wCONCEPTO.Total
				End If
				If wCONCEPTO.TipoConcepto.Trim = "P" And wCONCEPTO.PS_Fiscal.Trim = "SI" And mTRABAJADOR.Aplica_PsFiscal = "SI" Then
					' PSIN is reset before this loop, so it holds only this period's amounts.
					mCONCEPTOS("PSIN").Total += wCONCEPTO.Total
				End If
			Next wCONCEPTO

			' At month end, PSIN becomes the month's accumulated amount plus this period's. The
			' exempt part is capped at PS_Mensual and the rest is taxable. For example, 800 + 400
			' = 1200 against a cap of 1000 gives PSEX 1000 and PSGR 200.
			If mPERIODO.IsMesFin And mTRABAJADOR.Aplica_PsFiscal = "SI" Then
				Dim wPSIN As Double = mANUALES("PSIN").AcumuladoMensual + mCONCEPTOS("PSIN").Total
				mCONCEPTOS("PSIN").Total = wPSIN
				mCONCEPTOS("PSEX").Total = IIf(wPSIN > gPARAMS02.PS_Mensual, gPARAMS02.PS_Mensual, wPSIN)
				mCONCEPTOS("PSGR").Total = wPSIN - mCONCEPTOS("PSEX").Total
			End If
		Catch ex As Exception
			MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' DEDU is reset and then summed from deductions marked Totaliza, so calling it again gives the
	''' same result.
	''' </summary>
	Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			mCONCEPTOS("DEDU").Total = 0
			For Each wCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
				If wCONCEPTO.TipoConcepto.Trim = "D" And wCONCEPTO.Totaliza Then
					mCONCEPTOS("DEDU").Total += wCONCEPTO.Total
				End If
			Next wCONCEPTO
		Catch ex As Exception
			MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Net pay is PERC minus DEDU, so both must already be up to date when this runs.
	''' </summary>
	Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim wTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim wPERIODO As CLS_PERIODO = mPERIODO

			Dim mNEto As Double = wCONCEPTOS("PERC").Total - wCONCEPTOS("DEDU").Total

			If wCONCEPTOS("DEDU").Total <> 0.0 Then
				Dim RETORNO As Integer
				' The shortfall record is created only when there are deductions, and it is passed
				' the signed net.
				RETORNO = CLS_CONCEPTO.CreaSobreGiro(wTRABAJADOR.Clave.Trim, wPERIODO.SecuenciaActual, mNEto, wPERIODO.Clave.Trim)
				If mNEto < 0 Then
					' A negative net becomes a positive shortfall. For example, a net of -50
					' stores SGIRO 50.
					Dim wSOBRES As Double = mNEto * -1.0
					wCONCEPTOS("SGIRO").Total = wSOBRES
				Else
					wCONCEPTOS("SGIRO").Total = 0
				End If
			End If

			' A captured SGIRO value replaces the computed one, even when no deductions were
			' present.
			If wCONCEPTOS("SGIRO").Capturado Then
				wCONCEPTOS("SGIRO").Total = wCONCEPTOS("SGIRO").Cap1
			End If


			' All three payout entries are cleared first, so at most one of them carries the net.
			' An unrecognized TipoPago leaves all three at 0.
			wCONCEPTOS("CHEQ").Total = 0
			wCONCEPTOS("TOTA").Total = 0
			wCONCEPTOS("TARJ").Total = 0
			If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
				wCONCEPTOS("TARJ").Total = mNEto
			ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
				wCONCEPTOS("CHEQ").Total = mNEto
			ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
				wCONCEPTOS("TOTA").Total = mNEto
			End If

		Catch ex As Exception
			MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Clears the payout entries so that a worker who is not calculated gets no payment amount.
	''' </summary>
	Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			mCONCEPTOS("CHEQ").Total = 0
			mCONCEPTOS("TOTA").Total = 0
			mCONCEPTOS("TARJ").Total = 0
		Catch ex As Exception
			MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Adds the taxable part, Total minus Exento, to PGR1, PGR2 or PGR3 according to the Reglamento
	''' character code. Other codes are ignored. Nothing is reset here, so the totals keep growing
	''' across calls until something else zeroes them.
	''' </summary>
	Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Select Case mCONCEPTO.Reglamento
				Case AscW("P"c)
					With mCONCEPTOS("PGR1")
						.Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
					End With
				Case AscW("V"c)
					With mCONCEPTOS("PGR2")
						.Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
					End With
				Case AscW("O"c)
					With mCONCEPTOS("PGR3")
						.Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
					End With
			End Select

		Catch ex As Exception
			MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
		End Try
	End Sub


End Class
