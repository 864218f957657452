' Computes a worker's severance settlement: each p_/d_ routine takes one concept by key from
' mCONCEPTOS and writes its Total (and sometimes Cap1) back into that shared collection instead of
' returning a value. A concept marked Capturado uses its entered values; the first nonzero of
' Cap1, Cap2 and Cap3 wins. Otherwise the figure is derived from the finiquito record, the daily
' wage, the minimum wage or the balances in mSALDOS. ProcesarCalculoFiniquito runs everything in a
' fixed order: day counts, then perceptions, then the taxable base, balances and deductions, then
' tax, and finally the totals and rounding. Most routines catch their own exceptions and show a
' message box, so later steps run on whatever earlier ones left behind.
#Region "Imports"
Imports Microsoft.VisualBasic
Imports System
Imports System.Math
Imports Espirit.DatosGenerales

#End Region

Partial Public Class CLS_RALMEDOR_fin
    Inherits CLS_RALMEDOR

#Region "p_32 Gratificacion de retiro POR"
    ''' <summary>
    ''' Fills concept "32". Captured Cap1 is a number of days priced at the daily wage, while Cap2
    ''' and Cap3 are amounts used as entered. For example, Cap1 = 90 with SueldoDiario = 400 gives a
    ''' Total of 36,000.
    ''' </summary>
    Public Function p_32_GratificacionRetiro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        ' An exception here is shown in a message box and swallowed. The concept keeps whatever
        ' was assigned before the failure, and the caller goes on to the next step.
        Try

            Dim FCONCEPTO As CLS_CONCEPTO

            FCONCEPTO = mCONCEPTOS("32")    'GRATIFICACION DE RETIOR POR 3.0.x

            ' The ElseIf chain means a nonzero Cap1 hides Cap2 and Cap3. If all three are zero,
            ' the Total is explicitly reset to 0 rather than left unchanged.
            If FCONCEPTO.Capturado Then
                If FCONCEPTO.Cap1 <> 0 Then
                    FCONCEPTO.Total = FCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf FCONCEPTO.Cap2 <> 0 Then
                    FCONCEPTO.Total = FCONCEPTO.Cap2
                ElseIf FCONCEPTO.Cap3 <> 0 Then
                    FCONCEPTO.Total = FCONCEPTO.Cap3
                Else
                    FCONCEPTO.Total = 0
                End If
            Else    '' SE CALCULA POR SISTEMA
                ' The first nonzero of amount, months and days of indemnity is used. Amount: Cap1
                ' becomes the equivalent days, so 12,000 / 400 = 30. Months count as 30 days each,
                ' so 3 months gives Cap1 = 90 and Total = 90 × 400 = 36,000. If all three are
                ' zero, neither Cap1 nor Total is touched.
                If mFINIQUITO.IndemnizacionMonto <> 0 Then
                    FCONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                    FCONCEPTO.Total = mFINIQUITO.IndemnizacionMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    FCONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    FCONCEPTO.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    FCONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                    FCONCEPTO.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_32_GratificacionRetiro : " & ex.Message)
        End Try

    End Function
#End Region

#Region "p_32A_Indemnizacion"
    ''' <summary>
    ''' Fills concept "32A" with the same captured and system rules as concept "32", but the system
    ''' path reads the Antiguedad fields of the finiquito record instead of the Indemnizacion
    ''' fields.
    ''' </summary>
    Public Function p_32A_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try

            Dim FCONCEPTO As CLS_CONCEPTO

            FCONCEPTO = mCONCEPTOS("32A")    'INDEMNIZACION 3A

            If FCONCEPTO.Capturado Then
                If FCONCEPTO.Cap1 <> 0 Then
                    FCONCEPTO.Total = FCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf FCONCEPTO.Cap2 <> 0 Then
                    FCONCEPTO.Total = FCONCEPTO.Cap2
                ElseIf FCONCEPTO.Cap3 <> 0 Then
                    FCONCEPTO.Total = FCONCEPTO.Cap3
                Else
                    FCONCEPTO.Total = 0
                End If
            Else    '' SE CALCULA POR SISTEMA
                ' For example, AntiguedadDias = 20 with SueldoDiario = 400 gives Cap1 = 20 and
                ' Total = 8,000. AntiguedadMeses = 2 would instead give Cap1 = 60 and Total =
                ' 24,000.
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    FCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    FCONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                    FCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMeses * 30
                    FCONCEPTO.Total = mFINIQUITO.AntiguedadMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    FCONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                    FCONCEPTO.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_32A_Indemnizacion : " & ex.Message)
        End Try

    End Function
#End Region

