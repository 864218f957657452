' Works out individual payroll concepts for one worker in one period, and each method reads and
' writes entries of a shared concept collection keyed by code. Most perception methods set a
' concept's Total, split it into Exento and Gravado, and add the taxable part to the "PGR1"
' accumulator, so they must run before the tax methods, which read "PGR1" as their base. The tax
' methods turn that base into "IMP1" tax and "CRED" credit through rate tables, then put a
' positive net into "51" or a negative net into "51A". Manually captured amounts (Capturado, Cap1
' to Cap3) override calculated values at several points. Each method catches its own exceptions
' and shows them in a message box, keeping any totals already written.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.Data
Imports System.Windows.Forms

Partial Public Class CLS_SOLRADOR
    Implements I_FORMULARIO

#Region "Percepciones"
    ''' <summary>
    ''' Voucher perception: writes the amount to "45", its exempt part to "EX49" and to "EXEN", and
    ''' its taxable rest to "PGR1", rather than returning a value.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mConcep As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim i As Integer
            ' Counts the days the voucher covers as DVIG + DVAC + DIASC minus DAUS; CInt rounds
            ' half to even, so 6.5 days becomes 6.
            i = CInt(mConcep("DVIG").Total + mConcep("DVAC").Total + mConcep("DIASC").Total - mConcep("DAUS").Total)

            Dim BaseGravada As Double
            Dim ValeSemanal As Double
            Dim UMA As Double
            Dim TotalGrabado As Double
            Dim MaximoLegal As Double
            'Revisamos si el sindicato tiene UMA
            UMA = IIf(Trabajador.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' With a daily UMA of 100, the cap is 1520; Math.Round with no mode rounds a .5
            ' fraction to the nearest even whole number.
            MaximoLegal = UMA * 15.2 'Calculo el maximo legal Uma Semanal
            MaximoLegal = Math.Round(MaximoLegal, 0)
            'Primero verificamos si la percepcion se capturo
            If mConcep("45").Capturado Then
                ' A captured concept with Cap1 of zero gives a zero voucher, and it is not
                ' computed from salary.
                If mConcep("45").Cap1 <> 0 Then
                    ValeSemanal = mConcep("45").Cap1
                Else
                    ValeSemanal = 0
                End If
            Else
                ' The trimmed CategoriaFactor picks the factor: "S" selects ValesDespensaSp, and
                ' any other value selects ValesDespensaCp.
                If Trabajador.CategoriaFactor.Trim = "S" Then
                    BaseGravada = gPARAMS02.ValesDespensaSp
                Else
                    BaseGravada = gPARAMS02.ValesDespensaCp
                End If
                ' Example: daily salary 300, 7 days and factor 0.1 give 210.
                ValeSemanal = Trabajador.SueldoDiario * i * BaseGravada
            End If

            ' Both captured and computed amounts are limited to the cap.
            If ValeSemanal > MaximoLegal Then
                ValeSemanal = MaximoLegal
            End If
            ' The Double goes through Decimal here; only a fraction strictly above 0.5 rounds up,
            ' so 210.6 becomes 211 while 210.5 becomes 210.
            If ValeSemanal - Decimal.Truncate(ValeSemanal) > 0.5 Then
                ValeSemanal = Decimal.Add(Decimal.Truncate(ValeSemanal), Decimal.One)
            Else
                ValeSemanal = Decimal.Truncate(ValeSemanal)
            End If


            mConcep("45").Total = ValeSemanal
            ' MaximoLegal is reused as the exempt limit, UMA times the day count, and is no longer
            ' the weekly cap.
            MaximoLegal = UMA * i
            ' The exempt part is the smaller of the voucher and that limit, never below zero: with
            ' UMA 100 and 1 day, a 210 voucher is 100 exempt and 110 taxable.
            TotalGrabado = IIf(mConcep("45").Total <= MaximoLegal, mConcep("45").Total, MaximoLegal)
            TotalGrabado = IIf(TotalGrabado <= 0, 0, TotalGrabado)
            mConcep("EX49").Total = TotalGrabado
            ' EXEN and PGR1 take += and are not reset here, so a second call for the same
            ' calculation would add the amounts again.
            mConcep("EXEN").Total += mConcep("EX49").Total
            mConcep("PGR1").Total += (mConcep("45").Total - mConcep("EX49").Total)
            mConcep("45").Exento = TotalGrabado
            mConcep("45").Gravado = mConcep("45").Total - mConcep("45").Exento


        Catch ex As Exception
            ' The message names the concept so the user can tell which formula failed.
            MessageBox.Show("p_45_VALES_DESPENSA_  : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Complement perception for "45A": the captured Cap1 amount, fully taxable and added to
    ''' "PGR1".
    ''' </summary>
    Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mConcep As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Resetting first means an uncaptured concept adds zero to "PGR1" and does not reuse
            ' an earlier Total.
            mConcep("45A").Total = 0
            If mConcep("45A").Capturado Then
                mConcep("45A").Total = mConcep("45A").Cap1
            End If
            ' The whole amount is taxable, so all of it goes to "PGR1" and none to "EXEN".
            mConcep("PGR1").Total += mConcep("45A").Total
            mConcep("45A").Exento = 0
            mConcep("45A").Gravado = mConcep("45A").Total - mConcep("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Disability subsidy for "46": sets Total, Exento and Gravado, but adds nothing to "PGR1" or
    ''' "EXEN".
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            ' When Subsidio_Incap is zero, nothing is changed, so the concept keeps any values it
            ' already holds.
            If gPARAMS02.Subsidio_Incap <> 0 Then
                ' The first nonzero capture wins: Cap1 is days paid at 40% of daily salary (500
                ' salary and 3 days give 600), Cap2 is days at full salary, and Cap3 is a fixed
                ' amount; if all are zero, Total keeps its earlier value.
                If conceptos("46").Cap1 <> 0 Then
                    conceptos("46").Total = trabajador.SueldoDiario * 0.4 * conceptos("46").Cap1
                ElseIf conceptos("46").Cap2 <> 0 Then
                    conceptos("46").Total = trabajador.SueldoDiario * conceptos("46").Cap2
                ElseIf conceptos("46").Cap3 <> 0 Then
                    conceptos("46").Total = conceptos("46").Cap3
                End If
                ' A Subsidio_Incap of exactly 1 makes the whole amount taxable; any other nonzero
                ' value makes it all exempt.
                conceptos("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, conceptos("46").Total)
                conceptos("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, conceptos("46").Total, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net-salary adjustment "50": a captured Cap1 amount, fully taxable and added to "PGR1".
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' With no capture, Total is not reset, so whatever value it already holds still goes
            ' into "PGR1".
            If mConcepto("50").Capturado Then
                mConcepto("50").Total = mConcepto("50").Cap1
            End If
            mConcepto("PGR1").Total += mConcepto("50").Total
            mConcepto("50").Exento = 0
            mConcepto("50").Gravado = mConcepto("50").Total - mConcepto("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reimbursement "56B": the first nonzero of Cap1, Cap2 or Cap3, fully taxable and added to
    ''' "PGR1".
    ''' </summary>
    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Capturado is not checked here; if all three captures are zero, the earlier Total is
            ' kept and still added.
            If mConcepto("56B").Cap1 <> 0 Then
                mConcepto("56B").Total = mConcepto("56B").Cap1
            ElseIf mConcepto("56B").Cap2 <> 0 Then
                mConcepto("56B").Total = mConcepto("56B").Cap2
            ElseIf mConcepto("56B").Cap3 <> 0 Then
                mConcepto("56B").Total = mConcepto("56B").Cap3
            End If
            mConcepto("PGR1").Total += mConcepto("56B").Total
            mConcepto("56B").Exento = 0
            mConcepto("56B").Gravado = mConcepto("56B").Total - mConcepto("56B").Exento
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
#End Region

#Region "deducciones"
    ''' <summary>
    ''' Tax on concepts "31" and "31A" when their Reglamento is 86, found from the marginal rate
    ''' their monthly share adds on top of a 30-day salary base; the sum goes to "51B".
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim Normal As New CLS_IMPUESTOS
            Dim MasDias As New CLS_IMPUESTOS
            Dim Masplus01 As New CLS_IMPUESTOS
            Dim ISPTDiario As Double
            Dim IngresoDiario As Double
            Dim Proporcional As Double
            Dim ingreso As Double

            Dim DiaNormal As Double
            Dim MasDia As Double
            Dim ISPTSextoDia As Double
            Dim ISPT_Proporcional As Double
            Dim Porcentaje As Double

            ' The base is 30 days of daily salary; Normal holds the tax on that base, which each
            ' branch subtracts to isolate the extra tax.
            DiaNormal = mTRABAJADOR.SueldoDiario * 30

            ISPTSextoDia = 0
            'calculo del isr sin considerar la ptu
            Normal.CalculoReglamento113_(DiaNormal)

            ' Only the taxable part of "31" is used: its Total minus the exempt "EX31".
            If conceptos("31").Reglamento = 86 Then
                ingreso = conceptos("31").Total - conceptos("EX31").Total
                ' A yearly amount becomes a monthly share: 3650 / 365 * 30.4 = 304.
                Proporcional = ingreso / 365 * 30.4
                'Calculo del isr agregando la ptu proporcional
                MasDia = DiaNormal + Proporcional
                MasDias.CalculoReglamento113_(MasDia)
                ' The extra tax divided by the share gives a marginal rate; if the extra is 30.4
                ' on 304, the rate is 0.1 and the whole 3650 is taxed at 365.
                ISPTDiario = MasDias.ISPT - Normal.ISPT
                ' A zero share would divide by zero, so it adds nothing instead.
                If Proporcional <> 0 Then
                    IngresoDiario = ISPTDiario / Proporcional
                    ISPTSextoDia = ISPTSextoDia + (ingreso * IngresoDiario)
                Else
                    ISPTSextoDia = ISPTSextoDia + 0
                End If
            Else
                ISPTSextoDia += 0
            End If

            'Diferencia de ptu
            If conceptos("31A").Reglamento = 86 Then
                ' Unlike "31", the full Total of "31A" is used, with no exempt part subtracted;
                ' MasDias is recalculated on the new base.
                ingreso = conceptos("31A").Total
                Proporcional = ingreso / 365 * 30.4
                MasDia = DiaNormal + Proporcional
                MasDias.CalculoReglamento113_(MasDia)
                ISPTDiario = MasDias.ISPT - Normal.ISPT
                If Proporcional <> 0 Then
                    IngresoDiario = ISPTDiario / Proporcional
                    ISPTSextoDia = ISPTSextoDia + (ingreso * IngresoDiario)
                Else
                    ISPTSextoDia = ISPTSextoDia + 0
                End If
            Else
                ISPTSextoDia += 0
            End If

            ' The result replaces "51B" and is not added to "51" here.
            conceptos("51B").Total = ISPTSextoDia
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Tax for the period taken straight from the named table in Periodo.Tabla_Ispt, with no
    ''' projection or accumulation.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc
        Dim mConcep As CLS_COLLECTION_CONCEPTOS
        Dim Periodo As CLS_PERIODO
        Try
            Trabajador = mTRABAJADOR
            mConcep = mCONCEPTOS
            Periodo = mPERIODO
            Dim BaseGravable As Double
            Dim Impuesto As Double
            Dim CantDias As Double
            BaseGravable = mConcep("PGR1").Total
            Dim Subsidio As Double
            Impuesto = 0
            Subsidio = 0
            ' A zero or negative base leaves both tax and credit at zero.
            If BaseGravable > 0 Then
                Impuesto = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, BaseGravable)
                Subsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, BaseGravable)
            End If
            mConcep("IMP1").Total = Impuesto
            mConcep("CRED").Total = Subsidio
            Dim RetCalculado As Double
            ' A positive net goes to "51" and a negative one stays negative in "51A"; a net of
            ' exactly zero leaves both untouched.
            RetCalculado = mConcep("IMP1").Total - mConcep("CRED").Total
            If RetCalculado > 0 Then
                mConcep("51").Total = RetCalculado
                mConcep("51A").Total = 0
            ElseIf RetCalculado < 0 Then
                mConcep("51").Total = 0
                mConcep("51A").Total = RetCalculado
            End If
            ' The "51A" capture is checked last, so if both are captured it wins and "51" ends at
            ' zero; a capture with all Cap values zero keeps the calculated Total.
            If mConcep("51").Capturado Then
                mConcep("51A").Total = 0
                If mConcep("51").Cap1 <> 0 Then
                    mConcep("51").Total = mConcep("51").Cap1
                ElseIf mConcep("51").Cap2 <> 0 Then
                    mConcep("51").Total = mConcep("51").Cap2
                ElseIf mConcep("51").Cap3 <> 0 Then
                    mConcep("51").Total = mConcep("51").Cap3
                End If
            End If
            If mConcep("51A").Capturado Then
                mConcep("51").Total = 0
                If mConcep("51A").Cap1 <> 0 Then
                    mConcep("51A").Total = mConcep("51A").Cap1
                ElseIf mConcep("51A").Cap2 <> 0 Then
                    mConcep("51A").Total = mConcep("51A").Cap2
                ElseIf mConcep("51A").Cap3 <> 0 Then
                    mConcep("51A").Total = mConcep("51A").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Monthly table tax with two modes: on the month's last period it taxes the accumulated month
    ''' and subtracts tax already withheld; otherwise it projects the period to a month and scales
    ''' the tax back to the period's days.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc
        Dim mConcep As CLS_COLLECTION_CONCEPTOS
        Dim Periodo As CLS_PERIODO
        Dim Anuales As CLS_COLLECTION_CONCEPTOS
        Try
            Trabajador = mTRABAJADOR
            mConcep = mCONCEPTOS
            Periodo = mPERIODO
            Anuales = mANUALES
            Dim DiasMes As Double = gPARAMS02.DiasProyecta
            Dim cant_sem As Double
            Dim cant_sem_ant As Double
            Dim TotalSemanas As Double
            ' Days in this period come from five day concepts, and earlier days in the month come
            ' from three accumulated ones; their sum is used only to rescale a month-end credit.
            cant_sem = mConcep("DVIG").Total + mConcep("DPEND").Total + mConcep("DVAC").Total + mConcep("DIASC").Total + mConcep("SEPD").Total
            cant_sem_ant = Anuales("DVIG").AcumuladoMensual + Anuales("DPEND").AcumuladoMensual + Anuales("DVAC").AcumuladoMensual
            TotalSemanas = cant_sem + cant_sem_ant
            Dim DiasM As Double
            Dim TablaCalculo As CLS_TABLAS_IMPUESTOS
            Dim TablaImpuestosAux As CLS_TABLAS_IMPUESTOS
            Dim TablaImp_Aux_2 As CLS_TABLAS_IMPUESTOS
            Dim Calculo_ISPT As Double
            Dim BaseGravada As Double
            Dim LimiteInferior As Double
            Dim CuotaFija As Double
            Dim porcExcedente As Double
            Dim Hacumula As Double
            Dim Subsidio As Double
            Dim Credito As Double
            If mConcep("PGR1").Total > 0 Then
                ' Month-end uses the real monthly total; other periods project salary per day over
                ' DiasMes.
                If Periodo.IsMesFin Then
                    BaseGravada = IIf(cant_sem > 0, Anuales("PGR1").AcumuladoMensual + mConcep("PGR1").Total, 0)
                Else
                    ' Example: 2000 previous plus 2000 current over 8 days with DiasMes 30 gives
                    ' 15000. IIf evaluates both arguments, so with zero days the Double division
                    ' still runs, giving Infinity or NaN rather than an error, and 0 is chosen.
                    BaseGravada = IIf(cant_sem > 0, (Trabajador.PGR1_anterior + mConcep("PGR1").Total) / cant_sem * DiasMes, 0)
                End If
                ' Any nonzero Cap on "PGR1" replaces both the concept Total and the base, whether
                ' or not it is marked Capturado, and it is not projected.
                If mConcep("PGR1").Cap1 <> 0 Then
                    mConcep("PGR1").Total = mConcep("PGR1").Cap1
                    BaseGravada = mConcep("PGR1").Total
                ElseIf mConcep("PGR1").Cap2 <> 0 Then
                    mConcep("PGR1").Total = mConcep("PGR1").Cap2
                    BaseGravada = mConcep("PGR1").Total
                ElseIf mConcep("PGR1").Cap3 <> 0 Then
                    mConcep("PGR1").Total = mConcep("PGR1").Cap3
                    BaseGravada = mConcep("PGR1").Total
                End If

                ' Table 113 gives the tax bracket and table 115 gives the credit amount.
                TablaCalculo = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGravada)
                TablaImpuestosAux = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseGravada)
                TablaImp_Aux_2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGravada)

                LimiteInferior = TablaCalculo.LimiteInferior
                CuotaFija = TablaCalculo.CuotaFija
                porcExcedente = TablaCalculo.Excedente / 100
                ' Example: base 15000, lower limit 10000, 20% and fixed fee 500 give 1500.
                Calculo_ISPT = (BaseGravada - LimiteInferior) * porcExcedente + CuotaFija
                ' Month-end subtracts the "IMP1" already accumulated; otherwise a 1200 monthly tax
                ' over 8 of 30 days becomes 320.
                If Periodo.IsMesFin Then
                    Calculo_ISPT -= Anuales("IMP1").AcumuladoMensual
                Else
                    Calculo_ISPT = Calculo_ISPT / DiasMes * cant_sem
                End If
                mConcep("IMP1").Total = Calculo_ISPT

                ' IMP1 overrides need Capturado, unlike the PGR1 and CRED overrides.
                If mConcep("IMP1").Capturado Then
                    If mConcep("IMP1").Cap1 <> 0 Then
                        mConcep("IMP1").Total = mConcep("IMP1").Cap1
                    ElseIf mConcep("IMP1").Cap2 <> 0 Then
                        mConcep("IMP1").Total = mConcep("IMP1").Cap2
                    ElseIf mConcep("IMP1").Cap3 <> 0 Then
                        mConcep("IMP1").Total = mConcep("IMP1").Cap3
                    End If
                End If
                mConcep("SUBS").Total = 0
                ' The credit is the fixed fee from table 115, adjusted in the same two ways as the
                ' tax.
                Hacumula = TablaImp_Aux_2.CuotaFija
                If Periodo.IsMesFin Then
                    Hacumula -= Anuales("CRED").AcumuladoMensual
                Else
                    Hacumula = Hacumula / DiasMes * cant_sem
                End If
                mConcep("CRED").Total = Hacumula

                ' CRED captures apply whenever a Cap is nonzero, even if not marked Capturado.
                If mConcep("CRED").Cap1 <> 0 Then
                    mConcep("CRED").Total = mConcep("CRED").Cap1
                ElseIf mConcep("CRED").Cap2 <> 0 Then
                    mConcep("CRED").Total = mConcep("CRED").Cap2
                ElseIf mConcep("CRED").Cap3 <> 0 Then
                    mConcep("CRED").Total = mConcep("CRED").Cap3
                End If

            Else
                ' With no taxable income, tax and credits are cleared, so the net below is zero
                ' and "51" and "51A" keep their earlier values.
                mConcep("IMP1").Total = 0
                mConcep("SUBS").Total = 0
                mConcep("CRED").Total = 0
            End If

            Dim RetCalculado As Double
            ' "SUBS" is always zero at this point, so the net is tax minus credit.
            RetCalculado = mConcep("IMP1").Total - (mConcep("SUBS").Total + mConcep("CRED").Total)

            If RetCalculado > 0 Then
                mConcep("51").Total = RetCalculado
                mConcep("51A").Total = 0
            ElseIf RetCalculado < 0 Then
                mConcep("51").Total = 0
                mConcep("51A").Total = RetCalculado
            End If
            ' A negative month-end net is spread over the month's total days: -300 with 15 of 30
            ' days becomes -150.
            If Periodo.IsMesFin = True And mConcep("51A").Total < 0 Then
                mConcep("51A").Total = mConcep("51A").Total / DiasMes * TotalSemanas
            End If
            ' Same capture order as the table method: "51A" is checked last and wins.
            If mConcep("51").Capturado Then
                mConcep("51A").Total = 0
                If mConcep("51").Cap1 <> 0 Then
                    mConcep("51").Total = mConcep("51").Cap1
                ElseIf mConcep("51").Cap2 <> 0 Then
                    mConcep("51").Total = mConcep("51").Cap2
                ElseIf mConcep("51").Cap3 <> 0 Then
                    mConcep("51").Total = mConcep("51").Cap3
                End If
            End If
            If mConcep("51A").Capturado Then
                mConcep("51").Total = 0
                If mConcep("51A").Cap1 <> 0 Then
                    mConcep("51A").Total = mConcep("51A").Cap1
                ElseIf mConcep("51A").Cap2 <> 0 Then
                    mConcep("51A").Total = mConcep("51A").Cap2
                ElseIf mConcep("51A").Cap3 <> 0 Then
                    mConcep("51A").Total = mConcep("51A").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Projected tax: taxable income is extended over the remaining periods of the month, taxed on
    ''' that total minus what was already withheld, then split evenly over those periods.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc
        Dim mConcep As CLS_COLLECTION_CONCEPTOS
        Dim Periodo As CLS_PERIODO
        Dim Anuales As CLS_COLLECTION_CONCEPTOS
        Try
            Trabajador = mTRABAJADOR
            mConcep = mCONCEPTOS
            Periodo = mPERIODO
            Anuales = mANUALES

            ' Example: 4 periods in the month with the current one second gives 3 periods left;
            ' results below 1 are raised to 1 so the divisions below stay valid.
            Dim MesesMasAdelante As Int32 = Periodo.SecuenciasMes - Periodo.SecuenciaActual + 1
            If MesesMasAdelante <= 0 Then
                MesesMasAdelante = 1
            End If

            Dim CredAcumulado As Double
            Dim PercepAcumulado As Double
            ' A captured Cap1 is taken as the whole projected income and also replaces the "PGR1"
            ' Total.
            If mConcep("PGR1").Capturado Then
                mConcep("PGR1").Total = mConcep("PGR1").Cap1
                PercepAcumulado = mConcep("PGR1").Total
            Else
                ' Example: 5000 this period, 3 periods left and 10000 accumulated give 25000.
                PercepAcumulado = mConcep("PGR1").Total * MesesMasAdelante + Anuales("PGR1").AcumuladoMensual
            End If

            Dim TablaCalculo As CLS_TABLAS_IMPUESTOS
            Dim TablaImpuestosAux As CLS_TABLAS_IMPUESTOS
            Dim TablaImp_Aux_2 As CLS_TABLAS_IMPUESTOS

            Dim Calcular_Impuesto As Double
            Dim LimiteInferior As Double
            Dim CuotaFija As Double
            Dim CuotaFijaSub As Double
            Dim porcExcedent As Double

            ' The check uses the "PGR1" Total after any capture, so a captured zero clears tax and
            ' credits.
            If mConcep("PGR1").Total > 0 Then  'importe gravable mayor a cero
                TablaCalculo = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PercepAcumulado)
                TablaImpuestosAux = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PercepAcumulado)
                TablaImp_Aux_2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PercepAcumulado)

                If mConcep("IMP1").Capturado Then
                    mConcep("IMP1").Total = mConcep("IMP1").Cap1
                Else
                    ' The names are swapped here: Calcular_Impuesto holds the lower limit and
                    ' LimiteInferior holds the computed tax.
                    Calcular_Impuesto = TablaCalculo.LimiteInferior
                    CuotaFija = TablaCalculo.CuotaFija
                    porcExcedent = TablaCalculo.Excedente / 100
                    LimiteInferior = (PercepAcumulado - Calcular_Impuesto) * porcExcedent + CuotaFija
                    ' Subtracting tax already accumulated this month leaves the amount still owed
                    ' for the rest of it.
                    mConcep("IMP1").Total = LimiteInferior - mANUALES("IMP1").AcumuladoMensual
                End If

                If mConcep("CRED").Capturado Then
                    mConcep("CRED").Total = mConcep("CRED").Cap1
                Else
                    ' The credit is the table-115 fixed fee minus credit already accumulated.
                    CuotaFijaSub = TablaImp_Aux_2.CuotaFija
                    mConcep("CRED").Total = CuotaFijaSub - mANUALES("CRED").AcumuladoMensual

                End If

                ' Both are split over the remaining periods, including captured Cap1 values: 3000
                ' tax minus 1500 withheld, over 3 periods, gives 500 now.
                mConcep("IMP1").Total = mConcep("IMP1").Total / MesesMasAdelante
                mConcep("CRED").Total = mConcep("CRED").Total / MesesMasAdelante
            Else
                mConcep("IMP1").Total = 0
                mConcep("CRED").Total = 0
                mConcep("SUBS").Total = 0
            End If

            Dim RetCalculado As Double
            ' "SUBS" is not part of this net; zero leaves "51" and "51A" untouched.
            RetCalculado = mConcep("IMP1").Total - mConcep("CRED").Total
            If RetCalculado > 0 Then
                mConcep("51").Total = RetCalculado
                mConcep("51A").Total = 0
            ElseIf RetCalculado < 0 Then
                mConcep("51").Total = 0
                mConcep("51A").Total = RetCalculado
            End If

            ' A captured "51" clears "51A" after taking its value; "51A" is checked last, so it
            ' wins when both are captured.
            If mConcep("51").Capturado Then
                If mConcep("51").Cap1 <> 0 Then
                    mConcep("51").Total = mConcep("51").Cap1
                ElseIf mConcep("51").Cap2 <> 0 Then
                    mConcep("51").Total = mConcep("51").Cap2
                ElseIf mConcep("51").Cap3 <> 0 Then
                    mConcep("51").Total = mConcep("51").Cap3
                End If
                mConcep("51A").Total = 0
            End If
            If mConcep("51A").Capturado Then
                If mConcep("51A").Cap1 <> 0 Then
                    mConcep("51A").Total = mConcep("51A").Cap1
                ElseIf mConcep("51A").Cap2 <> 0 Then
                    mConcep("51A").Total = mConcep("51A").Cap2
                ElseIf mConcep("51A").Cap3 <> 0 Then
                    mConcep("51A").Total = mConcep("51A").Cap3
                End If
                mConcep("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

End Class
