' Computes payroll concept amounts for one worker and period by reading and writing entries of a
' shared concept collection keyed by codes such as "45", "PGR1" and "IMP1". The perception
' routines set Total, Exento and Gravado on their concept, and several of them add their taxable
' part into "PGR1". The deduction routines then read "PGR1" (or "PGR1R" for the R variant) to
' derive tax, so they must run after those perceptions. Captured values (Capturado, Cap1 to Cap3)
' override computed amounts in most routines. Every routine catches its own exceptions and shows
' them in a message box instead of propagating them.
Imports System.Windows.Forms

Partial Public Class CLS_VALVOVIA : Implements I_FORMULARIO
#Region "CALCULAR_CONCEPTOS"

#Region "PERCEPCIONES"
 
  ''' <summary>
  ''' Computes the food voucher amount, caps and rounds it, then splits it into exempt and taxable
  ''' parts and feeds those into the shared "EX49", "EXEN" and "PGR1" totals. It reads the day
  ''' concepts, so it must run after they are filled.
  ''' </summary>
  Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      Dim mPER As CLS_PERIODO = mPERIODO
      Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
      Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

      ' Paid days are current days plus vacation and extra days minus absences; for example 15 + 0
      ' + 0 - 2 gives 13. CInt rounds any fraction to the nearest whole number.
      Dim mDiasPagados As Integer = CInt(Conceptos("DVIG").Total + _
                         Conceptos("DVAC").Total + _
                         Conceptos("DIASC").Total - _
                         Conceptos("DAUS").Total)


      ' The reference rate is the daily UMA only when the worker's Aplica_Uma is exactly "SI"; any
      ' other value uses the minimum wage.
      Dim MR As Double = CDbl(IIf(mTRA.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
      ' The voucher cap is 15.2 times the reference rate, rounded to a whole amount; a rate of 100
      ' gives a cap of 1520.
      Dim MRE As Double = MR * 15.2
      MRE = Math.Round(MRE, 0)

      Dim mVale As Double

      ' A captured voucher wins over the computed one, and a captured Cap1 of zero forces the
      ' voucher to zero rather than falling back to the formula.
      If Conceptos("45").Capturado Then
        If Conceptos("45").Cap1 <> 0 Then
          mVale = Conceptos("45").Cap1
        Else
          mVale = 0
        End If
      Else
        Dim mPorcDespensa As Double
        ' The category factor "S" selects the ValesDespensaSp percentage; every other value,
        ' including blank, selects ValesDespensaCp.
        If mTRA.CategoriaFactor.Trim = "S" Then
          mPorcDespensa = gPARAMS02.ValesDespensaSp
        Else
          mPorcDespensa = gPARAMS02.ValesDespensaCp
        End If
        ' For example, a daily wage of 300 over 13 paid days at 0.10 gives 390.
        mVale = mTRA.SueldoDiario * mDiasPagados * mPorcDespensa
      End If

      ' The cap also applies to captured amounts.
      If mVale > MRE Then
        mVale = MRE
      End If
      'Redondeo
      If mVale - Decimal.Truncate(mVale) > 0.5 Then
        mVale = Decimal.Truncate(mVale) + 1
      Else
        mVale = Decimal.Truncate(mVale)
      End If

      Conceptos("45").Total = mVale

      ' The exempt limit reuses MRE as the reference rate times paid days; with a rate of 100 and
      ' 13 days it is 1300, so a 390 voucher is fully exempt.
      MRE = MR * mDiasPagados
      Dim mEXCmr As Double
      mEXCmr = IIf(Conceptos("45").Total <= MRE, Conceptos("45").Total, MRE)
      ' A negative result, such as from more absences than days, is clamped to zero.
      mEXCmr = IIf(mEXCmr <= 0, 0, mEXCmr)

      ' EX49 is accumulated, so any amount it already held stays in it.
      Conceptos("EX49").Total += mEXCmr
      ' The whole running EX49 total is added to EXEN, not only this call's exempt amount.
      Conceptos("EXEN").Total += Conceptos("EX49").Total
      ' The taxable part added to PGR1 is the voucher minus the EX49 running total.
      Conceptos("PGR1").Total += Conceptos("45").Total - Conceptos("EX49").Total

      Conceptos("45").Exento = mEXCmr
      Conceptos("45").Gravado = Conceptos("45").Total - Conceptos("45").Exento

    Catch ex As Exception
      MessageBox.Show("p_45_VALES_DESPENSA_  : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Runs the same voucher calculation as p_45_ValesDespensa on the R concept keys, but takes the
  ''' reference rate from GetSalarioMinimo_ and stores only the total in "45R" without touching
  ''' exempt or taxable totals.
  ''' </summary>
  Public Function p_45_R_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      Dim mPER As CLS_PERIODO = mPERIODO
      Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
      Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

      ' Paid days come from the R day concepts, with absences subtracted as in the non-R routine.
      Dim mDiasPagados As Integer = CInt(Conceptos("DVIGR").Total + _
                         Conceptos("DVACR").Total + _
                         Conceptos("DIASCR").Total - _
                         Conceptos("DAUSR").Total)


      Dim MR As Double = GetSalarioMinimo_(mTRA, mPER)
      Dim MRE As Double = MR * 15.2
      MRE = Math.Round(MRE, 0)

      Dim mVale As Double

      ' A captured Cap1 of zero again forces the voucher to zero.
      If Conceptos("45R").Capturado Then
        If Conceptos("45R").Cap1 <> 0 Then
          mVale = Conceptos("45R").Cap1
        Else
          mVale = 0
        End If
      Else
        Dim mPorcDespensa As Double
        If mTRA.CategoriaFactor.Trim = "S" Then
          mPorcDespensa = gPARAMS02.ValesDespensaSp
        Else
          mPorcDespensa = gPARAMS02.ValesDespensaCp
        End If
        mVale = mTRA.SueldoDiario * mDiasPagados * mPorcDespensa
      End If

      If mVale > MRE Then
        mVale = MRE
      End If
      'Redondeo
      If mVale - Decimal.Truncate(mVale) > 0.5 Then
        mVale = Decimal.Truncate(mVale) + 1
      Else
        mVale = Decimal.Truncate(mVale)
      End If

      Conceptos("45R").Total = mVale

      MRE = MR * mDiasPagados
      Dim mEXCmr As Double
      mEXCmr = IIf(Conceptos("45R").Total <= MRE, Conceptos("45R").Total, MRE)
      mEXCmr = IIf(mEXCmr <= 0, 0, mEXCmr)

    Catch ex As Exception
      MessageBox.Show("p_45_R_ValesDespensa  : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Sets the voucher complement from captured Cap1 only, treats it as fully taxable and adds it to
  ''' PGR1.
  ''' </summary>
  Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      ' Resetting first makes a non-captured complement contribute zero to PGR1 even if Total held
      ' an earlier value.
      Conceptos("45A").Total = 0
      If Conceptos("45A").Capturado Then
        Conceptos("45A").Total() = Conceptos("45A").Cap1
      End If
      Conceptos("PGR1").Total += Conceptos("45A").Total
      Conceptos("45A").Exento = 0
      Conceptos("45A").Gravado = Conceptos("45A").Total - Conceptos("45A").Exento
    Catch ex As Exception
      MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
    End Try
  End Function


  ''' <summary>
  ''' Same as p_45A_ComplementoVales on key "45AR", but adds nothing to any shared total.
  ''' </summary>
  Public Function p_45A_R_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Conceptos("45AR").Total = 0
      If Conceptos("45AR").Capturado Then
        Conceptos("45AR").Total() = Conceptos("45AR").Cap1
      End If
      Conceptos("45AR").Exento = 0
      Conceptos("45AR").Gravado = Conceptos("45AR").Total - Conceptos("45AR").Exento
    Catch ex As Exception
      MessageBox.Show("p_45A_R_ComplementoVales : " & ex.Message)
    End Try
  End Function


  ''' <summary>
  ''' Computes the incapacity subsidy only when the Subsidio_Incap parameter is nonzero, and does
  ''' not add it to PGR1. The first nonzero capture decides the formula: Cap1 days at 40 percent of
  ''' the daily wage, Cap2 days at the full daily wage, or Cap3 as a fixed amount.
  ''' </summary>
  Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
      If gPARAMS02.Subsidio_Incap Then
        If Conceptos("46").Cap1 <> 0 Then
          ' For example, a daily wage of 300 and Cap1 of 3 days gives 300 * 0.4 * 3 = 360.
          Conceptos("46").Total = mTRA.SueldoDiario * 0.4 * Conceptos("46").Cap1
        ElseIf Conceptos("46").Cap2 <> 0 Then
          Conceptos("46").Total = mTRA.SueldoDiario * Conceptos("46").Cap2
        ElseIf Conceptos("46").Cap3 <> 0 Then
          Conceptos("46").Total = Conceptos("46").Cap3
        End If
        ' A parameter value of exactly 1 makes the whole subsidy taxable; any other nonzero value
        ' makes it fully exempt.
        Conceptos("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, Conceptos("46").Total)
        Conceptos("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, Conceptos("46").Total, 0)
      End If
    Catch ex As Exception
      MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
    End Try
  End Function


  ''' <summary>
  ''' Same capture rules as p_46_SUBSIDIO_POR_INCAP_ on key "46R", but with no parameter check and
  ''' always fully taxable. If all three captures are zero, Total keeps whatever value it already
  ''' held.
  ''' </summary>
  Public Function p_46_R_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
      If Conceptos("46R").Cap1 <> 0 Then
        Conceptos("46R").Total = mTRA.SueldoDiario * 0.4 * Conceptos("46R").Cap1
      ElseIf Conceptos("46R").Cap2 <> 0 Then
        Conceptos("46R").Total = mTRA.SueldoDiario * Conceptos("46R").Cap2
      ElseIf Conceptos("46R").Cap3 <> 0 Then
        Conceptos("46R").Total = Conceptos("46R").Cap3
      End If
      Conceptos("46R").Exento = 0
      Conceptos("46R").Gravado = Conceptos("46R").Total - Conceptos("46R").Exento
    Catch ex As Exception
      MessageBox.Show("p_46_R_SUBSIDIO_POR_INCAP_ : " & ex.Message)
    End Try
  End Function


  ''' <summary>
  ''' Applies the net salary adjustment: a captured Cap1 replaces Total, otherwise the existing
  ''' Total is kept, and the whole amount is taxable and added to PGR1.
  ''' </summary>
  Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

      If Conceptos("50").Capturado Then
        Conceptos("50").Total = Conceptos("50").Cap1
      End If

      Conceptos("PGR1").Total += Conceptos("50").Total
      Conceptos("50").Exento = 0
      Conceptos("50").Gravado = Conceptos("50").Total - Conceptos("50").Exento
    Catch ex As Exception
      MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Same as p_50_AJUSTE_SUELDOS_NETOS_ on key "50R", without adding to any shared total.
  ''' </summary>
  Public Function p_50_R_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

      If Conceptos("50R").Capturado Then
        Conceptos("50R").Total = Conceptos("50R").Cap1
      End If

      Conceptos("50R").Exento = 0
      Conceptos("50R").Gravado = Conceptos("50R").Total - Conceptos("50R").Exento
    Catch ex As Exception
      MessageBox.Show("p_50_R_AJUSTE_SUELDOS_NETOS_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Takes the first nonzero of Cap1, Cap2 or Cap3 as the reimbursement, whether or not the concept
  ''' is flagged as captured. The amount is fully taxable and added to PGR1.
  ''' </summary>
  Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      If Conceptos("56B").Cap1 <> 0 Then
        Conceptos("56B").Total = Conceptos("56B").Cap1
      ElseIf Conceptos("56B").Cap2 <> 0 Then
        Conceptos("56B").Total = Conceptos("56B").Cap2
      ElseIf Conceptos("56B").Cap3 <> 0 Then
        Conceptos("56B").Total = Conceptos("56B").Cap3
      End If
      Conceptos("PGR1").Total += Conceptos("56B").Total
      Conceptos("56B").Exento = 0
      Conceptos("56B").Gravado = Conceptos("56B").Total - Conceptos("56B").Exento
    Catch ex As Exception
      MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Same as p_56B_RembolsoInfonavit on key "56BR", without adding to any shared total.
  ''' </summary>
  Public Function p_56B_R_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      If Conceptos("56BR").Cap1 <> 0 Then
        Conceptos("56BR").Total = Conceptos("56BR").Cap1
      ElseIf Conceptos("56BR").Cap2 <> 0 Then
        Conceptos("56BR").Total = Conceptos("56BR").Cap2
      ElseIf Conceptos("56BR").Cap3 <> 0 Then
        Conceptos("56BR").Total = Conceptos("56BR").Cap3
      End If
      Conceptos("56BR").Exento = 0
      Conceptos("56BR").Gravado = Conceptos("56BR").Total - Conceptos("56BR").Exento
    Catch ex As Exception
      MessageBox.Show("p_56B_R_RembolsoInfonavit : " & ex.Message)
    End Try
  End Function

#End Region

#Region "DEDUCCIONES"

  ''' <summary>
  ''' Estimates the tax attributable to concepts 31 and 31A under rule 86 and stores it in "51B".
  ''' Each amount is spread into a monthly equivalent and added to a monthly base. The tax
  ''' difference per unit of that monthly part is then applied to the whole amount.
  ''' </summary>
  Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    ' CALCULO DEL ISPT CONTRA EL PTU CON DIAS SDVINERYDIASaUSTES
    Dim Imp113 As New CLS_IMPUESTOS    ' --- 113
    Dim Imp113PTU As New CLS_IMPUESTOS  ' --- 113
    Dim Imp113Ad As New CLS_IMPUESTOS  ' --- 113
    Try

      Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim mDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
      ' The monthly base is the daily wage times 30; a wage of 300 gives 9000.
      Dim mSDOBASEMES As Double = mTRABAJADOR.SueldoDiario * 30

      Dim mDIASPTU As Double
      Dim mDifISPT As Double
      Dim mQUOT As Double
      Dim mISPTPSG As Double = 0
      Dim mIMPUESTOS_CUOTAS_PTU As Double
      Dim mSDOPTU As Double

      ' The tax on the base alone is the reference point for both differences below.
      Imp113.CalculoReglamento113_(mSDOBASEMES)

      If Conceptos("31").Reglamento = 86 Then
        ' Only the non-exempt part of concept 31 is used; for example, a total of 8000 minus 700
        ' exempt gives 7300.
        mDIASPTU = Conceptos("31").Total - Conceptos("EX31").Total
        ' The monthly share is the amount divided by 365 days times 30.4; 7300 gives 608.
        mSDOPTU = mDIASPTU / 365 * 30.4
        mIMPUESTOS_CUOTAS_PTU = mSDOBASEMES + mSDOPTU
        Imp113PTU.CalculoReglamento113_(mIMPUESTOS_CUOTAS_PTU)
        ' If the base plus share is taxed 60 more than the base alone, the rate is 60 / 608, about
        ' 0.0987. Applied to 7300, that adds about 720.
        mDifISPT = Imp113PTU.ISPT - Imp113.ISPT

        ' A zero share would divide by zero, so it contributes nothing.
        If mSDOPTU <> 0 Then
          mQUOT = mDifISPT / mSDOPTU
          mISPTPSG += mDIASPTU * mQUOT
        Else
          mISPTPSG += 0
        End If
      Else
        mISPTPSG += 0
      End If

      ' Concept 31A uses its full total with no exempt part subtracted. Its tax is added to the
      ' same accumulator as concept 31.
      If Conceptos("31A").Reglamento = 86 Then
        mDIASPTU = Conceptos("31A").Total
        mSDOPTU = mDIASPTU / 365 * 30.4
        mIMPUESTOS_CUOTAS_PTU = mSDOBASEMES + mSDOPTU
        Imp113PTU.CalculoReglamento113_(mIMPUESTOS_CUOTAS_PTU)
        mDifISPT = Imp113PTU.ISPT - Imp113.ISPT

        If mSDOPTU <> 0 Then
          mQUOT = mDifISPT / mSDOPTU
          mISPTPSG += mDIASPTU * mQUOT
        Else
          mISPTPSG += 0
        End If
      Else
        mISPTPSG += 0
      End If

      'Fin de D_86

      Conceptos("51B").Total = mISPTPSG

    Catch ex As Exception
      MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Computes tax from the period's named ISPT table on PGR1, nets it against the table subsidy,
  ''' and writes the result to "51" when positive or to "51A" when negative. Captured values on
  ''' either concept then override this.
  ''' </summary>
  Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    ' Declared outside Try so the error message can include the worker key.
    Dim mTRA As CLS_TRABAJADORc
    Try
      mTRA = mTRABAJADOR
      Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim mPER As CLS_PERIODO = mPERIODO
      Dim int1 As Double = Conceptos("PGR1").Total
      Dim mIMP1 As Double = 0
      Dim mCRED As Double = 0
      ' Zero or negative taxable income skips the tables and leaves both tax and subsidy at zero.
      If int1 > 0 Then
        mIMP1 = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim(), int1)
        mCRED = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim(), int1)
      End If
      Conceptos("IMP1").Total = mIMP1
      Conceptos("CRED").Total = mCRED
      ' When tax exactly equals the subsidy, neither branch runs and 51 and 51A keep their
      ' previous totals.
      Dim int2 As Double = Conceptos("IMP1").Total - Conceptos("CRED").Total

      If int2 > 0 Then
        Conceptos("51").Total = int2
        Conceptos("51A").Total = 0
      ElseIf int2 < 0 Then
        Conceptos("51").Total = 0
        ' A negative net is scaled by current days minus absences over 15; for example -150 with
        ' 15 days and 3 absences gives -150 / 15 * 12 = -120.
        Conceptos("51A").Total = int2 / 15 * (Conceptos("DVIG").Total - Conceptos("DAUS").Total)
      End If

      ' Capturing 51 clears 51A. If no capture is nonzero, 51 keeps its computed value.
      If Conceptos("51").Capturado Then
        Conceptos("51A").Total = 0
        If Conceptos("51").Cap1 <> 0 Then
          Conceptos("51").Total = Conceptos("51").Cap1
        ElseIf Conceptos("51").Cap2 <> 0 Then
          Conceptos("51").Total = Conceptos("51").Cap2
        ElseIf Conceptos("51").Cap3 <> 0 Then
          Conceptos("51").Total = Conceptos("51").Cap3
        End If
      End If

      ' This check runs last, so when both concepts are captured, 51 ends at zero and 51A holds
      ' its capture.
      If Conceptos("51A").Capturado Then
        Conceptos("51").Total = 0
        If Conceptos("51A").Cap1 <> 0 Then
          Conceptos("51A").Total = Conceptos("51A").Cap1
        ElseIf Conceptos("51A").Cap2 <> 0 Then
          Conceptos("51A").Total = Conceptos("51A").Cap2
        ElseIf Conceptos("51A").Cap3 <> 0 Then
          Conceptos("51A").Total = Conceptos("51A").Cap3
        End If
      End If

    Catch ex As Exception
      MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRA.Clave.Trim & "): " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Same as d_51_ISPT_SegunTabla but on PGR1R and the R keys, and a negative net is stored in 51AR
  ''' without day scaling.
  ''' </summary>
  Public Overridable Function d_51_R_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim mTRA As CLS_TRABAJADORc
    Try
      mTRA = mTRABAJADOR
      Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim mPER As CLS_PERIODO = mPERIODO
      Dim int1 As Double = Conceptos("PGR1R").Total
      Dim mIMP1 As Double = 0
      Dim mCRED As Double = 0
      If int1 > 0 Then
        mIMP1 = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim(), int1)
        mCRED = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim(), int1)
      End If
      Conceptos("IMP1R").Total = mIMP1
      Conceptos("CREDR").Total = mCRED
      Dim int2 As Double = Conceptos("IMP1R").Total - Conceptos("CREDR").Total

      If int2 > 0 Then
        Conceptos("51R").Total = int2
        Conceptos("51AR").Total = 0
      ElseIf int2 < 0 Then
        Conceptos("51R").Total = 0
        Conceptos("51AR").Total = int2
      End If

      If Conceptos("51R").Capturado Then
        Conceptos("51AR").Total = 0
        If Conceptos("51R").Cap1 <> 0 Then
          Conceptos("51R").Total = Conceptos("51R").Cap1
        ElseIf Conceptos("51R").Cap2 <> 0 Then
          Conceptos("51R").Total = Conceptos("51R").Cap2
        ElseIf Conceptos("51R").Cap3 <> 0 Then
          Conceptos("51R").Total = Conceptos("51R").Cap3
        End If
      End If

      If Conceptos("51AR").Capturado Then
        Conceptos("51R").Total = 0
        If Conceptos("51AR").Cap1 <> 0 Then
          Conceptos("51AR").Total = Conceptos("51AR").Cap1
        ElseIf Conceptos("51AR").Cap2 <> 0 Then
          Conceptos("51AR").Total = Conceptos("51AR").Cap2
        ElseIf Conceptos("51AR").Cap3 <> 0 Then
          Conceptos("51AR").Total = Conceptos("51AR").Cap3
        End If
      End If

    Catch ex As Exception
      MessageBox.Show("d_51_R_ISPT_SegunTabla (" & mTRA.Clave.Trim & "): " & ex.Message)
    End Try
  End Function


  ''' <summary>
  ''' Computes tax by projecting the period's taxable income over DiasProyecta days, applying table
  ''' 113 and the table 115 credit, and scaling back to the period. At month end it instead uses the
  ''' actual month total and subtracts the amounts already accumulated that month.
  ''' </summary>
  Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
    Dim mTRA As CLS_TRABAJADORc
    Try

      mTRA = mTRABAJADOR
      Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim mPER As CLS_PERIODO = mPERIODO
      Dim Anuales As CLS_COLLECTION_CONCEPTOS = mANUALES

      Dim mDIAS_PROYECTA As Double = gPARAMS02.DiasProyecta 'Ejemplo 360 dias

      'Sueldos para Proyectar
      Dim mTPROY As Double
      ' Period days add current, pending, vacation, extra and SEPD days, with no subtraction for
      ' absences.
      Dim mNumDiasBim As Double = Conceptos("DVIG").Total + _
        Conceptos("DPEND").Total + _
        Conceptos("DVAC").Total + _
        Conceptos("DIASC").Total + _
        Conceptos("SEPD").Total

      ' The month's earlier days come from the monthly accumulators, and their sum with the period
      ' days scales a negative 51A at month end.
      Dim mNumDiasBimAc As Double = Anuales("DVIG").AcumuladoMensual + _
      Anuales("DPEND").AcumuladoMensual + _
      Anuales("DVAC").AcumuladoMensual
      Dim mNumDiasMesFin As Double = mNumDiasBim + mNumDiasBimAc

      If Conceptos("PGR1").Total > 0 Then
        If mPER.IsMesFin Then
          ' At month end the base is the month's accumulated PGR1 plus this period's PGR1, without
          ' projection, and it is zero when the period has no days.
          mTPROY = IIf(mNumDiasBim > 0, Anuales("PGR1").AcumuladoMensual + Conceptos("PGR1").Total, 0)
        Else
          ' Otherwise the previous and current PGR1 are annualised; for example (0 + 4500) / 15 *
          ' 360 gives 108000.
          mTPROY = IIf(mNumDiasBim > 0, (mTRA.PGR1_anterior + Conceptos("PGR1").Total) / CDbl(mNumDiasBim) * mDIAS_PROYECTA, 0)
        End If


        ' Any nonzero PGR1 capture replaces both PGR1 and the projected base, whether or not the
        ' concept is flagged as captured.
        If Not Conceptos("PGR1").Cap1 = 0 Then
          Conceptos("PGR1").Total = Conceptos("PGR1").Cap1
          mTPROY = Conceptos("PGR1").Total
        ElseIf Not Conceptos("PGR1").Cap2 = 0 Then
          Conceptos("PGR1").Total = Conceptos("PGR1").Cap2
          mTPROY = Conceptos("PGR1").Total
        ElseIf Not Conceptos("PGR1").Cap3 = 0 Then
          Conceptos("PGR1").Total = Conceptos("PGR1").Cap3
          mTPROY = Conceptos("PGR1").Total
        End If

        Dim Imp113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mTPROY)
        Dim Imp114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mTPROY)
        Dim Imp115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mTPROY)
        Dim mLInf As Double = Imp113.LimiteInferior
        Dim mCF As Double = Imp113.CuotaFija
        Dim mTEXED As Double = Imp113.Excedente / 100
        ' Tax is the excess over the bracket's lower limit times its percentage, plus the fixed
        ' fee; for example (108000 - 100000) * 0.10 + 5000 gives 5800.
        Dim mIMP1 As Double = (mTPROY - mLInf) * mTEXED + mCF

        ' At month end, tax already accumulated this month is subtracted; otherwise the projected
        ' tax is prorated, so 5800 / 360 * 15 gives about 241.67.
        If mPER.IsMesFin Then
          mIMP1 = mIMP1 - Anuales("IMP1").AcumuladoMensual
        Else
          mIMP1 = mIMP1 / mDIAS_PROYECTA * mNumDiasBim
        End If

        Conceptos("IMP1").Total = mIMP1

        If Conceptos("IMP1").Capturado Then
          If Not Conceptos("IMP1").Cap1 = 0 Then
            Conceptos("IMP1").Total = Conceptos("IMP1").Cap1
          ElseIf Not Conceptos("IMP1").Cap2 = 0 Then
            Conceptos("IMP1").Total = Conceptos("IMP1").Cap2
          ElseIf Not Conceptos("IMP1").Cap3 = 0 Then
            Conceptos("IMP1").Total = Conceptos("IMP1").Cap3
          End If
        End If
        Conceptos("SUBS").Total = 0

        ' The credit is table 115's fixed fee, reduced or prorated in the same way as the tax.
        Dim mCRED As Double = Imp115.CuotaFija
        If mPER.IsMesFin Then
          mCRED = mCRED - Anuales("CRED").AcumuladoMensual
        Else
          mCRED = mCRED / mDIAS_PROYECTA * mNumDiasBim
        End If

        Conceptos("CRED").Total = mCRED

        ' CRED captures apply without checking Capturado, unlike IMP1.
        If Not Conceptos("CRED").Cap1 = 0 Then
          Conceptos("CRED").Total = Conceptos("CRED").Cap1
        ElseIf Not Conceptos("CRED").Cap2 = 0 Then
          Conceptos("CRED").Total = Conceptos("CRED").Cap2
        ElseIf Not Conceptos("CRED").Cap3 = 0 Then
          Conceptos("CRED").Total = Conceptos("CRED").Cap3
        End If
      Else
        Conceptos("IMP1").Total = 0
        Conceptos("SUBS").Total = 0
        Conceptos("CRED").Total = 0
      End If

      ' When tax minus credit is exactly zero, 51 and 51A keep their previous totals.
      Dim mCRED51 As Double = Conceptos("IMP1").Total - (Conceptos("SUBS").Total + Conceptos("CRED").Total)

      If mCRED51 > 0 Then
        Conceptos("51").Total = mCRED51
        Conceptos("51A").Total = 0
      ElseIf mCRED51 < 0 Then
        Conceptos("51").Total = 0
        Conceptos("51A").Total = mCRED51
      End If


      ' At month end a negative credit is rescaled by the month's days over the projection days;
      ' -360 with 30 days and 360 projection days gives -30.
      If mPER.IsMesFin And Conceptos("51A").Total < 0 Then
        Conceptos("51A").Total = Conceptos("51A").Total / mDIAS_PROYECTA * mNumDiasMesFin
      End If

      ' Capture precedence matches d_51_ISPT_SegunTabla: a captured 51A is applied last and zeroes
      ' 51.
      If Conceptos("51").Capturado Then
        Conceptos("51A").Total = 0
        If Not Conceptos("51").Cap1 = 0 Then
          Conceptos("51").Total = Conceptos("51").Cap1
        ElseIf Not Conceptos("51").Cap2 = 0 Then
          Conceptos("51").Total = Conceptos("51").Cap2
        ElseIf Not Conceptos("51").Cap3 = 0 Then
          Conceptos("51").Total = Conceptos("51").Cap3
        End If
      End If

      If Conceptos("51A").Capturado Then
        Conceptos("51").Total = 0
        If Not Conceptos("51A").Cap1 = 0 Then
          Conceptos("51A").Total = Conceptos("51A").Cap1
        ElseIf Not Conceptos("51A").Cap2 = 0 Then
          Conceptos("51A").Total = Conceptos("51A").Cap2
        ElseIf Not Conceptos("51A").Cap3 = 0 Then
          Conceptos("51A").Total = Conceptos("51A").Cap3
        End If
      End If
    Catch ex As Exception
      MessageBox.Show("d_51_ISR_ (" & mTRA.Clave.Trim & "): " & ex.Message)
    End Try
  End Function

#End Region


#End Region

End Class