#Region "p_33 Prima de antiguedad Contractual"
    ''' <summary>
    ''' Fills concept "33". The daily wage used is capped at twice the minimum wage, in both the
    ''' captured and the system path.
    ''' </summary>
    Public Function p_33_PrimaAntiguedad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            ' ['33']  PRIMA ANTIGÜEDAD CONTRACTUAL (1=SALARIO MINIMO)
            'IIf(PG33>M33;'@salario_minimo.'&ZONAS(ZONA_SALARIO_MINIMO,Z33)&.D10*2;[TRABAJADOR]![SUELDO_DIARIO])*PG33*[TRABAJADOR]![ANTIGUEDAD]

            Dim FCONCEPTO As CLS_CONCEPTO
            Dim smin33 As Double

            FCONCEPTO = mCONCEPTOS("33")    'Prima de antiguedad
            ' The minimum wage is read once, before branching, so both paths compare against the
            ' same cap.
            smin33 = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            If FCONCEPTO.Capturado Then
                If FCONCEPTO.Cap1 <> 0 Then
                    ' Strictly greater than: a wage exactly at the cap is used as is, which gives
                    ' the same number. With smin33 = 200 the cap is 400. Cap1 = 12 with
                    ' SueldoDiario = 500 gives 12 × 400 = 4,800, while SueldoDiario = 350 gives 12
                    ' × 350 = 4,200. No seniority factor applies to captured Cap1.
                    If (mTRABAJADOR.SueldoDiario > (smin33 * 2)) Then
                        FCONCEPTO.Total = FCONCEPTO.Cap1 * (smin33 * 2)
                    Else
                        FCONCEPTO.Total = FCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf FCONCEPTO.Cap2 <> 0 Then
                    FCONCEPTO.Total = FCONCEPTO.Cap2
                ElseIf FCONCEPTO.Cap3 <> 0 Then
                    FCONCEPTO.Total = FCONCEPTO.Cap3
                Else
                    FCONCEPTO.Total = 0
                End If
            Else    '' SE CALCULA POR SISTEMA
                ' The system Total multiplies the capped wage by PrimaAntiguedad and by the
                ' worker's Antiguedad, and Cap1 records PrimaAntiguedad alone. For example, wage
                ' 500, cap 400, PrimaAntiguedad 12 and Antiguedad 5 give 400 × 12 × 5 = 24,000.
                If (mTRABAJADOR.SueldoDiario > (smin33 * 2)) Then
                    FCONCEPTO.Cap1 = mFINIQUITO.PrimaAntiguedad
                    FCONCEPTO.Total = smin33 * 2 * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    FCONCEPTO.Cap1 = mFINIQUITO.PrimaAntiguedad
                    FCONCEPTO.Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PrimaAntiguedad : " & ex.Message)
        End Try

    End Function
#End Region

