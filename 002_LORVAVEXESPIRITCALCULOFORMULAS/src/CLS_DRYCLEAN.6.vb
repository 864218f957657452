' Computes payroll concepts for one worker by changing entries of a shared concept collection in
' place. Each perception method settles one concept's Total, often from captured values, and adds
' it to the PGR1 total. It also marks the whole amount as taxable. The tax methods later read PGR1
' as their base, so they must run after every perception that should count toward it. They turn
' that base into IMP1 and CRED totals and put the difference into concept 51 when positive or 51A
' when negative, and captured values can override the result. Each method catches its own
' exceptions, shows them in a message box and carries on, so totals can be left partly updated.
#Region "Imports"

Imports LORVAVEX.ESPIRIT.CALCULO.RECIBOS
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.TABLAS_MINETRA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

#End Region

Partial Public Class CLS_DRYCLEAN : Implements I_FORMULARIO


  ''' <summary>
  ''' Settles concept 46B for the period and adds it to the PGR1 running total. Because the add uses
  ''' +=, calling this twice on the same collection counts the amount in PGR1 twice, and PGR1 must
  ''' hold its intended starting value before the first perception runs.
  ''' </summary>
  Public Function p_46B_INCAPACIDAD_AL_60(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

    ' oCONCEPTOS refers to the same collection the caller passed in, so every assignment below
    ' changes the caller's concepts directly.
    Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Try


      oCONCEPTOS = mCONCEPTOS

      ' Only a captured concept takes Cap1 as its Total. Otherwise Total keeps whatever value it
      ' already held, and that value is still added to PGR1 on the next line.
      If oCONCEPTOS.Item("46B").Capturado Then oCONCEPTOS.Item("46B").Total = oCONCEPTOS.Item("46B").Cap1

      ' PGR1 is increased before Exento and Gravado are set, so an exception in the next two lines
      ' leaves the amount already counted in PGR1.
      oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("46B").Total
      ' With Exento forced to 0 the whole Total is taxable: a Total of 1,500 gives Gravado 1,500.
      oCONCEPTOS.Item("46B").Exento = 0
      oCONCEPTOS.Item("46B").Gravado = oCONCEPTOS.Item("46B").Total - oCONCEPTOS.Item("46B").Exento

    Catch ex As Exception
      ' The error is shown and swallowed. The function then returns Nothing, just as it does on
      ' success, so callers cannot tell the two outcomes apart.
      MessageBox.Show("p_46B_INCAPACIDAD_AL_60 : " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Same capture-then-accumulate steps as 46B, applied to concept 46C. Cap1 is used only when
  ''' Capturado is set.
  ''' </summary>
  Public Function p_46C_INC_R_TRABAJO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

    Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Try


      oCONCEPTOS = mCONCEPTOS

      If oCONCEPTOS.Item("46C").Capturado Then oCONCEPTOS.Item("46C").Total = oCONCEPTOS.Item("46C").Cap1

      oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("46C").Total
      oCONCEPTOS.Item("46C").Exento = 0
      oCONCEPTOS.Item("46C").Gravado = oCONCEPTOS.Item("46C").Total - oCONCEPTOS.Item("46C").Exento

    Catch ex As Exception
      MessageBox.Show("p_46C_INC_R_TRABAJO : " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Concept 46D follows the 46B steps. Its Total is added to PGR1 whether or not it was captured.
  ''' </summary>
  Public Function p_46D_INC_MATERNIDAD(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

    Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Try


      oCONCEPTOS = mCONCEPTOS

      If oCONCEPTOS.Item("46D").Capturado Then oCONCEPTOS.Item("46D").Total = oCONCEPTOS.Item("46D").Cap1

      oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("46D").Total
      oCONCEPTOS.Item("46D").Exento = 0
      oCONCEPTOS.Item("46D").Gravado = oCONCEPTOS.Item("46D").Total - oCONCEPTOS.Item("46D").Exento

    Catch ex As Exception
      MessageBox.Show("p_46D_INC_MATERNIDAD : " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Concept 46E is settled the same way, and its Gravado always equals its Total.
  ''' </summary>
  Public Function p_46E_INC_IMSS_60_N(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

    Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Try


      oCONCEPTOS = mCONCEPTOS

      If oCONCEPTOS.Item("46E").Capturado Then oCONCEPTOS.Item("46E").Total = oCONCEPTOS.Item("46E").Cap1

      oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("46E").Total
      oCONCEPTOS.Item("46E").Exento = 0
      oCONCEPTOS.Item("46E").Gravado = oCONCEPTOS.Item("46E").Total - oCONCEPTOS.Item("46E").Exento

    Catch ex As Exception
      MessageBox.Show("p_46E_INC_IMSS_60_N : " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Concept 47 uses Cap1 when captured, then counts as fully taxable inside PGR1.
  ''' </summary>
  Public Function p_47_REMBOLSO_GAS_MEDI(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

    Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Try


      oCONCEPTOS = mCONCEPTOS

      If oCONCEPTOS.Item("47").Capturado Then oCONCEPTOS.Item("47").Total = oCONCEPTOS.Item("47").Cap1

      oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("47").Total
      oCONCEPTOS.Item("47").Exento = 0
      oCONCEPTOS.Item("47").Gravado = oCONCEPTOS.Item("47").Total - oCONCEPTOS.Item("47").Exento

    Catch ex As Exception
      MessageBox.Show("p_47_REMBOLSO_GAS_MEDI : " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Concept 48 uses the same Capturado-gated Cap1 rule and adds to PGR1.
  ''' </summary>
  Public Function p_48_INDEM_X_RIESGO_ENFE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

    Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Try


      oCONCEPTOS = mCONCEPTOS

      If oCONCEPTOS.Item("48").Capturado Then oCONCEPTOS.Item("48").Total = oCONCEPTOS.Item("48").Cap1

      oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("48").Total
      oCONCEPTOS.Item("48").Exento = 0
      oCONCEPTOS.Item("48").Gravado = oCONCEPTOS.Item("48").Total - oCONCEPTOS.Item("48").Exento

    Catch ex As Exception
      MessageBox.Show("p_48_INDEM_X_RIESGO_ENFE : " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Concept 49Y uses the same Capturado-gated Cap1 rule and is added to PGR1 as fully taxable.
  ''' </summary>
  Public Function p_49Y_LIQ_CAJA_AHORRO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

    Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Try


      oCONCEPTOS = mCONCEPTOS

      If oCONCEPTOS.Item("49Y").Capturado Then oCONCEPTOS.Item("49Y").Total = oCONCEPTOS.Item("49Y").Cap1

      oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("49Y").Total
      oCONCEPTOS.Item("49Y").Exento = 0
      oCONCEPTOS.Item("49Y").Gravado = oCONCEPTOS.Item("49Y").Total - oCONCEPTOS.Item("49Y").Exento

    Catch ex As Exception
      MessageBox.Show("p_49Y_LIQ_CAJA_AHORRO : " & ex.Message)
    End Try

  End Function


  ''' <summary>
  ''' Concept 49Z is handled like 49Y, and its whole Total is added to PGR1.
  ''' </summary>
  Public Function p_49Z_LIQ_INTERESES_CAJA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

    Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Try


      oCONCEPTOS = mCONCEPTOS

      If oCONCEPTOS.Item("49Z").Capturado Then oCONCEPTOS.Item("49Z").Total = oCONCEPTOS.Item("49Z").Cap1

      oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("49Z").Total
      oCONCEPTOS.Item("49Z").Exento = 0
      oCONCEPTOS.Item("49Z").Gravado = oCONCEPTOS.Item("49Z").Total - oCONCEPTOS.Item("49Z").Exento

    Catch ex As Exception
      MessageBox.Show("p_49Z_LIQ_INTERESES_CAJA : " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Unlike the Capturado-gated methods, concept 50 takes the first nonzero of Cap1, Cap2 and Cap3,
  ''' in that order, without checking Capturado. For example, Cap1 0, Cap2 800 and Cap3 500 give a
  ''' Total of 800. When all three are zero the existing Total stays and is still added to PGR1.
  ''' </summary>
  Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim monto_salario_diario, DIAS_PERIODO, SUELDOS_ISPT As Double
    Try
      oCONCEPTOS = mCONCEPTOS

      If oCONCEPTOS.Item("50").Cap1 <> 0 Then
        oCONCEPTOS.Item("50").Total = oCONCEPTOS.Item("50").Cap1
      ElseIf oCONCEPTOS.Item("50").Cap2 <> 0 Then
        oCONCEPTOS.Item("50").Total = oCONCEPTOS.Item("50").Cap2
      ElseIf oCONCEPTOS.Item("50").Cap3 <> 0 Then
        oCONCEPTOS.Item("50").Total = oCONCEPTOS.Item("50").Cap3
      End If

      oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("50").Total
      oCONCEPTOS.Item("50").Exento = 0
      oCONCEPTOS.Item("50").Gravado = oCONCEPTOS.Item("50").Total - oCONCEPTOS.Item("50").Exento

    Catch ex As Exception
      MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Concept 50B uses the Capturado-gated Cap1 rule and adds to PGR1, so it enlarges the base that
  ''' the d_51 methods tax.
  ''' </summary>
  Public Function p_50B_AJUSTE_ISPT_INVERTIDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

    Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Try


      oCONCEPTOS = mCONCEPTOS

      If oCONCEPTOS.Item("50B").Capturado Then oCONCEPTOS.Item("50B").Total = oCONCEPTOS.Item("50B").Cap1

      oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("50B").Total
      oCONCEPTOS.Item("50B").Exento = 0
      oCONCEPTOS.Item("50B").Gravado = oCONCEPTOS.Item("50B").Total - oCONCEPTOS.Item("50B").Exento

    Catch ex As Exception
      MessageBox.Show("p_50B_AJUSTE_ISPT_INVERTIDO : " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Concept 56B follows the same first-nonzero-Cap rule as concept 50, then is added to PGR1 as
  ''' fully taxable.
  ''' </summary>
  Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

    Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Try

      oCONCEPTOS = mCONCEPTOS

      If oCONCEPTOS.Item("56B").Cap1 <> 0 Then
        oCONCEPTOS.Item("56B").Total = oCONCEPTOS.Item("56B").Cap1
      ElseIf oCONCEPTOS.Item("56B").Cap2 <> 0 Then
        oCONCEPTOS.Item("56B").Total = oCONCEPTOS.Item("56B").Cap2
      ElseIf oCONCEPTOS.Item("56B").Cap3 <> 0 Then
        oCONCEPTOS.Item("56B").Total = oCONCEPTOS.Item("56B").Cap3
      End If

      oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("56B").Total
      oCONCEPTOS.Item("56B").Exento = 0
      oCONCEPTOS.Item("56B").Gravado = oCONCEPTOS.Item("56B").Total - oCONCEPTOS.Item("56B").Exento

    Catch ex As Exception
      MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Computes an extra tax amount for concepts 31 and 31A when their Reglamento is 86 and stores it
  ''' in 51B. This overwrites any earlier 51B total, with 0 when neither concept qualifies. For each
  ''' qualifying amount, the method turns it into a monthly equivalent and recomputes the tax on
  ''' salary plus that equivalent. It then applies the extra tax per unit of equivalent to the full
  ''' amount.
  ''' </summary>
  Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim DIAS_PERIODO, SALARIO_MENSUAL, PTU, ISR, DIAS_MES, TOTAL_51, SALARIO_MENSUAL_CPTU, NUEVO_SP, NUEVO_ISR, DIFERENCIA_ISR, COCIENTE_COMPARACION, ISR_PROPORCIONAL As Double

    ' In VB.NET each variable in an As New list gets its own instance, so the salary-only and
    ' salary-plus-amount calculations keep separate ISPT results.
    Dim oIMPUESTO_MEN, oIMPUESTO_MEN_CON_PTU, oIMPUESTO_MEN_X_PTU As New CLS_IMPUESTOS
    Try
      oCONCEPTOS = mCONCEPTOS
      DIAS_MES = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

      ' The monthly salary uses a fixed 30 days, so a SueldoDiario of 200 gives 6,000. Its tax is
      ' computed once as the baseline for both comparisons.
      SALARIO_MENSUAL = mTRABAJADOR.SueldoDiario * 30
      TOTAL_51 = 0
      oIMPUESTO_MEN.CalculoReglamento113_(SALARIO_MENSUAL)

      If oCONCEPTOS("31").Reglamento = 86 Then
        ' Only the part of 31 above the EX31 total is used. For example, 31 of 5,000 with EX31 of
        ' 1,350 leaves 3,650.
        PTU = oCONCEPTOS("31").Total - oCONCEPTOS("EX31").Total
        ' 3,650 / 365 * 30.4 = 304, the monthly equivalent added to the 6,000 salary to give
        ' 6,304.
        SALARIO_MENSUAL_CPTU = (PTU / 365) * 30.4

        NUEVO_SP = SALARIO_MENSUAL + SALARIO_MENSUAL_CPTU

        oIMPUESTO_MEN_CON_PTU.CalculoReglamento113_(NUEVO_SP)
        DIFERENCIA_ISR = oIMPUESTO_MEN_CON_PTU.ISPT - oIMPUESTO_MEN.ISPT

        ' The equivalent is zero only when the amount is zero. Without this guard, the Double
        ' division would give NaN instead of throwing, and NaN would spread into TOTAL_51.
        If SALARIO_MENSUAL_CPTU <> 0 Then
          ' If the tax rises from 500 to 530, the difference is 30. The rate 30 / 304 ≈ 0.0987
          ' applied to 3,650 adds about 360.2 to TOTAL_51.
          COCIENTE_COMPARACION = DIFERENCIA_ISR / SALARIO_MENSUAL_CPTU
          TOTAL_51 += PTU * COCIENTE_COMPARACION
        Else
          TOTAL_51 += 0
        End If
      Else
        TOTAL_51 += 0
      End If

      If oCONCEPTOS("31A").Reglamento = 86 Then
        ' Concept 31A is used whole, with no exempt part subtracted, and its result adds to any
        ' amount already found for concept 31.
        PTU = oCONCEPTOS("31A").Total
        SALARIO_MENSUAL_CPTU = (PTU / 365) * 30.4

        NUEVO_SP = SALARIO_MENSUAL + SALARIO_MENSUAL_CPTU

        ' The instance from the 31 branch is reused here, while the baseline oIMPUESTO_MEN still
        ' holds the salary-only result.
        oIMPUESTO_MEN_CON_PTU.CalculoReglamento113_(NUEVO_SP)
        DIFERENCIA_ISR = oIMPUESTO_MEN_CON_PTU.ISPT - oIMPUESTO_MEN.ISPT

        If SALARIO_MENSUAL_CPTU <> 0 Then
          COCIENTE_COMPARACION = DIFERENCIA_ISR / SALARIO_MENSUAL_CPTU
          TOTAL_51 += PTU * COCIENTE_COMPARACION
        Else
          TOTAL_51 += 0
        End If
      Else
        TOTAL_51 += 0
      End If
      oCONCEPTOS("51B").Total = TOTAL_51



    Catch ex As Exception
      MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Computes the period tax directly from a named table. PGR1 is the base, the table named by
  ''' Tabla_Ispt (trimmed) gives tax and subsidy, and their difference goes to 51 or 51A. Because
  ''' the method is Overridable, a derived formula class can replace it.
  ''' </summary>
  Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim Impuesto_nuevo, sueldos_nuevo, ISPT_SubSidio, ISPT_Exedente As Double
    Dim pPERIODO As CLS_PERIODO
    Dim Base_Gravada As Double
    Dim ISPT_INVERSO As Double
    Dim pTRABAJADOR As CLS_TRABAJADORc

    Try

      pTRABAJADOR = mTRABAJADOR

      oCONCEPTOS = mCONCEPTOS

      pPERIODO = mPERIODO

      ' PGR1 must already hold every perception added by the p_ methods, so this method has to run
      ' after them.
      Base_Gravada = oCONCEPTOS("PGR1").Total

      Impuesto_nuevo = 0
      ISPT_SubSidio = 0
      ' A base of zero or less skips both table lookups, leaving IMP1 and CRED at 0.
      If Base_Gravada > 0 Then
        Impuesto_nuevo = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, Base_Gravada)
        ISPT_SubSidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, Base_Gravada)
      End If


      oCONCEPTOS("IMP1").Total = Impuesto_nuevo
      oCONCEPTOS("CRED").Total = ISPT_SubSidio

      ' For example, IMP1 400 and CRED 250 give 150 in 51 and clear 51A. IMP1 200 and CRED 250
      ' give 51 = 0 and 51A = -50, keeping the negative sign.
      ISPT_Exedente = oCONCEPTOS("IMP1").Total - oCONCEPTOS("CRED").Total

      ' An exact zero matches neither branch, so 51 and 51A keep whatever totals they had before
      ' this call.
      If ISPT_Exedente > 0 Then
        oCONCEPTOS("51").Total = ISPT_Exedente
        oCONCEPTOS("51A").Total = 0
      ElseIf ISPT_Exedente < 0 Then
        oCONCEPTOS("51").Total = 0
        oCONCEPTOS("51A").Total = ISPT_Exedente
      End If

      ' A captured 51 clears 51A and takes its first nonzero Cap. If all three Caps are zero, the
      ' computed 51 stays.
      If oCONCEPTOS("51").Capturado Then
        oCONCEPTOS("51A").Total = 0
        If oCONCEPTOS("51").Cap1 <> 0 Then
          oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap1
        ElseIf oCONCEPTOS("51").Cap2 <> 0 Then
          oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap2
        ElseIf oCONCEPTOS("51").Cap3 <> 0 Then
          oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap3
        End If
      End If

      ' This check runs after the one for 51, so when both are captured 51A wins and 51 ends at 0.
      If oCONCEPTOS("51A").Capturado Then
        oCONCEPTOS("51").Total = 0
        If oCONCEPTOS("51A").Cap1 <> 0 Then
          oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap1
        ElseIf oCONCEPTOS("51A").Cap2 <> 0 Then
          oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap2
        ElseIf oCONCEPTOS("51A").Cap3 <> 0 Then
          oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap3
        End If
      End If

    Catch ex As Exception
      ' The message includes the worker's Clave so the failing worker can be identified.
      MessageBox.Show("d_51_ISPT_SegunTabla (" & pTRABAJADOR.Clave.Trim & "): " & ex.Message)
    End Try


  End Function

  ''' <summary>
  ''' Computes the period tax by projecting the period's PGR1 to a monthly base and taxing it with
  ''' the monthly tables. Tax and credit are then brought back to the period according to where it
  ''' falls in the month. Their difference goes to 51 or 51A, following the same rules as
  ''' d_51_ISPT_SegunTabla.
  ''' </summary>
  Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

    Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

    Dim DVR, DC As Double
    Dim DiasPeriodo_pactado As Integer
    Dim DiasPeriodo As Integer
    Dim oPRom As CLS_PROMEDIOS
    Dim TOTAL_DIAS_VALIDOS, DIAS_PROYECTADOS As Double
    Dim DV, ND, DP, D15, DD15, IMPUESTO, DIAS_VALIDOS_MES, IMPUESTO_MES, IMPUESTO_PERIODO, RETROACTIVO, DIAS_PROYECTADOS_PTU, MONTO_IMPUESTO, MONTO_P, DIAS_RESTANTES_PERIODO As Double
    Dim DIAS_CARGADOS, DIAS_MES, SUBSIDIO_MES, SUBSIDIO_PERIODO, DIFERENCIA_51 As Double
    Dim tabla_113_REGLAMENTO_86, oTabla_114_REGLAMENTO_86, oTabla_115_REGLAMENTO_86 As CLS_TABLAS_IMPUESTOS
    Dim oPERIODO As CLS_PERIODO
    Dim SalarioDiario_Movimiento, oDIAS_X_SD, d_c_83, CREDITO_AL_SALARIO, PORCIENTO_EXEDENTE, LIMITE_INFERIOR, IMPUESTO_MARGINAL, EXEDENTE_DEL_LIMITE As Double
    Dim CREDITO_AL_SALARIO_CALCULADO, IMPUESTO_MARGINAL_CALCULADO, PORCIENTO_APLICABLE_S_EX As Double
    Dim oTRABAJADOR As CLS_TRABAJADORc
    Dim DIAS_INCAPACIDAD_HOMOLOG, ISN As Double
    Dim ISPT_INVERSO, D_360 As Double
    Dim _Cred_Cargado As Double
    Dim _Sub_Cargado As Double
    Dim DIF_CRED_SUBS_CARGADOS As Double

    Try

      oTRABAJADOR = mTRABAJADOR
      oCONCEPTOS = mCONCEPTOS
      oPERIODO = mPERIODO
      ' DiasProyecta from the global parameters is the month length used both to project the base
      ' up and to bring the tax back down.
      DIAS_PROYECTADOS = gPARAMS02.DiasProyecta

      DIAS_MES = oPERIODO.Dias

      ' Counts the days the month's periods cover: 7 per sequence for categories starting with S,
      ' 15 otherwise. For example, 4 sequences of an S category give 28, and 2 sequences of
      ' another category give 30.
      DIAS_RESTANTES_PERIODO = CInt(IIf(Mid(oPERIODO.Categoria, 1, 1) = "S", 7 * oPERIODO.SecuenciasMes, 15 * oPERIODO.SecuenciasMes))

      If Mid(oPERIODO.Categoria, 1, 1) = "S" Then
        DIAS_MES += 1
      End If

      ' DV counts this period's paid days from the listed day concepts, minus DAUS.
      DV = oCONCEPTOS("DVIG").Total + oCONCEPTOS("DPEND").Total + oCONCEPTOS("DVAC").Total + oCONCEPTOS("DIASC").Total + oCONCEPTOS("SEPD").Total + oCONCEPTOS("DFXV").Total + oCONCEPTOS("DIASX").Total
      DV -= oCONCEPTOS("DAUS").Total

      ' ND is the same count taken from amounts already accumulated in the month in mANUALES.
      ND = mANUALES("DVIG").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("DIASC").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DFXV").AcumuladoMensual + mANUALES("DIASX").AcumuladoMensual
      ND -= mANUALES("DAUS").AcumuladoMensual

      TOTAL_DIAS_VALIDOS = DV + ND
      ' The cap keeps a prorated month-end tax from exceeding the full monthly amount. For
      ' example, 20 + 15 days against 30 gives 30.
      If TOTAL_DIAS_VALIDOS > DIAS_RESTANTES_PERIODO Then TOTAL_DIAS_VALIDOS = DIAS_RESTANTES_PERIODO

      ' Without a positive PGR1 total no table is used, and IMP1, SUBS and CRED are all set to
      ' zero.
      If oCONCEPTOS("PGR1").Total > 0 Then

        ' IMPUESTO holds the monthly base here, not a tax. Month-end and over-limit periods use
        ' the accumulated plus current PGR1, and month-end with no DV gives 0. Any other period is
        ' projected: PGR1 of 3,000 over 15 DV with 30 projected days gives 6,000.
        If oPERIODO.IsMesFin Then
          IMPUESTO = CDbl(IIf(DV > 0, mANUALES("PGR1").AcumuladoMensual + oCONCEPTOS("PGR1").Total, 0))
        ElseIf (DV + ND) > DIAS_RESTANTES_PERIODO Then
          IMPUESTO = oCONCEPTOS("PGR1").Total + mANUALES("PGR1").AcumuladoMensual
        Else
          IMPUESTO = CDbl(IIf(DV > 0, (oCONCEPTOS("PGR1").Total / DV) * DIAS_PROYECTADOS, 0))
        End If

        ' A nonzero Cap on PGR1 directly replaces both the PGR1 total and the base, with no
        ' projection. The first nonzero of Cap1, Cap2 and Cap3 wins, whatever Capturado says.
        If oCONCEPTOS("PGR1").Cap1 <> 0 Then
          oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap1
          IMPUESTO = oCONCEPTOS("PGR1").Total
        ElseIf oCONCEPTOS("PGR1").Cap2 <> 0 Then
          oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap2
          IMPUESTO = oCONCEPTOS("PGR1").Total
        ElseIf oCONCEPTOS("PGR1").Cap3 <> 0 Then
          oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap3
          IMPUESTO = oCONCEPTOS("PGR1").Total
        End If

        ' Each table row is chosen by the monthly base value.
        tabla_113_REGLAMENTO_86 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(IMPUESTO)
        oTabla_114_REGLAMENTO_86 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(IMPUESTO)
        oTabla_115_REGLAMENTO_86 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(IMPUESTO)

        LIMITE_INFERIOR = tabla_113_REGLAMENTO_86.LimiteInferior
        CREDITO_AL_SALARIO_CALCULADO = tabla_113_REGLAMENTO_86.CuotaFija
        PORCIENTO_EXEDENTE = tabla_113_REGLAMENTO_86.Excedente / 100

        ' Marginal tax: a base of 6,000 with LimiteInferior 5,000, Excedente 10 and CuotaFija 300
        ' gives 1,000 * 0.10 + 300 = 400.
        IMPUESTO_MARGINAL_CALCULADO = ((IMPUESTO - LIMITE_INFERIOR) * PORCIENTO_EXEDENTE) + CREDITO_AL_SALARIO_CALCULADO
        IMPUESTO_MES = IMPUESTO_MARGINAL_CALCULADO
        ' Month end prorates the monthly tax by valid days and subtracts the IMP1 already charged
        ' this month, so 30 of 30 days with 200 charged leaves 200. Over-limit takes the full
        ' monthly tax minus what was charged. Otherwise the tax is 400 / 30 * 15 days = 200.
        If oPERIODO.IsMesFin Then
          IMPUESTO_MARGINAL_CALCULADO = ((IMPUESTO_MARGINAL_CALCULADO / DIAS_RESTANTES_PERIODO) * TOTAL_DIAS_VALIDOS) - mANUALES("IMP1").AcumuladoMensual
        ElseIf (DV + ND) > DIAS_RESTANTES_PERIODO Then
          IMPUESTO_MARGINAL_CALCULADO = IMPUESTO_MARGINAL_CALCULADO - mANUALES("IMP1").AcumuladoMensual
        Else
          IMPUESTO_MARGINAL_CALCULADO = (IMPUESTO_MARGINAL_CALCULADO / DIAS_PROYECTADOS) * DV
        End If

        oCONCEPTOS("IMP1").Total = IMPUESTO_MARGINAL_CALCULADO

        ' Unlike PGR1 and CRED, IMP1 overrides apply only when the concept is marked Capturado.
        If oCONCEPTOS("IMP1").Capturado Then
          If oCONCEPTOS("IMP1").Cap1 <> 0 Then
            oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap1
          ElseIf oCONCEPTOS("IMP1").Cap2 <> 0 Then
            oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap2
          ElseIf oCONCEPTOS("IMP1").Cap3 <> 0 Then
            oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap3
          End If
        End If


        oCONCEPTOS("SUBS").Total = 0
        ' The credit is the CuotaFija of the table 115 row, with no marginal part. It is then
        ' brought to the period using the same three cases as IMP1, subtracting the CRED already
        ' accumulated this month.
        CREDITO_AL_SALARIO_CALCULADO = oTabla_115_REGLAMENTO_86.CuotaFija
        _Cred_Cargado = CREDITO_AL_SALARIO_CALCULADO

        If oPERIODO.IsMesFin Then
          CREDITO_AL_SALARIO_CALCULADO = ((CREDITO_AL_SALARIO_CALCULADO / DIAS_RESTANTES_PERIODO) * TOTAL_DIAS_VALIDOS) - mANUALES("CRED").AcumuladoMensual
        ElseIf (DV + ND) > DIAS_RESTANTES_PERIODO Then
          CREDITO_AL_SALARIO_CALCULADO = CREDITO_AL_SALARIO_CALCULADO - mANUALES("CRED").AcumuladoMensual
        Else
          CREDITO_AL_SALARIO_CALCULADO = (CREDITO_AL_SALARIO_CALCULADO / DIAS_PROYECTADOS) * DV
        End If

        oCONCEPTOS("CRED").Total = CREDITO_AL_SALARIO_CALCULADO

        ' Any nonzero Cap replaces the computed credit, whether or not CRED is marked Capturado.
        If oCONCEPTOS("CRED").Cap1 <> 0 Then
          oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Cap1
        ElseIf oCONCEPTOS("CRED").Cap2 <> 0 Then
          oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Cap2
        ElseIf oCONCEPTOS("CRED").Cap3 <> 0 Then
          oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Cap3
        End If

      Else
        oCONCEPTOS("IMP1").Total = 0
        oCONCEPTOS("SUBS").Total = 0
        oCONCEPTOS("CRED").Total = 0
      End If

      ' A positive difference goes to 51 and a negative one to 51A with its sign, while zero
      ' leaves both unchanged. Captured 51 and 51A then override the result, and 51A takes
      ' precedence when both are captured.
      DIF_CRED_SUBS_CARGADOS = oCONCEPTOS("IMP1").Total - oCONCEPTOS("CRED").Total

      If DIF_CRED_SUBS_CARGADOS > 0 Then
        oCONCEPTOS("51").Total = DIF_CRED_SUBS_CARGADOS
        oCONCEPTOS("51A").Total = 0
      ElseIf DIF_CRED_SUBS_CARGADOS < 0 Then
        oCONCEPTOS("51").Total = 0
        oCONCEPTOS("51A").Total = DIF_CRED_SUBS_CARGADOS
      End If

      If oCONCEPTOS("51").Capturado Then
        oCONCEPTOS("51A").Total = 0
        If oCONCEPTOS("51").Cap1 <> 0 Then
          oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap1
        ElseIf oCONCEPTOS("51").Cap2 <> 0 Then
          oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap2
        ElseIf oCONCEPTOS("51").Cap3 <> 0 Then
          oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap3
        End If
      End If

      If oCONCEPTOS("51A").Capturado Then
        oCONCEPTOS("51").Total = 0
        If oCONCEPTOS("51A").Cap1 <> 0 Then
          oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap1
        ElseIf oCONCEPTOS("51A").Cap2 <> 0 Then
          oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap2
        ElseIf oCONCEPTOS("51A").Cap3 <> 0 Then
          oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap3
        End If
      End If

    Catch ex As Exception
      ' The message includes the worker's Clave so the failing worker can be identified.
      MessageBox.Show("d_51_ISR_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
    End Try

  End Function

End Class
