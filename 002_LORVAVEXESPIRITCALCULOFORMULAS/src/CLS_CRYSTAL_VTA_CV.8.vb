' These are withholding-tax payroll formulas for one worker and period. Every method reads and
' writes entries of a shared concept collection keyed by code strings such as "PGR1", "IMP1" and
' "51". Results go back through each entry's Total, Saldo, Exento and Gravado, because no method
' assigns a return value and each one returns Nothing. The main ISPT method projects the period's
' taxable pay to a monthly base, looks it up in three tax tables, and nets tax against subsidy and
' credit into 51 or 51A. A second method adds the tax on concepts 30, 21 and 29 into 51B using a
' marginal rate. The rest apply captured values, consume balances or fixed percentages, and they
' depend on call order: 51F reads 51J, and the special-period reset in the second method clears
' totals the first one writes.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FORMULAS
Partial Public Class CLS_CRYSTAL_VTA_CV
    Implements I_FORMULARIO


#Region "I. S. P ."

    '    [       51 ISPT SA   ]  0.2191	0.1030	0.4588	{03 DNOM}+{03 DPEND}	2	{70 PGR 1}/PARTES(DO}*DiasProyecta
    '    [[[     51 ISPT SA   ]
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim Trabajador As CLS_TRABAJADORc
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Periodo As CLS_PERIODO
        Dim table As DataTable
        Dim lim_inf As Double, cuota_fija As Double, excedente As Double
        Dim lim_sup As Double, cuota_fija_sub_e As Double, excedente_sub_e As Double
        Dim I As Double, I_MATERIAL As Double, SUBSIDIO As Double, SUBSIDIO_NETO As Double
        Dim SUBSIDIO_EXTRA As Double, TOTAL_GRAVADO_IMSS_INF As Double, TOTAL_GRAVADO_IMSS_HT1 As Double, TOTAL_GRAVADO_IMSS_HT2 As Double
        Dim TOTAL_GRAVADO_IMSS As Double
        Dim ISPT As Double, SUBSIDIO_EMPLEO As Double
        Try
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO
            '[	Datos	]
            Dim iDiasProyecta As Double = gPARAMS02.DiasProyecta
            ' The parameter value read on the line above is replaced at once by this fixed figure,
            ' so gPARAMS02.DiasProyecta has no effect on any result in this method.
            iDiasProyecta = 30.4166
            ' The DNOM + DPEND total serves two purposes: it is the divisor that projects PGR1 to
            ' the monthly base, and it is the multiplier that brings each monthly amount back to
            ' the period.
            Dim BASE_FISCAL_COMPLETA As Double = Conceptos("DNOM").Total + Conceptos("DPEND").Total
            ' Projects the period's taxable pay to a monthly base: 3000 taxable over 15 days gives
            ' 3000 / 15 * 30.4166 = 6083.32. With zero days the projected base is taken as zero,
            ' so the prorated totals below come out as zero.
            Dim BASE_GRV_ISPT = Conceptos("PGR1").Total / BASE_FISCAL_COMPLETA * iDiasProyecta
            ' Capture priority used throughout the file: the first nonzero of Cap1, Cap2 or Cap3
            ' replaces the computed Total. The new Total is written back into the shared
            ' collection, so later readers of PGR1 see the captured amount. Here it applies
            ' whether or not Capturado is set, and the base is recomputed from it.
            If Conceptos("PGR1").Cap1 <> 0 Then
                Conceptos("PGR1").Total = Conceptos("PGR1").Cap1
                BASE_GRV_ISPT = Conceptos("PGR1").Total / BASE_FISCAL_COMPLETA * iDiasProyecta
            Else
                If Conceptos("PGR1").Cap2 <> 0 Then
                    Conceptos("PGR1").Total = Conceptos("PGR1").Cap2
                    BASE_GRV_ISPT = Conceptos("PGR1").Total / BASE_FISCAL_COMPLETA * iDiasProyecta
                Else
                    If Conceptos("PGR1").Cap3 <> 0 Then
                        Conceptos("PGR1").Total = Conceptos("PGR1").Cap3
                        BASE_GRV_ISPT = Conceptos("PGR1").Total / BASE_FISCAL_COMPLETA * iDiasProyecta
                    End If
                End If
            End If
            ' Dividing a Double by zero yields Infinity or NaN rather than raising an exception,
            ' so without this reset those values would flow into the table lookups and every total
            ' below.
            If BASE_FISCAL_COMPLETA = 0 Then BASE_GRV_ISPT = 0
            '[	Funciones }	]
            Dim iTABLA_ISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BASE_GRV_ISPT)
            ' All three lookups use the same projected base. Each returns a bracket row whose
            ' LimiteInferior, CuotaFija and Excedente feed the tax, subsidy and credit steps.
            Dim iTABLA_SUB113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BASE_GRV_ISPT)
            Dim iTABLA_CRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BASE_GRV_ISPT)
            '[	Funciones	]
            lim_inf = iTABLA_ISPT.LimiteInferior
            cuota_fija = iTABLA_ISPT.CuotaFija
            ' Excedente is stored as a percentage, so 10 becomes 0.10.
            excedente = iTABLA_ISPT.Excedente / 100

            ' Bracket tax on the monthly base. For example, a base of 6083.32 with lim_inf 5000,
            ' excedente 0.10 and cuota_fija 300 gives 1083.32 * 0.10 + 300 = 408.33.
            I = (BASE_GRV_ISPT - lim_inf) * excedente + cuota_fija


            ' The monthly tax is returned to the period: 408.33 / 30.4166 * 15 = 201.37.
            Conceptos("IMP1").Total = I / iDiasProyecta * BASE_FISCAL_COMPLETA
            ' IMP1 honours Cap1 to Cap3 only when Capturado is set, unlike PGR1, CRED and 51A,
            ' which accept any nonzero Cap value.
            If Conceptos("IMP1").Capturado Then
                If Conceptos("IMP1").Cap1 <> 0 Then
                    Conceptos("IMP1").Total = Conceptos("IMP1").Cap1
                Else
                    If Conceptos("IMP1").Cap2 <> 0 Then
                        Conceptos("IMP1").Total = Conceptos("IMP1").Cap2
                    Else
                        If Conceptos("IMP1").Cap3 <> 0 Then
                            Conceptos("IMP1").Total = Conceptos("IMP1").Cap3
                        End If
                    End If
                End If
            End If
            '2. SUBSIDIO CAUSADO (subs),
            lim_inf = iTABLA_SUB113.LimiteInferior
            cuota_fija_sub_e = iTABLA_SUB113.CuotaFija
            excedente_sub_e = iTABLA_SUB113.Excedente / 100
            ' The subsidy applies the ISPT table's excess rate and the subsidy table's percentage
            ' to the amount above the subsidy table's lower limit, then adds that table's fixed
            ' amount. The sum is scaled by gPARAMS02.FactorSubcidio.
            SUBSIDIO = ((BASE_GRV_ISPT - lim_inf) * excedente * excedente_sub_e + cuota_fija_sub_e) * gPARAMS02.FactorSubcidio
            Conceptos("SUBS").Total = SUBSIDIO / iDiasProyecta * BASE_FISCAL_COMPLETA
            ' This is the same unscaled subsidy minus the scaled one, prorated to the period, so
            ' it equals raw * (1 - FactorSubcidio). With a factor of 1, SUBN is zero.
            SUBSIDIO_NETO = ((BASE_GRV_ISPT - lim_inf) * excedente * excedente_sub_e + cuota_fija_sub_e - SUBSIDIO) / iDiasProyecta * BASE_FISCAL_COMPLETA
            Conceptos("SUBN").Total = SUBSIDIO_NETO

            'El subsidio del crédito
            SUBSIDIO_EXTRA = iTABLA_CRED.CuotaFija
            ' The credit takes only the bracket's CuotaFija and ignores its limit and excess,
            ' prorated to the period the same way as IMP1.
            Conceptos("CRED").Total = SUBSIDIO_EXTRA / iDiasProyecta * BASE_FISCAL_COMPLETA
            If Conceptos("CRED").Cap1 <> 0 Then
                Conceptos("CRED").Total = Conceptos("CRED").Cap1
            Else
                If Conceptos("CRED").Cap2 <> 0 Then
                    Conceptos("CRED").Total = Conceptos("CRED").Cap2
                Else
                    If Conceptos("CRED").Cap3 <> 0 Then
                        Conceptos("CRED").Total = Conceptos("CRED").Cap3
                    End If
                End If
            End If

            '51 ISPT DEL CRÉDITO AL SALARIO POR 15 DÍAS	{51}	=	IF({55}-{60}>0,{55}-{60},0)
            ISPT = Conceptos("IMP1").Total - (Conceptos("SUBS").Total + Conceptos("CRED").Total)
            ' The net result lands in only one of the two concepts. For example, IMP1 201.37 minus
            ' (SUBS 50 + CRED 180) is -28.63, so 51 becomes 0 and 51A keeps the negative -28.63. A
            ' result of exactly zero goes to the 51A branch.
            If ISPT > 0 Then
                Conceptos("51").Total = ISPT
                Conceptos("51A").Total = 0
            Else
                Conceptos("51").Total = 0
                Conceptos("51A").Total = ISPT
            End If
            '[	Captura	]
            If Conceptos("51").Capturado Then
                If Conceptos("51").Cap1 <> 0 Then
                    Conceptos("51").Total = Conceptos("51").Cap1
                Else
                    If Conceptos("51").Cap2 <> 0 Then
                        Conceptos("51").Total = Conceptos("51").Cap2
                    Else
                        If Conceptos("51").Cap3 <> 0 Then
                            Conceptos("51").Total = Conceptos("51").Cap3
                        End If
                    End If
                End If
            End If

            ' The 51A override is not gated by Capturado, so any nonzero Cap value replaces the
            ' computed negative balance.
            If Conceptos("51A").Cap1 <> 0 Then
                Conceptos("51A").Total = Conceptos("51A").Cap1
            Else
                If Conceptos("51A").Cap2 <> 0 Then
                    Conceptos("51A").Total = Conceptos("51A").Cap2
                Else
                    If Conceptos("51A").Cap3 <> 0 Then
                        Conceptos("51A").Total = Conceptos("51A").Cap3
                    End If
                End If
            End If
        Catch ex As Exception
            ' The error is shown and swallowed, so totals already assigned before the failure stay
            ' in the collection.
            MessageBox.Show("d_51_ISPT_SA_ (" + Trabajador.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the tax on concepts 30, 21 and 29 when their Reglamento is 86. For each one, a 30-day
    ''' share of the taxable amount is added to 30 days of daily salary. The extra tax over the
    ''' salary-only tax, divided by that share, gives a marginal rate, which is then applied to the
    ''' whole amount. The sum goes to 51B, clamped at zero.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim ISPT_BASE As Double
        Dim vBASEV As Double, vBASEV1 As Double, vBASEV2 As Double, vDIVD As Double, vAUMT As Double, Aguinaldo As Double
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Prima As Double, Vacaciones As Double
        Dim dias As Integer
        ' With As New, each of E1, E2 and E3 gets its own instance. E1 holds the salary-only
        ' baseline that every later difference subtracts.
        Dim E1, E2, E3 As New CLS_IMPUESTOS

        Try
            Conceptos = mCONCEPTOS
            Aguinaldo = 0
            Prima = 0
            Vacaciones = 0
            dias = 30
            ' The fixed 30 days means the baseline is always a 30-day salary, whatever the period
            ' length.
            ISPT_BASE = mTRABAJADOR.SueldoDiario * dias
            E1.CalculoReglamento113SinSubsEmp_(ISPT_BASE)

            If Conceptos("30").Reglamento = 86 Then
                ' A captured 51B skips the concept-30 computation entirely and uses Cap1 as its
                ' part.
                If Conceptos("51B").Capturado Then
                    Prima = Conceptos("51B").Cap1
                Else
                    'BASE GR AGUINALDO 
                    vBASEV = Conceptos("30").Total - Conceptos("EX30").Total

                    'VALOR DIARIO AGUINALDO 
                    vDIVD = vBASEV / 365 * dias

                    'BASE AGUINALDO + IMPORTE BASE AGUINALDO
                    vBASEV1 = ISPT_BASE + vDIVD

                    E2.CalculoReglamento113SinSubsEmp_(vBASEV1)


                    'ISPT DEL AGUINALDO
                    vAUMT = E2.ISPT - E1.ISPT


                    ' Worked case: a taxable amount of 3650 gives vDIVD 300. If the tax rises by
                    ' 30, the rate is 0.1 and Prima is 365. A zero share would divide by zero, so
                    ' it yields 0 instead.
                    If vDIVD <> 0 Then
                        vBASEV2 = vAUMT / vDIVD
                        Prima = vBASEV * vBASEV2
                    Else
                        Prima = 0
                    End If


                    ' The concept-30 part is dropped when 890Z or 590Z is captured and either one
                    ' has a nonzero Cap1.
                    If (Conceptos("890Z").Capturado Or Conceptos("590Z").Capturado) And (Conceptos("890Z").Cap1 <> 0 Or Conceptos("590Z").Cap1 <> 0) Then
                        Prima = 0
                    End If
                End If
            Else
                Prima = 0
            End If

            ' Concept 21 uses the same steps but, unlike concept 30, has no capture shortcut; its
            ' result is kept in Vacaciones.
            If Conceptos("21").Reglamento = 86 Then

                'BASE GR PRIMA VACACIONAL
                vBASEV = Conceptos("21").Total - Conceptos("EX21").Total

                'VALOR DIARIO PRIMA VACACIONAL 
                vDIVD = vBASEV / 365 * dias

                'BASE PRIMA VACACIONAL + IMPORTE BASE PRIMA VACACIONAL
                vBASEV1 = ISPT_BASE + vDIVD

                E3.CalculoReglamento113SinSubsEmp_(vBASEV1)

                'ISPT DE LA PRIMA VACACIONAL
                vAUMT = E3.ISPT - E1.ISPT


                If vDIVD <> 0 Then
                    vBASEV2 = vAUMT / vDIVD
                    Vacaciones = vBASEV * vBASEV2
                Else
                    Vacaciones = 0
                End If
            Else
                Vacaciones = 0
            End If


            ' Concept 29 subtracts no exempt amount, and its result is kept in the variable
            ' Aguinaldo.
            If Conceptos("29").Reglamento = 86 Then

                'BASE GR PRIMA DOMINICAL (3)
                vBASEV = Conceptos("29").Total

                'VALOR DIARIO PRIMA DOM 
                vDIVD = vBASEV / 365 * dias

                'BASE PRIMA DOM + IMPORTE BASE PRIMA DOM
                vBASEV1 = ISPT_BASE + vDIVD

                ' E3 is reused from the concept-21 step. This is sound because ISPT is read right
                ' after each calculation and the earlier value is no longer needed.
                E3.CalculoReglamento113SinSubsEmp_(vBASEV1)


                'ISPT DE LA PRIMA DOM
                vAUMT = E3.ISPT - E1.ISPT


                If vDIVD <> 0 Then
                    vBASEV2 = vAUMT / vDIVD
                    Aguinaldo = vBASEV * vBASEV2
                Else
                    Aguinaldo = 0
                End If
            Else
                Aguinaldo = 0
            End If


            '06 Tope Aguinaldo y PV
            '07 Tope Aguinaldo y PV Calculo de Prima de Antigüedad en Extraordinario de Liquidacion

            If Conceptos("51B").Capturado Then
                Conceptos("51B").Total = Conceptos("51B").Cap1
            Else
                Conceptos("51B").Total = Prima + Vacaciones + Aguinaldo
                If Conceptos("51B").Total < 0 Then
                    Conceptos("51B").Total = 0
                End If
            End If

            ' For periods that are IsEspecial but not IsEspecial2, the four totals that
            ' d_51_ISPT_SA_ produces are zeroed. These zeros stand only if this method runs after
            ' that one.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                Conceptos("51A").Total = 0
                Conceptos("51").Total = 0
                Conceptos("IMP1").Total = 0
                Conceptos("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_VTA_CV.d__REGLAMENTO_86_ : " + ex.Message)
        End Try
    End Function

#End Region


#Region "(inactivo)"
    ''' <summary>
    ''' When 51C is not captured, it applies the worker's effective monthly rate to PGR3. The rate
    ''' is the tax on daily salary times the days in the start month, divided by that salary. For
    ''' example, 300 * 31 = 9300 with a tax of 930 gives 0.1, and PGR3 of 2000 then gives 200.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Dim DAYS As Integer
        Dim VRI As Double, BV As Double
        Dim Porc As Double = 0
        Dim I As Double
        Dim E3 As New CLS_IMPUESTOS
        Try
            Dim c51C As CLS_CONCEPTO = mCONCEPTOS("51C")
            If c51C.Capturado Then
                If c51C.Cap1 <> 0 Then
                    c51C.Total = c51C.Cap1
                Else
                    If c51C.Cap2 <> 0 Then
                        c51C.Total = c51C.Cap2
                    Else
                        If c51C.Cap3 <> 0 Then
                            c51C.Total = c51C.Cap3
                        Else
                            c51C.Total = 0
                        End If
                    End If
                End If
            Else
                ' The month length comes from the period's start date, so 28 to 31 days are
                ' possible.
                DAYS = Date.DaysInMonth(Year(mPERIODO.FechaInicial) _
                                                                                , Month(mPERIODO.FechaInicial))
                VRI = mTRABAJADOR.SueldoDiario * DAYS

                E3.CalculoReglamento113SinSubsEmp_(VRI)
                Porc = E3.ISPT / VRI

                BV = mCONCEPTOS("PGR3").Total

                I = BV * Porc

                ' A negative amount is moved to concept 800 as a positive value, and 51C is left
                ' at zero.
                If I < 0 Then
                    mCONCEPTOS("800").Total = I * -1
                    c51C.Total = 0
                Else
                    c51C.Total = I
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " + ex.Message)
        End Try
    End Function

#End Region

#Region "DEPURADO"
    ''' <summary>
    ''' Consumes a captured 51D once. A negative Cap1 is written as a positive Total on 890Z, and a
    ''' positive one goes to 590Z. Both are overwritten, not added to.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim c51d As CLS_CONCEPTO = mCONCEPTOS("51D")
            If c51d.Capturado Then
                If c51d.Cap1 <> 0 Then
                    If c51d.Cap1 < 0 Then

                        mCONCEPTOS("890Z").Total = c51d.Cap1 * -1

                    ElseIf c51d.Cap1 > 0 Then

                        mCONCEPTOS("590Z").Total = c51d.Cap1

                    End If
                End If
                ' Clearing every field and Capturado means a second run in the same cycle finds
                ' nothing to move.
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Applies the Cap1 to Cap3 priority to 51B regardless of Capturado. If all three are zero, the
    ''' existing Total is left as is.
    ''' </summary>
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If Conceptos("51B").Cap1 <> 0 Then
                Conceptos("51B").Total = Conceptos("51B").Cap1
            Else
                If Conceptos("51B").Cap2 <> 0 Then
                    Conceptos("51B").Total = Conceptos("51B").Cap2
                Else
                    If Conceptos("51B").Cap3 <> 0 Then
                        Conceptos("51B").Total = Conceptos("51B").Cap3
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51C uses Cap1 alone, or 0 when Cap1 is zero; Cap2 and Cap3 are ignored. Otherwise
    ''' the 51C balances are drawn down.
    ''' </summary>
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            Dim SALDOS As CLS_SALDOS, CREDITO_NOMINA As Double
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                If mSALDOS IsNot Nothing Then
                    ' Each balance entry for 51C pays its Descuento when that leaves a positive
                    ' remainder, else the whole Saldo. For example, Saldo 1000 with Descuento 300
                    ' adds 300 and leaves 700, while Saldo 200 with Descuento 300 adds 200 and
                    ' leaves 0.
                    For Each SALDOS In mSALDOS
                        If SALDOS.ClaveConcepto = "51C" Then
                            CREDITO_NOMINA = SALDOS.Saldo - SALDOS.Descuento
                            ' The += adds onto whatever Total 51C already held, and several
                            ' matching entries accumulate. Saldo, however, keeps only the last
                            ' entry's remainder.
                            mCONCEPTOS("51C").Total += IIf(CREDITO_NOMINA > 0, SALDOS.Descuento, SALDOS.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(CREDITO_NOMINA > 0, CREDITO_NOMINA, 0)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' This is the same Cap1 to Cap3 priority as d_51B_AJUSTE_ISPT_, applied to 51E.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(
    ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If Conceptos("51E").Cap1 <> 0 Then
                Conceptos("51E").Total = Conceptos("51E").Cap1
            Else
                If Conceptos("51E").Cap2 <> 0 Then
                    Conceptos("51E").Total = Conceptos("51E").Cap2
                Else
                    If Conceptos("51E").Cap3 <> 0 Then
                        Conceptos("51E").Total = Conceptos("51E").Cap3
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The same pattern is shared by the 51B, 51C, 51D, 51E, 51H and 51I methods below. A captured
    ''' concept takes Cap1, and Exento and Gravado are always zeroed, so these retentions never
    ''' carry a taxable or exempt split.
    ''' </summary>
    Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If mCONCEPTOS("51B").Capturado Then
                    .item("51B").Total = .item("51B").Cap1
                End If
                .item("51B").Exento = 0
                .item("51B").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " + ex.Message)
        End Try
    End Function

    Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If mCONCEPTOS("51C").Capturado Then
                    .item("51C").Total = .item("51C").Cap1
                End If
                .item("51C").Exento = 0
                .item("51C").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' If d_51D_AjusteAnualIspt has already run, 51D is no longer Capturado and its Cap1 is 0, so
    ''' this method leaves Total alone.
    ''' </summary>
    Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If mCONCEPTOS("51D").Capturado Then
                    .item("51D").Total = .item("51D").Cap1
                End If
                .item("51D").Exento = 0
                .item("51D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " + ex.Message)
        End Try
    End Function
    Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If mCONCEPTOS("51E").Capturado Then
                    .item("51E").Total = .item("51E").Cap1
                End If
                .item("51E").Exento = 0
                .item("51E").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies a flat 10% of 01A to 51G with no capture override; 5000 gives 500.
    ''' </summary>
    Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim Trabajador As CLS_TRABAJADORc
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Periodo As CLS_PERIODO
        Dim Anuales As CLS_COLLECTION_CONCEPTOS
        Dim table As DataTable
        Dim lim_inf As Double, cuota_fija As Double, excedente As Double
        Dim lim_sup As Double, cuota_fija_sub_e As Double, excedente_sub_e As Double
        Dim I As Double, I_MATERIAL As Double, SUBSIDIO As Double, SUBSIDIO_NETO As Double
        Dim TOTAL_GRAVADO_IMSS_INF As Double, TOTAL_GRAVADO_IMSS_HT1 As Double, TOTAL_GRAVADO_IMSS_HT2 As Double
        Dim TOTAL_GRAVADO_IMSS As Double

        Dim ISPT As Double
        Dim result As Double
        Try
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO
            Anuales = mANUALES
            Dim base_i = Conceptos("01A").Total

            result = base_i * 0.1
            Conceptos("51G").Total = result
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " + ex.Message)
        End Try
    End Function
    Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If mCONCEPTOS("51H").Capturado Then
                    .item("51H").Total = .item("51H").Cap1
                End If
                .item("51H").Exento = 0
                .item("51H").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " + ex.Message)
        End Try
    End Function
    Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If mCONCEPTOS("51I").Capturado Then
                    .item("51I").Total = .item("51I").Cap1
                End If
                .item("51I").Exento = 0
                .item("51I").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When 51J is not captured, it becomes the negative of 16% of 01A; 5000 gives -800.
    ''' </summary>
    Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If mCONCEPTOS("51J").Capturado Then
                    .item("51J").Total = .item("51J").Cap1
                Else
                    .item("51J").Total = .item("01A").Total * 0.16 * -1
                End If
                .item("51J").Exento = 0
                .item("51J").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This reads 51J's Total, so d_51J_IVA_CAUSADO_HONORARIOS_ must run first. Two thirds of it,
    ''' sign flipped, turns -800 into 533.33.
    ''' </summary>
    Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If mCONCEPTOS("51F").Capturado Then
                    .item("51F").Total = .item("51F").Cap1
                Else
                    .item("51F").Total = .item("51J").Total / 3 * 2 * -1
                End If
                .item("51F").Exento = 0
                .item("51F").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " + ex.Message)
        End Try
    End Function

#End Region

End Class
