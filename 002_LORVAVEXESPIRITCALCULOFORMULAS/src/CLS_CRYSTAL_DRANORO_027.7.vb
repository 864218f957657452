' Payroll formulas for a set of concept codes, each reading a worker, a period and a concept
' collection keyed by code, and writing Total, and often Exento and Gravado, back into that shared
' collection. Some formulas feed others through running totals: p_45 adds its taxable part to
' PSGR, p_50 and p_56B add to PGR1, and d_51_ISPT_ reads PGR1, PSGR and PERC to compute the tax.
' So the caller's order of calls decides what each formula sees. Month-to-date figures come from
' the AcumuladoMensual values in mANUALES. Each function catches its own exceptions and shows a
' message box, keeping whatever it had already written.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CRYSTAL_DRANORO_027
	Implements I_FORMULARIO
  ''' <summary>
  ''' Computes concept 45 and the exempt amount derived from it. The amount is either the captured
  ''' Cap1 or a rule chosen by category, company and factor type. Computed amounts are capped by a
  ''' wage limit, and the exempt part is capped by a monthly limit less what EX49 has already
  ''' accumulated. Results go to 45, 49 and EX49, and the taxable remainder goes to PSGR.
  ''' </summary>
  Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS
        Dim cMENSUAL, cDIARIO, nEXCEDENTE_SUELDO_MENSUAL, nEXCEDENTE_IMSS_MENSUAL As Double
        Dim cUMA_DIARIO, cUMA_MENSUAL, cUMA_MINIMO, nTOTAL_DIAS As Double
        Dim nDIAS_PERIODO, nDIAS_ACUM As Double
        Dim nCONCEPTO_NOMINA As Double = 0
        Dim cDIASCALENDARIO As Integer
        Dim nSUELDO, nSUELDO_ANUAL, nMESES_TRABAJADOS As Double
        Dim nAGUINALDO, nFACTOR_VD, nCAP_VALES_DESPENSA_IMSS, nEXCEDENTE_IMSS As Double
        Dim nImporte_A_Gravar As Double

        With mTRABAJADOR
          ' Days for this period are DVIG + DVAC + SEPD + DPEND, less DAUS, plus DIASO.
          nDIAS_PERIODO = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
          ' Subtracting (DAUS - DIASO) removes absence days and adds DIASO back, the same result
          ' as the two-step form in p_45A.
          nDIAS_PERIODO -= mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIASO").Total
          ' A hire date inside the period replaces the concept-based count with inclusive calendar
          ' days from hire to period end. For example, hired on day 10 with the period ending on
          ' day 15 gives DateDiff 5 + 1 = 6 days.
          If .FechaIngreso >= mPERIODO.FechaInicial And .FechaIngreso <= mPERIODO.FechaFinal Then
            nDIAS_PERIODO = DateDiff(DateInterval.Day, .FechaIngreso, mPERIODO.FechaFinal) + 1
          End If

          ' The same day formula over the month accumulations, so nTOTAL_DIAS is the month-to-date
          ' day count including this period.
          nDIAS_ACUM = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual
          nDIAS_ACUM -= mANUALES("DAUS").AcumuladoMensual - mANUALES("DIASO").AcumuladoMensual

          nTOTAL_DIAS = nDIAS_PERIODO + nDIAS_ACUM
          ' Calendar days of the month holding the period start, used to prorate the fixed monthly
          ' amounts below. A 31-day month gives 31.
          cDIASCALENDARIO = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

          ' Only the exact string "SI" selects UMA_Diario; any other value falls back to
          ' SalarioMinimoDf.
          cUMA_DIARIO = IIf(mCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
          ' The monthly limit is switched by the Boolean Exento_UMA rather than AplicaUma, but it
          ' picks between the same two daily values.
          cUMA_MENSUAL = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

          ' Wage cap is the daily value times (15 + DPEND days). For example, 100 with 2 DPEND
          ' days gives 1,700.
          nEXCEDENTE_SUELDO_MENSUAL = cUMA_DIARIO * (15 + mCONCEPTOS("DPEND").Total)
          ' The exempt limit is 30 days of the daily value less the EX49 already accumulated this
          ' month, floored at 0. For example, 100 × 30 = 3,000, less 1,200 accumulated, leaves
          ' 1,800.
          nEXCEDENTE_IMSS_MENSUAL = cUMA_MENSUAL * 30
          nEXCEDENTE_IMSS_MENSUAL -= mANUALES("EX49").AcumuladoMensual
          nEXCEDENTE_IMSS_MENSUAL = IIf(nEXCEDENTE_IMSS_MENSUAL <= 0, 0, nEXCEDENTE_IMSS_MENSUAL)

          Dim nCALCULO_DE_VALES_DESPENSA As Double
          nCALCULO_DE_VALES_DESPENSA = 0

          ' A captured amount skips the company rules and the wage cap at the end of the Else
          ' branch; only the exempt limit applies to it.
          If mCONCEPTOS("45").Capturado Then

            If mCONCEPTOS("45").Cap1 <> 0 Then
              nCALCULO_DE_VALES_DESPENSA = mCONCEPTOS("45").Cap1
            Else
              nCALCULO_DE_VALES_DESPENSA = 0
            End If

            ' The exempt part is the smaller of the amount and the remaining monthly limit.
            If nCALCULO_DE_VALES_DESPENSA > nEXCEDENTE_IMSS_MENSUAL Then
              nImporte_A_Gravar = nEXCEDENTE_IMSS_MENSUAL
            Else
              nImporte_A_Gravar = nCALCULO_DE_VALES_DESPENSA
            End If
          Else

            ' Category "S" outside the five listed companies uses the ValesDespensaSp factor on
            ' wage × days. For example, 500 × 15 × 0.1 = 750.
            If .CategoriaFactor.Trim = "S" Then
              If .ClaveCompania.Trim <> "009" And .ClaveCompania.Trim <> "012" And .ClaveCompania.Trim <> "002" And .ClaveCompania.Trim <> "003" And .ClaveCompania.Trim <> "006" Then
                nFACTOR_VD = gPARAMS02.ValesDespensaSp
                nCALCULO_DE_VALES_DESPENSA = .SueldoDiario * nDIAS_PERIODO * nFACTOR_VD
              Else
                ' Company 009 prorates a fixed monthly amount by TipoFactor over calendar days.
                ' For example, 135 / 30 × 15 = 67.5. Other factor types leave the amount at 0.
                If .ClaveCompania.Trim = "009" And .TipoFactor.Trim = "SPB" Then
                  nCALCULO_DE_VALES_DESPENSA = 135 / cDIASCALENDARIO * nDIAS_PERIODO
                End If
                If .ClaveCompania.Trim = "009" And .TipoFactor.Trim = "SNB" Then
                  nCALCULO_DE_VALES_DESPENSA = 350 / cDIASCALENDARIO * nDIAS_PERIODO
                End If
                If .ClaveCompania.Trim = "012" Then
                  ' Company 012 prorates ValesDespensaSc over the period's own Dias instead of
                  ' calendar days.
                  nCALCULO_DE_VALES_DESPENSA = gPARAMS02.ValesDespensaSc / mPERIODO.Dias * nDIAS_PERIODO
                End If
                ' Company 006 pays only at month end. It takes 250 less what concept 45 already
                ' accumulated this month, prorated by month-to-date days. For example, (250 - 100)
                ' / 30 × 30 = 150.
                If .ClaveCompania.Trim = "006" And mPERIODO.IsMesFin Then
                  Dim nAjuste As Double
                  nAjuste = 250 - mANUALES("45").AcumuladoMensual
                  nCALCULO_DE_VALES_DESPENSA = (nAjuste / cDIASCALENDARIO) * nTOTAL_DIAS
                End If
                ' Company 002 pays flat amounts at month end. SPA needs at least 21 month-to-date
                ' days, while SNA needs strictly more than 21, so SNA with exactly 21 days gets 0.
                If .ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And .TipoFactor.Trim = "SPA" And nTOTAL_DIAS >= 21 Then
                  nCALCULO_DE_VALES_DESPENSA = 440
                End If
                If .ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And .TipoFactor.Trim = "SNA" And nTOTAL_DIAS > 21 Then
                  nCALCULO_DE_VALES_DESPENSA = 470
                End If
                ' Company 003 prorates 530 over calendar days by month-to-date days at month end.
                ' For example, 530 / 30 × 30 = 530.
                If .ClaveCompania.Trim = "003" And mPERIODO.IsMesFin Then
                  nCALCULO_DE_VALES_DESPENSA = 530 / cDIASCALENDARIO * nTOTAL_DIAS
                End If
              End If
            Else
              ' Categories other than "S" use the ValesDespensaCp factor on wage × days for any
              ' company except 009.
              If .ClaveCompania.Trim <> "009" Then
                nFACTOR_VD = gPARAMS02.ValesDespensaCp
                nCALCULO_DE_VALES_DESPENSA = .SueldoDiario * nDIAS_PERIODO * nFACTOR_VD
              Else
                ' Always true inside this Else. Company 009 gets a fixed 8% of daily wage.
                If .ClaveCompania.Trim = "009" Then
                  nCALCULO_DE_VALES_DESPENSA = .SueldoDiario * 0.08 * nDIAS_PERIODO
                End If
              End If
            End If

            ' Computed amounts cannot exceed the wage cap from above. Both the Total and the
            ' exempt base use the capped figure.
            If nCALCULO_DE_VALES_DESPENSA > nEXCEDENTE_SUELDO_MENSUAL Then
              nCALCULO_DE_VALES_DESPENSA = nEXCEDENTE_SUELDO_MENSUAL
            End If

            If nCALCULO_DE_VALES_DESPENSA > nEXCEDENTE_IMSS_MENSUAL Then
              nImporte_A_Gravar = nEXCEDENTE_IMSS_MENSUAL
            Else
              nImporte_A_Gravar = nCALCULO_DE_VALES_DESPENSA
            End If

          End If

          ' Only a positive amount is written. At zero, the previous values of 45, 49, EX49 and
          ' PSGR are left untouched.
          If nCALCULO_DE_VALES_DESPENSA > 0 Then
            mCONCEPTOS("45").Total = nCALCULO_DE_VALES_DESPENSA
            mCONCEPTOS("45").Exento = nImporte_A_Gravar
            mCONCEPTOS("49").Total = nImporte_A_Gravar
            mCONCEPTOS("EX49").Total = nImporte_A_Gravar
            ' PSGR is added to rather than assigned, so it collects the taxable part of 45 on top
            ' of what other formulas put there.
            mCONCEPTOS("PSGR").Total += mCONCEPTOS("45").Total - mCONCEPTOS("45").Exento

          End If

        End With
      End With
    Catch ex As Exception
      ' An exception part-way leaves earlier concept writes in place; the message names the
      ' worker's Clave.
      MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Computes concept 45A, which is fully taxable. A captured Cap1 acts as a monthly amount
  ''' prorated by this period's days, for the listed companies and branches. Without capture, only
  ''' company 006 category "C" gets an amount: 10% of wage per day, capped by the daily value times
  ''' days. Companies that match no rule end with 0.
  ''' </summary>
  Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS
        ' Reset first, so any company or category that matches no rule below leaves 45A at 0.
        .Item("45A").Total = 0
        Dim nDESPENSA_PROYECTADA, nDESPENSA_PROYECTADA_ACUM, nTOTAL_Despensa As Double
        Dim cUMA_DIARIO, cUMA_MENSUAL_IMSS, cDIAS_MES As Double
        Dim nConcepto As String

        With mTRABAJADOR
          .LoadKardexBasico()
          cDIAS_MES = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
          ' Same day formula as p_45, but without the hire-date override.
          nDESPENSA_PROYECTADA = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
          nDESPENSA_PROYECTADA -= mCONCEPTOS("DAUS").Total
          nDESPENSA_PROYECTADA += mCONCEPTOS("DIASO").Total

          nDESPENSA_PROYECTADA_ACUM = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual
          nDESPENSA_PROYECTADA_ACUM -= mANUALES("DAUS").AcumuladoMensual
          nDESPENSA_PROYECTADA_ACUM += mANUALES("DIASO").AcumuladoMensual

          nTOTAL_Despensa = nDESPENSA_PROYECTADA + nDESPENSA_PROYECTADA_ACUM

          cUMA_DIARIO = IIf(mCONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
          ' Cap for the uncaptured 006 rule: daily value × period days.
          cUMA_MENSUAL_IMSS = cUMA_DIARIO * nDESPENSA_PROYECTADA

          If mCONCEPTOS("45A").Capturado Then
            ' Category "C" prorates over a fixed 30 days, others over calendar days. For example,
            ' Cap1 600 gives 600 / 30 × 15 = 300, or 600 / 31 × 15 ≈ 290.32.
            If mTRABAJADOR.ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "004" Then
              If .CategoriaFactor.Trim = "C" Then
                mCONCEPTOS("45A").Total = (mCONCEPTOS("45A").Cap1 / 30) * nDESPENSA_PROYECTADA
              Else
                mCONCEPTOS("45A").Total = (mCONCEPTOS("45A").Cap1 / cDIAS_MES) * nDESPENSA_PROYECTADA
              End If
            End If
            ' For company 005, only branches 005 and 012 get the captured amount.
            If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
              If .CategoriaFactor.Trim = "C" Then
                mCONCEPTOS("45A").Total = (mCONCEPTOS("45A").Cap1 / 30) * nDESPENSA_PROYECTADA
              Else
                mCONCEPTOS("45A").Total = (mCONCEPTOS("45A").Cap1 / cDIAS_MES) * nDESPENSA_PROYECTADA
              End If
            End If
            If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" Then
              If .CategoriaFactor.Trim = "C" Then
                mCONCEPTOS("45A").Total = (mCONCEPTOS("45A").Cap1 / 30) * nDESPENSA_PROYECTADA
              Else
                mCONCEPTOS("45A").Total = (mCONCEPTOS("45A").Cap1 / cDIAS_MES) * nDESPENSA_PROYECTADA
              End If
            End If

            ' Companies 002 and 003 follow the same 30-day versus calendar-day proration.
            If .ClaveCompania.Trim = "002" Or .ClaveCompania.Trim = "003" Then
              If .CategoriaFactor.Trim = "C" Then
                mCONCEPTOS("45A").Total = (mCONCEPTOS("45A").Cap1 / 30) * nDESPENSA_PROYECTADA
              Else
                mCONCEPTOS("45A").Total = (mCONCEPTOS("45A").Cap1 / cDIAS_MES) * nDESPENSA_PROYECTADA
              End If
            End If

            ' Company 006 prorates a captured amount only for category "S"; a capture under other
            ' categories leaves 0.
            If .ClaveCompania.Trim = "006" Then
              If .CategoriaFactor.Trim = "S" Then
                mCONCEPTOS("45A").Total = (mCONCEPTOS("45A").Cap1 / cDIAS_MES) * nDESPENSA_PROYECTADA
              End If
            End If

          Else
            If .ClaveCompania.Trim = "006" Then
              If .CategoriaFactor.Trim = "C" Then

                ' Recomputes the same cap as above and rounds it to whole units. Math.Round
                ' defaults to banker's rounding, so an exact .5 goes to the even integer.
                cUMA_DIARIO = IIf(mCONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                cUMA_MENSUAL_IMSS = cUMA_DIARIO * nDESPENSA_PROYECTADA
                cUMA_MENSUAL_IMSS = Round(cUMA_MENSUAL_IMSS, 0)

                ' For example, wage 400 × 0.1 × 15 days = 600, which is kept when the rounded cap
                ' is higher.
                mCONCEPTOS("45A").Total = .SueldoDiario * 0.1 * nDESPENSA_PROYECTADA
                If mCONCEPTOS("45A").Total > cUMA_MENSUAL_IMSS Then
                  mCONCEPTOS("45A").Total = cUMA_MENSUAL_IMSS
                End If
              End If
            End If
          End If

          ' Exento is forced to 0, so Gravado always equals Total.
          mCONCEPTOS("45A").Exento = 0
          mCONCEPTOS("45A").Gravado = mCONCEPTOS("45A").Total - mCONCEPTOS("45A").Exento

        End With
      End With
    Catch ex As Exception
      MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Computes concept 46 only when Subsidio_Incap is nonzero. Cap1, Cap2 and Cap3 are tried in that
  ''' order. Cap1 is days at 40% of wage (500 × 0.4 × 3 = 600), Cap2 is days at full wage, and Cap3
  ''' is a direct amount. With no capture, Total keeps its prior value.
  ''' </summary>
  Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        With mTRABAJADOR
          If gPARAMS02.Subsidio_Incap <> 0 Then
            If mCONCEPTOS("46").Cap1 <> 0 Then
              mCONCEPTOS("46").Total = .SueldoDiario * 0.4 * mCONCEPTOS("46").Cap1
            ElseIf mCONCEPTOS("46").Cap2 <> 0 Then
              mCONCEPTOS("46").Total = .SueldoDiario * mCONCEPTOS("46").Cap2
            ElseIf mCONCEPTOS("46").Cap3 <> 0 Then
              mCONCEPTOS("46").Total = mCONCEPTOS("46").Cap3
            End If
            ' Setting 1 makes the whole Total taxable and 2 makes it exempt; any other nonzero
            ' setting sets Total but leaves Exento and Gravado as they were.
            If gPARAMS02.Subsidio_Incap = 1 Then
              mCONCEPTOS("46").Exento = 0
              mCONCEPTOS("46").Gravado = mCONCEPTOS("46").Total
            End If
            If gPARAMS02.Subsidio_Incap = 2 Then
              mCONCEPTOS("46").Exento = mCONCEPTOS("46").Total
              mCONCEPTOS("46").Gravado = 0
            End If
          End If
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' The first nonzero capture among Cap1, Cap2 and Cap3 becomes Total. The Total is added to PGR1
  ''' even when nothing was captured, so any prior 50 Total is added again.
  ''' </summary>
  Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        If .Item("50").Cap1 <> 0 Then
          .Item("50").Total = .Item("50").Cap1
        ElseIf .Item("50").Cap2 <> 0 Then
          .Item("50").Total = .Item("50").Cap2
        ElseIf .Item("50").Cap3 <> 0 Then
          .Item("50").Total = .Item("50").Cap3
        End If
        ' PGR1 is added to, not assigned; d_51_ISPT_ reads it as taxable income.
        .Item("PGR1").Total += .Item("50").Total
        .Item("50").Exento = 0
        .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
      End With
    Catch ex As Exception
      MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Same first-nonzero-capture pattern as p_50 for concept 56B, also adding its Total to PGR1 as
  ''' fully taxable.
  ''' </summary>
  Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS
        If .Item("56B").Cap1 <> 0 Then
          .Item("56B").Total = .Item("56B").Cap1
        ElseIf .Item("56B").Cap2 <> 0 Then
          .Item("56B").Total = .Item("56B").Cap2
        ElseIf .Item("56B").Cap3 <> 0 Then
          .Item("56B").Total = .Item("56B").Cap3
        End If
        .Item("PGR1").Total += .Item("56B").Total
        .Item("56B").Exento = 0
        .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
      End With
    Catch ex As Exception
      MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' A captured 890Z takes Cap1 as its Total; otherwise Total is left as it was.
  ''' </summary>
  Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          If .Item("890Z").Capturado Then
            .Item("890Z").Total = .Item("890Z").Cap1
          End If
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Same as p_890Z_AJUSTE_, for concept 590Z.
  ''' </summary>
  Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          If .Item("590Z").Capturado Then
            .Item("590Z").Total = .Item("590Z").Cap1
          End If
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Computes concept 51B, the tax on profit-sharing amounts whose Reglamento is 86, using an
  ''' incremental-rate method. Each amount is spread to a monthly figure. The tax on salary plus
  ''' that figure, less the tax on salary alone, gives the extra tax. The extra tax divided by the
  ''' monthly figure gives a rate applied to the full amount. The three sources are summed and
  ''' floored at 0.
  ''' </summary>
  Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim nSUELDO_MENSUAL, nISCHXCDPTO, cTOTAL As Double
    Dim nPTU, nPTU_MENSUAL, nPTU_FACTOR, nPTU_SUELDO_PROY, nPTU_IMPUESTO, nPTU_PROMEDIO, absSUBSIDIOSS As Double
    Dim nPTU_EFECTIVO, nPTU_ANUAL As Double
    Dim nISR_PTU_EFECTIVO As Double
    Dim Impuestos As New CLS_IMPUESTOS
    Dim ImpuestosAnual As New CLS_IMPUESTOS
    Dim ImpuestosSinSubsidioEmpleo As New CLS_IMPUESTOS

    Try
      With mCONCEPTOS
        Dim cDIASMES As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
        ' Monthly salary uses a fixed 30 days regardless of the actual month length.
        nSUELDO_MENSUAL = mTRABAJADOR.SueldoDiario * 30                                               ' CALCULA EL SUELDO MENSUAL
        nISR_PTU_EFECTIVO = 0
        absSUBSIDIOSS = 0

        ' The baseline tax on salary alone is computed once and subtracted in each of the three
        ' blocks below.
        ImpuestosSinSubsidioEmpleo.CalculoReglamento113SinSubsEmp_(nSUELDO_MENSUAL)                             ' CALCULA EL IMPUESTO SIN SUBSIDIO DE EMP

        ' A captured 51B bypasses the whole calculation.
        If .Item("51B").Capturado Then
          .Item("51B").Total = .Item("51B").Cap1
        Else
          'PTU PAGO EN EFECTIVO
          If .Item("08A").Reglamento = 86 Then
            nPTU_ANUAL = .Item("08A").Total
            ' Spread to a month: for example, 12,000 / 365 × 30.4 ≈ 999.45. With an extra tax of
            ' 200, the factor is about 0.2001, and the tax on the full 12,000 is about 2,401.
            nPTU_MENSUAL = nPTU_ANUAL / 365 * 30.4
            nPTU_SUELDO_PROY = nSUELDO_MENSUAL + nPTU_MENSUAL

            ' The same ImpuestosAnual instance serves all three blocks, and each block reads ISPT
            ' right after its own calculation call.
            ImpuestosAnual.CalculoReglamento113SinSubsEmp_(nPTU_SUELDO_PROY)

            nPTU_IMPUESTO = ImpuestosAnual.ISPT - ImpuestosSinSubsidioEmpleo.ISPT
            ' Guards the division when the amount is 0.
            If nPTU_MENSUAL <> 0 Then
              nPTU_FACTOR = nPTU_IMPUESTO / nPTU_MENSUAL
              nISR_PTU_EFECTIVO = nPTU_ANUAL * nPTU_FACTOR
            Else
              nISR_PTU_EFECTIVO = 0
            End If
          Else
            nISR_PTU_EFECTIVO = 0
          End If

          'PTU PAGO EN COMPENSACION
          If .Item("31").Reglamento = 86 Then
            ' Concept 31 counts only the part above EX31.
            nPTU_ANUAL = .Item("31").Total - .Item("EX31").Total
            nPTU_MENSUAL = nPTU_ANUAL / 365 * 30.4
            nPTU_SUELDO_PROY = nSUELDO_MENSUAL + nPTU_MENSUAL

            ImpuestosAnual.CalculoReglamento113SinSubsEmp_(nPTU_SUELDO_PROY)

            nPTU_IMPUESTO = ImpuestosAnual.ISPT - ImpuestosSinSubsidioEmpleo.ISPT

            If nPTU_MENSUAL <> 0 Then
              nPTU_FACTOR = nPTU_IMPUESTO / nPTU_MENSUAL
              nISR_PTU_EFECTIVO += nPTU_ANUAL * nPTU_FACTOR
            Else
              nISR_PTU_EFECTIVO += 0
            End If
          Else
            nISR_PTU_EFECTIVO += 0
          End If

          'PTU SEPARACION DE LA PTU
          If .Item("31A").Reglamento = 86 Then
            nPTU_ANUAL = .Item("31A").Total
            nPTU_MENSUAL = nPTU_ANUAL / 365 * 30.4
            nPTU_SUELDO_PROY = nSUELDO_MENSUAL + nPTU_MENSUAL

            ImpuestosAnual.CalculoReglamento113SinSubsEmp_(nPTU_SUELDO_PROY)

            nPTU_IMPUESTO = ImpuestosAnual.ISPT - ImpuestosSinSubsidioEmpleo.ISPT

            If nPTU_MENSUAL <> 0 Then
              nPTU_FACTOR = nPTU_IMPUESTO / nPTU_MENSUAL
              nISR_PTU_EFECTIVO += nPTU_ANUAL * nPTU_FACTOR
            Else
              nISR_PTU_EFECTIVO += 0
            End If
          Else
            nISR_PTU_EFECTIVO += 0
          End If


          ' absSUBSIDIOSS stays 0 in this method, so 51B is the summed PTU tax.
          .Item("51B").Total = nISR_PTU_EFECTIVO + absSUBSIDIOSS
          ' A negative sum, possible if the table yields less tax for the higher income, is
          ' floored at 0.
          If .Item("51B").Total < 0 Then
            .Item("51B").Total = 0
          End If
        End If

      End With
    Catch ex As Exception
      MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Overridable entry point that delegates the whole calculation to CalculaISRNominaSegunTabla and
  ''' only adds the error message.
  ''' </summary>
  Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    Catch ex As Exception
      MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Computes the period's income tax IMP1, the credit CRED, and the net result in 51, or in 51A
  ''' when negative. At month end it taxes the month's total taxable income and subtracts what was
  ''' already withheld. Otherwise it projects income to DiasProyecta days, taxes it, and scales the
  ''' tax back to this period's days. Month-end refund handling and captured overrides are applied
  ''' last.
  ''' </summary>
  Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          Dim nFactorISPT, nInferior, nExcedente, nCuotaFija As Double
          Dim nISR_NETO, nISR_BASE, nSUELDO_PROYECTADOANT As Double
          Dim nISR_ANT, nISR_ACTUAL As Double
          Dim nCREDITO_ACUM, nISPT_ACUM As Double
          Dim dtREISSS As DataTable
          Dim nDIAS_INCAP_BIMESTRAL As Double
          Dim nDIAS_PROYECTADO_BIM As Double
          Dim nINGRESOS_ACTUAL As Double
          Dim cMESES_TRABAJADOS_BIM As Double
          Dim nISPT_PROYECTADO_A_PAGAR As Double
          Dim nSUBSIDIO_PROYECTADO As Double
          Dim nCREDITO_PROYECTADO As Double
          Dim nSUBSIDIO_ACUM As Double
          Dim cDIASTRANSCURRIDOS As Integer
          Dim nISPT_ACUM1 As Double
          Dim nFACTOR As Double = gPARAMS02.DiasProyecta
          Dim nSUELDO_PROYECTADO, nSUELDO_PROYECTADO_ACUM, nFactor_Proy_ISR As Double
          Dim nDiasLab, nDiasVac, nDIAS_PROYECTADO_ACUM As Double
          Dim INFO_ISPT As CLS_TABLAS_IMPUESTOS
          Dim INFO_SUBSIDIO As CLS_TABLAS_IMPUESTOS
          Dim INFO_CREDITO As CLS_TABLAS_IMPUESTOS

          'BASE:
          nSUELDO_PROYECTADO = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
          ' Period days here include DIASC and exclude DIASO, unlike the p_45 formulas.
          nSUELDO_PROYECTADO -= .Item("DAUS").Total

          nSUELDO_PROYECTADO_ACUM = mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("DIASC").AcumuladoMensual
          nSUELDO_PROYECTADO_ACUM -= mANUALES("DAUS").AcumuladoMensual

          nDIAS_PROYECTADO_ACUM = nSUELDO_PROYECTADO + nSUELDO_PROYECTADO_ACUM

          ' With no taxable income from PGR1 and PSGR, all three results are zeroed in the Else
          ' branch.
          If .Item("PGR1").Total + .Item("PSGR").Total > 0 Then
            If mPERIODO.IsMesFin Then
              ' At month end no projection is made: the base is the accumulated plus current PGR1
              ' and PSGR.
              nISPT_PROYECTADO_A_PAGAR = IIf(nSUELDO_PROYECTADO > 0, (mANUALES("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES("PSGR").AcumuladoMensual + .Item("PSGR").Total), 0)
            Else
              ' IIf evaluates both branches, so this division runs even when the day count is 0.
              ' On Double it yields Infinity or NaN instead of raising, and the 0 branch is still
              ' returned. Outside month end, the month-to-date taxable income is averaged over the
              ' month-to-date days and projected to DiasProyecta days, e.g. 7,500 over 15 days with
              ' 30.4 gives 15,200.
              nISPT_PROYECTADO_A_PAGAR = IIf(nSUELDO_PROYECTADO > 0, ((mANUALES("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES("PSGR").AcumuladoMensual + .Item("PSGR").Total) / nDIAS_PROYECTADO_ACUM * nFACTOR), 0)
            End If

            ' A captured PGR1 replaces both the PGR1 Total and the tax base, with no projection
            ' applied.
            If .Item("PGR1").Cap1 <> 0 Then
              .Item("PGR1").Total = .Item("PGR1").Cap1
              nISPT_PROYECTADO_A_PAGAR = .Item("PGR1").Total
            ElseIf .Item("PGR1").Cap2 <> 0 Then
              .Item("PGR1").Total = .Item("PGR1").Cap2
              nISPT_PROYECTADO_A_PAGAR = .Item("PGR1").Total
            ElseIf .Item("PGR1").Cap3 <> 0 Then
              .Item("PGR1").Total = .Item("PGR1").Cap3
              nISPT_PROYECTADO_A_PAGAR = .Item("PGR1").Total
            End If

            ' Each table lookup returns the bracket row for the base; 113 supplies the tax bracket
            ' and 115 the credit.
            INFO_ISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(nISPT_PROYECTADO_A_PAGAR)
            INFO_SUBSIDIO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(nISPT_PROYECTADO_A_PAGAR)
            INFO_CREDITO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(nISPT_PROYECTADO_A_PAGAR)

            nInferior = INFO_ISPT.LimiteInferior
            nCuotaFija = INFO_ISPT.CuotaFija
            ' Excedente is held as a percentage. For example, (15,200 - 10,000) × 0.20 + 1,000 =
            ' 2,040.
            nExcedente = INFO_ISPT.Excedente / 100

            nISPT_ACUM = (nISPT_PROYECTADO_A_PAGAR - nInferior) * nExcedente + nCuotaFija
            ' At month end the tax already withheld this month is subtracted. Otherwise the
            ' projected tax is scaled to this period, e.g. 2,040 / 30.4 × 15 ≈ 1,006.58.
            If mPERIODO.IsMesFin Then
              nISPT_ACUM -= mANUALES("IMP1").AcumuladoMensual
            Else
              nISPT_ACUM = nISPT_ACUM / nFACTOR * nSUELDO_PROYECTADO
            End If
            .Item("IMP1").Total = nISPT_ACUM
            ' A captured IMP1 overrides the calculated tax but not the credit.
            If .Item("IMP1").Capturado Then .Item("IMP1").Total = .Item("IMP1").Cap1

            .Item("SUBS").Total = 0

            ' The credit is the fixed amount of the table 115 bracket.
            nCREDITO_ACUM = INFO_CREDITO.CuotaFija
            If mPERIODO.IsMesFin Then
              nCREDITO_ACUM -= mANUALES("CRED").AcumuladoMensual
              ' At month end the remaining credit is prorated over the period's Dias by period
              ' days. For example, (400 - 200) / 15 × 15 = 200.
              nCREDITO_ACUM = nCREDITO_ACUM / mPERIODO.Dias * nSUELDO_PROYECTADO
            Else
              nCREDITO_ACUM = nCREDITO_ACUM / nFACTOR * nSUELDO_PROYECTADO
            End If
            .Item("CRED").Total = nCREDITO_ACUM
            If .Item("CRED").Capturado Then
              .Item("CRED").Total = .Item("CRED").Cap1
            End If
          Else
            .Item("IMP1").Total = 0
            .Item("SUBS").Total = 0
            .Item("CRED").Total = 0
          End If
          ' When the net is exactly 0, neither 51 nor 51A is assigned, so both keep earlier
          ' values.
          nISR_NETO = .Item("IMP1").Total - .Item("CRED").Total
          If nISR_NETO > 0 Then
            .Item("51").Total = nISR_NETO
            .Item("51A").Total = 0
          ElseIf nISR_NETO < 0 Then
            .Item("51").Total = 0
            ' 51A holds the net as a negative number.
            .Item("51A").Total = nISR_NETO
          End If

          'PARA PAGO DE CREDITO FISCAL (Anual) QUE REGRESA EN EFECTIVO
          'Si no ha cobrado el subsidio en meses anteriores y la suma da -, se anula 
          'el crédito proporcional a los dias laborados del cálculo
          If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then
            ' Days for the refund proration count the period and month-to-date days, less absences
            ' and incapacity days.
            Dim cDIAS As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim nDiasProy As Double = 0
            nDiasProy += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
            ' DINCAP is taken as an absolute value, so it is subtracted whether stored positive or
            ' negative.
            nDiasProy -= .Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total)
            nDiasProy += mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual
            nDiasProy -= mANUALES("DAUS").AcumuladoMensual + IIf(mANUALES("DINCAP").AcumuladoMensual < 0, mANUALES("DINCAP").AcumuladoMensual * -1, mANUALES("DINCAP").AcumuladoMensual)

            ' When the worker accepts refunds and the tax is negative, 800 receives the refund.
            ' 51A becomes the credit prorated by days, negated; for example, CRED 300 / 30 × 25
            ' gives -250.
            If mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
              .Item("800").Total = .Item("IMP1").Total * -1
              .Item("51").Total = 0
              .Item("51A").Total = .Item("CRED").Total / cDIAS * nDiasProy * -1
              If .Item("PERC").Total <= 0 Then
                .Item("IMP1").Total = 0
                .Item("CRED").Total = 0
                .Item("800").Total = 0
              End If
            ElseIf Not mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
              .Item("IMP1").Total = 0
              .Item("CRED").Total = 0
              .Item("51").Total = 0
              .Item("51A").Total = 0
            End If
          End If

          ' Captured overrides come last. 51A is checked second, so if both are captured, 51A wins
          ' and 51 becomes 0.
          If .Item("51").Capturado Then
            .Item("51").Total = .Item("51").Cap1
            .Item("51A").Total = 0
          End If
          If .Item("51A").Capturado Then
            .Item("51").Total = 0
            .Item("51A").Total = .Item("51A").Cap1
          End If
        End With
      End With
    Catch ex As Exception
      ' The message names the worker by Clave; values written before the failure stay in the
      ' collection.
      MessageBox.Show("d_51_ISR_" & " (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
    End Try
  End Function

End Class
