' Computes the withholding concepts of one worker's payroll run: the regular tax IMP1 with its
' credit CRED and the net 51 (payable) or 51A (in favour), the tax 51B on annual items by a
' marginal rate, a rate-based 51C, and a set of adjustment concepts from 51B to 51I. Every method
' works by reading and writing Total, Saldo, Exento and Gravado on the concepts collection it
' receives, so results reach the caller through that shared collection; none of the functions has
' a Return, so each returns Nothing. The tax methods take their brackets from
' CLS_TABLAS_IMPUESTOS, and where a concept carries Cap values they replace the calculated Total.
' Order matters across methods: 51 and 51A are derived from IMP1 and CRED, and
' d_51x_REGLAMENTO_86_ clears IMP1, CRED, 51 and 51A in some special periods, which only lasts if
' nothing rewrites them afterwards. Errors are caught per method and shown in a message box, and
' any concept written before the failure keeps its value.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CONSULTAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_SFO
  Implements I_FORMULARIO

  ''' <summary>
  ''' Computes IMP1 and CRED for a weekly or fortnightly period by projecting the month's taxable
  ''' income, taxing that monthly figure with tables 113 and 115, and prorating the result to this
  ''' period's days. It then splits IMP1 minus CRED into 51 or 51A. At month end (IsMesFin) it
  ''' charges the monthly amount minus what earlier periods of the month already withheld, read from
  ''' AcumuladoMensual in mANUALES. Categories other than SEMANAL and QUINCENAL leave a calculated
  ''' IMP1 unchanged.
  ''' </summary>
  Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

    Dim mTRABAJADORActual As CLS_TRABAJADORc
    Dim sPERCEPCIONES As Double
    Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
    Dim mMesSubsidio As CLS_COLLECTION_CONCEPTOS
    Dim dISPT, dPagoAnual As Double
    Dim DiasProyecta As Integer
    Dim DiasTrabajados As Double, DiasPagados As Integer, DiasPagado_Sub As Double
    Dim DiasTotalPeriodos As Integer
    Dim AUX As Double
    Dim mTablaI113 As CLS_TABLAS_IMPUESTOS, mTablaI114 As CLS_TABLAS_IMPUESTOS, mTablaI115 As CLS_TABLAS_IMPUESTOS
    Dim mPERIODOs As CLS_PERIODO
    Dim limiteInferior As Double, cuotaFija As Double, excedente As Double
    Dim DiasMes As Double

    Try

      mTRABAJADORActual = mTRABAJADOR
      mCONCEPTOS_ = mCONCEPTOS
      mPERIODOs = mPERIODO
      mMesSubsidio = mANUALES

      ' DiasMes counts the periods left in the month including this one, e.g. SecuenciasMes 4 and
      ' SecuenciaActual 2 give 3; it is forced to at least 1 so the divisors below stay positive.
      DiasMes = mPERIODOs.SecuenciasMes - mPERIODOs.SecuenciaActual + 1

      If DiasMes <= 0.0 Then DiasMes = 1
      ' Any category other than SEMANAL projects 15 days per period.
      DiasProyecta = IIf(mPERIODOs.Categoria = "SEMANAL", 7, 15)
      ' DiasPagado_Sub is the days still to be paid after this period: with 3 weekly periods left
      ' it is 3*7 - 7 = 14; at month end it is 0, so no future salary is projected.
      DiasPagado_Sub = IIf(mPERIODOs.IsMesFin, 0, DiasMes * DiasProyecta)
      If DiasPagado_Sub > 0.0 Then DiasPagado_Sub -= DiasProyecta

      ' DiasTrabajados is the days from this period to month end (21 in the example above) and is
      ' the divisor for prorating; at month end it is 0, but only the non-month-end branches
      ' divide by it, where DiasMes of at least 1 keeps it positive.
      DiasTrabajados = IIf(mPERIODOs.IsMesFin, 0, DiasMes * DiasProyecta)
      ' Days of all the month's periods, e.g. 4 weekly periods give 28; used to scale 51A at month
      ' end.
      DiasTotalPeriodos = mPERIODOs.SecuenciasMes * DiasProyecta

      ' AUX is the days counted for this period alone (DVIG, SEPD and DVAC totals); DiasPagados
      ' adds the same concepts accumulated earlier in the month and is rounded to an integer by
      ' CInt.
      AUX = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("SEPD").Total + mCONCEPTOS_("DVAC").Total
      DiasPagados = CInt(AUX + mANUALES("DVIG").AcumuladoMensual +
                          mANUALES("SEPD").AcumuladoMensual +
                          mANUALES("DVAC").AcumuladoMensual)

      ' A captured PGR1 replaces the total and is taxed as the monthly income by itself, with no
      ' accumulated or projected amounts added.
      If mCONCEPTOS_("PGR1").Capturado Then
        mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap1
        sPERCEPCIONES = mCONCEPTOS_("PGR1").Total
      Else
        ' Monthly projection: this period's income, plus income already paid this month, plus the
        ' daily wage times the days still to come; e.g. a wage of 200 with 14 days left adds 2800.
        sPERCEPCIONES = mCONCEPTOS_("PGR1").Total + mANUALES("PGR1").AcumuladoMensual + mTRABAJADORActual.SueldoDiario * DiasPagado_Sub
      End If


      ' With no taxable income in this period, the Else branch below sets IMP1 and CRED to zero.
      If mCONCEPTOS_("PGR1").Total > 0.0 Then

        mTablaI113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(sPERCEPCIONES) ' ISPT
        mTablaI114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(sPERCEPCIONES) ' SUBSIDIO
        mTablaI115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(sPERCEPCIONES) ' CREDITO

        If mCONCEPTOS_("IMP1").Capturado Then
          mCONCEPTOS_("IMP1").Total = mCONCEPTOS_("IMP1").Cap1
        Else
          limiteInferior = mTablaI113.LimiteInferior
          cuotaFija = mTablaI113.CuotaFija
          excedente = mTablaI113.Excedente / 100

          ' Bracket formula on the monthly figure: income 10000 with lower limit 8000, rate 20
          ' (stored as a percentage, hence the /100 above) and fixed fee 1000 gives 2000*0.2 +
          ' 1000 = 1400.
          dISPT = (sPERCEPCIONES - limiteInferior) * excedente + cuotaFija

          If mPERIODOs.Categoria = "SEMANAL" Then
            If mPERIODOs.IsMesFin Then
              ' With no paid days in the month or in this period, nothing is withheld.
              If (DiasPagados + AUX) = 0.0 Then
                mCONCEPTOS_("IMP1").Total = 0.0
              Else
                ' At month end the whole remaining monthly tax is charged: the monthly tax minus
                ' what earlier weeks withheld.
                mCONCEPTOS_("IMP1").Total = dISPT - mANUALES("IMP1").AcumuladoMensual
              End If

            Else
              'Se toman los dias pagados sin contar el concepto (Incapacidades, Vacaciones, ...),
              'ya que el subsidio solo se toma en cuenta los dias pagados de prima dominical
              If (DiasPagados + AUX) = 0.0 Then
                mCONCEPTOS_("IMP1").Total = 0.0
              Else
                ' Before month end the unpaid monthly tax is spread evenly over the remaining days
                ' and charged for this period's days: (1400 - 300) / 21 * 7 is about 366.67.
                mCONCEPTOS_("IMP1").Total = ((dISPT - mANUALES("IMP1").AcumuladoMensual) / DiasTrabajados) * AUX
              End If

            End If
          End If
          If mPERIODOs.Categoria = "QUINCENAL" Then
            If mPERIODOs.IsMesFin Then
              If (DiasPagados + AUX) = 0.0 Then
                mCONCEPTOS_("IMP1").Total = 0.0
              Else
                mCONCEPTOS_("IMP1").Total = dISPT - mANUALES("IMP1").AcumuladoMensual
              End If
            Else
              If (DiasPagados + AUX) = 0.0 Then
                mCONCEPTOS_("IMP1").Total = 0.0
              Else
                ' Unlike the weekly branch, the fortnightly prorating does not subtract the IMP1
                ' already withheld this month.
                mCONCEPTOS_("IMP1").Total = ((dISPT / DiasTrabajados) * AUX)
              End If
            End If
          End If
        End If

        'CREDITO
        If mCONCEPTOS_("CRED").Capturado Then
          mCONCEPTOS_("CRED").Total = mCONCEPTOS_("CRED").Cap1
        Else
          ' Table 115 yields a fixed credit for the monthly income; it is prorated with the same
          ' rules as IMP1 above.
          cuotaFija = mTablaI115.CuotaFija
          If cuotaFija > 0 Then
            If mPERIODOs.Categoria = "SEMANAL" Then
              If mPERIODOs.IsMesFin Then
                If (DiasPagados + AUX) = 0.0 Then
                  mCONCEPTOS_("CRED").Total = 0.0
                Else
                  ' At month end the credit granted is the monthly credit minus what earlier weeks
                  ' already granted.
                  mCONCEPTOS_("CRED").Total = cuotaFija - mANUALES("CRED").AcumuladoMensual
                End If

              Else
                'Se toman los dias pagados sin contar el concepto (Incapacidades, Vacaciones, ...),
                'ya que el subsidio solo se toma en cuenta los dias pagados de prima dominical
                If (DiasPagados + AUX) = 0.0 Then
                  mCONCEPTOS_("CRED").Total = 0.0
                Else
                  mCONCEPTOS_("CRED").Total = ((cuotaFija - mANUALES("CRED").AcumuladoMensual) / DiasTrabajados) * AUX
                End If

              End If
            End If
            If mPERIODOs.Categoria = "QUINCENAL" Then
              If mPERIODOs.IsMesFin Then
                If (DiasPagados + AUX) = 0.0 Then
                  mCONCEPTOS_("CRED").Total = 0.0
                Else
                  mCONCEPTOS_("CRED").Total = cuotaFija - mANUALES("CRED").AcumuladoMensual
                End If
              Else
                If (DiasPagados + AUX) = 0.0 Then
                  mCONCEPTOS_("CRED").Total = 0.0
                Else
                  ' As with IMP1, the fortnightly non-month-end credit ignores the credit
                  ' accumulated this month.
                  mCONCEPTOS_("CRED").Total = (cuotaFija / DiasTrabajados) * AUX
                End If
              End If
            End If
          Else
            ' With no credit at this income level, any credit granted earlier in the month is
            ' reversed as a negative CRED.
            mCONCEPTOS_("CRED").Total = 0.0
            If mANUALES("CRED").AcumuladoMensual > 0 Then
              mCONCEPTOS_("CRED").Total = (mANUALES("CRED").AcumuladoMensual) * -1
            End If
          End If
        End If
      Else
        mCONCEPTOS_("IMP1").Total = 0.0
        mCONCEPTOS_("CRED").Total = 0.0
      End If

      ' A positive net goes to 51 and a negative one to 51A; a net of exactly zero leaves both
      ' concepts as they were.
      dPagoAnual = mCONCEPTOS_("IMP1").Total - mCONCEPTOS_("CRED").Total

      'Ajuste Anual
      If dPagoAnual > 0.0 Then
        mCONCEPTOS_("51").Total = dPagoAnual
        mCONCEPTOS_("51A").Total = 0.0
      ElseIf dPagoAnual < 0.0 Then
        mCONCEPTOS_("51").Total = 0.0
        mCONCEPTOS_("51A").Total = dPagoAnual
      End If

      ' Before month end a net in favour is not paid out: 51 and 51A are cleared and CRED is set
      ' equal to IMP1 so the two cancel.
      If Not mPERIODOs.IsMesFin And mCONCEPTOS_("51A").Total <> 0.0 Then
        mCONCEPTOS_("51").Total = 0.0
        mCONCEPTOS_("51A").Total = 0.0
        mCONCEPTOS_("CRED").Total = mCONCEPTOS_("IMP1").Total
      End If

      If mPERIODOs.IsMesFin And mCONCEPTOS_("51A").Total < 0.0 Then
        ' At month end a negative 51A is scaled by the month's paid days over DiasTotalPeriodos;
        ' e.g. -280 with 14 of 28 days becomes -140.
        mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Total / DiasTotalPeriodos * (mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + AUX)
      End If

      ' Captures win over calculations: the first non-zero of Cap1, Cap2 and Cap3 is used and the
      ' other concept is cleared; since 51A is checked last, capturing both leaves 51A and zeroes
      ' 51.
      If mCONCEPTOS_("51").Capturado Then
        If mCONCEPTOS_("51").Cap1 <> 0.0 Then
          mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap1
        ElseIf mCONCEPTOS_("51").Cap2 <> 0.0 Then
          mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap2
        ElseIf mCONCEPTOS_("51").Cap3 <> 0.0 Then
          mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap3
        End If
        mCONCEPTOS_("51A").Total = 0.0
      End If

      If mCONCEPTOS_("51A").Capturado Then
        If mCONCEPTOS_("51A").Cap1 <> 0.0 Then
          mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap1
        ElseIf mCONCEPTOS_("51A").Cap2 <> 0.0 Then
          mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap2
        ElseIf mCONCEPTOS_("51A").Cap3 <> 0.0 Then
          mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap3
        End If
        mCONCEPTOS_("51").Total = 0.0
      End If

    Catch ex As Exception
      ' The message names the worker's key; concepts written before the failure keep their values.
      MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTRABAJADORActual.Clave.Trim & "): " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Computes IMP1, the subsidy SUBS and SUBN, CRED, and the net 51 or 51A for one period by
  ''' scaling the period's income to a 30.4166-day basis, applying tables 113, 114 and 115, and
  ''' scaling each monthly amount back by the period's days. Unlike d_51_ISPT_ProyectaSUBSMen it
  ''' uses no accumulated amounts, and the net subtracts SUBS as well as CRED.
  ''' </summary>
  Public Overridable Function d_51_ISPT_SA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    Dim mTRABAJADORActual As CLS_TRABAJADORc
    Dim sPERCEPCIONES As Double
    Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
    Dim dISPT, dPagoAnual As Double
    Dim DiasNomina As Double, DiasRestantes As Double, DiasProyecta As Double
    Dim ANUALES As DataTable
    Dim mTablaI113 As CLS_TABLAS_IMPUESTOS, mTablaI114 As CLS_TABLAS_IMPUESTOS, mTablaI115 As CLS_TABLAS_IMPUESTOS
    Dim mPERIODOs As CLS_PERIODO
    Dim limiteInferior As Double, cuotaFija As Double, excedente As Double, excedenteSub As Double
    Dim AUX As Double, AUX2 As Double, cuotaSub As Double, baseSub As Double
    Dim AUX3 As Double, cuotaCred As Double
    Try

      mTRABAJADORActual = mTRABAJADOR
      mCONCEPTOS_ = mCONCEPTOS
      mPERIODOs = mPERIODO

      DiasProyecta = gPARAMS02.DiasProyecta
      ' All scaling below uses 30.4166 days as the monthly basis.
      DiasProyecta = 30.4166

      ' DNOM plus DPEND are the period's days; e.g. PGR1 of 3000 over 15 days is 200 a day,
      ' projected to 200 * 30.4166 = 6083.32.
      DiasNomina = mCONCEPTOS_("DNOM").Total + mCONCEPTOS_("DPEND").Total
      sPERCEPCIONES = (mCONCEPTOS_("PGR1").Total / DiasNomina) * DiasProyecta

      ' The first non-zero Cap of PGR1 replaces its total whether or not PGR1 is flagged as
      ' captured, and the projection is recomputed from it.
      If mCONCEPTOS_("PGR1").Cap1 <> 0.0 Then
        mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap1
        sPERCEPCIONES = (mCONCEPTOS_("PGR1").Total / DiasNomina) * DiasProyecta
      ElseIf mCONCEPTOS_("PGR1").Cap2 <> 0.0 Then
        mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap2
        sPERCEPCIONES = (mCONCEPTOS_("PGR1").Total / DiasNomina) * DiasProyecta
      ElseIf mCONCEPTOS_("PGR1").Cap3 <> 0.0 Then
        mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap3
        sPERCEPCIONES = (mCONCEPTOS_("PGR1").Total / DiasNomina) * DiasProyecta
      End If
      ' With zero days the divisions above give Infinity or NaN, since Double division does not
      ' throw, so the income is forced to 0 and every prorated amount below also becomes 0.
      If DiasNomina = 0.0 Then sPERCEPCIONES = 0.0

      mTablaI113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(sPERCEPCIONES) ' ISPT
      mTablaI114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(sPERCEPCIONES) ' SUBSIDIO
      mTablaI115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(sPERCEPCIONES) ' CREDITO

      'ISPT
      limiteInferior = mTablaI113.LimiteInferior
      cuotaFija = mTablaI113.CuotaFija
      excedente = mTablaI113.Excedente / 100
      dISPT = (sPERCEPCIONES - limiteInferior) * excedente + cuotaFija

      ' Monthly tax back to the period: e.g. 600 / 30.4166 * 15 is about 295.89. Only this
      ' override is gated on Capturado.
      mCONCEPTOS_("IMP1").Total = (dISPT / DiasProyecta) * DiasNomina
      If mCONCEPTOS_("IMP1").Capturado Then
        If mCONCEPTOS_("IMP1").Cap1 <> 0.0 Then
          mCONCEPTOS_("IMP1").Total = mCONCEPTOS_("IMP1").Cap1
        ElseIf mCONCEPTOS_("IMP1").Cap2 <> 0.0 Then
          mCONCEPTOS_("IMP1").Total = mCONCEPTOS_("IMP1").Cap2
        ElseIf mCONCEPTOS_("IMP1").Cap3 <> 0.0 Then
          mCONCEPTOS_("IMP1").Total = mCONCEPTOS_("IMP1").Cap3
        End If
      End If

      'SUBSIDIO
      baseSub = mTablaI114.LimiteInferior
      cuotaSub = mTablaI114.CuotaFija
      excedenteSub = mTablaI114.Excedente / 100
      ' The subsidy rate multiplies the ISPT rate (excedente) by the table 114 rate;
      ' FactorSubcidio sets the share that becomes SUBS and SUBN receives the rest, so SUBS plus
      ' SUBN is the whole prorated subsidy.
      AUX2 = ((sPERCEPCIONES - baseSub) * excedente * excedenteSub + cuotaSub) * gPARAMS02.FactorSubcidio
      mCONCEPTOS_("SUBS").Total = (AUX2 / DiasProyecta) * DiasNomina
      mCONCEPTOS_("SUBN").Total = ((sPERCEPCIONES - baseSub) * excedente * excedenteSub + cuotaSub - AUX2) / DiasProyecta * DiasNomina


      'CREDITO
      AUX3 = mTablaI115.CuotaFija
      mCONCEPTOS_("CRED").Total = (AUX3 / DiasProyecta) * DiasNomina
      ' The CRED override reads the Cap values without checking Capturado, as does the 51A
      ' override below.
      If mCONCEPTOS_("CRED").Cap1 <> 0.0 Then
        mCONCEPTOS_("CRED").Total = mCONCEPTOS_("CRED").Cap1
      ElseIf mCONCEPTOS_("CRED").Cap2 <> 0.0 Then
        mCONCEPTOS_("CRED").Total = mCONCEPTOS_("CRED").Cap2
      ElseIf mCONCEPTOS_("CRED").Cap3 <> 0.0 Then
        mCONCEPTOS_("CRED").Total = mCONCEPTOS_("CRED").Cap3
      End If

      ' Only SUBS and CRED offset the tax; SUBN is not part of the net.
      dPagoAnual = mCONCEPTOS_("IMP1").Total - (mCONCEPTOS_("SUBS").Total + mCONCEPTOS_("CRED").Total)

      'Ajuste Anual
      If dPagoAnual > 0.0 Then
        ' A net of zero falls to the Else branch, so both 51 and 51A end at 0.
        mCONCEPTOS_("51").Total = dPagoAnual
        mCONCEPTOS_("51A").Total = 0.0
      Else
        mCONCEPTOS_("51").Total = 0.0
        mCONCEPTOS_("51A").Total = dPagoAnual
      End If

      'Ajuste Anual
      If mCONCEPTOS_("51").Capturado Then
        ' Unlike the projection method, capturing 51 here does not clear 51A.
        If mCONCEPTOS_("51").Cap1 <> 0.0 Then
          mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap1
        ElseIf mCONCEPTOS_("51").Cap2 <> 0.0 Then
          mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap2
        ElseIf mCONCEPTOS_("51").Cap3 <> 0.0 Then
          mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap3
        End If
      End If

      If mCONCEPTOS_("51A").Cap1 <> 0.0 Then
        mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap1
      ElseIf mCONCEPTOS_("51A").Cap2 <> 0.0 Then
        mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap2
      ElseIf mCONCEPTOS_("51A").Cap3 <> 0.0 Then
        mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap3
      End If

    Catch ex As Exception
      MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADORActual.Clave.Trim & "): " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Computes 51B, the tax on annual amounts (concepts 30, 21 and 29) whose Reglamento is 86, by a
  ''' marginal rate: the monthly wage (daily wage times 30) is taxed with and without one month's
  ''' share of the yearly amount (amount / 365 * 30), and the tax difference over that share is the
  ''' rate applied to the full amount. E.g. a daily wage of 300 gives 9000; a taxable 3650 adds 300;
  ''' if the tax rises by 60 the rate is 0.2 and the tax is 730.
  ''' </summary>
  Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    Dim dias As Integer, bruto As Double
    Dim taza As Double
    Dim ImporteGravable As Double
    Dim IMP_AGUINALDO As Double, IMP_VACACIONES As Double, IMP_PTU As Double
    Dim Imp_1 As New CLS_IMPUESTOS
    Dim Imp_2 As New CLS_IMPUESTOS
    Dim Imp_3 As New CLS_IMPUESTOS
    Dim aguin As Double, vacan As Double, ptuan As Double, bruton As Double
    Dim aguin_ As Double, vacan_ As Double, ptuan_ As Double

    Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

    Try
      mCONCEPTOS_ = mCONCEPTOS

      IMP_VACACIONES = 0.0 : IMP_AGUINALDO = 0.0 : IMP_PTU = 0.0

      dias = 30 '-> Factor de ponderacion

      'Impuesto sin considerar Aguimaldo
      bruto = mTRABAJADOR.SueldoDiario * dias
      ' Imp_1 holds the tax on the wage alone and is the baseline that every difference below is
      ' taken from.
      Imp_1.CalculoReglamento113_(bruto)

      If mCONCEPTOS_("30").Reglamento = 86 Then
        'El trabajador cobra aguinaldo
        'Aguinaldo Art. 142, reglamento ISR...(Solo se puede...)
        If mCONCEPTOS_("51B").Capturado Then
          ' A captured 51B gives this part of the tax directly from its Cap1.
          IMP_AGUINALDO = mCONCEPTOS_("51B").Cap1
        ElseIf mCONCEPTOS_("51D").Capturado Then 'LIQUIDACIÓN
          ' A captured 51D only counts when its Cap3 is 1; any other value leaves this tax at 0
          ' and skips the calculation.
          If mCONCEPTOS_("51D").Cap3 = 1.0 Then
            IMP_AGUINALDO = mCONCEPTOS_("51D").Cap1
          End If
        Else
          ' Only the taxable part is used: the total of 30 minus its exempt concept EX30.
          aguin = mCONCEPTOS_("30").Total - mCONCEPTOS_("EX30").Total
          aguin_ = aguin / 365 * dias
          bruton = bruto + aguin_

          Imp_2.CalculoReglamento113_(bruton)
          ImporteGravable = Imp_2.ISPT - Imp_1.ISPT

          ' A zero monthly share would leave the rate undefined, so the tax is set to 0 instead.
          If aguin_ <> 0.0 Then
            taza = ImporteGravable / aguin_
            IMP_AGUINALDO = aguin * taza
          Else
            IMP_AGUINALDO = 0.0
          End If
        End If
      Else
        IMP_AGUINALDO = 0.0
      End If

      'Impuesto Vacaciones
      If mCONCEPTOS_("21").Reglamento = 86 Then
        'El trabajador cobra Vacaciones
        vacan = mCONCEPTOS_("21").Total - mCONCEPTOS_("EX21").Total
        ' Same marginal-rate method for concept 21, with EX21 as the exempt part; the baseline
        ' stays Imp_1.
        vacan_ = vacan / 365 * dias
        Dim bruton1 = bruto + vacan_
        Imp_3.CalculoReglamento113_(bruton1)
        ImporteGravable = Imp_3.ISPT - Imp_1.ISPT
        If vacan_ <> 0.0 Then
          taza = ImporteGravable / vacan_
          IMP_VACACIONES = vacan * taza
        Else
          IMP_VACACIONES = 0.0
        End If
      Else
        IMP_VACACIONES = 0.0
      End If

      'Impuesto PTU
      If mCONCEPTOS_("29").Reglamento = 86 Then
        'El trabajador cobra PTU
        ptuan = mCONCEPTOS_("29").Total
        ' Concept 29 uses its whole total with no exempt concept subtracted; Imp_3 is recalculated
        ' from this new base, and the earlier result has already been copied into IMP_VACACIONES.
        ptuan_ = ptuan / 365 * dias
        Dim bruton1 = bruto + ptuan_
        Imp_3.CalculoReglamento113_(bruton1)
        ImporteGravable = Imp_3.ISPT - Imp_1.ISPT
        If ptuan_ <> 0.0 Then
          taza = ImporteGravable / ptuan_
          IMP_PTU = ptuan * taza
        Else
          IMP_PTU = 0.0
        End If
      Else
        IMP_PTU = 0.0
      End If

      'Sumando
      If mCONCEPTOS_("51B").Capturado Then
        ' A captured 51B keeps its Cap1; otherwise the three taxes are summed and a negative sum
        ' is clamped to 0.
        mCONCEPTOS_("51B").Total = mCONCEPTOS_("51B").Cap1
      Else
        mCONCEPTOS_("51B").Total = IMP_AGUINALDO + IMP_VACACIONES + IMP_PTU
        If mCONCEPTOS_("51B").Total < 0.0 Then mCONCEPTOS_("51B").Total = 0.0
      End If

      ' In a period that is IsEspecial but not IsEspecial2, IMP1, CRED, 51 and 51A are all
      ' cleared, so no regular withholding remains in that period.
      If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
        mCONCEPTOS_("51A").Total = 0.0
        mCONCEPTOS_("51").Total = 0.0
        mCONCEPTOS_("IMP1").Total = 0.0
        mCONCEPTOS_("CRED").Total = 0.0
      End If

    Catch ex As Exception
      MessageBox.Show("CLS_CRYSTAL_SFO.d__REGLAMENTO_86_ : " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Sets 51C either from the first non-zero capture or automatically as PGR3 times an effective
  ''' rate: the tax on the daily wage times the days of the period's starting month, divided by that
  ''' same amount. E.g. a wage of 200 in a 31-day month gives 6200; a tax of 500 is a rate of about
  ''' 0.0806, so a PGR3 of 20000 yields about 1612.90.
  ''' </summary>
  Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION)

    Dim concepto As CLS_CONCEPTO
    Dim antigüedad As Double
    Dim dias As Integer, bruto As Double
    Dim imp_bruto As Double, poriva As Double

    Dim Imp_1 As New CLS_IMPUESTOS

    Try
      concepto = mCONCEPTOS("51C")
      antigüedad = 0.0
      If concepto.Capturado Then
        'Manual( override )
        If concepto.Cap1 <> 0.0 Then
          concepto.Total = concepto.Cap1
        ElseIf concepto.Cap2 <> 0.0 Then
          concepto.Total = concepto.Cap2
        ElseIf concepto.Cap3 <> 0.0 Then
          concepto.Total = concepto.Cap3
        Else
          ' A capture whose three values are all zero assigns Nothing and skips the automatic
          ' calculation.
          concepto.Total = Nothing
        End If
      Else
        'Automatico
        dias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
        bruto = mTRABAJADOR.SueldoDiario * dias

        Imp_1.CalculoReglamento113_(bruto)

        antigüedad = Imp_1.ISPT / bruto

        imp_bruto = mCONCEPTOS("PGR3").Total 'tiene el sueldo bruto
        poriva = imp_bruto * antigüedad
        concepto.Total = poriva
      End If

    Catch ex As Exception
      MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Only a captured 51D is changed: a Cap3 of 0 takes Cap1 as the total, and any other Cap3 sets
  ''' the token 0.01 described below; an uncaptured 51D keeps its total.
  ''' </summary>
  Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Dim concepto As CLS_CONCEPTO
    Try

      concepto = mCONCEPTOS("51D")
      If concepto.Capturado Then
        If concepto.Cap3 = 0.0 Then
          concepto.Total = concepto.Cap1  'Manual(Empleado)
        Else
          'Este valor se sumara a la formula Suma51 para que se pueda estampar el sello
          ' el cual esta apuntando a la label en el diseñador de la BLOBReports
          concepto.Total = 0.01
        End If
      End If

    Catch ex As Exception
      MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' The first non-zero of Cap1, Cap2 and Cap3 replaces the 51B total without checking Capturado;
  ''' if all three are zero the total is left as it was.
  ''' </summary>
  Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
    Try

      mCONCEPTOS_ = mCONCEPTOS

      If mCONCEPTOS_("51B").Cap1 <> 0.0 Then
        mCONCEPTOS_("51B").Total = mCONCEPTOS_("51B").Cap1
      ElseIf mCONCEPTOS_("51B").Cap2 <> 0.0 Then
        mCONCEPTOS_("51B").Total = mCONCEPTOS_("51B").Cap2
      ElseIf mCONCEPTOS_("51B").Cap3 <> 0.0 Then
        mCONCEPTOS_("51B").Total = mCONCEPTOS_("51B").Cap3
      End If

    Catch ex As Exception
      MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Sets 51C from a captured Cap1 or, when not captured, from the worker's 51C balances, where
  ''' each matching balance adds its discount to the total, capped at what remains.
  ''' </summary>
  Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
    Dim s As CLS_SALDOS
    Dim concepto As CLS_CONCEPTO
    Dim saldoFinal As Double

    Try
      If mCONCEPTOS("51C").Capturado Then
        If mCONCEPTOS("51C").Cap1 <> 0.0 Then
          mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
        Else
          mCONCEPTOS("51C").Total = Nothing
        End If
      Else
        If Not mSALDOS Is Nothing Then
          ' For each 51C record: Saldo 500 with Descuento 200 adds 200 and leaves 300; Saldo 150
          ' with Descuento 200 adds only 150 and leaves 0. Amounts add onto whatever 51C already
          ' held, and with several records the Saldo written last wins.
          For Each s In mSALDOS
            If s.ClaveConcepto = "51C" Then
              saldoFinal = s.Saldo - s.Descuento
              concepto = mCONCEPTOS("51C")
              concepto.Total += IIf(saldoFinal > 0.0, s.Descuento, s.Saldo) 'SALDO
              mCONCEPTOS("51C").Saldo = IIf(saldoFinal > 0.0, saldoFinal, 0)
            End If
          Next
        End If
      End If

    Catch ex As Exception
      MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Same override pattern as d_51B_AJUSTE_ISPT_, applied to 51E.
  ''' </summary>
  Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
    Try

      mCONCEPTOS_ = mCONCEPTOS

      If mCONCEPTOS_("51E").Cap1 <> 0.0 Then
        mCONCEPTOS_("51E").Total = mCONCEPTOS_("51E").Cap1
      ElseIf mCONCEPTOS_("51E").Cap2 <> 0.0 Then
        mCONCEPTOS_("51E").Total = mCONCEPTOS_("51E").Cap2
      ElseIf mCONCEPTOS_("51E").Cap3 <> 0.0 Then
        mCONCEPTOS_("51E").Total = mCONCEPTOS_("51E").Cap3
      End If

    Catch ex As Exception
      MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' If 51B is captured its Cap1 becomes the total; in every case its Exento and Gravado split is
  ''' reset to 0.
  ''' </summary>
  Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
    Try

      mCONCEPTOS_ = mCONCEPTOS

      If mCONCEPTOS_("51B").Capturado Then
        mCONCEPTOS_("51B").Total = mCONCEPTOS_("51B").Cap1
      End If
      mCONCEPTOS_("51B").Exento = 0.0
      mCONCEPTOS_("51B").Gravado = 0.0

    Catch ex As Exception
      MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Same as the 51B method above, for 51C; only Cap1 is read, with no fallback to Cap2 or Cap3.
  ''' </summary>
  Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
    Try

      mCONCEPTOS_ = mCONCEPTOS

      If mCONCEPTOS_("51C").Capturado Then
        mCONCEPTOS_("51C").Total = mCONCEPTOS_("51C").Cap1
      End If
      mCONCEPTOS_("51C").Exento = 0.0
      mCONCEPTOS_("51C").Gravado = 0.0

    Catch ex As Exception
      MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Same pattern for 51D: a captured Cap1 becomes the total, and Exento and Gravado are zeroed
  ''' either way.
  ''' </summary>
  Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
    Try

      mCONCEPTOS_ = mCONCEPTOS

      If mCONCEPTOS_("51D").Capturado Then
        mCONCEPTOS_("51D").Total = mCONCEPTOS_("51D").Cap1
      End If
      mCONCEPTOS_("51D").Exento = 0.0
      mCONCEPTOS_("51D").Gravado = 0.0

    Catch ex As Exception
      MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Same pattern for 51E: a captured Cap1 becomes the total, and Exento and Gravado are zeroed
  ''' either way.
  ''' </summary>
  Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
    Try

      mCONCEPTOS_ = mCONCEPTOS

      If mCONCEPTOS_("51E").Capturado Then
        mCONCEPTOS_("51E").Total = mCONCEPTOS_("51E").Cap1
      End If
      mCONCEPTOS_("51E").Exento = 0.0
      mCONCEPTOS_("51E").Gravado = 0.0

    Catch ex As Exception
      MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' 51G is a flat 10% of the 01A total, e.g. 5000 gives 500; no capture override is applied.
  ''' </summary>
  Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


    Dim PERCEPCIONES, CALCULADO, AUX As Double
    Dim Tablas113 As DataTable
    Dim mTablaI113 As CLS_TABLAS_IMPUESTOS, TablaII1 As CLS_TABLAS_IMPUESTOS
    Dim ResultadoProyeccion As Double, TablaII15 As CLS_TABLAS_IMPUESTOS
    Dim mPERIODOs As CLS_PERIODO
    Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
    Dim mTRABAJADORActual As CLS_TRABAJADORc
    Dim ANUALES As CLS_COLLECTION_CONCEPTOS

    Try

      mTRABAJADORActual = mTRABAJADOR
      mCONCEPTOS_ = mCONCEPTOS
      mPERIODOs = mPERIODO
      ANUALES = mANUALES

      AUX = mCONCEPTOS_("01A").Total

      PERCEPCIONES = AUX * 0.1

      mCONCEPTOS_("51G").Total = PERCEPCIONES

    Catch ex As Exception
      MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Same pattern for 51H: a captured Cap1 becomes the total, and Exento and Gravado are zeroed
  ''' either way.
  ''' </summary>
  Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
    Try

      mCONCEPTOS_ = mCONCEPTOS

      If mCONCEPTOS_("51H").Capturado Then
        mCONCEPTOS_("51H").Total = mCONCEPTOS_("51H").Cap1
      End If
      mCONCEPTOS_("51H").Exento = 0.0
      mCONCEPTOS_("51H").Gravado = 0.0

    Catch ex As Exception
      MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Same pattern for 51I: a captured Cap1 becomes the total, and Exento and Gravado are zeroed
  ''' either way.
  ''' </summary>
  Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
    Try

      mCONCEPTOS_ = mCONCEPTOS

      If mCONCEPTOS_("51I").Capturado Then
        mCONCEPTOS_("51I").Total = mCONCEPTOS_("51I").Cap1
      End If
      mCONCEPTOS_("51I").Exento = 0.0
      mCONCEPTOS_("51I").Gravado = 0.0

    Catch ex As Exception
      MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
    End Try
  End Function

End Class
