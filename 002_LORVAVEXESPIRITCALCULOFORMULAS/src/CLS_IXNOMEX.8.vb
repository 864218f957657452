' Computes the withholding-tax concepts of one worker for one payroll period by reading and
' rewriting Total values in a concept collection indexed by keys such as "PGR1", "IMP1", "CRED",
' "51" and "51A". The projection methods turn the period's taxable amount into a larger base and
' look up rows of three tax tables for it through CLS_TABLAS_IMPUESTOS. From those rows they
' compute IMP1 and CRED and split the difference into 51 when positive or 51A when negative. The
' remaining methods fill the adjustment concepts 51B, 51C, 51D and 51E from CLS_IMPUESTOS
' calculations, from balance records or from captured values. Inputs such as PGR1, DVIG, DNOM or
' PGR3 are read from the same collection, so they must already hold this period's values, and
' ANUALES supplies month-to-date amounts through AcumuladoMensual. Captured values Cap1, Cap2 and
' Cap3 override computed totals, and each method reports exceptions in a message box without
' rethrowing, so totals already written stay in place.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_IXNOMEX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Projects the month's tax from the current PGR1 total scaled over the sequences still left in
    ''' the month. It computes the monthly IMP1 and CRED from the tax tables, subtracts what was
    ''' already posted this month and spreads the remainder over the remaining sequences, then puts
    ''' the net into 51 or 51A. The function is declared without a return type and has no Return, so
    ''' callers get Nothing and find the results only in the concept totals.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim PGR1 As Double
                Dim IMP1 As Double
                Dim CRED As Double
                Dim TablaIMP As Double
                Dim TablaCred As Double

                Dim Base As Double
                Dim TablaISPT As CLS_TABLAS_IMPUESTOS
                Dim TablaSUBS As CLS_TABLAS_IMPUESTOS
                Dim TablaCREDT As CLS_TABLAS_IMPUESTOS
                Dim LI As Double

                Dim SEMPROMESTmp As Integer
                Dim LIMIT1 As Double

                ' Counts the sequences left in the month, including the current one: with
                ' SecuenciasMes 4 and SecuenciaActual 2 this gives 3. Clamping to 1 keeps the
                ' later divisions by SEMPROMESTmp from dividing by zero or by a negative count
                ' when the current sequence is past the month's count.
                SEMPROMESTmp = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
                If SEMPROMESTmp <= 0 Then SEMPROMESTmp = 1

                ' A captured PGR1 is taken as the full monthly base with no projection, and its
                ' Total is replaced by Cap1.
                If CONCEPTOS("PGR1").Capturado Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                    PGR1 = CONCEPTOS("PGR1").Total
                Else
                    ' Projected monthly base: a Total of 1000 with 3 sequences left and 1000
                    ' already accumulated this month gives 4000. Only the local PGR1 holds this
                    ' value; the concept Total keeps the period amount.
                    PGR1 = (CONCEPTOS("PGR1").Total * SEMPROMESTmp) + ANUALES("PGR1").AcumuladoMensual
                End If

                ' The test uses the period Total, not the projected base. A worker with nothing
                ' taxable this period therefore gets zero IMP1, CRED and SUBS even when earlier
                ' sequences of the month had income.
                If CONCEPTOS("PGR1").Total > 0 Then

                    ' Each lookup returns the table row that matches the projected base. Below,
                    ' LimiteInferior, CuotaFija and Excedente come from the first row and
                    ' CuotaFija from the third.
                    TablaISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
                    TablaSUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)
                    TablaCREDT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)

                    If CONCEPTOS("IMP1").Capturado Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                    Else
                        LI = TablaISPT.LimiteInferior
                        TablaIMP = TablaISPT.CuotaFija
                        LIMIT1 = TablaISPT.Excedente / 100

                        Base = PGR1
                        ' Bracket formula: the amount above the lower limit times the rate, plus
                        ' the fixed fee. For example, base 4000, LI 3000, Excedente 10 (0.10) and
                        ' CuotaFija 150 give 250. Subtracting the month's accumulated IMP1 leaves
                        ' only what has not been withheld yet.
                        IMP1 = ((Base - LI) * LIMIT1) + TablaIMP

                        CONCEPTOS("IMP1").Total = IMP1 - ANUALES("IMP1").AcumuladoMensual
                    End If

                    If CONCEPTOS("CRED").Capturado Then
                        CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                    Else
                        TablaCred = TablaCREDT.CuotaFija
                        ' The credit is the fixed amount of the row found for the projected base,
                        ' less what was already credited this month.
                        CONCEPTOS("CRED").Total = TablaCred - ANUALES("CRED").AcumuladoMensual
                    End If

                    'Dividir entre las semanas pagadas en el mes
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Total / SEMPROMESTmp
                    ' The split also applies to captured IMP1 and CRED, because it runs after both
                    ' capture branches: a captured IMP1 of 900 with 3 sequences left becomes 300.
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Total / SEMPROMESTmp


                Else
                    CONCEPTOS("IMP1").Total = 0
                    CONCEPTOS("CRED").Total = 0
                    CONCEPTOS("SUBS").Total = 0
                End If

                ' A positive net goes to 51 and a negative one to 51A, and the other concept is
                ' set to zero. When the net is exactly zero neither branch runs, and both keep
                ' whatever Total they held before.
                Dim CE51 As Double = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total

                If CE51 > 0 Then
                    CONCEPTOS("51").Total = CE51
                    CONCEPTOS("51A").Total = 0
                ElseIf CE51 < 0 Then
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = CE51
                End If

                ' A captured 51 takes the first nonzero of Cap1, Cap2 and Cap3; if all are zero
                ' the computed Total stays, but 51A is zeroed either way. 51A is handled
                ' afterwards, so when both are captured 51A wins and 51 ends at zero.
                If CONCEPTOS("51").Capturado Then
                    'prioridad 1-2-3
                    If CONCEPTOS("51").Cap1 <> 0 Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                    ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                    ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                    End If

                    CONCEPTOS("51A").Total = 0

                End If

                If CONCEPTOS("51A").Capturado Then
                    'prioridad 1-2-3
                    If CONCEPTOS("51A").Cap1 <> 0 Then
                        CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                    ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                        CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                    ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                        CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                    End If

                    CONCEPTOS("51").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Variant of the projection that builds the monthly base from the daily salary over the days
    ''' still to be paid. It prorates IMP1 and CRED by the current DVIG, SEPD and DVAC amounts
    ''' instead of spreading them evenly. Before the last period of the month any negative net is
    ''' suppressed, and at month end a negative 51A is prorated by days. Like d_51_ISPT_Proyecta, it
    ''' returns nothing and works only through the concept totals.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim PGR1 As Double
                Dim IMP1 As Double
                Dim CRED As Double
                Dim TablaIMP As Double
                Dim TablaCred As Double

                Dim CE51 As Double
                Dim SEMPROMESTmp As Double
                Dim DiasPro As Integer
                Dim DIAS As Double
                Dim DiaDIAS As Integer
                Dim LucroIMP1 As Double
                Dim LucroSUbs As Double
                Dim LucroCred As Double
                Dim ImpDVIG_SEPD_DVAC_ As Double
                Dim ImpDVIG_SEPD_DVAC_ACUM As Integer

                Dim Base As Double
                Dim TablaISPT As CLS_TABLAS_IMPUESTOS
                Dim TablaSUBS As CLS_TABLAS_IMPUESTOS
                Dim TablaCREDT As CLS_TABLAS_IMPUESTOS
                Dim LI As Double

                Dim LIMIT1 As Double
                Dim D__51 As Double
                Dim D__DVIG_SEPD_DVAC_ As Double

                ' Same remaining-sequence count as in d_51_ISPT_Proyecta, clamped to at least 1,
                ' but held as a Double here.
                SEMPROMESTmp = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
                If SEMPROMESTmp <= 0 Then SEMPROMESTmp = 1

                ' Days per period: 7 for the SEMANAL category and 15 for any other category,
                ' including ones that are neither SEMANAL nor QUINCENAL.
                DiaDIAS = IIf(PERIODO.Categoria = "SEMANAL", 7, 15)

                ' Days still to be projected after this period. The value is zero at month end;
                ' otherwise it is the remaining sequences in days minus the current period, whose
                ' pay is already in the PGR1 Total. Weekly with SecuenciasMes 4 and
                ' SecuenciaActual 2: 3 × 7 = 21, less 7 gives 14.
                DIAS = IIf(PERIODO.IsMesFin, 0, (SEMPROMESTmp * DiaDIAS))

                If DIAS > 0 Then
                    DIAS = DIAS - DiaDIAS
                End If

                ' Divisor for the mid-month proration: the remaining sequences in days without
                ' removing the current period, 21 in the example above. It is zero only at month
                ' end, and the branches that divide by it run only when IsMesFin is false, where
                ' it is at least DiaDIAS.
                LucroIMP1 = IIf(PERIODO.IsMesFin, 0, (SEMPROMESTmp * DiaDIAS))

                ' Full days of the month's periods, for example 4 × 7 = 28. It is used only to
                ' prorate a negative 51A at month end.
                DiasPro = PERIODO.SecuenciasMes * DiaDIAS

                ' Current-period DVIG, SEPD and DVAC total, the weight that scales the mid-month
                ' IMP1 and CRED. The month-to-date version adds the accumulated amounts and, being
                ' an Integer, is rounded to a whole number when assigned.
                ImpDVIG_SEPD_DVAC_ = CONCEPTOS("DVIG").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DVAC").Total
                ImpDVIG_SEPD_DVAC_ACUM = ImpDVIG_SEPD_DVAC_ + ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual

                If CONCEPTOS("PGR1").Capturado Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                    PGR1 = CONCEPTOS("PGR1").Total
                Else

                    ' Projected monthly base: current Total plus what was accumulated this month
                    ' plus the daily salary for the remaining days. For example, 3500 + 3500 + 500
                    ' × 14 = 14000.
                    PGR1 = CONCEPTOS("PGR1").Total + ANUALES("PGR1").AcumuladoMensual + (.SueldoDiario * DIAS)

                End If

                If CONCEPTOS("PGR1").Total > 0 Then

                    TablaISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
                    TablaSUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)
                    TablaCREDT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)

                    If CONCEPTOS("IMP1").Capturado Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                    Else

                        LI = TablaISPT.LimiteInferior
                        TablaIMP = TablaISPT.CuotaFija
                        LIMIT1 = TablaISPT.Excedente / 100

                        Base = PGR1
                        ' Same bracket formula as in d_51_ISPT_Proyecta, giving the whole month's
                        ' tax on the projected base; the category branches below decide how much
                        ' of it lands in this period. A category other than SEMANAL or QUINCENAL
                        ' leaves the IMP1 Total untouched.
                        IMP1 = ((Base - LI) * LIMIT1) + TablaIMP

                        'PERIODO SEMANAL
                        If PERIODO.Categoria = "SEMANAL" Then
                            ' At month end the weekly and fortnightly branches both post the
                            ' month's tax minus what was already withheld. The zero test adds the
                            ' current DVIG/SEPD/DVAC amount to the month-to-date sum, so IMP1 is
                            ' forced to zero when those concepts add up to nothing.
                            If PERIODO.IsMesFin Then
                                If ImpDVIG_SEPD_DVAC_ACUM + ImpDVIG_SEPD_DVAC_ = 0 Then
                                    CONCEPTOS("IMP1").Total = 0
                                Else
                                    CONCEPTOS("IMP1").Total = IMP1 - ANUALES("IMP1").AcumuladoMensual
                                End If
                            Else
                                If ImpDVIG_SEPD_DVAC_ACUM + ImpDVIG_SEPD_DVAC_ = 0 Then
                                    CONCEPTOS("IMP1").Total = 0
                                Else
                                    ' Mid-month weekly share: the month's pending tax divided by
                                    ' the remaining days and multiplied by the current
                                    ' DVIG/SEPD/DVAC amount. For example, IMP1 900 with 300
                                    ' accumulated, LucroIMP1 21 and an amount of 70 gives 600 / 21
                                    ' × 70 = 2000.
                                    CONCEPTOS("IMP1").Total = (IMP1 - ANUALES("IMP1").AcumuladoMensual) / LucroIMP1 * ImpDVIG_SEPD_DVAC_
                                End If
                            End If
                        End If

                        'PERIODO QUINCENAL
                        If PERIODO.Categoria = "QUINCENAL" Then
                            If PERIODO.IsMesFin Then
                                If ImpDVIG_SEPD_DVAC_ACUM + ImpDVIG_SEPD_DVAC_ = 0 Then
                                    CONCEPTOS("IMP1").Total = 0
                                Else
                                    CONCEPTOS("IMP1").Total = IMP1 - ANUALES("IMP1").AcumuladoMensual
                                End If
                            Else
                                If ImpDVIG_SEPD_DVAC_ACUM + ImpDVIG_SEPD_DVAC_ = 0 Then
                                    CONCEPTOS("IMP1").Total = 0
                                Else
                                    ' Unlike the weekly branch, the mid-month fortnightly share
                                    ' prorates the whole month's IMP1 without subtracting the
                                    ' accumulated IMP1.
                                    CONCEPTOS("IMP1").Total = IMP1 / LucroIMP1 * ImpDVIG_SEPD_DVAC_
                                End If
                            End If
                        End If

                    End If

                    If CONCEPTOS("CRED").Capturado Then
                        CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                    Else
                        TablaCred = TablaCREDT.CuotaFija


                        ' The credit branches mirror the IMP1 ones, including the weekly
                        ' subtraction of the accumulated credit and its absence in the mid-month
                        ' fortnightly branch. They run only when the table row has a positive
                        ' fixed credit.
                        If TablaCred > 0 Then

                            If PERIODO.Categoria = "SEMANAL" Then
                                If PERIODO.IsMesFin Then
                                    If ImpDVIG_SEPD_DVAC_ACUM + ImpDVIG_SEPD_DVAC_ = 0 Then
                                        CONCEPTOS("CRED").Total = 0
                                    Else
                                        CONCEPTOS("CRED").Total = TablaCred - ANUALES("CRED").AcumuladoMensual
                                    End If
                                Else
                                    If ImpDVIG_SEPD_DVAC_ACUM + ImpDVIG_SEPD_DVAC_ = 0 Then
                                        CONCEPTOS("CRED").Total = 0
                                    Else
                                        CONCEPTOS("CRED").Total = (TablaCred - ANUALES("CRED").AcumuladoMensual) / LucroIMP1 * ImpDVIG_SEPD_DVAC_
                                    End If
                                End If
                            End If


                            If PERIODO.Categoria = "QUINCENAL" Then
                                If PERIODO.IsMesFin Then
                                    If ImpDVIG_SEPD_DVAC_ACUM + ImpDVIG_SEPD_DVAC_ = 0 Then
                                        CONCEPTOS("CRED").Total = 0
                                    Else
                                        CONCEPTOS("CRED").Total = TablaCred - ANUALES("CRED").AcumuladoMensual
                                    End If
                                Else
                                    If ImpDVIG_SEPD_DVAC_ACUM + ImpDVIG_SEPD_DVAC_ = 0 Then
                                        CONCEPTOS("CRED").Total = 0
                                    Else
                                        CONCEPTOS("CRED").Total = TablaCred / LucroIMP1 * ImpDVIG_SEPD_DVAC_
                                    End If
                                End If
                            End If

                        Else
                            ' With no credit for the projected base, any credit already posted
                            ' this month is reversed by a negative Total of the same size; for
                            ' example, 120 accumulated gives -120.
                            CONCEPTOS("CRED").Total = 0

                            'acumula neto
                            If ANUALES("CRED").AcumuladoMensual > 0 Then
                                CONCEPTOS("CRED").Total = ANUALES("CRED").AcumuladoMensual * -1
                            End If

                        End If


                    End If


                Else
                    CONCEPTOS("IMP1").Total = 0
                    CONCEPTOS("CRED").Total = 0
                End If

                ' Same 51/51A split as in d_51_ISPT_Proyecta; a zero net leaves both unchanged.
                D__51 = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total

                If D__51 > 0 Then
                    CONCEPTOS("51").Total = D__51
                    CONCEPTOS("51A").Total = 0
                ElseIf D__51 < 0 Then
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = D__51
                End If

                ' Before month end a nonzero 51A is cancelled: 51 and 51A go to zero, and CRED is
                ' set equal to IMP1 so the two concepts offset each other in this period. Only the
                ' month-end period can therefore carry a 51A from this calculation, though a
                ' captured 51A below still applies.
                If (Not PERIODO.IsMesFin) And (CONCEPTOS("51A").Total <> 0) Then
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = 0
                    CONCEPTOS("CRED").Total = CONCEPTOS("IMP1").Total
                End If

                If (PERIODO.IsMesFin) And (CONCEPTOS("51A").Total < 0) Then
                    ' A negative 51A at month end is scaled by the month's full period days. It is
                    ' divided by DiasPro and multiplied by the accumulated DVIG and SEPD plus the
                    ' current DVIG, SEPD and DVAC amount; for example, -300 / 28 × 14 = -150.
                    CONCEPTOS("51A").Total = (CONCEPTOS("51A").Total / DiasPro) * (ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ImpDVIG_SEPD_DVAC_)
                End If


                ' The capture overrides behave as in d_51_ISPT_Proyecta and run after the
                ' proration, so captured values are never prorated.
                If CONCEPTOS("51").Capturado Then
                    'prioridad 1-2-3
                    If CONCEPTOS("51").Cap1 <> 0 Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                    ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                    ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                    End If

                    CONCEPTOS("51A").Total = 0

                End If

                If CONCEPTOS("51A").Capturado Then
                    'prioridad 1-2-3
                    If CONCEPTOS("51A").Cap1 <> 0 Then
                        CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                    ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                        CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                    ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                        CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                    End If

                    CONCEPTOS("51").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