#Region "d_49Y  LIQUIDACION DE CAJA DE AHORRO"
    ''' <summary>
    ''' Fills concept "49Y". Unlike concepts 32 to 33, a captured Cap1 here is an amount, not days.
    ''' Without capture, the Total is taken from balance "64".
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' A failure is reported under the label d_49Y_LiquidacionCajaAhorro and the concept is
        ' left as it was.
        Try

            Dim PRESTAMOS As CLS_COLLECTION_CONCEPTOS
            Dim FCONCEPTO As CLS_CONCEPTO

            FCONCEPTO = mCONCEPTOS("49Y")    'LIQUIDACION DE CAJA AHORRO    49Y
            PRESTAMOS = mCONCEPTOS

            If FCONCEPTO.Capturado Then
                If FCONCEPTO.Cap1 <> 0 Then
                    FCONCEPTO.Total = FCONCEPTO.Cap1
                ElseIf FCONCEPTO.Cap2 <> 0 Then
                    FCONCEPTO.Total = FCONCEPTO.Cap2
                ElseIf FCONCEPTO.Cap3 <> 0 Then
                    FCONCEPTO.Total = FCONCEPTO.Cap3
                Else
                    FCONCEPTO.Total = 0
                End If
            Else    '' SE CALCULA POR SISTEMA
                ' The lookup is tested for Nothing before Saldo is read. A worker with no balance
                ' "64" therefore keeps whatever Total concept "49Y" already had.
                If mSALDOS("64") IsNot Nothing Then
                    FCONCEPTO.Total = mSALDOS("64").Saldo
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try

    End Function
#End Region

#Region "p_49Z  LIQUIDACION DE INTERESES DE CAJA DE AHORRO  "
    ' se paga sueldo en cajas al 30 % (entre 3 y 6 meses de salario integrado $ 30,000.00....
    '                                    ahorro del trabajador $ 21,000.00
    '                                    cargo a la empresa    $  9,000.00 
    '                                    cargo al trabajador $  3,5000.00   
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            Dim INTERESES As CLS_COLLECTION_CONCEPTOS
            Dim FCONCEPTO As CLS_CONCEPTO

            FCONCEPTO = mCONCEPTOS("49Z")    'LIQUIDACION DE INTERESES CAJA DE AHORRO   49Z
            INTERESES = mCONCEPTOS

            ' Concept "49Z" has only the captured path. When it is not captured, nothing here
            ' assigns it, and its Total stays as it was on entry.
            If FCONCEPTO.Capturado Then
                If FCONCEPTO.Cap1 <> 0 Then
                    FCONCEPTO.Total = FCONCEPTO.Cap1
                ElseIf FCONCEPTO.Cap2 <> 0 Then
                    FCONCEPTO.Total = FCONCEPTO.Cap2
                ElseIf FCONCEPTO.Cap3 <> 0 Then
                    FCONCEPTO.Total = FCONCEPTO.Cap3
                Else
                    FCONCEPTO.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try

    End Function
#End Region

#Region "ISPT FINIQUITO"
    ''' <summary>
    ''' Computes the settlement income tax. The taxable base is the current PGR1 plus the month's
    ''' accumulated PGR1. That base is priced with the tax and credit tables, and the amounts
    ''' already accumulated this month are subtracted. Overridable, so a derived class can replace
    ''' this step in ProcesarCalculoFiniquito.
    ''' </summary>
    Public Overridable Function d_51_ISPT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim IMPP1, PGR1 As Double
            Dim l113, l114, l115 As CLS_TABLAS_IMPUESTOS
            Dim per1, per2, per3, total As Double
            ''
            Dim xcrev As CLS_TRABAJADORc = mTRABAJADOR
            Dim xconceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES
            ''
            Dim LI, ISN, CF, PR1, ACRED, tsubsM, tsubsN As Double

            ' These four concepts are zeroed first, so a rerun starts from zero instead of mixing
            ' in a prior result. SUBS and SUBN are only reset here, never recomputed.
            xconceptos("IMP1").Total = 0 'se borra si ya existe
            xconceptos("CRED").Total = 0 'se borra si qya existe
            xconceptos("SUBS").Total = 0
            xconceptos("SUBN").Total = 0

            ' For example, a current PGR1 of 8,000 with 4,000 accumulated this month gives a base
            ' of 12,000.
            PGR1 = xconceptos("PGR1").Total + mANU("PGR1").AcumuladoMensual

            ' A nonzero Cap1 on PGR1 replaces the whole base, accumulated part included, and also
            ' overwrites PGR1's Total.
            If xconceptos("PGR1").Cap1 <> 0 Then
                xconceptos("PGR1").Total = xconceptos("PGR1").Cap1
                PGR1 = xconceptos("PGR1").Cap1
            End If

            ' Each table is looked up by the same base. Table 113 gives the bracket for the tax,
            ' and table 115 gives the credit.
            l113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
            l114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)
            l115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)

            'Calculo de ISPT SIN CREDITO
            LI = l113.LimiteInferior
            CF = l113.CuotaFija
            ISN = l113.Excedente / 100

            ' Excedente is a percentage, hence the division by 100. With base 12,000, LI 10,000, a
            ' 20% rate and CF 1,000, the tax is 2,000 × 0.2 + 1,000 = 1,400. With 900 already
            ' accumulated, IMP1 becomes 500.
            IMPP1 = (PGR1 - LI) * ISN + CF
            xconceptos("IMP1").Total = IMPP1 - mANU("IMP1").AcumuladoMensual

            ' A captured IMP1 takes Cap1 even when Cap1 is zero, replacing the computed figure.
            If xconceptos("IMP1").Capturado Then
                xconceptos("IMP1").Total = xconceptos("IMP1").Cap1
            End If

            'CALCULO DE CREDITO
            ACRED = l115.CuotaFija
            ' The credit is the table's fixed amount less the credit already accumulated this
            ' month, and a captured CRED replaces it with Cap1 in the same way.
            xconceptos("CRED").Total = ACRED - mANU("CRED").AcumuladoMensual

            If xconceptos("CRED").Capturado Then
                xconceptos("CRED").Total = xconceptos("CRED").Cap1
            End If

            ' Net tax is IMP1 minus CRED, using the possibly overridden Totals. Only a positive
            ' result reaches concept "51". A zero or negative result leaves both "51" and "51A" at
            ' 0, so no excess credit is carried into "51A" here.
            Dim aISPT11 As Double = (xconceptos("IMP1").Total - xconceptos("CRED").Total)

            If aISPT11 > 0 Then
                xconceptos("51").Total = aISPT11
                xconceptos("51A").Total = 0
            Else
                xconceptos("51").Total = 0
                xconceptos("51A").Total = 0
            End If

            ' Both overrides depend on the Capturado flag of concept "51". When it is set, "51"
            ' takes its own Cap1 and "51A" takes its own Cap1.
            If xconceptos("51").Capturado Then
                xconceptos("51").Total = xconceptos("51").Cap1
            End If

            If xconceptos("51").Capturado Then
                xconceptos("51A").Total = xconceptos("51A").Cap1
            End If

        Catch ex As Exception
            ' The message includes the worker's trimmed Clave, so the failing worker can be
            ' identified.
            MessageBox.Show("d_51_ISPT_FIN_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

    
    ''' <summary>
    ''' Runs the full settlement for one worker, in an order where each step reads Totals that
    ''' earlier steps left in mCONCEPTOS. LiqPrestamos is only passed through to
    ''' fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO, _
                                ByVal LiqPrestamos As Boolean)

        Try

            ' The calls go through Me, so any override a derived class defines, such as
            ' d_51_ISPT_FIN_, is the one this sequence runs.
            With Me

                ' ======================================================================================
                ' CALCULO DE DIAS FINIQUITADOS
                .c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Day counts are computed before any perception routine runs.
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                'NOTA : DEBE SER ANTES QUE LOS DIAS AUSENTISMOS
                .c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' Rest days and incapacity days run after absences, so they complete the day
                ' counts ahead of p_01_Sueldo.
                .c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '=======================================================================================================================================
                '  RALMEDOR
                '=======================================================================================================================================
                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                            'Sueldo Finiquito
                .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_03_BonificacionAnual(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                 'Proporcion de la Bonificacion Anual (Aguinaldo)
                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                     'Cuartos Extras
                .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                    'Dias Festivos (Pendientes de Pago)
                .p_06_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                      'Vacaciones Proporcionales (Dias)
                .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                     'Proporcion de la Bonificacion Anual (Aguinaldo)
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                  'SE DUPLICO CON EL 32
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The severance concepts 32, 32A and 33 are the only perceptions here that receive
                ' mFINIQUITO. They run after the proportional aguinaldo and before the attendance
                ' premiums. p_31_PTU_PAGO_ and p_32B_GRATIF_RETIRO_ each appear twice in this
                ' sequence.
                .p_32_GratificacionRetiro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)            ' 6.299 x 90 = 566,910
                .p_32A_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)             'PARA OTRAS BASES 12 meses ($11,879.64 * 12 = $142,555.68) / 365 = $390.56 * 90 dias
                .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PrimaAntiguedad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                '=======================================================================================================================================
                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)          'Premio Puntualidad
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)          'Premio Asistencia
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Perceptions are totalled here, before the exempt and taxable splits. They are
                ' totalled again near the end, after the deductions.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PGR1 must be computed before d_51_ISPT_FIN_, which builds its tax base from
                ' PGR1's Total.
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Called on the same instance without the With prefix. It applies balances and
                ' deductions with the LiqPrestamos flag and mode "F". This comes before the
                ' savings-fund liquidation, which reads mSALDOS.
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                'DEDUCCIONES 
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)          'LIQUIDACION DE CAJA DE AHORRO
                ' The savings-fund liquidation runs after the balances are applied and before the
                ' tax and the other deductions.
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)       'LIQUIDACION DE INTERESES DE CAJA

                ' The base tax runs first. The 51x, 51xx and 51C routines that follow adjust
                ' concepts after "51" and "51A" have been set.
                .d_51_ISPT_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                ' The statutory and loan deductions follow the tax.
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)           'Creditos sobre Salario - Infonavit

                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   'PRESTAMO DE LARGO PLAZO POR INFONAVIT
                .d_56B_INFONAVIT_PENDIENTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56C_CREDITO_INFONAVIT(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                .d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)                                  'N/A
                .d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                       'N/A

                .d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_68_DESC_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Hours not worked is the last deduction before the provisions and the closing
                ' totals.
                .d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The second perception total and the deduction total come after every deduction
                ' has run. The payment totals that follow therefore see the final amounts.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Rounding and the two-percent concept run last, after all totals exist.
                .d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End With

        Catch ex As Exception
            ' An exception that reaches this handler skips every remaining step, so the concepts
            ' are left part-way through the sequence.
            MessageBox.Show("CLS_RALMEDOR_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
