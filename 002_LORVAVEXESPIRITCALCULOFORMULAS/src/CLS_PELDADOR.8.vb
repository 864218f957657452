' Builds one worker's payroll for a period by running this partial class's formulas in a fixed
' order over a keyed collection of concepts, and runs a shorter sequence for the year-end bonus
' (aguinaldo). Each step reads and writes the Total, Exento and Gravado of concepts looked up by
' key, so later steps (gravados, ISPT, deductions, net pay, the 2% on payroll) use whatever
' earlier steps left in that collection. Captured amounts fill percepciones that formulas left at
' zero and overwrite deductions before totals and tax are computed. Workers that are not
' calculated only get their day counters recorded. Most methods here catch any exception and show
' it in a message box, so a failing step keeps the writes it already made and the calling sequence
' goes on.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_PELDADOR
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

    '//2 Porciento s/n
    Public Function c_DOS_POR_CIENTO_SN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Recomputes the 2% on payroll from scratch. It sums the Total of every concept whose key
        ' is listed in gPARAMS02.Conceptos2pSn, is a percepcion ("P"), is nonzero and is marked
        ' Totaliza, times _2PorcientoSobreNomina. Example: with the list "01, 02", concept 01 a
        ' totalizing P with Total 1000 and a rate of 0.02, 2%SN ends at 20.
        Dim CLAVE As String
        Dim CONCEPTO As CLS_CONCEPTO
        Try
            ' The reset comes first because the loop adds with +=, so running the method again
            ' starts over instead of doubling the amount.
            mCONCEPTOS("2%SN").Total = 0

            For Each CONCEPTO In mCONCEPTOS
                ' The key wrapped in commas is searched for inside the comma-separated
                ' Conceptos2pSn list, also wrapped in commas with its spaces removed, so only a
                ' whole key matches and the last key needs no trailing comma.
                CLAVE = "," & CONCEPTO.Clave.Trim & ","
                ' InStr returns the match position or 0. With Option Strict Off, that number
                ' combined through And with the Boolean tests is nonzero only when every condition
                ' holds. And evaluates all operands and does not short-circuit.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", CLAVE) And (CONCEPTO.TipoConcepto.Trim = "P") And (CONCEPTO.Total <> 0) And CONCEPTO.Totaliza Then
                    mCONCEPTOS("2%SN").Total += (CONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " + ex.Message)
        End Try
    End Function

    '//Trabajador no calculado: solo registra los dias
    Public Function c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Used when the worker is not calculated. Only day counters are written: incapacity and
        ' absence days are stored as negatives and vacation days as a positive value, and the net
        ' pay concept is zeroed.
        Try
            With mCONCEPTOS
                .Item("DINCAP").Total = (mTRABAJADOR.DiasIncapacidad * (-1))
                .Item("DVAC").Total = (mTRABAJADOR.DiasVacaciones)
                .Item("DAUS").Total = (mTRABAJADOR.DiasAusentismo * (-1))
                ' Payment type is compared trimmed and upper-cased, so "tarjeta" and "Cheque" also
                ' match. Card and check payments clear CHEQ, and any other payment type clears
                ' TOTA.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " + ex.Message)
        End Try
    End Function

    Public Function c_IETU(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTO As CLS_CONCEPTO
        Try
            For Each CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, CONCEPTO.Clave.Trim) Then
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " + ex.Message)
        End Try
    End Function

    '//Indemnizacion exentos de pago 32A Indemnizaciones y 33 bono de retiro 5 meses
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Splits indemnity concepts 32, 32A and 33 into exempt and taxable parts against one
        ' shared cap of 90 minimum daily wages per year of seniority. The exempt amounts go to
        ' EX32, EX32A and EX33 and to each concept's Exento, and the remainder becomes Gravado.
        Try
            Dim ANTI As Integer
            Dim END32 As Double
            Dim END32A As Double
            Dim END33 As Double
            Dim SMDF As Double
            Dim TOPE As Double
            Dim TOTALINDENI As Double
            ' Math.Round with no mode rounds half to even, so a seniority of 2.5 gives 2 years and
            ' 3.5 gives 4. A seniority that rounds to 0 makes TOPE 0, so every positive amount
            ' stays fully taxable.
            ANTI = Math.Round(mTRABAJADOR.Antiguedad, 0)
            SMDF = gPARAMS02.SalarioMinimoDf
            TOPE = SMDF * 90 * ANTI
            TOTALINDENI = (mCONCEPTOS("32").Total + mCONCEPTOS("32A").Total + mCONCEPTOS("33").Total)

            Dim CON32 As Double
            Dim CON32A As Double
            Dim CON33 As Double

            CON32 = (mCONCEPTOS("32").Total)
            CON32A = (mCONCEPTOS("32A").Total)
            CON33 = (mCONCEPTOS("33").Total)

            END32 = 0
            END32A = 0
            END33 = 0

            ' A combined total of zero or less leaves all three exempt amounts at 0, so Gravado
            ' equals Total for each.
            If TOTALINDENI > 0 Then
                If TOTALINDENI <= TOPE Then
                    END32 = CON32
                    END32A = CON32A
                    END33 = CON33
                Else
                    If CON32 >= TOPE Then
                        END32 = TOPE
                    Else
                        END32 = CON32
                        If CON32A >= (TOPE - END32) Then
                            END32A = (TOPE - END32)
                        Else
                            END32A = CON32A
                            If CON33 >= (TOPE - END32 - END32A) Then
                                END33 = (TOPE - END32 - END32A)
                            Else
                                END33 = CON33
                            End If
                        End If
                    End If
                End If
            Else
                END32 = 0
                END32A = 0
                END33 = 0
            End If

            mCONCEPTOS("EX32").Total = END32
            mCONCEPTOS("EX32A").Total = END32A
            mCONCEPTOS("EX33").Total = END33

            mCONCEPTOS("32").Exento = END32
            mCONCEPTOS("32A").Exento = END32A
            mCONCEPTOS("33").Exento = END33

            mCONCEPTOS("32").Gravado = mCONCEPTOS("32").Total - mCONCEPTOS("32").Exento
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
            mCONCEPTOS("33").Gravado = mCONCEPTOS("33").Total - mCONCEPTOS("33").Exento

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + ex.Message)
        End Try
    End Function

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        'VALIDAR CONCEPTOS CAPTURADOS
        Dim CONCEPTO As CLS_CONCEPTO
        ' Handles only percepciones whose Total is still 0 after the formulas, so a formula's
        ' result is never overwritten by a captured amount. A captured concept takes the first
        ' nonzero of Cap1, Cap2 and Cap3. For example, Cap1 0 and Cap2 350 give 350.
        Try

            For Each CONCEPTO In mCONCEPTOS
                If CONCEPTO.TipoConcepto.Trim.ToUpper = "P" And CONCEPTO.Total = 0 Then
                    If CONCEPTO.Capturado Then
                        If CONCEPTO.Cap1 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap1
                        ElseIf CONCEPTO.Cap2 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap2
                        ElseIf CONCEPTO.Cap3 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap3
                        Else
                            CONCEPTO.Total = 0
                        End If
                    End If

                    ' Every zero-total percepcion, captured or not, has its split reset here.
                    ' Gravado equals the full Total only when ClaseCon is exactly "NORMAL" (the
                    ' comparison is case-sensitive); any other class is left with Gravado 0.
                    CONCEPTO.Exento = 0
                    CONCEPTO.Gravado = IIf(CONCEPTO.ClaseCon = "NORMAL", CONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " + ex.Message)
        End Try
    End Sub

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Adds the taxable part (Total minus Exento) of one concept to PGR1, PGR2 or PGR3
        ' according to its Reglamento value of 80, 86 or 79; other values add nothing. The add
        ' accumulates on whatever the target already holds.
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " + ex.Message)
        End Try
    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim CONCEPTO As CLS_CONCEPTO
        ' Processes every deduction ("D"), whatever its current Total. A captured deduction is
        ' overwritten by the first nonzero of Cap1, Cap2 and Cap3, or by 0 when all three are
        ' zero. A non-captured deduction that tracks a balance is recomputed from mSALDOS only
        ' when AplicaSaldos is True. Any other deduction keeps the Total its formula set.
        Try


            For Each CONCEPTO In mCONCEPTOS
                If CONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If CONCEPTO.Capturado Then
                        If CONCEPTO.Cap1 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap1
                        ElseIf CONCEPTO.Cap2 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap2
                        ElseIf CONCEPTO.Cap3 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap3
                        Else
                            CONCEPTO.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If CONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(CONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If

                    ' Deductions are never split into exempt and taxable, so both parts are zeroed
                    ' for every deduction.
                    CONCEPTO.Exento = 0
                    CONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of the hire date that falls strictly before today,
    ''' checking the current year first and then the previous year.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        '****************************************************************
        '*Descripcion:Regresa el dia del último Aniversario Laborado
        '*Parametros : FechaIngreso trabajador
        '****************************************************************
        Dim MES As Integer
        Dim DIA As Integer
        Dim ULANIV As String
        Dim DIAS As Integer

        Dim ULTIMO_ANIVERSARIO As Date

        MES = FechaIngreso.Month
        DIA = FechaIngreso.Day

        ' A 29 February hire date is moved to 28 February when the target year is not a leap year;
        ' otherwise the date string could not be parsed.
        If MES = 2 And DIA = 29 AndAlso Not Date.IsLeapYear(Date.Now.Year) Then
            ULANIV = (DIA - 1).ToString + "/" + MES.ToString + "/" + Date.Now.Year.ToString
        Else
            ULANIV = (DIA).ToString + "/" + MES.ToString + "/" + Date.Now.Year.ToString
        End If

        ' The date is built as a day/month/year string, so Convert.ToDateTime reads it under the
        ' current culture's date format. The day-first order only holds where that culture expects
        ' the day before the month.
        ULTIMO_ANIVERSARIO = Convert.ToDateTime(ULANIV)

        DIAS = DateDiff(DateInterval.Day, ULTIMO_ANIVERSARIO, Date.Now)

        ' DIAS is 0 when today is the anniversary and negative when it is still ahead, and both
        ' cases fall back to last year. Example: a hire date of 15 March, checked on 10 January,
        ' gives a negative difference, so 15 March of the previous year is returned.
        If DIAS > 0 Then
            Return ULTIMO_ANIVERSARIO
        Else
            If MES = 2 And DIA = 29 AndAlso Not Date.IsLeapYear(Date.Now.Year - 1) Then
                ULANIV = (DIA - 1).ToString + "/" + MES.ToString + "/" + (Date.Now.Year - 1).ToString
            Else
                ULANIV = (DIA).ToString + "/" + MES.ToString + "/" + (Date.Now.Year - 1).ToString
            End If

            Return Convert.ToDateTime(ULANIV)
        End If
    End Function

    '//Proceso de nómina
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO.ProcesarCalculoNomina
        Try
            ' The full calculation runs when CalcularNomina is set, or when incapacity days are at
            ' least the days worked. Any other worker only gets the day counters written by
            ' c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina Or (mTRABAJADOR.DiasIncapacidad >= mTRABAJADOR.DiasTrabajados) Then

                With Me
                    '**********************************************************************
                    '//Calcula Dias para Pago
                    .c_DVAC_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Day concepts are filled first, ahead of the percepcion formulas, so those
                    ' formulas run with this period's day counts already in mCONCEPTOS.
                    .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DPEND_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIPE_DiasPermisoSinGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DICG_DiasPermisoConGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DAUS_DiasAusentismo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DINC_DiasIncapacidadGeneral(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIMA_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIRT_DiasIncapacidadRiesgo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DNETO_DiasNetos(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    '**********************************************************************
                    '//Calcular Percepciones
                    .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_04_FondoAhorroDic(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_06_Faltas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_06A_PermisoSinGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_06B_PermisoConGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_07_IncapacidadGeneral(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_07B_IncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_07C_IncapacidadRiesgo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_10_HorasExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    .p_12_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_13_Gratificaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_14_RetroActivo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_16_Compensaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_20_Vacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .p_22_PremioProduccion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .p_29_OtrasPercep(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_46_Ajuste_Neto_Ant(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '//PREVISION SOCIAL GRAVABLE
                    Me.p_PSGR_PrevisionSocialGravable(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    '******************************************************************************************
                    '//APLICAR PERCEPCIONES CAPTURADAS
                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")


                    '//CALCULA TOTAL DE PERCEPCIONES
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '//CALCULA EXENTOS TOPADOS DE ACUERDO A CADA EMPRESA
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    ' The sequence sets the percepcion total, then the exempt amounts, then the
                    ' taxable amounts, so each step sees the values written by the one before.
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '//CALCULA PERCEPCIONES GRAVADAS
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    '//APLICA DEDUCCIONES CAPTURADAS Y SALDOS
                    fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                    '//CALCULA ISPT
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' Table "99" chooses the ISPT method from ISPTProyectaPeriodo (1, 2 or 3);
                        ' any other value of that parameter runs no ISPT step in this branch. Any
                        ' other table code uses d_51_ISPT_SegunTabla.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)    '//CALCULO DE ISPT ANTERIOR
                            Case 2
                                .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                    Else
                        .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    'EJECUTAR REGLAMENTO IMPUESTOS
                    .d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51C_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '//CALCULA IMSS
                    .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '//CALCULA CUOTAS SINDICALES
                    .d_53_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_53A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .d_53B_CUOTA_EXTRA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    '//FONDO DE AHORRO SOLO EL APLICA SALDO
                    .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    .d_54D_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                    '//Solo Por Ayudar
                    .d_55_SOLO_POR_AYUDAR(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    '//Pension Alimenticia
                    .d_56_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '//SEGURO DE VIDA CROC
                    .d_61_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '//CALCULA CREDITO INFONAVIT
                    .d_65_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    '//Seguro de Vivienda
                    .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    '//Ajuste Infonavit Positivo
                    .d_66A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '//DESCUENTO VALES DESPENSA
                    .d_68_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '//TRANSPORTE
                    .d_72_TRANSPORTE(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '//Provisiones genéricas
                    .c_PIMSP_ProvisionImss(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The provisions run after all deductions and before the final totals.
                    .c_PINFP_ProvisionInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_AGUI_ProvisionAguinaldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PVAC_ProvisionVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_SAR_ProvisionSAR(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PROPV_ProvisionPrimaVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '********************************************************************
                    '//ACTUALIZAR TOTAL DE PERCEPCIONES Y DEDUCCIONES
                    '********************************************************************
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Percepciones are totalled a second time here so the total includes anything
                    ' written after the first total at the percepcion stage. Deductions are
                    ' totalled once, after every deduction formula has run.
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '********************************************************************
                    '//FIN DAR RESULTADO
                    '********************************************************************

                    '//CONCEPTOS RESULTANTES
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Rounding follows the net pay concept. The 2% on payroll is computed last, so
                    ' it reads the final percepcion totals.
                    Me.d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                ' Only the day counters are written; no percepcion, deduction or tax concept is
                ' computed.
                Me.c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_PELDADOR.ProcesarCalculo : " + ex.Message)
        End Try
    End Sub

    '//Proceso de aguinaldo
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            ' Unlike the payroll run, only CalcularNomina decides here; incapacity days are not
            ' considered.
            If mTRABAJADOR.CalcularNomina Then

                With Me
                    '//Aguinaldo
                    .p_30_Aguinaldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    '//Percepciones
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '//CALCULA EXENTOS TOPADOS DE ACUERDO A CADA EMPRESA
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Captured percepciones and deductions are not applied in this run. The bonus
                    ' from p_30_Aguinaldo goes through the same exempt and taxable steps as in the
                    ' payroll run, and only reglamento 86 is applied before the annual ISPT
                    ' adjustment.
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '//CALCULA PERCEPCIONES GRAVADAS
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '//EJECUTAR REGLAMENTO IMPUESTOS
                    .d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '//CALCULO DE AJUSTE ANUAL DE ISPT
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'PENSION ALIMENTICIA
                    .d_56_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '****************************************************************
                    '//ACTUALIZAR TOTAL DE PERCEPCIONES Y DEDUCCIONES
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Both totals are refreshed after the ISPT adjustment and the pension, so the
                    ' net pay and the 2% below use the final amounts.
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '//CONCEPTOS RESULTANTES
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                ' As in the payroll run, a worker who is not calculated only has day counters
                ' recorded.
                Me.c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_GARDAZO.ProcesarCalculoAguinaldo : " + ex.Message)
        End Try
    End Sub


End Class