#Region "ART.153-157"

    ''' <summary>
    ''' Computes the period's tax directly, without month-to-date amounts. It scales the period PGR1
    ''' to a monthly base by days paid, looks up the tax, subsidy and credit rows for that base, and
    ''' scales each monthly amount back to the days paid. The net tax goes to 51 or 51A, and SUBN
    ''' records the subsidy removed by the subsidy factor.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO

                Dim DIAS As Double
                Dim IMP1 As Double
                Dim PGR1 As Double
                Dim CRED As Double
                Dim TablaIMP As Double
                Dim TablaSUB As Double
                Dim TablaCred As Double
                Dim DD As Double

                Dim Base As Double
                Dim TablaISPT As CLS_TABLAS_IMPUESTOS
                Dim TablaSUBS As CLS_TABLAS_IMPUESTOS
                Dim TablaCREDT As CLS_TABLAS_IMPUESTOS
                Dim LI As Double

                Dim LIMIT1 As Double
                Dim LIMIT2 As Double
                Dim LILIMIT2 As Double

                Dim IMPDIARIO As Double

                ' DIAS ends up as 30.4166 whatever gPARAMS02.DiasProyecta holds, and it is the
                ' monthly divisor used for every scaling below.
                DIAS = gPARAMS02.DiasProyecta
                DIAS = 30.4166

                ' Days paid in this period, from DNOM plus DPEND.
                DD = CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total

                ' This override checks only for nonzero Cap values, not Capturado, so any nonzero
                ' Cap1, Cap2 or Cap3 replaces the PGR1 Total, in that priority.
                If CONCEPTOS("PGR1").Cap1 <> 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                ElseIf CONCEPTOS("PGR1").Cap2 <> 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2
                ElseIf CONCEPTOS("PGR1").Cap3 <> 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3
                End If

                ' Monthly base from the daily average: PGR1 7000 over 7 days is 1000 a day, and
                ' times 30.4166 gives 30416.6. With no days paid the base is 0 instead of a
                ' division by zero.
                PGR1 = If(DD > 0, CONCEPTOS("PGR1").Total / DD, 0) * DIAS

                TablaISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
                TablaSUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)
                TablaCREDT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)

                LI = TablaISPT.LimiteInferior
                TablaIMP = TablaISPT.CuotaFija

                LIMIT1 = TablaISPT.Excedente / 100

                Base = PGR1
                ' Monthly tax on the scaled base. The next step divides it by DIAS and multiplies
                ' by DD to bring it back to the days paid; for example, a monthly 3041.66 over 7
                ' days becomes 700.
                IMP1 = ((Base - LI) * LIMIT1) + TablaIMP

                'MONTO IMPUESTO DIARIO
                CONCEPTOS("IMP1").Total = (IMP1 / DIAS) * DD

                ' A captured IMP1 replaces the scaled amount with its first nonzero Cap; when all
                ' Caps are zero the computed value stays.
                If CONCEPTOS("IMP1").Capturado Then
                    If CONCEPTOS("IMP1").Cap1 <> 0 Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                    ElseIf CONCEPTOS("IMP1").Cap2 <> 0 Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap2
                    ElseIf CONCEPTOS("IMP1").Cap3 <> 0 Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap3
                    End If
                End If

                ' ********************************************************************
                ' SUBSIDIO
                ' *******************************************************************

                LILIMIT2 = TablaSUBS.LimiteInferior

                ' The subsidy row comes from the same monthly base. The subsidy formula multiplies
                ' the amount over its lower limit by both the tax rate LIMIT1 and the subsidy rate
                ' LIMIT2, adds the fixed amount and applies gPARAMS02.FactorSubcidio. SUBS and
                ' SUBN have no capture override.
                TablaSUB = TablaSUBS.CuotaFija
                LIMIT2 = TablaSUBS.Excedente / 100

                'SUBSIDIO
                Dim SUBSIDIO As Double = (((PGR1 - LILIMIT2) * LIMIT1 * LIMIT2) + TablaSUB) * gPARAMS02.FactorSubcidio

                'MONTO SUBSIDIO DIARIO
                CONCEPTOS("SUBS").Total = (SUBSIDIO / DIAS) * DD

                'MONTO SUBSIDIO NO UTILIZADO
                CONCEPTOS("SUBN").Total = ((((PGR1 - LILIMIT2) * LIMIT1 * LIMIT2) + TablaSUB - SUBSIDIO) / DIAS) * DD

                ' SUBN is the unfactored subsidy minus the factored one, scaled to days paid: an
                ' unfactored 500 with a factor of 0.8 leaves 100 a month, or about 23.01 for 7
                ' days. The credit is the row's fixed amount, scaled the same way.
                CRED = TablaCREDT.CuotaFija

                CONCEPTOS("CRED").Total = (CRED / DIAS) * DD

                ' As with PGR1, any nonzero Cap replaces the CRED total without checking
                ' Capturado.
                If CONCEPTOS("CRED").Cap1 <> 0 Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                ElseIf CONCEPTOS("CRED").Cap2 <> 0 Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap2
                ElseIf CONCEPTOS("CRED").Cap3 <> 0 Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap3
                End If

                ' Net tax after subsidy and credit. Unlike in the projection methods, a zero net
                ' takes the Else branch, so both 51 and 51A are set to zero.
                Dim CE51 As Double = CONCEPTOS("IMP1").Total - (CONCEPTOS("SUBS").Total + CONCEPTOS("CRED").Total)

                If CE51 > 0 Then
                    CONCEPTOS("51").Total = CE51
                    CONCEPTOS("51A").Total = 0
                Else
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = CE51
                End If

                'prioridad 1-2-3
                If CONCEPTOS("51").Capturado Then
                    ' A captured 51 uses its first nonzero Cap, but unlike in the other methods,
                    ' 51A is not zeroed here.
                    If CONCEPTOS("51").Cap1 <> 0 Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                    ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                    ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                    End If
                End If

                ' 51A is overridden by any nonzero Cap without checking Capturado and without
                ' zeroing 51, so both can end up nonzero.
                If CONCEPTOS("51A").Cap1 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

#End Region

#Region "ARTICULO 86-"

    ''' <summary>
    ''' Computes 51B, the extra tax on concepts 30, 21 and 29 whose Reglamento is 86. For each such
    ''' concept it adds a 30-day share of its taxable amount to a 30-day salary base and takes the
    ''' tax increase that share causes. It turns that increase into a rate on the share and applies
    ''' the rate to the whole taxable amount. In periods flagged IsEspecial but not IsEspecial2 it
    ''' also zeroes 51, 51A, IMP1 and CRED.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim DIAS_PROYECTA As Integer

            Dim LUCRO_ELVA30 As Double
            Dim LUCRO_ELVA21 As Double
            Dim LUCRO_ELVA29 As Double


            Dim SUM_ELVA30 As Double
            Dim SUM_ELVA21 As Double
            Dim SUM_ELVA29 As Double

            Dim ELVA30 As Double
            Dim ELVA21 As Double
            Dim ELVA29 As Double

            Dim IMPUESTO30 As Double
            Dim AJUSTE30 As Double
            Dim IMPUESTOPROY As Double

            Dim BASEPROY As Double
            Dim BASEPROY30 As Double
            Dim BASEPROY21 As Double
            Dim BASEPROY29 As Double

            Dim IMPUESTAJUSTE1 As New CLS_IMPUESTOS
            Dim IMPUESTAJUSTE2 As New CLS_IMPUESTOS
            Dim IMPUESTAJUSTE3 As New CLS_IMPUESTOS

            ELVA30 = 0
            ELVA21 = 0
            ELVA29 = 0

            DIAS_PROYECTA = 30
            ' Reference 30-day base from the daily salary. Its tax, computed just below into
            ' IMPUESTAJUSTE1, is subtracted from each projected tax so that only the increase
            ' caused by the concept remains.
            BASEPROY30 = mTRABAJADOR.SueldoDiario * DIAS_PROYECTA

            With CONCEPTOS

                IMPUESTAJUSTE1.CalculoReglamento113_(BASEPROY30)

                If CONCEPTOS("30").Reglamento = 86 Then

                    ' A captured 51B supplies ELVA30 from Cap1. Otherwise a captured 51D with Cap3
                    ' equal to 1 supplies it from its Cap1, and a captured 51D with any other Cap3
                    ' leaves ELVA30 at zero. Only when neither is captured is the amount computed.
                    If CONCEPTOS("51B").Capturado Then
                        ELVA30 = CONCEPTOS("51B").Cap1

                    ElseIf CONCEPTOS("51D").Capturado Then
                        If CONCEPTOS("51D").Cap3 = 1 Then
                            ELVA30 = CONCEPTOS("51D").Cap1

                        End If

                    Else
                        ' Taxable part of concept 30: its Total minus the exempt EX30 Total.
                        LUCRO_ELVA30 = CONCEPTOS("30").Total - CONCEPTOS("EX30").Total

                        ' Despite its name, IMPUESTOPROY holds the concept's income share for 30
                        ' days, not a tax: 3650 / 365 × 30 = 300.
                        IMPUESTOPROY = (LUCRO_ELVA30 / 365) * DIAS_PROYECTA

                        BASEPROY = (BASEPROY30 + IMPUESTOPROY)

                        IMPUESTAJUSTE2.CalculoReglamento113_(BASEPROY)

                        IMPUESTO30 = IMPUESTAJUSTE2.ISPT - IMPUESTAJUSTE1.ISPT

                        If IMPUESTOPROY <> 0 Then
                            ' Marginal rate of the share: if the tax rises from 1000 to 1060 with
                            ' the extra 300, AJUSTE30 is 0.2, and the full 3650 yields ELVA30 =
                            ' 730. A zero share gives zero instead of dividing by zero.
                            AJUSTE30 = IMPUESTO30 / IMPUESTOPROY
                            ELVA30 = LUCRO_ELVA30 * AJUSTE30
                        Else
                            ELVA30 = 0
                        End If

                    End If


                Else
                    ELVA30 = 0
                End If

                If CONCEPTOS("21").Reglamento = 86 Then

                    ' Same steps for concept 21, with its exempt EX21 subtracted; IMPUESTO30 and
                    ' AJUSTE30 are reused as scratch values.
                    LUCRO_ELVA21 = CONCEPTOS("21").Total - CONCEPTOS("EX21").Total

                    IMPUESTOPROY = (LUCRO_ELVA21 / 365) * DIAS_PROYECTA

                    BASEPROY21 = (BASEPROY30 + IMPUESTOPROY)
                    IMPUESTAJUSTE3.CalculoReglamento113_(BASEPROY21)

                    IMPUESTO30 = IMPUESTAJUSTE3.ISPT - IMPUESTAJUSTE1.ISPT

                    If IMPUESTOPROY <> 0 Then
                        AJUSTE30 = IMPUESTO30 / IMPUESTOPROY
                        ELVA21 = LUCRO_ELVA21 * AJUSTE30
                    Else
                        ELVA21 = 0
                    End If

                Else
                    ELVA21 = 0
                End If

                If CONCEPTOS("29").Reglamento = 86 Then

                    ' Concept 29 uses its whole Total, with no exempt part subtracted, and reuses
                    ' IMPUESTAJUSTE3 recalculated on its own base.
                    LUCRO_ELVA29 = CONCEPTOS("29").Total

                    IMPUESTOPROY = (LUCRO_ELVA29 / 365) * DIAS_PROYECTA

                    BASEPROY29 = (BASEPROY30 + IMPUESTOPROY)
                    IMPUESTAJUSTE3.CalculoReglamento113_(BASEPROY29)

                    IMPUESTO30 = IMPUESTAJUSTE3.ISPT - IMPUESTAJUSTE1.ISPT

                    If IMPUESTOPROY <> 0 Then
                        AJUSTE30 = IMPUESTO30 / IMPUESTOPROY
                        ELVA29 = LUCRO_ELVA29 * AJUSTE30
                    Else
                        ELVA29 = 0
                    End If

                Else
                    ELVA29 = 0
                End If

                ' A captured 51B keeps Cap1 as its Total, so the ELVA21 and ELVA29 results are
                ' discarded. Otherwise the sum of the three amounts is used, floored at zero.
                If CONCEPTOS("51B").Capturado Then
                    CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap1
                Else
                    CONCEPTOS("51B").Total = ELVA30 + ELVA21 + ELVA29

                    If CONCEPTOS("51B").Total < 0 Then
                        CONCEPTOS("51B").Total = 0
                    End If

                End If

                ' Periods flagged IsEspecial but not IsEspecial2 keep only 51B among these
                ' concepts; the regular tax and credit totals computed elsewhere are cleared.
                If (mPERIODO.IsEspecial) And (Not mPERIODO.IsEspecial2) Then
                    CONCEPTOS("51A").Total = 0
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("IMP1").Total = 0
                    CONCEPTOS("CRED").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("CLS_IXNOMEX.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes 51C as PGR3 times the effective tax rate of a full month of daily salary, unless
    ''' 51C is captured.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim CONCEPTO As CLS_CONCEPTO
            Dim DIAS_MES As Integer

            Dim BASE_IMP As Double
            Dim PGR3 As Double
            Dim IMP1 As Double
            Dim TASA As Double = 0

            Dim RESULTADO As Double

            Dim IMPUESTAJUSTE1 As New CLS_IMPUESTOS

            CONCEPTO = mCONCEPTOS.Item("51C")

            ' A captured 51C takes its first nonzero Cap, and all-zero Caps give 0 rather than
            ' keeping the previous Total.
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

                ' Calendar days of the month containing the period's start date, 28 to 31, so the
                ' base follows the actual month length.
                DIAS_MES = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), _
                                                Month(mPERIODO.FechaInicial))

                BASE_IMP = (mTRABAJADOR.SueldoDiario * DIAS_MES)

                'CALCULO IMPUESTO MENSUAL
                IMPUESTAJUSTE1.CalculoReglamento113_(BASE_IMP)

                ' Effective rate, the tax divided by its base: a SueldoDiario of 500 over 30 days
                ' gives 15000, and a tax of 1500 gives 0.1, so a PGR3 of 8000 yields 800. A zero
                ' daily salary makes BASE_IMP zero, and Double division does not throw, so TASA is
                ' not a finite number.
                TASA = (IMPUESTAJUSTE1.ISPT / BASE_IMP)

                PGR3 = mCONCEPTOS.Item("PGR3").Total

                RESULTADO = PGR3 * TASA

                CONCEPTO.Total = RESULTADO

            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "AJUSTES"

    ''' <summary>
    ''' Handles 51D only when it is captured: a Cap3 of 0 posts Cap1 as a fixed amount, and any
    ''' other Cap3 posts 0.01. When 51D is not captured its Total is left as it was.
    ''' d_51x_REGLAMENTO_86_ separately reads a captured 51D with Cap3 equal to 1 as the source of
    ''' ELVA30.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            'CON RESTRICCIONES , SE DEJA CAPTURADA
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("51D")

            If CONCEPTO.Capturado Then

                If CONCEPTO.Cap3 = 0 Then   ' 0= FIJO  ; CUALQUER OTRO IGUAL A AUMENTO
                    CONCEPTO.Total = CONCEPTO.Cap1
                Else
                    CONCEPTO.Total = 0.01  '<==== dependera de la proyeccion o del lucro
                End If

            End If

        Catch ex As Exception

            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
            Return Nothing

        End Try



    End Function

    ''' <summary>
    ''' Replaces the 51B Total with the first nonzero of Cap1, Cap2 and Cap3, without checking
    ''' Capturado. When all are zero the Total is kept, such as one set by d_51x_REGLAMENTO_86_.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If mCONCEPTOS("51B").Cap1 <> 0 Then
                    mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap1

                ElseIf mCONCEPTOS("51B").Cap2 <> 0 Then
                    mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap2

                ElseIf mCONCEPTOS("51B").Cap3 <> 0 Then
                    mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap3

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes 51C from balance records when it is not captured. Each record for 51C contributes
    ''' its discount, or the whole balance when the balance does not exceed the discount, and the
    ''' remaining balance is stored on the concept.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            Dim resultado As Double
            Dim CONCEPTO As CLS_CONCEPTO
            Dim MovSaldo As CLS_SALDOS

            ' A captured 51C posts Cap1, or 0 when Cap1 is zero; Cap2 and Cap3 are ignored here.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If

            Else

                ' Without a balance collection the Total is left as it was.
                If mSALDOS IsNot Nothing Then

                    For Each MovSaldo In mSALDOS

                        If MovSaldo.ClaveConcepto = "51C" Then

                            ' A balance of 1000 with a discount of 300 adds 300 and leaves a
                            ' balance of 700; a balance of 200 with a discount of 300 adds 200 and
                            ' leaves 0. A balance equal to the discount takes the second path and
                            ' adds the whole balance.
                            resultado = MovSaldo.Saldo - MovSaldo.Descuento

                            CONCEPTO = mCONCEPTOS("51C")

                            ' Total is added to rather than assigned, so it builds on whatever 51C
                            ' held on entry and sums every matching record. Saldo, by contrast, is
                            ' overwritten and keeps only the last matching record's remainder.
                            CONCEPTO.Total += IIf(resultado > 0, MovSaldo.Descuento, MovSaldo.Saldo)

                            mCONCEPTOS("51C").Saldo = IIf(resultado > 0, resultado, 0)

                        End If

                    Next

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Replaces the 51E Total with the first nonzero of Cap1, Cap2 and Cap3, without checking
    ''' Capturado; when all are zero the Total is kept.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                If mCONCEPTOS("51E").Cap1 <> 0 Then
                    mCONCEPTOS("51E").Total = mCONCEPTOS("51E").Cap1
                ElseIf mCONCEPTOS("51E").Cap2 <> 0 Then
                    mCONCEPTOS("51E").Total = mCONCEPTOS("51E").Cap2
                ElseIf mCONCEPTOS("51E").Cap3 <> 0 Then
                    mCONCEPTOS("51E").Total = mCONCEPTOS("51E").Cap3
                End If

            End With

        Catch ex As Exception

            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
            Return Nothing

        End Try

    End Function

#End Region

#Region "NO APLICA"

    ''' <summary>
    ''' The three functions in this region share one pattern: a captured concept takes Cap1 as its
    ''' Total, and an uncaptured one keeps its Total. In both cases Exento and Gravado are set to
    ''' zero for that concept. This one handles 51B.
    ''' </summary>
    Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If mCONCEPTOS("51B").Capturado Then
                    mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap1
                End If

                mCONCEPTOS("51B").Exento = 0     '<== NO APLICA
                mCONCEPTOS("51B").Gravado = 0    '<== NO APLICA
            End With

        Catch ex As Exception

            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 51C.
    ''' </summary>
    Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If mCONCEPTOS("51C").Capturado Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                End If

                mCONCEPTOS("51C").Exento = 0     '<== NO APLICA
                mCONCEPTOS("51C").Gravado = 0    '<== NO APLICA
            End With

        Catch ex As Exception

            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 51D.
    ''' </summary>
    Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If mCONCEPTOS("51D").Capturado Then
                    mCONCEPTOS("51D").Total = mCONCEPTOS("51D").Cap1
                End If

                mCONCEPTOS("51D").Exento = 0     '<== NO APLICA
                mCONCEPTOS("51D").Gravado = 0    '<== NO APLICA
            End With

        Catch ex As Exception

            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)

        End Try
    End Function

#End Region


End Class
