' Payroll formula routines that compute income tax withholding and related adjustment concepts for
' one worker and one period. Every method works on keyed items of the concept collection passed
' in, reading and writing Total, Cap1 to Cap3, Capturado, Exento and Gravado, so results travel
' through that shared collection and not through return values. Captured amounts override
' calculated ones, usually by taking the first nonzero of Cap1, Cap2 and Cap3. Several routines
' read concepts that others write (51F reads 51J, which reads 01A), so the calling order decides
' the result. Each method catches any exception and shows it in a message box instead of
' rethrowing, so the collection can be left partly updated.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.MOD_CALCULOS

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
    Partial Public Class CLS_CALDENOR_034
        Implements I_FORMULARIO


        ''' <summary>
        ''' Projects the remaining month's tax for this run. It builds a month-to-date base from
        ''' PGR1, finds the ISR and the employment subsidy for that base, subtracts what was already
        ''' booked this month in the annual accumulators, and divides what is left over the runs
        ''' remaining in the month. The net then goes to 51 when positive, or to 51A when not.
        ''' </summary>
        Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim TRABAJADORs As CLS_TRABAJADORc
                TRABAJADORs = mTRABAJADOR

                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                CONCEPTOS = mCONCEPTOS

                Dim PERIODO As CLS_PERIODO
                PERIODO = mPERIODO

                Dim ANUALES As CLS_COLLECTION_CONCEPTOS
                ANUALES = mANUALES

                Dim Limite As Double
                Dim CuotaFija As Double
                Dim Excedente As Double
                Dim Impuesto As Double
                Dim Subsidio As Double
                Dim Base As Double
                Dim ImporteExento As Double
                Dim Base1 As Double
                Dim Dias As Integer
                Dim BaseImpuesto1 As CLS_TABLAS_IMPUESTOS
                Dim BaseImpuesto2 As CLS_TABLAS_IMPUESTOS
                Dim BaseImpuesto3 As CLS_TABLAS_IMPUESTOS

                '030507 --- INICIO ---
                Dias = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
                ' Dias counts the current run plus the runs still ahead in the month. For example,
                ' SecuenciasMes 4 with SecuenciaActual 2 gives 3. A current sequence beyond the
                ' month's count would give zero or less, so the value is floored at 1, which also
                ' keeps the later divisions by Dias away from zero.
                If Not (Dias > 0) Then Dias = 1
                '030507 --- FIN ---

                If CONCEPTOS.ITEM("PGR1").Capturado = True Then
                    ' A captured PGR1 replaces the period total and is used as the monthly base as
                    ' it stands, with no projection and no accumulated amount added.
                    CONCEPTOS.ITEM("PGR1").Total = CONCEPTOS.ITEM("PGR1").Cap1
                    Base1 = CONCEPTOS.ITEM("PGR1").Total
                Else
                    ' Projects the month: the period amount times the runs left, plus what PGR1
                    ' has already accumulated this month. For example, 5,000 times 3 runs plus
                    ' 5,000 accumulated gives a base of 20,000.
                    Base1 = CONCEPTOS.ITEM("PGR1").Total * Dias + ANUALES.Item("PGR1").AcumuladoMensual
                End If

                ' Tests Total after the possible capture overwrite above, so a captured zero also
                ' skips the tax tables and takes the zeroing branch.
                If CONCEPTOS.ITEM("PGR1").Total > 0 Then
                    ' All three table rows are found with the same projected base. Row 113
                    ' supplies the ISR bracket and row 115 supplies the subsidy amount used below.
                    BaseImpuesto1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Base1)
                    BaseImpuesto2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Base1)
                    BaseImpuesto3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Base1)

                    ' _____________________________________________________________________ 
                    'ISR Antes de Subsidio
                    ' ---------------------------------------------------------------------
                    If CONCEPTOS.ITEM("IMP1").Capturado = True Then
                        CONCEPTOS.ITEM("IMP1").Total = CONCEPTOS.ITEM("IMP1").Cap1
                    Else
                        ' Bracket formula: the excess over the lower limit times the rate, plus
                        ' the fixed fee. For example, a base of 20,000, a limit of 15,000, a rate
                        ' of 30 (0.30 after dividing by 100) and a fee of 2,000 give 3,500.
                        ' Subtracting 1,000 of IMP1 already accumulated leaves 2,500.
                        Limite = BaseImpuesto1.LimiteInferior
                        CuotaFija = BaseImpuesto1.CuotaFija
                        Excedente = BaseImpuesto1.Excedente / 100
                        Impuesto = (Base1 - Limite) * Excedente + CuotaFija
                        CONCEPTOS.ITEM("IMP1").Total = Impuesto - ANUALES.Item("IMP1").AcumuladoMensual
                    End If


                    ' _____________________________________________________________________ 
                    'Subsidio al Empleo
                    ' ---------------------------------------------------------------------
                    If CONCEPTOS.ITEM("CRED").Capturado = True Then
                        CONCEPTOS.ITEM("CRED").Total = CONCEPTOS.ITEM("CRED").Cap1
                    Else
                        ' The subsidy is only the fixed amount of the table 115 row. What was
                        ' already credited this month is taken off.
                        Subsidio = (BaseImpuesto3.CuotaFija)
                        CONCEPTOS.ITEM("CRED").Total = Subsidio - ANUALES.Item("CRED").AcumuladoMensual
                    End If

                    ' Spreads the month's remaining amounts evenly over the runs left, so 2,500
                    ' over 3 runs gives 833.33 this run. This also divides captured IMP1 and CRED
                    ' values, because the division comes after both capture branches.
                    CONCEPTOS.ITEM("IMP1").Total = CONCEPTOS.ITEM("IMP1").Total / Dias
                    CONCEPTOS.ITEM("CRED").Total = CONCEPTOS.ITEM("CRED").Total / Dias

                Else
                    ' SUBS is reset only on this path. When PGR1 is positive, SUBS keeps whatever
                    ' value it already had.
                    CONCEPTOS.ITEM("IMP1").Total = 0
                    CONCEPTOS.ITEM("CRED").Total = 0
                    CONCEPTOS.ITEM("SUBS").Total = 0
                End If

                'ISR A RETENER
                Impuesto = CONCEPTOS.ITEM("IMP1").Total - CONCEPTOS.ITEM("CRED").Total
                ' An exact zero falls into the else branch and sets both concepts to zero.
                If Impuesto > 0 Then
                    ' The net tax is positive, so it is withheld through 51, and 51A is cleared so
                    ' only one of the pair carries an amount.
                    CONCEPTOS.ITEM("51").Total = Impuesto
                    CONCEPTOS.ITEM("51A").Total = 0
                Else
                    CONCEPTOS.ITEM("51").Total = 0
                    CONCEPTOS.ITEM("51A").Total = Impuesto
                End If

                ' A captured 51 takes its first nonzero capture and always clears 51A. If all
                ' three captures are zero, 51 keeps the computed amount.
                If CONCEPTOS.ITEM("51").Capturado Then
                    If CONCEPTOS.ITEM("51").Cap1 <> 0 Then
                        CONCEPTOS.ITEM("51").Total = CONCEPTOS.ITEM("51").Cap1
                    ElseIf CONCEPTOS.ITEM("51").Cap2 <> 0 Then
                        CONCEPTOS.ITEM("51").Total = CONCEPTOS.ITEM("51").Cap2
                    ElseIf CONCEPTOS.ITEM("51").Cap3 <> 0 Then
                        CONCEPTOS.ITEM("51").Total = CONCEPTOS.ITEM("51").Cap3
                    End If
                    CONCEPTOS.ITEM("51A").Total = 0
                End If

                ' This block runs after the 51 block, so when both concepts are captured 51A wins
                ' and 51 ends at zero.
                If CONCEPTOS.ITEM("51A").Capturado Then
                    If CONCEPTOS.ITEM("51A").Cap1 <> 0 Then
                        CONCEPTOS.ITEM("51A").Total = CONCEPTOS.ITEM("51A").Cap1
                    ElseIf CONCEPTOS.ITEM("51A").Cap2 <> 0 Then
                        CONCEPTOS.ITEM("51A").Total = CONCEPTOS.ITEM("51A").Cap2
                    ElseIf CONCEPTOS.ITEM("51A").Cap3 <> 0 Then
                        CONCEPTOS.ITEM("51A").Total = CONCEPTOS.ITEM("51A").Cap3
                    End If
                    CONCEPTOS.ITEM("51").Total = 0
                End If
            Catch ex As Exception
                ' The message includes the worker's key so the failing employee can be identified.
                ' Any totals already written before the error remain in place.
                MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Hands the whole calculation to the shared module routine with the same collections and
        ''' the Operacion value unchanged. Only its errors are caught here, and the message omits
        ''' the worker's key.
        ''' </summary>
        Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
            Try
                MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Converts the period's taxable amount to a monthly equivalent, applies the monthly
        ''' tables, and scales each resulting amount back to the days of this period. It sets IMP1,
        ''' SUBS, SUBN and CRED, then splits the net of IMP1 minus SUBS and CRED into 51 or 51A.
        ''' </summary>
        Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim TRABAJADORs As CLS_TRABAJADORc
                TRABAJADORs = mTRABAJADOR

                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                CONCEPTOS = mCONCEPTOS

                Dim PERIODO As CLS_PERIODO
                PERIODO = mPERIODO

                Dim TablaISPT As DataTable

                Dim Limite As Double
                Dim CuotaFija As Double
                Dim Excedente As Double
                Dim Impuesto As Double
                Dim Subsidio As Double
                Dim Base As Double
                Dim ImporteExento As Double
                Dim Dias As Double = gPARAMS02.DiasProyecta
                Dim Base1 As Double
                Dim SujetoISR As Double
                Dim Dias2 As Double
                Dim BaseImpuesto1 As CLS_TABLAS_IMPUESTOS
                Dim BaseImpuesto2 As CLS_TABLAS_IMPUESTOS
                Dim BaseImpuesto3 As CLS_TABLAS_IMPUESTOS

                ' This replaces the parameter value read at declaration, so the monthly scaling in
                ' this method always uses 30.4166 days.
                Dias = 30.4166
                ' Days paid plus pending days. These are Doubles; with zero days the base is set
                ' to zero below, so the period amounts come out as zero.
                Dias2 = CONCEPTOS.ITEM("DNOM").Total + CONCEPTOS.ITEM("DPEND").Total
                ' Daily amount times the monthly day count. For example, a PGR1 of 7,500 over 15
                ' days is 500 a day, and 500 times 30.4166 gives a monthly base of about
                ' 15,208.30.
                Base1 = CONCEPTOS.ITEM("PGR1").Total / Dias2 * Dias

                ' PGR1 captures are honoured whenever one is nonzero, without checking Capturado.
                ' The first nonzero one replaces the total, and the monthly base is worked out
                ' again from it.
                If CONCEPTOS.ITEM("PGR1").Cap1 <> 0 Then
                    CONCEPTOS.ITEM("PGR1").Total = CONCEPTOS.ITEM("PGR1").Cap1
                    Base1 = CONCEPTOS.ITEM("PGR1").Total / Dias2 * Dias
                ElseIf CONCEPTOS.ITEM("PGR1").Cap2 <> 0 Then
                    CONCEPTOS.ITEM("PGR1").Total = CONCEPTOS.ITEM("PGR1").Cap2
                    Base1 = CONCEPTOS.ITEM("PGR1").Total / Dias2 * Dias
                ElseIf CONCEPTOS.ITEM("PGR1").Cap3 <> 0 Then
                    CONCEPTOS.ITEM("PGR1").Total = CONCEPTOS.ITEM("PGR1").Cap3
                    Base1 = CONCEPTOS.ITEM("PGR1").Total / Dias2 * Dias
                End If
                If Dias2 = 0 Then Base1 = 0


                ' The three table rows are looked up after the capture override and the zero-day
                ' reset, so they always match the final base.
                BaseImpuesto1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Base1)
                BaseImpuesto2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Base1)
                BaseImpuesto3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Base1)

                ' _____________________________________________________________________ 
                'ISR
                ' ---------------------------------------------------------------------
                Limite = BaseImpuesto1.LimiteInferior
                CuotaFija = BaseImpuesto1.CuotaFija
                Excedente = BaseImpuesto1.Excedente / 100
                Impuesto = (Base1 - Limite) * Excedente + CuotaFija

                ' Monthly tax back to the period: divided by 30.4166 and multiplied by the period
                ' days. For example, a monthly ISR of 1,800 over 15 days gives about 887.67.
                CONCEPTOS.ITEM("IMP1").Total = (Impuesto / Dias) * Dias2
                ' The IMP1 override needs both Capturado and a nonzero capture. Otherwise the
                ' scaled amount computed above stays.
                If CONCEPTOS.ITEM("IMP1").Capturado = True Then
                    If CONCEPTOS.ITEM("IMP1").Cap1 <> 0 Then
                        CONCEPTOS.ITEM("IMP1").Total = CONCEPTOS.ITEM("IMP1").Cap1
                    ElseIf CONCEPTOS.ITEM("IMP1").Cap2 <> 0 Then
                        CONCEPTOS.ITEM("IMP1").Total = CONCEPTOS.ITEM("IMP1").Cap2
                    ElseIf CONCEPTOS.ITEM("IMP1").Cap3 <> 0 Then
                        CONCEPTOS.ITEM("IMP1").Total = CONCEPTOS.ITEM("IMP1").Cap3
                    End If
                End If

                'ISR + subsidio
                Limite = BaseImpuesto2.LimiteInferior
                CuotaFija = BaseImpuesto2.CuotaFija
                Excedente = BaseImpuesto2.Excedente / 100
                ' This second amount uses table 114's row: the excess over its lower limit is
                ' multiplied by the rate from table 113 and the rate from table 114, and then
                ' table 114's fixed fee is added.
                Impuesto = (Base1 - Limite) * (BaseImpuesto1.Excedente / 100) * Excedente + CuotaFija

                ' SUBS is that amount times the global subsidy factor. SUBN keeps the remainder.
                ' Both are scaled to the period's days in the same way as IMP1.
                Subsidio = Impuesto * gPARAMS02.FactorSubcidio
                CONCEPTOS.ITEM("SUBS").Total = (Subsidio / Dias) * Dias2

                'ISR Neteado Mensual
                CONCEPTOS.ITEM("SUBN").Total = ((Impuesto - Subsidio) / Dias) * Dias2

                'Subsidio al Empleo
                Subsidio = BaseImpuesto3.CuotaFija
                ' CRED is table 115's fixed amount scaled to the period's days. Any nonzero
                ' capture then replaces it, whether or not Capturado is set.
                CONCEPTOS.ITEM("CRED").Total = (Subsidio / Dias) * Dias2
                If CONCEPTOS.ITEM("CRED").Cap1 <> 0 Then
                    CONCEPTOS.ITEM("CRED").Total = CONCEPTOS.ITEM("CRED").Cap1
                ElseIf CONCEPTOS.ITEM("CRED").Cap2 <> 0 Then
                    CONCEPTOS.ITEM("CRED").Total = CONCEPTOS.ITEM("CRED").Cap2
                ElseIf CONCEPTOS.ITEM("CRED").Cap3 <> 0 Then
                    CONCEPTOS.ITEM("CRED").Total = CONCEPTOS.ITEM("CRED").Cap3
                End If


                'ISR A RETENER
                SujetoISR = CONCEPTOS.ITEM("IMP1").Total - (CONCEPTOS.ITEM("SUBS").Total + CONCEPTOS.ITEM("CRED").Total)
                ' Both subsidy amounts are taken off the ISR. A result of exactly zero goes to the
                ' else branch, which stores zero in both 51 and 51A.
                If SujetoISR > 0 Then
                    CONCEPTOS.ITEM("51").Total = SujetoISR
                    CONCEPTOS.ITEM("51A").Total = 0
                Else
                    CONCEPTOS.ITEM("51").Total = 0
                    CONCEPTOS.ITEM("51A").Total = SujetoISR
                End If

                ' The 51 override needs Capturado. Unlike the projection method, it does not clear
                ' 51A.
                If CONCEPTOS.ITEM("51").Capturado Then
                    If CONCEPTOS.ITEM("51").Cap1 <> 0 Then
                        CONCEPTOS.ITEM("51").Total = CONCEPTOS.ITEM("51").Cap1
                    ElseIf CONCEPTOS.ITEM("51").Cap2 <> 0 Then
                        CONCEPTOS.ITEM("51").Total = CONCEPTOS.ITEM("51").Cap2
                    ElseIf CONCEPTOS.ITEM("51").Cap3 <> 0 Then
                        CONCEPTOS.ITEM("51").Total = CONCEPTOS.ITEM("51").Cap3
                    End If
                End If


                ' The 51A override needs no Capturado flag and leaves 51 as it is, so both
                ' concepts can carry amounts after this step.
                If CONCEPTOS.ITEM("51A").Cap1 <> 0 Then
                    CONCEPTOS.ITEM("51A").Total = CONCEPTOS.ITEM("51A").Cap1
                ElseIf CONCEPTOS.ITEM("51A").Cap2 <> 0 Then
                    CONCEPTOS.ITEM("51A").Total = CONCEPTOS.ITEM("51A").Cap2
                ElseIf CONCEPTOS.ITEM("51A").Cap3 <> 0 Then
                    CONCEPTOS.ITEM("51A").Total = CONCEPTOS.ITEM("51A").Cap3
                End If

            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Works out 51B as the extra ISR caused by three kinds of income, each flagged with
        ''' Reglamento 86 on its own concept. For each kind, it projects the annual taxable part
        ''' into a 30-day month, measures how much the monthly ISR rises when that share is added to
        ''' the monthly wage, turns the rise into a rate, and applies the rate to the full annual
        ''' amount.
        ''' </summary>
        Public Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                CONCEPTOS = mCONCEPTOS

                Dim ImporteExencionGravado As Double = 0 'Cálculo del impuesto solo sobre la parte gravada del ingreso percibido del deudor del impuesto
                Dim ImporteExencionGravadoNoobsto As Double = 0 'Cálculo del impuesto solo sobre la parte gravada del ingreso percibido del deudor del impuesto
                Dim ImporteExencionGravadoInhabilitadosTabla As Double = 0 'Cálculo del impuesto solo sobre la parte gravada del ingreso percibido del deudor del impuesto
                Dim Otros As Double = 0 'Cálculo del impuesto solo sobre la parte gravada del ingreso percibido del deudor del impuesto

                Dim Proyeccion As Double
                Dim ImporteAnualExento As Double
                Dim ImporteAnualGravado As Double
                Dim DiasProyectados As Double
                Dim Diferencia As Double
                Dim DiaspROYECT As Double
                Dim ProyeccionGravada As Double
                Dim Diferencia1 As Double
                Dim DiaspROYECTd As Double
                Dim ProyeccionGravadad As Double
                Dim ProyeccionGravadaNoobsto As Double
                Dim Diferencia2 As Double
                Dim DiaspROYECTNoobsto As Double
                Dim ImporteInhabilitadosDesatancados As Double
                Dim Proyeccion1 As Double
                Dim ImporteAnualInhabilitadosTabla As Double
                Dim ImporteAnualDesatancados As Double
                Dim DiasProyectados1 As Double
                Dim ProyeccionGravadaInhabilitados As Double
                Dim Diferencia3 As Double
                Dim DiaspROYECTInhabilitados As Double
                Dim BaseImpuestoSinSubsEmp As CLS_IMPUESTOS
                BaseImpuestoSinSubsEmp = New CLS_IMPUESTOS
                Dim BaseImpuestoProyectada As CLS_IMPUESTOS
                BaseImpuestoProyectada = New CLS_IMPUESTOS
                Dim BaseImpuestoProyectadaNoobsto As CLS_IMPUESTOS
                BaseImpuestoProyectadaNoobsto = New CLS_IMPUESTOS
                Dim Dias As Integer

                Otros = 0
                ' All projections below use a fixed 30-day month, independent of the period's own
                ' dates.
                Dias = 30


                ' The wage-only monthly base. Its ISR without subsidy, held in
                ' BaseImpuestoSinSubsEmp.ISPT, is the reference that each projected ISR below is
                ' compared against.
                ImporteAnualGravado = (mTRABAJADOR.SueldoDiario * Dias)
                BaseImpuestoSinSubsEmp.CalculoReglamento113SinSubsEmp_(ImporteAnualGravado) 'Calcula ISR sin Subsidio al Empleo

                ' _______________________________________________________________
                ' GRAVADO PROGRAMA DE RETIRO
                ' ---------------------------------------------------------------
                If CONCEPTOS.ITEM("30").Reglamento = 86 Then
                    ' A captured 51B skips the retirement calculation. Its Cap1 is then used as
                    ' the retirement amount and also becomes the final 51B further down.
                    If CONCEPTOS.ITEM("51B").Capturado = True Then
                        ImporteExencionGravado = CONCEPTOS.ITEM("51B").Cap1
                    Else
                        ' Taxable part of the retirement payment: concept 30's total minus its
                        ' exempt concept EX30.
                        Proyeccion = CONCEPTOS.ITEM("30").Total - CONCEPTOS.ITEM("EX30").Total 'Genera la diferencia de la proyección
                        ' Monthly share of the annual amount. For example, 36,500 divided by 365
                        ' and multiplied by 30 gives 3,000, which is added to the monthly wage
                        ' base on the next line.
                        DiasProyectados = Proyeccion / 365 * Dias 'Encuentra los días proyectados
                        ProyeccionGravada = ImporteAnualGravado + DiasProyectados

                        BaseImpuestoProyectada.CalculoReglamento113SinSubsEmp_(ProyeccionGravada)
                        ' The ISR increase caused by that monthly share. If the share of 3,000
                        ' raises the ISR by 600, f1 is 0.20, and applying it to the full 36,500
                        ' gives 7,300.
                        Dim redisr = BaseImpuestoProyectada.ISPT - BaseImpuestoSinSubsEmp.ISPT

                        'Obtiene el factor de impuesto del diferencial
                        Dim f1 As Double = redisr / DiasProyectados

                        'Si la diferencia de días es cero, entonces el factor de impuesto no se puede calcular (0/0=NaN)
                        If DiasProyectados <> 0 Then
                            'Encuentra facto de impuesto del diferencial del gravado
                            ImporteExencionGravado = f1 * Proyeccion
                        Else
                            ImporteExencionGravado = 0
                        End If

                        ' A captured, nonzero 890Z or 590Z cancels the retirement amount that was
                        ' just computed. This check lies inside the non-captured branch, so it
                        ' never affects a captured 51B.
                        If (CONCEPTOS.ITEM("890Z").Capturado Or CONCEPTOS.ITEM("590Z").Capturado) And (CONCEPTOS.ITEM("890Z").Cap1 <> 0 Or CONCEPTOS.ITEM("590Z").Cap1 <> 0) Then
                            ImporteExencionGravado = 0
                        End If

                    End If
                Else
                    ImporteExencionGravado = 0
                End If

                'No obstante
                If CONCEPTOS.ITEM("21").Reglamento = 86 Then

                    ' Same projection for concept 21 less its exempt EX21. Unlike the retirement
                    ' block, this one has no capture check.
                    Proyeccion1 = CONCEPTOS.ITEM("21").Total - CONCEPTOS.ITEM("EX21").Total
                    DiasProyectados1 = Proyeccion1 / 365 * Dias
                    ProyeccionGravadad = ImporteAnualGravado + DiasProyectados1

                    BaseImpuestoProyectadaNoobsto.CalculoReglamento113SinSubsEmp_(ProyeccionGravadad)
                    Dim redisrNotoOBSTANTE = BaseImpuestoProyectadaNoobsto.ISPT - BaseImpuestoSinSubsEmp.ISPT

                    ' The factor is computed before the zero check. Dividing a Double by zero does
                    ' not throw in VB, and the result is discarded when DiasProyectados1 is zero.
                    Dim f1d As Double = redisrNotoOBSTANTE / DiasProyectados1

                    If DiasProyectados1 <> 0 Then
                        ' Encuentra facto de impuesto del diferencial del gravado
                        ImporteExencionGravadoNoobsto = f1d * Proyeccion1
                    Else
                        ImporteExencionGravadoNoobsto = 0
                    End If

                Else
                    ImporteExencionGravadoNoobsto = 0
                End If

                'Inhabilitados y Desatancados. [Si se lleva incapacidades y suspensiones.]
                If CONCEPTOS.ITEM("29").Reglamento = 86 Then
                    'Baso el cálculo en el concepto de la percepción 29="Subsidios por incapacidad del IMSS $

                    ImporteAnualInhabilitadosTabla = CONCEPTOS.ITEM("29").Total

                    'Proyección de días a 365 días.
                    DiasProyectados = ImporteAnualInhabilitadosTabla / 365 * Dias

                    ' DiasProyectados is reused from the retirement block. It is overwritten here
                    ' before being read, so the earlier value does not carry over.
                    ProyeccionGravadaInhabilitados = ImporteAnualGravado + DiasProyectados

                    ' The same projection object used for concept 21 is used again here. Its ISPT
                    ' is overwritten, which is only correct because the concept 21 result was
                    ' already stored in ImporteExencionGravadoNoobsto.
                    BaseImpuestoProyectadaNoobsto.CalculoReglamento113SinSubsEmp_(ProyeccionGravadaInhabilitados)
                    Dim redisrNotoOBSTANTEINHABILITADOS = BaseImpuestoProyectadaNoobsto.ISPT - BaseImpuestoSinSubsEmp.ISPT
                    'Cuál sería el factor de la diferencia
                    Dim f1 = redisrNotoOBSTANTEINHABILITADOS / DiasProyectados

                    If DiasProyectados <> 0 Then 'Encuentra facto
                        ImporteExencionGravadoInhabilitadosTabla = f1 * ImporteAnualInhabilitadosTabla 'Encuentra facto
                    Else
                        ImporteExencionGravadoInhabilitadosTabla = 0
                    End If
                Else
                    ImporteExencionGravadoInhabilitadosTabla = 0
                End If

                ' A captured 51B always wins over the sum. Otherwise the three amounts plus Otros,
                ' which is always zero here, are added, and a negative total is clamped to zero.
                If CONCEPTOS.ITEM("51B").Capturado = True Then
                    CONCEPTOS.ITEM("51B").Total = CONCEPTOS.ITEM("51B").Cap1
                Else

                    CONCEPTOS.ITEM("51B").Total = ImporteExencionGravado + ImporteExencionGravadoNoobsto + ImporteExencionGravadoInhabilitadosTabla + Otros
                    If CONCEPTOS.ITEM("51B").Total < 0 Then
                        CONCEPTOS.ITEM("51B").Total = 0
                    End If
                End If


                '090920
                If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                    CONCEPTOS.ITEM("51A").Total = 0
                    CONCEPTOS.ITEM("51").Total = 0
                    CONCEPTOS.ITEM("IMP1").Total = 0
                    CONCEPTOS.ITEM("CRED").Total = 0

                End If

            Catch ex As Exception
                MessageBox.Show("CLS_CALDENOR_034.d__REGLAMENTO_86_ : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets 51C to the monthly ISR rate of the worker's wage times the PGR3 amount, unless 51C
        ''' is captured. A negative product is moved into concept 800 as a positive amount.
        ''' </summary>
        Public Function d_51xx_REGLAMENTO_79_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
            Try

                Dim BldDesdeAltaEmpleado As Integer
                Dim Porcentaje As Double
                Dim BldMenuales As Double

                ' -------------------------------------------------------------------------------------
                Dim ImporteExento As Double = 0 'Monto exento isr % prestación
                Dim Dias As Integer
                Dim SueldoMensual As Double
                Dim Porcentaje1 As Double = 0 'Porcentaje para calcular el importe exento a gravar
                Dim Porcentaje2 As Double = 0 'Porcentaje para calcular el importe exento a gravar

                Dim ImporteRetiro As Double
                Dim BaseImpuestoMensual As CLS_IMPUESTOS

                BaseImpuestoMensual = New CLS_IMPUESTOS

                Dim CONCEPTO As CLS_CONCEPTO
                CONCEPTO = mCONCEPTOS.ITEM("51C")

                ' With Capturado set, the first nonzero capture wins. If all are zero, 51C is
                ' forced to zero rather than keeping an earlier total.
                If CONCEPTO.Capturado = True Then
                    If CONCEPTO.Cap1 <> 0 Then
                        CONCEPTO.Total = CONCEPTO.Cap1
                    ElseIf CONCEPTO.Cap2 <> 0 Then
                        CONCEPTO.Total = CONCEPTO.Cap2
                    ElseIf CONCEPTO.Cap3 <> 0 Then
                        CONCEPTO.Total = CONCEPTO.Cap3
                    Else
                        CONCEPTO.Total = 0
                    End If
                Else '260814
                    ' Uses the actual day count of the month in which the period starts, so
                    ' February gives 28 or 29 days and other months give 30 or 31.
                    Dias = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    SueldoMensual = mTRABAJADOR.SueldoDiario * Dias
                    BaseImpuestoMensual.CalculoReglamento113SinSubsEmp_(SueldoMensual)
                    'CUADRO
                    If SueldoMensual <> 0 Then Porcentaje1 = BaseImpuestoMensual.ISPT / SueldoMensual
                    ' The second factor is PGR3's total amount, not a rate.
                    Porcentaje2 = mCONCEPTOS.ITEM("PGR3").Total

                    ' Example: a daily wage of 500 over 30 days is 15,000, ISR of 1,800 gives a
                    ' rate of 0.12, and a PGR3 of 10,000 gives 1,200. A zero wage leaves the rate
                    ' at 0, so 51C is 0.
                    ImporteRetiro = Porcentaje2 * Porcentaje1
                    ' Concept 800 is written only when the product is negative, and is left
                    ' untouched otherwise.
                    If ImporteRetiro < 0 Then
                        mCONCEPTOS.ITEM("800").Total = ImporteRetiro * -1
                        CONCEPTO.Total = 0
                    Else
                        CONCEPTO.Total = ImporteRetiro
                    End If

                End If

            Catch ex As Exception
                MessageBox.Show("d_51xx_REGLAMENTO_79_ : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Routes a captured annual adjustment by sign. A negative Cap1 becomes a positive amount
        ''' in 890Z, and a positive one goes to 590Z. 51D is then cleared.
        ''' </summary>
        Public Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            '210814
            Try
                Dim CONCEPTO As CLS_CONCEPTO
                CONCEPTO = mCONCEPTOS.ITEM("51D")
                If CONCEPTO.Capturado = True Then
                    If CONCEPTO.Cap1 <> 0 Then
                        If CONCEPTO.Cap1 < 0 Then
                            ' Only Total is set on 890Z or 590Z. Their Capturado and Cap1, which
                            ' the Reglamento 86 calculation checks, are not changed here.
                            mCONCEPTOS.ITEM("890Z").Total = CONCEPTO.Cap1 * -1
                        ElseIf CONCEPTO.Cap1 > 0 Then
                            mCONCEPTOS.ITEM("590Z").Total = CONCEPTO.Cap1
                        End If
                    End If
                    ' Clearing every capture field and Capturado means that a second call in the
                    ' same run finds nothing captured and routes nothing again.
                    mCONCEPTOS.ITEM("51D").Cap1 = 0
                    mCONCEPTOS.ITEM("51D").Cap2 = 0
                    mCONCEPTOS.ITEM("51D").Cap3 = 0
                    mCONCEPTOS.ITEM("51D").Total = 0
                    mCONCEPTOS.ITEM("51D").Exento = 0
                    mCONCEPTOS.ITEM("51D").Capturado = False
                End If

            Catch ex As Exception
                MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)
            End Try
        End Function


        ' Reglamento 86
        Public Function d_51B_AJUSTE_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                CONCEPTOS = mCONCEPTOS

                If CONCEPTOS.ITEM("51B").Cap1 <> 0 Then
                    CONCEPTOS.ITEM("51B").Total = CONCEPTOS.ITEM("51B").Cap1
                ElseIf CONCEPTOS.ITEM("51B").Cap2 <> 0 Then
                    CONCEPTOS.ITEM("51B").Total = CONCEPTOS.ITEM("51B").Cap2
                ElseIf CONCEPTOS.ITEM("51B").Cap3 <> 0 Then
                    CONCEPTOS.ITEM("51B").Total = CONCEPTOS.ITEM("51B").Cap3
                End If

            Catch ex As Exception
                MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
            End Try
        End Function

        'Reglamento 86
        Public Function d_51C_AJUSTE_CREDITO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
            ' Sets 51C either from a capture or by collecting installments from the worker's
            ' outstanding 51C balances.
            Try
                Dim SALDO As CLS_SALDOS
                Dim SALDO_SUBSIDIO As Double

                ' Only Cap1 counts here. A captured 51C with a zero Cap1 ends at zero even if Cap2
                ' or Cap3 hold values.
                If mCONCEPTOS.ITEM("51C").Capturado = True Then
                    If mCONCEPTOS.ITEM("51C").Cap1 <> 0 Then
                        mCONCEPTOS.ITEM("51C").Total = mCONCEPTOS.ITEM("51C").Cap1
                    Else
                        mCONCEPTOS.ITEM("51C").Total = 0
                    End If

                Else
                    If mSALDOS IsNot Nothing Then
                        ' With no balances collection, 51C is left unchanged.
                        For Each SALDO In mSALDOS
                            If SALDO.ClaveConcepto = "51C" Then
                                ' Balance left after this run's installment. A balance of 1,000
                                ' with an installment of 300 leaves 700, so 300 is charged and 700
                                ' carries forward. A balance of 200 with an installment of 300
                                ' gives -100, so only the 200 left is charged and the carried
                                ' balance becomes 0.
                                SALDO_SUBSIDIO = SALDO.Saldo - SALDO.Descuento
                                ' The amount is added onto 51C's current total, so several
                                ' matching balances accumulate. The Saldo field, however, keeps
                                ' only the last matching balance's remainder.
                                mCONCEPTOS.ITEM("51C").Total += IIf(SALDO_SUBSIDIO > 0, SALDO.Descuento, SALDO.Saldo)
                                mCONCEPTOS.ITEM("51C").Saldo = IIf(SALDO_SUBSIDIO > 0, SALDO_SUBSIDIO, 0)
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " + ex.Message)
            End Try
        End Function

        'Reglamento 86
        Public Function d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            ' Any nonzero capture replaces 51E's total, checking Cap1, then Cap2, then Cap3,
            ' without looking at Capturado.
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                CONCEPTOS = mCONCEPTOS

                If CONCEPTOS.ITEM("51E").Cap1 <> 0 Then
                    CONCEPTOS.ITEM("51E").Total = CONCEPTOS.ITEM("51E").Cap1
                ElseIf CONCEPTOS.ITEM("51E").Cap2 <> 0 Then
                    CONCEPTOS.ITEM("51E").Total = CONCEPTOS.ITEM("51E").Cap2
                ElseIf CONCEPTOS.ITEM("51E").Cap3 <> 0 Then
                    CONCEPTOS.ITEM("51E").Total = CONCEPTOS.ITEM("51E").Cap3
                End If
            Catch ex As Exception
                MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " + ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' When captured, Cap1 alone sets 51B's total. Exento and Gravado are reset to zero on
        ''' every call, captured or not.
        ''' </summary>
        Public Function d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                CONCEPTOS = mCONCEPTOS

                If CONCEPTOS.ITEM("51B").Capturado = True Then
                    CONCEPTOS.ITEM("51B").Total = CONCEPTOS.ITEM("51B").Cap1
                End If
                CONCEPTOS.ITEM("51B").Exento = 0
                CONCEPTOS.ITEM("51B").Gravado = 0

            Catch ex As Exception
                MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same capture pattern for 51C: Cap1 is used only when Capturado is set. Otherwise the
        ''' total is kept and only Exento and Gravado are cleared.
        ''' </summary>
        Public Function d_51C_ISR_INDEM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                CONCEPTOS = mCONCEPTOS

                If CONCEPTOS.ITEM("51C").Capturado = True Then
                    CONCEPTOS.ITEM("51C").Total = CONCEPTOS.ITEM("51C").Cap1
                End If
                CONCEPTOS.ITEM("51C").Exento = 0
                CONCEPTOS.ITEM("51C").Gravado = 0

            Catch ex As Exception
                MessageBox.Show("d_51C_ISR_INDEM_ : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same pattern for 51D. This reads the capture, so calling it after the annual adjustment
        ''' routine above finds 51D already cleared.
        ''' </summary>
        Public Function d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                CONCEPTOS = mCONCEPTOS

                If CONCEPTOS.ITEM("51D").Capturado = True Then
                    CONCEPTOS.ITEM("51D").Total = CONCEPTOS.ITEM("51D").Cap1
                End If
                CONCEPTOS.ITEM("51D").Exento = 0
                CONCEPTOS.ITEM("51D").Gravado = 0

            Catch ex As Exception
                MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same pattern for 51E: a captured Cap1 replaces the total, and the exempt and taxed parts
        ''' are always zeroed.
        ''' </summary>
        Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                CONCEPTOS = mCONCEPTOS

                If CONCEPTOS.ITEM("51E").Capturado = True Then
                    CONCEPTOS.ITEM("51E").Total = CONCEPTOS.ITEM("51E").Cap1
                End If
                CONCEPTOS.ITEM("51E").Exento = 0
                CONCEPTOS.ITEM("51E").Gravado = 0

            Catch ex As Exception
                MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " + ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Always sets 51G to 10% of 01A's total, for example 1,000 for 10,000, with no capture
        ''' override. 01A must be final before this runs.
        ''' </summary>
        Public Function d_51G_ISR_HONORARIOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim TRABAJADORs As CLS_TRABAJADORc
                TRABAJADORs = mTRABAJADOR

                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                CONCEPTOS = mCONCEPTOS

                Dim PERIODO As CLS_PERIODO
                PERIODO = mPERIODO

                Dim ANUALES As CLS_COLLECTION_CONCEPTOS
                ANUALES = mANUALES
                Dim Total = CONCEPTOS.ITEM("01A").Total
                Dim resultado = Total * 0.1
                CONCEPTOS.ITEM("51G").Total = resultado

            Catch ex As Exception
                MessageBox.Show("d_51G_ISR_HONORARIOS_ : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same capture pattern for 51H, using Cap1 only when Capturado is set.
        ''' </summary>
        Public Function d_51H_ISR_RET_HON_ASIMILABL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                CONCEPTOS = mCONCEPTOS

                If CONCEPTOS.ITEM("51H").Capturado = True Then
                    CONCEPTOS.ITEM("51H").Total = CONCEPTOS.ITEM("51H").Cap1
                End If
                CONCEPTOS.ITEM("51H").Exento = 0
                CONCEPTOS.ITEM("51H").Gravado = 0

            Catch ex As Exception
                MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same capture pattern for 51I. Without a capture, the total is left as it was.
        ''' </summary>
        Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                CONCEPTOS = mCONCEPTOS

                If CONCEPTOS.ITEM("51I").Capturado = True Then
                    CONCEPTOS.ITEM("51I").Total = CONCEPTOS.ITEM("51I").Cap1
                End If
                CONCEPTOS.ITEM("51I").Exento = 0
                CONCEPTOS.ITEM("51I").Gravado = 0

            Catch ex As Exception
                MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Without a capture, 51J is 16% of 01A stored as a negative amount, so 10,000 gives
        ''' -1,600.
        ''' </summary>
        Public Function d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                CONCEPTOS = mCONCEPTOS

                If CONCEPTOS.ITEM("51J").Capturado = True Then
                    CONCEPTOS.ITEM("51J").Total = CONCEPTOS.ITEM("51J").Cap1
                Else
                    CONCEPTOS.ITEM("51J").Total = (CONCEPTOS.ITEM("01A").Total * 0.16) * -1
                End If
                CONCEPTOS.ITEM("51J").Exento = 0
                CONCEPTOS.ITEM("51J").Gravado = 0

            Catch ex As Exception
                MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' 51F depends on 51J, so this must run after the 51J routine.
        ''' </summary>
        Public Function d_51F_IVA_RETENIDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                CONCEPTOS = mCONCEPTOS

                If CONCEPTOS.ITEM("51F").Capturado = True Then
                    CONCEPTOS.ITEM("51F").Total = CONCEPTOS.ITEM("51F").Cap1
                Else
                    ' Two thirds of 51J with the sign flipped. For example, 51J at -1,600 gives
                    ' 1,066.67.
                    CONCEPTOS.ITEM("51F").Total = (CONCEPTOS.ITEM("51J").Total / 3 * 2) * -1
                End If
                CONCEPTOS.ITEM("51F").Exento = 0
                CONCEPTOS.ITEM("51F").Gravado = 0

            Catch ex As Exception
                MessageBox.Show("d_51F_IVA_RETENIDO_ : " + ex.Message)
            End Try
        End Function
    End Class
End Namespace
