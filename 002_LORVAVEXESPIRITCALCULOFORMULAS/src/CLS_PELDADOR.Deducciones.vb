' Pieza de CLS_PELDADOR con las deducciones que llaman sus pasos de cálculo.
' Cada miembro es la forma que comparten la mayoría de las clases de cliente de 002 con el mismo nombre,
' con las claves de concepto de este cliente.
Partial Public Class CLS_PELDADOR

    ''' <summary>
    ''' Computes the worker's IMSS deduction into concept 52 and a second part into concept 52A,
    ''' writing the results into the concept collection rather than returning them. A captured 52
    ''' takes Cap1 as is. Otherwise the method reads the rate row in effect at the period start and
    ''' charges per-day quotas over a day count built from day concepts. Invalidity and retirement
    ''' quotas are capped at a multiple of the base salary.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                       , ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("52")
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR

                        ''---------------------------------------------------------------
                        ''  S5 IMSS OBRERO 
                        Dim mSalario_52 As Double
                        ' The base salary is the daily UMA when concept 52 has AplicaUma set to
                        ' "SI", otherwise SalarioMinimoDf. It is the unit for the three-times
                        ' threshold and for both caps. With a base of 100 and an IVT cap of 25,
                        ' for example, the IVT ceiling is 2500 per day.
                        mSalario_52 = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim mCuotaExcedente As Double
                        Dim mCuotaPrestDinero As Double
                        Dim mCuotaIVT As Double
                        Dim mCuotaCVT As Double
                        Dim mCuotaGMP As Double

                        Dim mSalarioMixto52 As Double
                        mSalarioMixto52 = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' Cotizable days are the sum of the DVIG and DICG totals. Vacation days
                        ' are added to them, and incapacity, DIASM and DIAST days are taken off
                        ' before any quota is multiplied.
                        Dim mDiasCotizables As Integer = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total)      '' Dias Vigentes 
                        Dim mDiasV As Integer = (mCONCEPTOS.Item("DVAC").Total)
                        Dim mDiasI As Integer = mCONCEPTOS.Item("DINCAP").Total
                        Dim mDiasM As Integer = mCONCEPTOS.Item("DIASM").Total
                        Dim mDiasT As Integer = mCONCEPTOS.Item("DIAST").Total
                        ' Absences from DAUS plus DIPE reduce only the IVT and CVT day counts, not
                        ' the excedente, money-benefit or GMP quotas.
                        Dim mDiasAusent As Integer = mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DIPE").Total

                        Dim mDiasPagados As Double
                        ' When concept 50 was captured, paid days come from the worker's
                        ' DiasTrabajados less vacation and DPXP. Otherwise they come from the day
                        ' concepts less the worker's incapacity and absence days.
                        If mCONCEPTOS.Item("50").Capturado Then
                            mDiasPagados = .DiasTrabajados - mCONCEPTOS.Item("DVAC").Total - mCONCEPTOS.Item("DPXP").Total
                        Else
                            mDiasPagados = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total + mCONCEPTOS.Item("DPXP").Total - mTRABAJADOR.DiasIncapacidad - mTRABAJADOR.DiasAusentismo
                        End If

                        ' A captured 52 takes Cap1 directly. In that case 52A is left untouched
                        ' and the minimum-wage zeroing below does not run.
                        If mCONCEPTO.Capturado Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        Else

                            Dim mPrimaVacacional As Double = (mCONCEPTOS.Item("DVAC").Total * mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("30").Total) / 365

                            '(1.2) PRIMA DOMINICAL 
                            Dim mPrimaDominical As Double = (mCONCEPTOS.Item("10").Total + mCONCEPTOS.Item("19").Total + mCONCEPTOS.Item("18").Total + mCONCEPTOS.Item("17").Total + mCONCEPTOS.Item("45").Total) / .DiasTrabajados

                            '(1.4) Salario Promedio 
                            Dim mSalarioTrabajador As Double = .SueldoIntegrado

                            '*****************************************************************************
                            '' Obtiene Porcentaje de IMSS por concepto

                            Dim dr() As DataRow
                            ' Every rate and cap starts at 0. If no rate row is found, each quota
                            ' below therefore works out to 0.
                            Dim drTARI As DataRow = Nothing

                            Dim IMSS_PORC_CTE As Double
                            Dim IMSS_PORC_PDT As Double
                            Dim IMSS_PORC_CRPT As Double
                            Dim IMSS_PORC_IVT As Double
                            Dim IMSS_PORC_CVT As Double
                            Dim IMSS_PORC_TOPE_CVT As Integer
                            Dim IMSS_PORC_TOPE_IVT As Integer

                            ' The rate row used is the newest one dated on or before the period's
                            ' start.
                            dr = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                            ' Because of the descending sort, the first row is the newest
                            ' applicable one.
                            If dr.Length > 0 Then
                                drTARI = dr(0)
                                ' A DBNull column counts as 0. Percentages are stored as whole
                                ' numbers and divided by 100 where they are used.
                                IMSS_PORC_CTE = IIf(Not IsDBNull(drTARI.Item("cpt")), drTARI.Item("cpt"), 0)
                                IMSS_PORC_PDT = IIf(Not IsDBNull(drTARI.Item("pdt")), drTARI.Item("pdt"), 0)
                                IMSS_PORC_CRPT = IIf(Not IsDBNull(drTARI.Item("crpt")), drTARI.Item("crpt"), 0)
                                IMSS_PORC_IVT = IIf(Not IsDBNull(drTARI.Item("ivt")), drTARI.Item("ivt"), 0)
                                IMSS_PORC_CVT = IIf(Not IsDBNull(drTARI.Item("cvt")), drTARI.Item("cvt"), 0)

                                ' The cvst and ivst columns are cap multipliers of the base
                                ' salary. Since they are held as Integer, a fractional value is
                                ' rounded when stored.
                                IMSS_PORC_TOPE_CVT = IIf(Not IsDBNull(drTARI.Item("cvst")), drTARI.Item("cvst"), 0)
                                IMSS_PORC_TOPE_IVT = IIf(Not IsDBNull(drTARI.Item("ivst")), drTARI.Item("ivst"), 0)

                            End If

                            '' Excedente de 3 salarios
                            mCuotaExcedente = (mSalarioTrabajador - mSalario_52 * 3) * (IMSS_PORC_CTE / 100) * (mDiasCotizables + mDiasV - (mDiasI + mDiasM + mDiasT))
                            ' A salary below three times the base gives a negative difference,
                            ' which is clamped to 0. For example, a salary of 250 against a base
                            ' of 100 gives -50, so the quota becomes 0.
                            If mCuotaExcedente < 0 Then
                                mCuotaExcedente = 0
                            End If

                            ' The money-benefit and GMP quotas use the full SueldoIntegrado with
                            ' no cap. As an example, DVIG 14, DICG 1, DVAC 0 and DINCAP 2 give 13
                            ' charged days.
                            mCuotaPrestDinero = mSalarioTrabajador * (IMSS_PORC_PDT / 100) * (mDiasCotizables + mDiasV - (mDiasI + mDiasM + mDiasT))
                            mCuotaGMP = mSalarioTrabajador * (IMSS_PORC_CRPT / 100) * (mDiasCotizables + mDiasV - (mDiasI + mDiasM + mDiasT))

                            '' Invalidez y vida con tope
                            If .SueldoIntegrado >= IMSS_PORC_TOPE_IVT * mSalario_52 Then
                                ' When SueldoIntegrado reaches the cap, the quota is charged on
                                ' cap times base instead. For example, a base of 100, a cap of 25,
                                ' a salary of 3000 and a 1% rate give 25 per day, or 325 over 13
                                ' days.
                                mCuotaIVT = mSalario_52 * IMSS_PORC_TOPE_IVT * (IMSS_PORC_IVT / 100) * (mDiasCotizables + mDiasV - (mDiasI + mDiasM + mDiasT + mDiasAusent))
                            Else
                                mCuotaIVT = .SueldoIntegrado * (IMSS_PORC_IVT / 100) * (mDiasCotizables + mDiasV - (mDiasI + mDiasM + mDiasT + mDiasAusent))
                            End If

                            '' Cesantia y vejez con tope
                            If .SueldoIntegrado >= IMSS_PORC_TOPE_CVT * mSalario_52 Then
                                ' This is the same capping rule as IVT, using the cvst multiplier
                                ' and the cvt rate.
                                mCuotaCVT = mSalario_52 * IMSS_PORC_TOPE_CVT * (IMSS_PORC_CVT / 100) * (mDiasCotizables + mDiasV - (mDiasI + mDiasM + mDiasT + mDiasAusent))
                            Else
                                mCuotaCVT = .SueldoIntegrado * (IMSS_PORC_CVT / 100) * (mDiasCotizables + mDiasV - (mDiasI + mDiasM + mDiasT + mDiasAusent))
                            End If

                            If mCuotaExcedente < 0 Then
                                mCuotaExcedente = 0
                            End If

                            ' Concept 52 holds only the excedente, money-benefit and GMP quotas,
                            ' while 52A holds IVT plus CVT. Later steps that read 52, such as the
                            ' alimony calculation, see only the first part.
                            mCONCEPTO.Total = mCuotaExcedente + mCuotaPrestDinero + mCuotaGMP
                            mCONCEPTOS.Item("52A").Total = mCuotaIVT + mCuotaCVT

                            ' The zeroing test always compares SueldoDiario against
                            ' SalarioMinimoDf, even when the base above was the UMA. It overrides
                            ' both computed totals.
                            If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                                mCONCEPTO.Total = 0
                                mCONCEPTOS.Item("52A").Total = 0
                            End If

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            ' Any error is shown in a message box and the method ends. Totals already assigned
            ' before the failure keep their values.
            MessageBox.Show("d_52_Imss : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union dues for concept 53; the method is Overridable so a client class can replace it. When
    ''' 53 is not captured, the amount is set only if there are earnings and the trimmed worker type
    ''' is SA or SB. Otherwise the existing Total is left as it was.
    ''' </summary>
    Public Overridable Function d_53_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                               , ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then

                    ' Either branch leaves Total equal to Cap1, so capturing a zero clears any
                    ' earlier total.
                    If Not .Item("53").Cap1 = 0 Then
                        .Item("53").Total = .Item("53").Cap1
                    Else
                        .Item("53").Total = 0
                    End If

                Else
                    ' A period whose PERC total is zero or negative charges no dues.
                    If mCONCEPTOS.Item("PERC").Total > 0 Then
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                            .Item("53").Total = gPARAMS02.CuotaSindicalMonto
                        End If
                    End If
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_53_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Enrollment fee for concept 53A. When not captured, it is charged when the last movement is
    ''' "A" in any case and the worker type is SA or SB. The movement date must also fall inside the
    ''' period, unless DPEND is positive.
    ''' </summary>
    Function d_53A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                   , ByVal mPERIODO As CLS_PERIODO _
                                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                   , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES

                    If mCONCEPTOS.Item("53A").Capturado Then

                        If Not mCONCEPTOS.Item("53A").Cap1 = 0 Then
                            mCONCEPTOS.Item("53A").Total = mCONCEPTOS.Item("53A").Cap1
                        Else
                            mCONCEPTOS.Item("53A").Total = 0
                        End If

                    Else
                        ' AndAlso keeps ToUpper from running when UltimoMovimiento is Nothing, but
                        ' the later And terms are still evaluated. Inside the parentheses And
                        ' binds before Or. So a positive DPEND qualifies the worker even when the
                        ' movement date lies outside the period.
                        If mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A" And (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") _
                        And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Or mCONCEPTOS.Item("DPEND").Total > 0) Then
                            mCONCEPTOS.Item("53A").Total = gPARAMS02.InscripcionSindical
                        End If
                    End If

                End With
            End With


        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same captured, earnings and worker-type rules as concept 53, but with a fixed
    ''' amount of 2.5 for concept 53B.
    ''' </summary>
    Public Overridable Function d_53B_CUOTA_EXTRA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                   , ByVal mPERIODO As CLS_PERIODO _
                                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then

                    If Not .Item("53B").Cap1 = 0 Then
                        .Item("53B").Total = .Item("53B").Cap1
                    Else
                        .Item("53B").Total = 0
                    End If

                Else
                    If mCONCEPTOS.Item("PERC").Total > 0 Then
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                            .Item("53B").Total = 2.5
                        End If
                    End If
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_53_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings fund, written to both 54 and 54A. When not captured, both copy the total of concept
    ''' 42, so 42 must already be computed for this period.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    If mCONCEPTOS.Item("54").Capturado Then

                        ' A captured zero leaves both 54 and 54A unchanged, unlike the other
                        ' captured concepts here, which clear to 0.
                        If mCONCEPTOS.Item("54").Cap1 <> 0 Then
                            mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("54").Cap1
                            mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("54").Cap1
                        End If

                    Else

                        mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("42").Total
                        mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("42").Total
                        If .TipoNomina = 6 Then 'Direccion de recursos humanos: Suspendio Fondo de Ahorro
                            mCONCEPTOS.Item("54").Total = 0
                            mCONCEPTOS.Item("54A").Total = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 54D is set only when captured, taking Cap1. When it is not captured, its Total is
    ''' left unchanged.
    ''' </summary>
    Public Function d_54D_ALIMENTOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim S As CLS_COLLECTION_CONCEPTOS
        Dim tra As CLS_TRABAJADORc
        Dim per As CLS_PERIODO
        Dim uma_, uma_m As Double
        Dim uma_mes, sbc, sbc_mes As Double
        Dim uma_mes_uni, sm_dias, sal_uma As Double
        Try
            S = mCONCEPTOS
            tra = mTRABAJADOR
            per = mPERIODO
            If S.Item("54D").Capturado = True Then
                S.Item("54D").Total = S.Item("54D").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_54D_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 54B takes Cap1, with zero clearing it. When 54B is not captured, its Total is not
    ''' touched.
    ''' </summary>
    Function d_54B_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS("54B").Capturado Then
                If mCONCEPTOS("54B").Cap1 <> 0 Then
                    mCONCEPTOS("54B").Total = mCONCEPTOS("54B").Cap1
                Else
                    mCONCEPTOS("54B").Total = 0
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Ignores the Capturado flag. The first nonzero value among Cap1, Cap2 and Cap3 wins, so Cap1
    ''' 0, Cap2 150 and Cap3 80 give 150. When all three are zero, the Total is left unchanged.
    ''' </summary>
    Public Function d_55_SOLO_POR_AYUDAR(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If Not .Item("55").Cap1 = 0 Then
                    .Item("55").Total = .Item("55").Cap1
                ElseIf Not .Item("55").Cap2 = 0 Then
                    .Item("55").Total = .Item("55").Cap2
                ElseIf Not .Item("55").Cap3 = 0 Then
                    .Item("55").Total = .Item("55").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_55_SOLO_POR_AYUDAR() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Alimony for concept 56: a captured value takes Cap1. Otherwise the shared
    ''' CalculaPensionAlimenticia receives the PERC, 51, 51A, 52 and NOGR totals with six zeros.
    ''' Those concepts, including the 52 step above, must therefore already be computed for the
    ''' period.
    ''' </summary>
    Public Function d_56_PENSION_ALIMENTICIA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim tra As CLS_TRABAJADORc
        Dim S As CLS_COLLECTION_CONCEPTOS
        Dim per As CLS_PERIODO
        Dim dig As Double
        Try
            tra = mTRABAJADOR
            S = mCONCEPTOS
            per = mPERIODO

            If S.Item("56").Capturado Then
                S.Item("56").Total = S.Item("56").Cap1
            Else
                ' The worker's basic kardex is loaded before the shared calculation is called.
                tra.LoadKardexBasico()
                S.Item("56").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(tra.ClaveCompania, tra.Clave, per.TipoNomina, per.Clave, S.Item("PERC").Total, _
                                                                            S.Item("51").Total, S.Item("51A").Total, S.Item("52").Total, _
                                                                            0, 0, 0, 0, 0, 0, S.Item("NOGR").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

End Class
