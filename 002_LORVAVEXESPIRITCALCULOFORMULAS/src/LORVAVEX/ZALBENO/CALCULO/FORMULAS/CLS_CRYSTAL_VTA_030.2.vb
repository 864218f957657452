' Calculates payroll concepts for one worker and one period: pantry vouchers and their complement,
' incapacity subsidy, captured adjustments, a per-regulation withholding on profit sharing and
' bonuses, and three ways of computing the income tax. Every method reads and writes entries of
' the concept collection passed in, indexed by code strings. Monthly amounts already posted come
' from the second collection's AcumuladoMensual. Several methods add into PSGR or PGR1, which
' d_51_ISPT_ and d_51_ISPT_Proyecta later read as the taxable base, so those methods must run
' first for their amounts to be taxed. Captured values (Capturado, Cap1 to Cap3) override computed
' ones. Each method catches its own exceptions and shows a message box instead of rethrowing, so a
' failure can leave the collection partly updated.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO
Imports LORVAVEX.DATOS
Imports System.Data.SqlClient
Imports System.Windows.Forms

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_CRYSTAL_VTA_030
        Implements I_FORMULARIO

        ''' <summary>
        ''' Splits the voucher amount for concept 45 into an exempt part, capped by the monthly
        ''' exemption still available, and a taxable part added to PSGR. The result is written only
        ''' when the amount is positive, so a zero or negative amount leaves every touched concept
        ''' unchanged. The function has no declared type and no Return, so it returns Nothing.
        ''' </summary>
        Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Dim mPERIODOS_CALCULO As CLS_PERIODO = mPERIODO
            Dim ELTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            Try
                Dim mCONCEPTOS_A_CALCULAR As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mAUXILIAR As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim TotalDias As Double = 0
                Dim AcumuladoMes As Double
                Dim Total As Double
                Dim UMA As Double
                Dim impuesto As Double
                Dim Exento As Double

                ' Days counted in this period. DIASO is added here and again through the
                ' subtraction below. For example, DVIG 15, DAUS 2 and DIASO 1 give 15 + 1 − (2 −
                ' 1) = 15.
                TotalDias = mCONCEPTOS_A_CALCULAR("DVIG").Total +
                            mCONCEPTOS_A_CALCULAR("DVAC").Total +
                            mCONCEPTOS_A_CALCULAR("SEPD").Total +
                            mCONCEPTOS_A_CALCULAR("DPEND").Total +
                            mCONCEPTOS_A_CALCULAR("DIASO").Total

                TotalDias = TotalDias - (mCONCEPTOS_A_CALCULAR("DAUS").Total - mCONCEPTOS_A_CALCULAR("DIASO").Total)

                ' A hire date inside the period replaces the whole day count with calendar days
                ' from hire to period end, inclusive, so absences are ignored. For example, hired
                ' on the 10th with the period ending on the 15th gives 6.
                If ELTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And ELTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                    TotalDias = Microsoft.VisualBasic.DateDiff(DateInterval.Day, ELTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                End If

                ' The same day formula is applied to the amounts already posted this month, taken
                ' from the monthly accumulation collection.
                AcumuladoMes = mAUXILIAR("DVIG").AcumuladoMensual +
                               mAUXILIAR("DVAC").AcumuladoMensual +
                               mAUXILIAR("SEPD").AcumuladoMensual +
                               mAUXILIAR("DPEND").AcumuladoMensual +
                               mAUXILIAR("DIASO").AcumuladoMensual

                AcumuladoMes = AcumuladoMes - (mAUXILIAR("DAUS").AcumuladoMensual - mAUXILIAR("DIASO").AcumuladoMensual)

                Total = TotalDias + AcumuladoMes

                Dim Dias_del_Mes As Integer = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
                ' IIf evaluates both parameter values before choosing. The flag must be exactly
                ' "SI" to use the daily UMA. Any other text picks the minimum wage.
                UMA = IIf(mCONCEPTOS_A_CALCULAR("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Daily unit for the exemption ceiling. It is chosen by a separate flag,
                ' Exento_UMA, rather than by AplicaUma.
                Dim ValesDespensa As Double = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Ceiling on the amount when it is not captured: 15 days plus the DPEND days of
                ' the period, at the daily rate chosen above. For example, a rate of 100 and 0
                ' DPEND days give 1,500.
                Dim impuestoMaximo As Double = UMA * (15 + mCONCEPTOS_A_CALCULAR("DPEND").Total)
                ' Monthly exemption room is 30 daily units minus what EX49 has already exempted
                ' this month, floored at zero. For example, 100 × 30 = 3,000, minus 1,000 already
                ' exempt, leaves 2,000.
                Dim sumas As Double = ValesDespensa * 30
                sumas = sumas - mAUXILIAR("EX49").AcumuladoMensual
                sumas = IIf(sumas <= 0, 0, sumas)

                impuesto = 0
                ' A captured amount comes from Cap1 with no upper ceiling. Only its exempt part is
                ' limited by the remaining monthly room.
                If mCONCEPTOS_A_CALCULAR("45").Capturado Then
                    If mCONCEPTOS_A_CALCULAR("45").Cap1 <> 0 Then
                        impuesto = mCONCEPTOS_A_CALCULAR("45").Cap1
                    Else
                        impuesto = 0
                    End If
                    If impuesto > sumas Then
                        Exento = sumas
                    Else
                        Exento = impuesto
                    End If
                Else
                    ' With no capture, impuesto is still 0 from the assignment above. The ceiling
                    ' and room checks therefore keep it at 0, and the writes below are skipped.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If (mPERIODO.IsMesFin = True) Then
                            impuesto = 0
                        End If
                    End If

                    If impuesto > impuestoMaximo Then
                        impuesto = impuestoMaximo
                    End If
                    If impuesto > sumas Then
                        Exento = sumas
                    Else
                        Exento = impuesto
                    End If
                End If

                ' For example, a captured 2,500 with 2,000 of room gives Exento 2,000, concepts 49
                ' and EX49 at 2,000, and 500 added to PSGR. EX49 is assigned, not added, so the
                ' next period sees it through the monthly accumulation.
                If impuesto > 0 Then
                    mCONCEPTOS_A_CALCULAR("45").Total = impuesto
                    mCONCEPTOS_A_CALCULAR("45").Exento = Exento
                    mCONCEPTOS_A_CALCULAR("49").Total = Exento
                    mCONCEPTOS_A_CALCULAR("EX49").Total = Exento

                    ' This adds to PSGR, so running the method twice in one calculation counts the
                    ' taxable part twice.
                    mCONCEPTOS_A_CALCULAR("PSGR").Total += (mCONCEPTOS_A_CALCULAR("45").Total - mCONCEPTOS_A_CALCULAR("45").Exento)
                End If
            Catch ex As Exception
                ' ELTRABAJADOR is declared before Try, so the worker key is available here.
                MessageBox.Show("p_45_VALES_DESPENSA_ (" & ELTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Prorates a captured monthly amount for concept 45A to the days of the period and marks
        ''' it fully taxable. Without a capture, the concept ends at zero. Unlike concept 45, it
        ''' does not add into PSGR or PGR1.
        ''' </summary>
        Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try

                Dim mCONCEPTOS_A_CALCULAR As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim elTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim mAUXILIAR As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPERIODOS_CALCULO As CLS_PERIODO = mPERIODO

                ' Resets 45A first, so a period without a capture or with a failure partway
                ' through does not keep an earlier total.
                mCONCEPTOS_A_CALCULAR("45A").Total = 0

                Dim TotalDias, AcumuladoMes, Total As Double
                elTrabajador.LoadKardexBasico()

                Dim Dias_del_Mes As Double = DateTime.DaysInMonth(mPERIODOS_CALCULO.FechaInicial.Year, mPERIODOS_CALCULO.FechaInicial.Month)

                ' Here absences are subtracted and DIASO is added once. For example, DVIG 15, DAUS
                ' 2 and DIASO 1 give 14.
                TotalDias = mCONCEPTOS_A_CALCULAR("DVIG").Total +
                            mCONCEPTOS_A_CALCULAR("DVAC").Total +
                            mCONCEPTOS_A_CALCULAR("SEPD").Total +
                            mCONCEPTOS_A_CALCULAR("DPEND").Total

                TotalDias -= mCONCEPTOS_A_CALCULAR("DAUS").Total
                TotalDias += mCONCEPTOS_A_CALCULAR("DIASO").Total

                AcumuladoMes = mAUXILIAR("DVIG").AcumuladoMensual +
                               mAUXILIAR("DVAC").AcumuladoMensual +
                               mAUXILIAR("SEPD").AcumuladoMensual +
                               mAUXILIAR("DPEND").AcumuladoMensual

                AcumuladoMes -= mAUXILIAR("DAUS").AcumuladoMensual
                AcumuladoMes += mAUXILIAR("DIASO").AcumuladoMensual

                Total = TotalDias + AcumuladoMes
                Dim UMA As Double = IIf(mCONCEPTOS_A_CALCULAR("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim Total_Sueldo As Double = UMA * TotalDias

                ' Cap1 is read as a 30-day monthly amount. For example, Cap1 600 over 15 days
                ' gives 600 / 30 × 15 = 300. The worker category does not change the result.
                If mCONCEPTOS_A_CALCULAR("45A").Capturado = True Then
                    If elTrabajador.CategoriaFactor.Trim = "C" Then
                        mCONCEPTOS_A_CALCULAR("45A").Total = (mCONCEPTOS_A_CALCULAR("45A").Cap1 / 30) * TotalDias
                    Else
                        mCONCEPTOS_A_CALCULAR("45A").Total = (mCONCEPTOS_A_CALCULAR("45A").Cap1 / 30) * TotalDias
                    End If

                End If

                ' No part is exempt, so Gravado equals Total whether or not an amount was
                ' captured.
                mCONCEPTOS_A_CALCULAR("45A").Exento = 0
                mCONCEPTOS_A_CALCULAR("45A").Gravado = mCONCEPTOS_A_CALCULAR("45A").Total - mCONCEPTOS_A_CALCULAR("45A").Exento

            Catch ex As Exception
                MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets the incapacity subsidy for concept 46 from the first nonzero capture field. Then
        ''' the global Subsidio_Incap mode makes it fully taxable or fully exempt. A mode of 0 skips
        ''' the whole method and leaves concept 46 as it was.
        ''' </summary>
        Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim mCONCEPTOS_A_CALCULAR As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim elTrabajador As CLS_TRABAJADORc = mTRABAJADOR

                If gPARAMS02.Subsidio_Incap <> 0 Then
                    ' Cap1 holds days paid at 40% of the daily salary. For example, a salary of
                    ' 500 and 3 days give 600. Cap2 holds days at the full daily salary. Cap3
                    ' holds a fixed amount. If all three are zero, Total keeps its prior value.
                    If mCONCEPTOS_A_CALCULAR("46").Cap1 <> 0 Then
                        mCONCEPTOS_A_CALCULAR("46").Total = elTrabajador.SueldoDiario * 0.4 * mCONCEPTOS_A_CALCULAR("46").Cap1
                    ElseIf mCONCEPTOS_A_CALCULAR("46").Cap2 <> 0 Then
                        mCONCEPTOS_A_CALCULAR("46").Total = elTrabajador.SueldoDiario * mCONCEPTOS_A_CALCULAR("46").Cap2
                    ElseIf mCONCEPTOS_A_CALCULAR("46").Cap3 <> 0 Then
                        mCONCEPTOS_A_CALCULAR("46").Total = mCONCEPTOS_A_CALCULAR("46").Cap3
                    End If

                    ' Modes 1 (taxable) and 2 (exempt) are the only ones handled. Any other
                    ' nonzero mode sets Total but leaves Exento and Gravado untouched.
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        mCONCEPTOS_A_CALCULAR("46").Exento = 0
                        mCONCEPTOS_A_CALCULAR("46").Gravado = mCONCEPTOS_A_CALCULAR("46").Total
                    End If

                    If gPARAMS02.Subsidio_Incap = 2 Then
                        mCONCEPTOS_A_CALCULAR("46").Exento = mCONCEPTOS_A_CALCULAR("46").Total
                        mCONCEPTOS_A_CALCULAR("46").Gravado = 0
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Takes the net salary adjustment for concept 50 from the first nonzero capture field,
        ''' adds it to PGR1 and marks it fully taxable.
        ''' </summary>
        Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim mCONCEPTOS_A_CALCULAR As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                Dim TotalDias, AcumuladoMes As Double
                Dim Dias_Mes As Integer
                Dim PAREJA_TOTAL, CreditoSobreSueldo As Double

                ' Only the first nonzero field counts. If all are zero, Total keeps whatever value
                ' it already had, and that value is still added to PGR1 below.
                If mCONCEPTOS_A_CALCULAR("50").Cap1 <> 0 Then
                    mCONCEPTOS_A_CALCULAR("50").Total = mCONCEPTOS_A_CALCULAR("50").Cap1
                ElseIf mCONCEPTOS_A_CALCULAR("50").Cap2 <> 0 Then
                    mCONCEPTOS_A_CALCULAR("50").Total = mCONCEPTOS_A_CALCULAR("50").Cap2
                ElseIf mCONCEPTOS_A_CALCULAR("50").Cap3 <> 0 Then
                    mCONCEPTOS_A_CALCULAR("50").Total = mCONCEPTOS_A_CALCULAR("50").Cap3
                End If

                ' Adds into the taxable base read by the ISR methods, so this method must run
                ' before them, and only once per calculation.
                mCONCEPTOS_A_CALCULAR("PGR1").Total += mCONCEPTOS_A_CALCULAR("50").Total

                mCONCEPTOS_A_CALCULAR("50").Exento = 0
                mCONCEPTOS_A_CALCULAR("50").Gravado = mCONCEPTOS_A_CALCULAR("50").Total - mCONCEPTOS_A_CALCULAR("50").Exento
            Catch ex As Exception
                MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same pattern as concept 50 for concept 56B: the first nonzero capture field becomes
        ''' Total, is added to PGR1 and is fully taxable.
        ''' </summary>
        Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim mCONCEPTOS_A_CALCULAR As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If mCONCEPTOS_A_CALCULAR("56B").Cap1 <> 0 Then
                    mCONCEPTOS_A_CALCULAR("56B").Total = mCONCEPTOS_A_CALCULAR("56B").Cap1
                ElseIf mCONCEPTOS_A_CALCULAR("56B").Cap2 <> 0 Then
                    mCONCEPTOS_A_CALCULAR("56B").Total = mCONCEPTOS_A_CALCULAR("56B").Cap2
                ElseIf mCONCEPTOS_A_CALCULAR("56B").Cap3 <> 0 Then
                    mCONCEPTOS_A_CALCULAR("56B").Total = mCONCEPTOS_A_CALCULAR("56B").Cap3
                End If

                ' This is an addition to the shared PGR1 total, so calling the method again in one
                ' calculation adds the amount again.
                mCONCEPTOS_A_CALCULAR("PGR1").Total += mCONCEPTOS_A_CALCULAR("56B").Total

                mCONCEPTOS_A_CALCULAR("56B").Exento = 0
                mCONCEPTOS_A_CALCULAR("56B").Gravado = mCONCEPTOS_A_CALCULAR("56B").Total - mCONCEPTOS_A_CALCULAR("56B").Exento
            Catch ex As Exception
                MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Copies Cap1 into concept 890Z only when it is captured. Otherwise its Total is left as
        ''' it was and nothing is added to any base.
        ''' </summary>
        Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim elTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim mCONCEPTOS_A_CALCULAR As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If mCONCEPTOS_A_CALCULAR("890Z").Capturado = True Then mCONCEPTOS_A_CALCULAR("890Z").Total = mCONCEPTOS_A_CALCULAR("890Z").Cap1
            Catch ex As Exception
                MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Copies Cap1 into concept 590Z only when it is captured. Otherwise its Total is left
        ''' untouched.
        ''' </summary>
        Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim elTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim mCONCEPTOS_A_CALCULAR As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If mCONCEPTOS_A_CALCULAR("590Z").Capturado = True Then mCONCEPTOS_A_CALCULAR("590Z").Total = mCONCEPTOS_A_CALCULAR("590Z").Cap1
            Catch ex As Exception
                MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Computes the extra withholding for concept 51B on profit sharing (08A) and bonuses (31,
        ''' 31A) whose Reglamento is 86. Each amount is spread to a monthly share of amount / 365 ×
        ''' 30.4. The tax is recomputed on the 30-day salary plus that share. The increase over the
        ''' tax on salary alone, divided by the share, gives a rate that is applied to the full
        ''' amount. The results are summed and floored at zero.
        ''' </summary>
        Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' These objects are created outside Try, so a failure here is not caught below.
            ' Bonos113NuevoSueldo is recalculated for each item, and its ISPT is read right after
            ' each call.
            Dim SinBonos113NiPTU As New CLS_IMPUESTOS
            Dim Bonos113NuevoSueldo As New CLS_IMPUESTOS
            Dim PTUNuevoSueldo As New CLS_IMPUESTOS

            Try
                Dim mCONCEPTOS_A_CALCULAR As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim Bonos113 As Double
                Dim PTU As Double
                Dim Sueldo As Double
                Dim PTUDividido As Double
                Dim TotalISRProvisional As Double
                Dim Total86Bonos113 As Double
                Dim Total86PTU As Double

                Dim DTO113 As Double
                Dim DTO113PorUnDia As Double
                Dim Obtener113SobreSueldo As Double
                Dim DiasDelMes As Integer

                DiasDelMes = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)

                Sueldo = mTRABAJADOR.SueldoDiario * 30

                Total86Bonos113 = 0 : Total86PTU = 0
                ' The baseline tax on salary alone is computed before the capture check and is
                ' shared by all three items below.
                SinBonos113NiPTU.CalculoReglamento113SinSubsEmp_(Sueldo)

                ' A captured 51B replaces the whole computation.
                If mCONCEPTOS_A_CALCULAR("51B").Capturado = True Then
                    mCONCEPTOS_A_CALCULAR("51B").Total = mCONCEPTOS_A_CALCULAR("51B").Cap1
                Else

                    If mCONCEPTOS_A_CALCULAR("08A").Reglamento = 86 Then
                        PTU = mCONCEPTOS_A_CALCULAR("08A").Total
                        ' For example, a salary of 300 per day gives 9,000. PTU 10,000 gives a
                        ' share of 832.88. If the tax rises by 150, the rate is 0.1801 and the
                        ' withholding is 1,801.
                        PTUDividido = PTU / 365 * 30.4
                        Sueldo = mTRABAJADOR.SueldoDiario * 30 + PTUDividido
                        Bonos113NuevoSueldo.CalculoReglamento113SinSubsEmp_(Sueldo)
                        TotalISRProvisional = Bonos113NuevoSueldo.ISPT - SinBonos113NiPTU.ISPT
                        ' A zero share (zero PTU) would make the rate a division by zero, so that
                        ' case yields 0.
                        If PTUDividido <> 0 Then
                            Obtener113SobreSueldo = TotalISRProvisional / PTUDividido
                            Total86PTU = PTU * Obtener113SobreSueldo
                        Else : Total86PTU = 0
                        End If
                    Else
                        Total86PTU = 0
                    End If

                    If mCONCEPTOS_A_CALCULAR("31").Reglamento = 86 Then
                        ' Only the part of concept 31 not exempted by EX31 is spread and taxed.
                        Bonos113 = mCONCEPTOS_A_CALCULAR("31").Total - mCONCEPTOS_A_CALCULAR("EX31").Total
                        DTO113 = Bonos113 / 365 * 30.4
                        Sueldo = mTRABAJADOR.SueldoDiario * 30 + DTO113
                        Bonos113NuevoSueldo.CalculoReglamento113SinSubsEmp_(Sueldo)
                        TotalISRProvisional = Bonos113NuevoSueldo.ISPT - SinBonos113NiPTU.ISPT
                        If DTO113 <> 0 Then
                            Obtener113SobreSueldo = TotalISRProvisional / DTO113
                            Total86Bonos113 += Bonos113 * Obtener113SobreSueldo
                        Else : Total86Bonos113 += 0
                        End If
                    Else
                        Total86Bonos113 += 0
                    End If

                    If mCONCEPTOS_A_CALCULAR("31A").Reglamento = 86 Then
                        ' For 31A the whole total is used, with no exempt part subtracted.
                        Bonos113 = mCONCEPTOS_A_CALCULAR("31A").Total
                        DTO113 = Bonos113 / 365 * 30.4
                        Sueldo = mTRABAJADOR.SueldoDiario * 30 + DTO113
                        Bonos113NuevoSueldo.CalculoReglamento113SinSubsEmp_(Sueldo)
                        TotalISRProvisional = Bonos113NuevoSueldo.ISPT - SinBonos113NiPTU.ISPT
                        If DTO113 <> 0 Then
                            Obtener113SobreSueldo = TotalISRProvisional / DTO113
                            Total86Bonos113 += Bonos113 * Obtener113SobreSueldo
                        Else : Total86Bonos113 += 0
                        End If
                    Else
                        Total86Bonos113 += 0
                    End If

                    mCONCEPTOS_A_CALCULAR("51B").Total = Total86Bonos113 + Total86PTU
                    ' The baseline and the recomputed tax can give a negative sum, so 51B is
                    ' floored at zero.
                    If mCONCEPTOS_A_CALCULAR("51B").Total < 0 Then
                        mCONCEPTOS_A_CALCULAR("51B").Total = 0
                    End If

                End If

            Catch ex As Exception
                MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Delegates entirely to CalculaISRNominaSegunTabla. Overridable lets a derived formula
        ''' class replace it, and this wrapper only turns exceptions into a message box.
        ''' </summary>
        Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Computes the ISR for the period from table 113 and the employment credit from table 115.
        ''' It nets them into 51 (tax to withhold) or 51A (negative net). At month end it reconciles
        ''' with amounts already posted this month and may move a negative tax into refund concept
        ''' 800. Captures of 51 or 51A take priority at the end.
        ''' </summary>
        Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

            ' Declared outside Try so the worker key can be shown in the handler.
            Dim elTrabajador As CLS_TRABAJADORc = Nothing
            Try
                elTrabajador = mTRABAJADOR
                Dim mCONCEPTOS_A_CALCULAR As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPERIODOS_CALCULO As CLS_PERIODO = mPERIODO
                Dim mAUXILIAR As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mTABLA113 As DataTable

                Dim PAREJA_CPTO, PAREJA_TOTAL, D114, CreditoSobreSueldo As Double
                Dim D100, D1 As Double

                Dim mTABLASISR113 As CLS_TABLAS_IMPUESTOS
                Dim mTABLASISR114 As CLS_TABLAS_IMPUESTOS
                Dim mTABLASISR115 As CLS_TABLAS_IMPUESTOS

                Dim TotalISR As Double
                Dim Credito As Double

                Dim Dias_Total_ISR_Nomina As Double

                ' Days the period base is projected to. These are also the days used to scale the
                ' monthly tax and credit back down to the period.
                Dias_Total_ISR_Nomina = gPARAMS02.DiasProyecta

                ' This day count uses DIASC, not DIASO, and subtracts absences.
                Dim TotalDias = mCONCEPTOS_A_CALCULAR("DVIG").Total +
                                    mCONCEPTOS_A_CALCULAR("SEPD").Total +
                                    mCONCEPTOS_A_CALCULAR("DPEND").Total +
                                    mCONCEPTOS_A_CALCULAR("DVAC").Total +
                                    mCONCEPTOS_A_CALCULAR("DIASC").Total

                TotalDias -= mCONCEPTOS_A_CALCULAR("DAUS").Total

                Dim AcumuladoDias = mAUXILIAR("DVIG").AcumuladoMensual +
                                        mAUXILIAR("SEPD").AcumuladoMensual +
                                        mAUXILIAR("DPEND").AcumuladoMensual +
                                        mAUXILIAR("DVAC").AcumuladoMensual +
                                        mAUXILIAR("DIASC").AcumuladoMensual

                AcumuladoDias -= mAUXILIAR("DAUS").AcumuladoMensual

                Dim DiasTotal As Double = AcumuladoDias + TotalDias
                Dim Total As Double

                ' Tax is computed only when the current period has a positive taxable base in PGR1
                ' plus PSGR. Otherwise IMP1, SUBS and CRED are zeroed.
                If (mCONCEPTOS_A_CALCULAR("PGR1").Total + mCONCEPTOS_A_CALCULAR("PSGR").Total) > 0 Then

                    ' At month end the base is the real monthly taxable total. Otherwise the
                    ' month-to-date total is divided by the month-to-date days and scaled to
                    ' DiasProyecta. For example, 6,000 over 15 days with DiasProyecta 30.4 gives
                    ' 12,160.
                    If mPERIODOS_CALCULO.IsMesFin = True Then
                        Total = IIf(TotalDias > 0, mAUXILIAR("PGR1").AcumuladoMensual +
                                                    mCONCEPTOS_A_CALCULAR("PGR1").Total +
                                                    mAUXILIAR("PSGR").AcumuladoMensual +
                                                    mCONCEPTOS_A_CALCULAR("PSGR").Total, 0)
                    Else
                        ' IIf evaluates both values, so this division runs even when TotalDias is
                        ' not positive. A Double division by zero gives infinity or NaN rather
                        ' than an error, and that result is discarded for 0.
                        Total = IIf(TotalDias > 0, ((mAUXILIAR("PGR1").AcumuladoMensual +
                                                    mCONCEPTOS_A_CALCULAR("PGR1").Total +
                                                    mAUXILIAR("PSGR").AcumuladoMensual +
                                                    mCONCEPTOS_A_CALCULAR("PSGR").Total) / DiasTotal * Dias_Total_ISR_Nomina), 0)
                    End If

                    ' The first nonzero PGR1 capture replaces both the concept and the base. That
                    ' base is used as the monthly amount with no projection.
                    If mCONCEPTOS_A_CALCULAR("PGR1").Cap1 <> 0 Then
                        mCONCEPTOS_A_CALCULAR("PGR1").Total = mCONCEPTOS_A_CALCULAR("PGR1").Cap1
                        Total = mCONCEPTOS_A_CALCULAR("PGR1").Total
                    ElseIf mCONCEPTOS_A_CALCULAR("PGR1").Cap2 <> 0 Then
                        mCONCEPTOS_A_CALCULAR("PGR1").Total = mCONCEPTOS_A_CALCULAR("PGR1").Cap2
                        Total = mCONCEPTOS_A_CALCULAR("PGR1").Total
                    ElseIf mCONCEPTOS_A_CALCULAR("PGR1").Cap3 <> 0 Then
                        mCONCEPTOS_A_CALCULAR("PGR1").Total = mCONCEPTOS_A_CALCULAR("PGR1").Cap3
                        Total = mCONCEPTOS_A_CALCULAR("PGR1").Total
                    End If

                    ' Each lookup returns the table row for the base. Only rows 113 and 115 are
                    ' read below.
                    mTABLASISR113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Total)
                    mTABLASISR114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Total)
                    mTABLASISR115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Total)
                    Dim V1 As Double = mTABLASISR113.LimiteInferior
                    Dim V2 As Double = mTABLASISR113.CuotaFija
                    Dim V3 As Double = mTABLASISR113.Excedente / 100
                    ' Marginal tax: the excess over the row's lower limit times the rate percent,
                    ' plus the fixed fee. For example, with a hypothetical row of lower limit
                    ' 10,000, fixed fee 1,000 and rate 21.36%, a base of 12,160 gives 1,461.38.
                    Dim V4 As Double = (Total - V1) * V3 + V2
                    Dim V9 As Double

                    ' At month end the period tax is the monthly tax minus IMP1 already posted
                    ' this month. Otherwise the monthly tax is scaled to period days. For example,
                    ' 1,461.38 / 30.4 × 15 = 721.08.
                    If mPERIODOS_CALCULO.IsMesFin = True Then
                        V9 = V4 - mAUXILIAR("IMP1").AcumuladoMensual
                    Else
                        V9 = (V4 / Dias_Total_ISR_Nomina * TotalDias)
                    End If
                    mCONCEPTOS_A_CALCULAR("IMP1").Total = V9
                    If mCONCEPTOS_A_CALCULAR("IMP1").Capturado = True Then mCONCEPTOS_A_CALCULAR("IMP1").Total = mCONCEPTOS_A_CALCULAR("IMP1").Cap1
                    mCONCEPTOS_A_CALCULAR("SUBS").Total = 0

                    ' The credit is the fixed fee of the table 115 row, read as a monthly amount.
                    ' At month end, the credit already posted is subtracted and the rest is
                    ' prorated over the period's Dias. Otherwise it is scaled like the tax. For
                    ' example, 400 / 30.4 × 15 = 197.37.
                    Credito = mTABLASISR115.CuotaFija
                    If mPERIODOS_CALCULO.IsMesFin = True Then
                        Credito = Credito - mAUXILIAR.Item("CRED").AcumuladoMensual
                        Credito = (Credito / mPERIODOS_CALCULO.Dias * TotalDias)
                    Else : Credito = (Credito / Dias_Total_ISR_Nomina * TotalDias)
                    End If
                    mCONCEPTOS_A_CALCULAR("CRED").Total = Credito
                    If mCONCEPTOS_A_CALCULAR("CRED").Capturado = True Then mCONCEPTOS_A_CALCULAR("CRED").Total = mCONCEPTOS_A_CALCULAR("CRED").Cap1
                Else
                    mCONCEPTOS_A_CALCULAR("IMP1").Total = 0
                    mCONCEPTOS_A_CALCULAR("SUBS").Total = 0
                    mCONCEPTOS_A_CALCULAR("CRED").Total = 0
                End If

                ' A positive net goes to 51. A negative net goes to 51A, keeping its negative
                ' sign. At exactly zero, both are 0.
                TotalISR = mCONCEPTOS_A_CALCULAR("IMP1").Total - mCONCEPTOS_A_CALCULAR("CRED").Total


                If TotalISR > 0 Then
                    mCONCEPTOS_A_CALCULAR("51").Total = TotalISR
                    mCONCEPTOS_A_CALCULAR("51A").Total = 0
                Else
                    mCONCEPTOS_A_CALCULAR("51").Total = 0
                    mCONCEPTOS_A_CALCULAR("51A").Total = TotalISR
                End If

                ' Month-end correction, applied only when PERC is positive. It recounts the
                ' month's credit days from current and posted counts, subtracting absences and
                ' incapacity days. DINCAP counts as a positive number whatever its sign.
                If mPERIODOS_CALCULO.IsMesFin = True And mCONCEPTOS_A_CALCULAR("PERC").Total > 0 Then
                    Dim Dias_del_Mes As Integer = DateTime.DaysInMonth(mPERIODOS_CALCULO.FechaInicial.Year, mPERIODOS_CALCULO.FechaInicial.Month)
                    Dim Total_Dias_Para_Credito As Double = 0
                    Total_Dias_Para_Credito += mCONCEPTOS_A_CALCULAR("DVIG").Total +
                                              mCONCEPTOS_A_CALCULAR("SEPD").Total +
                                              mCONCEPTOS_A_CALCULAR("DPEND").Total +
                                              mCONCEPTOS_A_CALCULAR("DVAC").Total

                    Total_Dias_Para_Credito -= (mCONCEPTOS_A_CALCULAR("DAUS").Total + IIf(mCONCEPTOS_A_CALCULAR("DINCAP").Total < 0, mCONCEPTOS_A_CALCULAR("DINCAP").Total * -1, mCONCEPTOS_A_CALCULAR("DINCAP").Total))

                    Total_Dias_Para_Credito += mAUXILIAR("DVIG").AcumuladoMensual +
                                               mAUXILIAR("SEPD").AcumuladoMensual +
                                               mAUXILIAR("DPEND").AcumuladoMensual +
                                               mAUXILIAR("DVAC").AcumuladoMensual

                    Total_Dias_Para_Credito -= (mAUXILIAR("DAUS").AcumuladoMensual + IIf(mAUXILIAR("DINCAP").AcumuladoMensual < 0, mAUXILIAR("DINCAP").AcumuladoMensual * -1, mAUXILIAR("DINCAP").AcumuladoMensual))

                    ' When a refund is allowed and the month's tax came out negative, 800 takes
                    ' the positive refund. 51A is set to the credit prorated to the credit days,
                    ' as a negative value. For example, a credit of 300 in a 31-day month with 28
                    ' credit days gives −270.97.
                    If elTrabajador.Aplica_Dev_ISR = True And mCONCEPTOS_A_CALCULAR("IMP1").Total < 0 Then
                        mCONCEPTOS_A_CALCULAR("800").Total = mCONCEPTOS_A_CALCULAR("IMP1").Total * -1
                        mCONCEPTOS_A_CALCULAR("51").Total = 0
                        mCONCEPTOS_A_CALCULAR("51A").Total = (mCONCEPTOS_A_CALCULAR("CRED").Total / Dias_del_Mes) * Total_Dias_Para_Credito * -1
                        If mCONCEPTOS_A_CALCULAR("PERC").Total <= 0 Then
                            mCONCEPTOS_A_CALCULAR("IMP1").Total = 0
                            mCONCEPTOS_A_CALCULAR("CRED").Total = 0
                            mCONCEPTOS_A_CALCULAR("800").Total = 0
                        End If
                    ElseIf elTrabajador.Aplica_Dev_ISR = False And mCONCEPTOS_A_CALCULAR("IMP1").Total < 0 Then
                        mCONCEPTOS_A_CALCULAR("IMP1").Total = 0
                        mCONCEPTOS_A_CALCULAR("CRED").Total = 0
                        mCONCEPTOS_A_CALCULAR("51").Total = 0
                        mCONCEPTOS_A_CALCULAR("51A").Total = 0
                    End If
                End If

                ' A captured 51 overrides the computed split. The 51A check runs afterwards, so if
                ' both are captured, the 51A capture wins and 51 ends at 0.
                If mCONCEPTOS_A_CALCULAR("51").Capturado = True Then
                    mCONCEPTOS_A_CALCULAR("51").Total = mCONCEPTOS_A_CALCULAR("51").Cap1
                    mCONCEPTOS_A_CALCULAR("51A").Total = 0
                End If
                If mCONCEPTOS_A_CALCULAR("51A").Capturado = True Then
                    mCONCEPTOS_A_CALCULAR("51").Total = 0
                    mCONCEPTOS_A_CALCULAR("51A").Total = mCONCEPTOS_A_CALCULAR("51A").Cap1
                End If
            Catch ex As Exception
                MessageBox.Show("d_51_ISR_ (" & elTrabajador.Clave.Trim & "): " & ex.Message)
            End Try


        End Function

        ''' <summary>
        ''' Projects the monthly base from the current period's PGR1 times the periods left in the
        ''' month, plus what was already posted. It computes the full monthly tax and credit from
        ''' the tables, subtracts what was already posted, and spreads the rest evenly over the
        ''' remaining periods before splitting the net into 51 or 51A.
        ''' </summary>
        Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                      ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Dim elTrabajador As CLS_TRABAJADORc = Nothing
            Try
                elTrabajador = mTRABAJADOR
                Dim mCONCEPTOS_A_CALCULAR As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPERIODOS_CALCULO As CLS_PERIODO = mPERIODO
                Dim mAUXILIAR As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim Dias_Proyecta_Proyeccion As Integer

                Dim Total As Double
                Dim LimiteInferior As Double
                Dim CuotaFija As Double
                Dim Excedente As Double
                Dim ImpuestoMarginal As Double
                Dim Subsidio As Double
                Dim TablaISR113 As CLS_TABLAS_IMPUESTOS
                Dim TablaISR114 As CLS_TABLAS_IMPUESTOS
                Dim TablaISR115 As CLS_TABLAS_IMPUESTOS
                Dim TotalISR As Double

                ' The count of pay periods left in the month, including this one, floored at 1 so
                ' the divisions below never hit zero. For example, 4 periods with the current one
                ' being the 2nd gives 3.
                Dias_Proyecta_Proyeccion = mPERIODOS_CALCULO.SecuenciasMes - mPERIODOS_CALCULO.SecuenciaActual
                Dias_Proyecta_Proyeccion = Dias_Proyecta_Proyeccion + 1
                If Dias_Proyecta_Proyeccion <= 0 Then Dias_Proyecta_Proyeccion = 1

                'El total es lo que lleva hasta la fecha más el proyectado
                If mCONCEPTOS_A_CALCULAR("PGR1").Capturado Then
                    mCONCEPTOS_A_CALCULAR("PGR1").Total = mCONCEPTOS_A_CALCULAR("PGR1").Cap1
                    Total = mCONCEPTOS_A_CALCULAR("PGR1").Total
                Else
                    ' For example, a current PGR1 of 3,000 with 3 periods left and 3,000 already
                    ' posted projects a monthly base of 12,000.
                    Total = (mCONCEPTOS_A_CALCULAR("PGR1").Total * Dias_Proyecta_Proyeccion) + mAUXILIAR("PGR1").AcumuladoMensual
                End If

                'Ya tengo el total de proyeccion, ahora calculo el impuesto
                If mCONCEPTOS_A_CALCULAR("PGR1").Total > 0 Then

                    TablaISR113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Total)
                    TablaISR114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Total)
                    TablaISR115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Total)

                    If mCONCEPTOS_A_CALCULAR("IMP1").Capturado Then
                        mCONCEPTOS_A_CALCULAR("IMP1").Total = mCONCEPTOS_A_CALCULAR("IMP1").Cap1
                    Else
                        LimiteInferior = TablaISR113.LimiteInferior
                        CuotaFija = TablaISR113.CuotaFija
                        Excedente = TablaISR113.Excedente / 100
                        ImpuestoMarginal = ((Total - LimiteInferior) * Excedente) + CuotaFija
                        ' Tax still owed for the month is the full monthly marginal tax minus IMP1
                        ' already withheld this month.
                        mCONCEPTOS_A_CALCULAR("IMP1").Total = ImpuestoMarginal - mAUXILIAR("IMP1").AcumuladoMensual
                    End If

                    If mCONCEPTOS_A_CALCULAR("CRED").Capturado Then
                        mCONCEPTOS_A_CALCULAR("CRED").Total = mCONCEPTOS_A_CALCULAR("CRED").Cap1
                    Else
                        Subsidio = TablaISR115.CuotaFija
                        mCONCEPTOS_A_CALCULAR("CRED").Total = Subsidio - mAUXILIAR("CRED").AcumuladoMensual
                    End If

                    ' Captured IMP1 and CRED are divided here too. For example, with 3 periods
                    ' left, a captured 900 becomes 300.
                    mCONCEPTOS_A_CALCULAR("IMP1").Total = mCONCEPTOS_A_CALCULAR("IMP1").Total / Dias_Proyecta_Proyeccion
                    mCONCEPTOS_A_CALCULAR("CRED").Total = mCONCEPTOS_A_CALCULAR("CRED").Total / Dias_Proyecta_Proyeccion
                Else
                    mCONCEPTOS_A_CALCULAR("IMP1").Total = 0
                    mCONCEPTOS_A_CALCULAR("CRED").Total = 0
                    mCONCEPTOS_A_CALCULAR("SUBS").Total = 0
                End If

                'Para la proyecccion hay que descontar el credito al impuesto
                TotalISR = mCONCEPTOS_A_CALCULAR("IMP1").Total - mCONCEPTOS_A_CALCULAR("CRED").Total

                If TotalISR > 0 Then
                    mCONCEPTOS_A_CALCULAR("51").Total = TotalISR
                    mCONCEPTOS_A_CALCULAR("51A").Total = 0
                Else
                    mCONCEPTOS_A_CALCULAR("51").Total = 0
                    mCONCEPTOS_A_CALCULAR("51A").Total = TotalISR
                End If


                ' The first nonzero capture field wins. If 51 is captured but all fields are zero,
                ' the computed 51 stays and 51A is still cleared.
                If mCONCEPTOS_A_CALCULAR("51").Capturado Then
                    If mCONCEPTOS_A_CALCULAR("51").Cap1 <> 0 Then
                        mCONCEPTOS_A_CALCULAR("51").Total = mCONCEPTOS_A_CALCULAR("51").Cap1
                    ElseIf mCONCEPTOS_A_CALCULAR("51").Cap2 <> 0 Then
                        mCONCEPTOS_A_CALCULAR("51").Total = mCONCEPTOS_A_CALCULAR("51").Cap2
                    ElseIf mCONCEPTOS_A_CALCULAR("51").Cap3 <> 0 Then
                        mCONCEPTOS_A_CALCULAR("51").Total = mCONCEPTOS_A_CALCULAR("51").Cap3
                    End If
                    mCONCEPTOS_A_CALCULAR("51A").Total = 0
                End If

                ' Runs after the 51 check, so a captured 51A overrides a captured 51 and zeroes
                ' it.
                If mCONCEPTOS_A_CALCULAR("51A").Capturado Then
                    If mCONCEPTOS_A_CALCULAR("51A").Cap1 <> 0 Then
                        mCONCEPTOS_A_CALCULAR("51A").Total = mCONCEPTOS_A_CALCULAR("51A").Cap1
                    ElseIf mCONCEPTOS_A_CALCULAR("51A").Cap2 <> 0 Then
                        mCONCEPTOS_A_CALCULAR("51A").Total = mCONCEPTOS_A_CALCULAR("51A").Cap2
                    ElseIf mCONCEPTOS_A_CALCULAR("51A").Cap3 <> 0 Then
                        mCONCEPTOS_A_CALCULAR("51A").Total = mCONCEPTOS_A_CALCULAR("51A").Cap3
                    End If
                    mCONCEPTOS_A_CALCULAR("51").Total = 0
                End If

            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_Proyecta (" & elTrabajador.Clave.Trim & "): " & ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Delegates to CalculaISRNominaIncisoCMixto, passing Operacion through unchanged.
        ''' Overridable lets a derived formula class substitute its own calculation.
        ''' </summary>
        Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
            Try
                CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
            End Try
        End Function

    End Class
End Namespace
