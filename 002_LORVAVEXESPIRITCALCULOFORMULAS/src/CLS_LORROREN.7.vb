' Computes a worker's tax withholding for a payroll period and its later adjustments, writing
' every result into the concept collection passed in rather than returning it. The main routines
' take the taxable base from concept PGR1, look up bracket rows (lower limit, fixed quota,
' percentage over the limit) through CLS_TABLAS_IMPUESTOS or CLS_IMPUESTOS, put the tax into IMP1
' and the credit into CRED, then split IMP1 minus CRED into 51 when positive or 51A when negative.
' The variants differ in how they scale the base: by a named table, by days against month-to-date
' accumulations in mANUALES, by the pay sequences left in the month, or by a fixed day count.
' Manually captured values override computed ones, usually taking the first non-zero of Cap1, Cap2
' and Cap3. Day and income concepts must already hold their totals before these run, and each
' routine catches any exception, shows it in a message box and leaves whatever totals it had
' already written.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_LORROREN
    Implements I_FORMULARIO

#Region "IMPUESTOS"

    ''' <summary>
    ''' Gets tax and subsidy straight from the period's named table for PGR1, with no day scaling
    ''' and no month-to-date accumulations.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim PGR1, Impuesto, Subsidio, Impuesto_Neto As Double
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO

        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO

            ' PGR1 is read once as it stands; captured values on PGR1 are not applied in this
            ' routine.
            PGR1 = oCONCEPTOS.ITEM("PGR1").Total

            Impuesto = 0
            Subsidio = 0

            ' When PGR1 is zero or negative both lookups are skipped, so IMP1 and CRED are both
            ' written as 0.
            If PGR1 > 0 Then
                ' Trim removes surrounding spaces from the table name before the same name is
                ' passed to both lookups.
                Impuesto = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, PGR1)
                Subsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, PGR1)
            End If

            oCONCEPTOS.ITEM("IMP1").Total = Impuesto
            oCONCEPTOS.ITEM("CRED").Total = Subsidio

            ' The net is read back from the concepts just written; e.g. tax 800 and subsidy 300
            ' give 500 into 51, while tax 200 and subsidy 350 give -150 into 51A.
            Impuesto_Neto = oCONCEPTOS.ITEM("IMP1").Total - oCONCEPTOS.ITEM("CRED").Total

            ' When the net is exactly 0 neither branch runs, so 51 and 51A keep whatever totals
            ' they held before this call.
            If Impuesto_Neto > 0 Then
                oCONCEPTOS.ITEM("51").Total = Impuesto_Neto
                oCONCEPTOS.ITEM("51A").Total = 0
            ElseIf Impuesto_Neto < 0 Then
                oCONCEPTOS.ITEM("51").Total = 0
                oCONCEPTOS.ITEM("51A").Total = Impuesto_Neto
            End If

            ' A captured 51 clears 51A and takes the first non-zero of Cap1, Cap2, Cap3; if all
            ' three are 0 the computed 51 stays.
            If oCONCEPTOS.ITEM("51").Capturado Then
                oCONCEPTOS.ITEM("51A").Total = 0
                If oCONCEPTOS.ITEM("51").Cap1 <> 0 Then
                    oCONCEPTOS.ITEM("51").Total = oCONCEPTOS.ITEM("51").Cap1
                ElseIf oCONCEPTOS.ITEM("51").Cap2 <> 0 Then
                    oCONCEPTOS.ITEM("51").Total = oCONCEPTOS.ITEM("51").Cap2
                ElseIf oCONCEPTOS.ITEM("51").Cap3 <> 0 Then
                    oCONCEPTOS.ITEM("51").Total = oCONCEPTOS.ITEM("51").Cap3
                End If
            End If

            ' This check runs after the 51 override, so when both are captured 51A wins and 51
            ' ends at 0.
            If oCONCEPTOS.ITEM("51A").Capturado Then
                oCONCEPTOS.ITEM("51").Total = 0
                If oCONCEPTOS.ITEM("51A").Cap1 <> 0 Then
                    oCONCEPTOS.ITEM("51A").Total = oCONCEPTOS.ITEM("51A").Cap1
                ElseIf oCONCEPTOS.ITEM("51A").Cap2 <> 0 Then
                    oCONCEPTOS.ITEM("51A").Total = oCONCEPTOS.ITEM("51A").Cap2
                ElseIf oCONCEPTOS.ITEM("51A").Cap3 <> 0 Then
                    oCONCEPTOS.ITEM("51A").Total = oCONCEPTOS.ITEM("51A").Cap3
                End If
            End If

        Catch ex As Exception
            ' The worker key in the message identifies which employee failed; totals written
            ' before the error stay in the collection.
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds a monthly base from the days in force, applies the bracket formula, and either scales
    ''' tax and credit back to this period's days or, at month end, settles them against what was
    ''' already withheld this month.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim PBGRAV2, Q2, CUOTAFIJACRED, I2, PBGRAV1, PBGRAV3, FACTOR, Q21, DIAS_VIGENTES, DIAS_TP As Double
        Dim dt As DataTable
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS, oANUALES As CLS_COLLECTION_CONCEPTOS
        Dim DIAS_PROYECTA As Double
        Dim I8, I7, I9 As Double
        Dim LIMITEINFERIOR, CUOTAFIJA As Double
        Dim tabla_impuestos_PBGRAV1, tabla_impuestos_PBGRAV3 As CLS_TABLAS_IMPUESTOS
        Dim tabla_impuestos_PBGRAV2 As CLS_TABLAS_IMPUESTOS
        Dim oPERIODO As CLS_PERIODO
        Dim FIJA, EXCEDENTE, FIJACRED As Double

        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            oANUALES = mANUALES
            ' DIAS_PROYECTA comes from the global parameters and is the day count used both to
            ' project the base up to a month and to scale the monthly tax back down.
            DIAS_PROYECTA = gPARAMS02.DiasProyecta

            ' Days in force for this period are worked days plus separation, pending, vacation and
            ' DIASC days, minus absences; e.g. 15 + 0 + 0 + 0 + 0 - 2 = 13.
            DIAS_VIGENTES = oCONCEPTOS.ITEM("DVIG").Total
            DIAS_VIGENTES += oCONCEPTOS.ITEM("SEPD").Total   ' Dias de Separacion Definitiva
            DIAS_VIGENTES += oCONCEPTOS.ITEM("DPEND").Total  ' Pendientes de Pagar Anterior
            DIAS_VIGENTES += oCONCEPTOS.ITEM("DVAC").Total   ' Dias de Vacaciones

            DIAS_VIGENTES += oCONCEPTOS.ITEM("DIASC").Total
            '-----------------
            DIAS_VIGENTES -= oCONCEPTOS.ITEM("DAUS").Total   ' - Dias de Ausentismos mensual

            ' I9 is the same day sum taken from the month-to-date accumulations, so I8 counts all
            ' days of the month so far including this period.
            I9 = oANUALES.ITEM("DVIG").AcumuladoMensual
            I9 += oANUALES.ITEM("SEPD").AcumuladoMensual
            I9 += oANUALES.ITEM("DPEND").AcumuladoMensual
            I9 += oANUALES.ITEM("DVAC").AcumuladoMensual

            I9 += oANUALES.ITEM("DIASC").AcumuladoMensual
            '-----------------
            I9 -= oANUALES.ITEM("DAUS").AcumuladoMensual

            I8 = DIAS_VIGENTES + I9

            If oCONCEPTOS.ITEM("PGR1").Total > 0 Then
                If oPERIODO.IsMesFin Then
                    ' IIf evaluates both of its arguments, so the projection in the Else branch is
                    ' computed even when DIAS_VIGENTES is not positive; Double division by a zero
                    ' I8 yields Infinity or NaN rather than an exception, and the 0 is what gets
                    ' stored. At month end the base is the real month-to-date pay, e.g. 10,000
                    ' accumulated + 5,000 now = 15,000.
                    PBGRAV1 = IIf(DIAS_VIGENTES > 0, oANUALES.ITEM("PGR1").AcumuladoMensual + oCONCEPTOS.ITEM("PGR1").Total, 0)
                Else
                    ' Outside month end, the pay is projected to a month by the accumulated days.
                    ' For example (5,000 + 5,000) / 30 * 30 = 10,000.
                    PBGRAV1 = IIf(DIAS_VIGENTES > 0, ((oTRABAJADOR.PGR1_anterior + oCONCEPTOS.ITEM("PGR1").Total) / I8) * DIAS_PROYECTA, 0)
                End If


                ' A non-zero captured amount replaces the PGR1 total and becomes the monthly base
                ' as is, without the day projection.
                If oCONCEPTOS.ITEM("PGR1").Cap1 <> 0 Then
                    oCONCEPTOS.ITEM("PGR1").Total = oCONCEPTOS.ITEM("PGR1").Cap1
                    PBGRAV1 = oCONCEPTOS.ITEM("PGR1").Total
                ElseIf oCONCEPTOS.ITEM("PGR1").Cap2 <> 0 Then
                    oCONCEPTOS.ITEM("PGR1").Total = oCONCEPTOS.ITEM("PGR1").Cap2
                    PBGRAV1 = oCONCEPTOS.ITEM("PGR1").Total
                ElseIf oCONCEPTOS.ITEM("PGR1").Cap3 <> 0 Then
                    oCONCEPTOS.ITEM("PGR1").Total = oCONCEPTOS.ITEM("PGR1").Cap3
                    PBGRAV1 = oCONCEPTOS.ITEM("PGR1").Total
                End If

                ' The 113 row supplies the tax bracket and the 115 row the credit quota, all
                ' looked up by the same projected base.
                tabla_impuestos_PBGRAV1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PBGRAV1)
                tabla_impuestos_PBGRAV2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PBGRAV1)
                tabla_impuestos_PBGRAV3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PBGRAV1)

                LIMITEINFERIOR = tabla_impuestos_PBGRAV1.LimiteInferior
                CUOTAFIJA = tabla_impuestos_PBGRAV1.CuotaFija
                EXCEDENTE = tabla_impuestos_PBGRAV1.Excedente / 100
                ' Bracket formula is (base - lower limit) x rate + fixed quota, with the rate
                ' stored as a percent; e.g. base 10,000, limit 8,000, rate 20 and quota 900 give
                ' 2,000 x 0.20 + 900 = 1,300.
                I2 = ((PBGRAV1 - LIMITEINFERIOR) * EXCEDENTE) + CUOTAFIJA

                If oPERIODO.IsMesFin Then
                    ' At month end the tax already withheld this month is subtracted so this
                    ' period pays the balance; e.g. 1,300 - 600 = 700.
                    I2 = I2 - oANUALES.ITEM("IMP1").AcumuladoMensual
                Else
                    ' Mid-month the monthly tax is scaled to this period's days; e.g. 1,300 / 30 x
                    ' 15 = 650.
                    I2 = I2 / DIAS_PROYECTA * DIAS_VIGENTES
                End If

                oCONCEPTOS.ITEM("IMP1").Total = I2
                ' A captured IMP1 takes Cap1 only, even when Cap1 is 0.
                If oCONCEPTOS.ITEM("IMP1").Capturado Then
                    oCONCEPTOS.ITEM("IMP1").Total = oCONCEPTOS.ITEM("IMP1").Cap1
                End If

                ' SUBS is always cleared here; this routine's net uses only IMP1 and CRED.
                oCONCEPTOS.ITEM("SUBS").Total = 0

                CUOTAFIJACRED = tabla_impuestos_PBGRAV3.CuotaFija
                ' At month end the credit already given is subtracted and the rest is prorated
                ' over the period's days; e.g. quota 400, given 200, period of 15 days with 13 in
                ' force gives 200 / 15 x 13 = 173.33. Mid-month it is 400 / 30 x 15 = 200.
                If oPERIODO.IsMesFin Then
                    CUOTAFIJACRED = CUOTAFIJACRED - oANUALES.ITEM("CRED").AcumuladoMensual
                    CUOTAFIJACRED = CUOTAFIJACRED / oPERIODO.Dias * DIAS_VIGENTES
                Else
                    CUOTAFIJACRED = CUOTAFIJACRED / DIAS_PROYECTA * DIAS_VIGENTES
                End If

                oCONCEPTOS.ITEM("CRED").Total = CUOTAFIJACRED
                ' A captured CRED takes Cap1 only, as with IMP1.
                If oCONCEPTOS.ITEM("CRED").Capturado Then
                    oCONCEPTOS.ITEM("CRED").Total = oCONCEPTOS.ITEM("CRED").Cap1
                End If
            Else
                oCONCEPTOS.ITEM("IMP1").Total = 0
                oCONCEPTOS.ITEM("SUBS").Total = 0
                oCONCEPTOS.ITEM("CRED").Total = 0
            End If

            ' Same split as the other routines: a positive net goes to 51, a negative one to 51A,
            ' and exactly 0 leaves both as they were.
            Q2 = oCONCEPTOS.ITEM("IMP1").Total - oCONCEPTOS.ITEM("CRED").Total

            If Q2 > 0 Then
                oCONCEPTOS.ITEM("51").Total = Q2
                oCONCEPTOS.ITEM("51A").Total = 0
            ElseIf Q2 < 0 Then
                oCONCEPTOS.ITEM("51").Total = 0
                oCONCEPTOS.ITEM("51A").Total = Q2
            End If

            ' Here a captured 51 takes Cap1 only, not the Cap2 and Cap3 fallbacks; the 51A check
            ' that follows wins if both are captured.
            If oCONCEPTOS.ITEM("51").Capturado Then
                oCONCEPTOS.ITEM("51").Total = oCONCEPTOS.ITEM("51").Cap1
                oCONCEPTOS.ITEM("51A").Total = 0
            End If

            If oCONCEPTOS.ITEM("51A").Capturado Then
                oCONCEPTOS.ITEM("51").Total = 0
                oCONCEPTOS.ITEM("51A").Total = oCONCEPTOS.ITEM("51A").Cap1
            End If

        Catch ex As Exception
            ' The message uses the label d_51_ISR_, which is the text to look for in errors raised
            ' by this routine.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the base over the pay sequences left in the month and spreads the tax and credit
    ''' still owed for the month evenly across them.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS, oANUALES As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim PBGRAV1, Q2, IMPUESTO As Double
        Dim LIMITEINFERIOR, CUOTAFIJA, CUOTAFIJACRED As Double
        Dim tabla_impuestos_PBGRAV1, tabla_impuestos_PBGRAV2, tabla_impuestos_PBGRAV3 As CLS_TABLAS_IMPUESTOS
        Dim EXCEDENTE As Double
        Dim PERIODOS_PAGO As Integer

        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            oANUALES = mANUALES

            ' Sequences left including the current one; e.g. 4 in the month with the current at 3
            ' gives 4 - 3 + 1 = 2. Values at or below 0 become 1 so the later division by
            ' PERIODOS_PAGO never divides by zero.
            PERIODOS_PAGO = oPERIODO.SecuenciasMes - oPERIODO.SecuenciaActual + 1
            If PERIODOS_PAGO <= 0 Then PERIODOS_PAGO = 1

            ' A captured PGR1 Cap1 is taken as the whole monthly base, with no projection and no
            ' accumulations added.
            If oCONCEPTOS.ITEM("PGR1").Capturado Then
                oCONCEPTOS.ITEM("PGR1").Total = oCONCEPTOS.ITEM("PGR1").Cap1
                PBGRAV1 = oCONCEPTOS.ITEM("PGR1").Total
            Else
                ' The base assumes each remaining period pays the same as this one; e.g. 5,000 x 2
                ' + 10,000 accumulated = 20,000.
                PBGRAV1 = oCONCEPTOS.ITEM("PGR1").Total * PERIODOS_PAGO + oANUALES.ITEM("PGR1").AcumuladoMensual
            End If

            ' The test uses the PGR1 total after any capture override, so a captured non-positive
            ' Cap1 clears IMP1, CRED and SUBS.
            If oCONCEPTOS.ITEM("PGR1").Total > 0 Then
                tabla_impuestos_PBGRAV1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PBGRAV1)
                tabla_impuestos_PBGRAV2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PBGRAV1)
                tabla_impuestos_PBGRAV3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PBGRAV1)

                If oCONCEPTOS.ITEM("IMP1").Capturado Then
                    oCONCEPTOS.ITEM("IMP1").Total = oCONCEPTOS.ITEM("IMP1").Cap1
                Else
                    LIMITEINFERIOR = tabla_impuestos_PBGRAV1.LimiteInferior
                    CUOTAFIJA = tabla_impuestos_PBGRAV1.CuotaFija
                    EXCEDENTE = tabla_impuestos_PBGRAV1.Excedente / 100
                    IMPUESTO = ((PBGRAV1 - LIMITEINFERIOR) * EXCEDENTE) + CUOTAFIJA

                    ' Monthly tax minus what was already withheld this month is what the remaining
                    ' periods must still cover.
                    oCONCEPTOS.ITEM("IMP1").Total = IMPUESTO - oANUALES.ITEM("IMP1").AcumuladoMensual
                End If

                If oCONCEPTOS.ITEM("CRED").Capturado Then
                    oCONCEPTOS.ITEM("CRED").Total = oCONCEPTOS.ITEM("CRED").Cap1
                Else
                    CUOTAFIJACRED = tabla_impuestos_PBGRAV3.CuotaFija
                    ' Credit likewise is the monthly quota minus the credit already given this
                    ' month.
                    oCONCEPTOS.ITEM("CRED").Total = CUOTAFIJACRED - oANUALES.ITEM("CRED").AcumuladoMensual
                End If

                ' Tax and credit still owed are spread evenly over the remaining periods; e.g.
                ' 1,400 over 2 periods gives 700 now. Captured IMP1 and CRED values are divided as
                ' well.
                oCONCEPTOS.ITEM("IMP1").Total = oCONCEPTOS.ITEM("IMP1").Total / PERIODOS_PAGO
                oCONCEPTOS.ITEM("CRED").Total = oCONCEPTOS.ITEM("CRED").Total / PERIODOS_PAGO
            Else
                oCONCEPTOS.ITEM("IMP1").Total = 0
                oCONCEPTOS.ITEM("CRED").Total = 0
                oCONCEPTOS.ITEM("SUBS").Total = 0
            End If

            Q2 = oCONCEPTOS.ITEM("IMP1").Total - oCONCEPTOS.ITEM("CRED").Total

            If Q2 > 0 Then
                oCONCEPTOS.ITEM("51").Total = Q2
                oCONCEPTOS.ITEM("51A").Total = 0
            ElseIf Q2 < 0 Then
                oCONCEPTOS.ITEM("51").Total = 0
                oCONCEPTOS.ITEM("51A").Total = Q2
            End If

            ' A captured 51 takes the first non-zero Cap and clears 51A; the 51A block runs
            ' afterwards and wins if both are captured.
            If oCONCEPTOS.ITEM("51").Capturado Then
                If oCONCEPTOS.ITEM("51").Cap1 <> 0 Then
                    oCONCEPTOS.ITEM("51").Total = oCONCEPTOS.ITEM("51").Cap1
                ElseIf oCONCEPTOS.ITEM("51").Cap2 <> 0 Then
                    oCONCEPTOS.ITEM("51").Total = oCONCEPTOS.ITEM("51").Cap2
                ElseIf oCONCEPTOS.ITEM("51").Cap3 <> 0 Then
                    oCONCEPTOS.ITEM("51").Total = oCONCEPTOS.ITEM("51").Cap3
                End If

                oCONCEPTOS.ITEM("51A").Total = 0
            End If

            If oCONCEPTOS.ITEM("51A").Capturado Then
                If oCONCEPTOS.ITEM("51A").Cap1 <> 0 Then
                    oCONCEPTOS.ITEM("51A").Total = oCONCEPTOS.ITEM("51A").Cap1
                ElseIf oCONCEPTOS.ITEM("51A").Cap2 <> 0 Then
                    oCONCEPTOS.ITEM("51A").Total = oCONCEPTOS.ITEM("51A").Cap2
                ElseIf oCONCEPTOS.ITEM("51A").Cap3 <> 0 Then
                    oCONCEPTOS.ITEM("51A").Total = oCONCEPTOS.ITEM("51A").Cap3
                End If

                oCONCEPTOS.ITEM("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Like d_51_ISPT_Proyecta, but projects with the daily wage for the days still to pay, handles
    ''' SEMANAL and QUINCENAL periods separately, and treats a negative net differently mid-month
    ''' and at month end.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS, oANUALES As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim PBGRAV1, Q2, IMPUESTO As Double
        Dim LIMITEINFERIOR, CUOTAFIJA, CUOTAFIJACRED As Double
        Dim tabla_impuestos_PBGRAV1, tabla_impuestos_PBGRAV2, tabla_impuestos_PBGRAV3 As CLS_TABLAS_IMPUESTOS
        Dim EXCEDENTE As Double
        Dim DIAS_RESTAN, DIAS_PAGO, DIAS_PROYECTA, DIAS_VIGENTES As Double
        Dim DIAS_PAGOP, DIAS_ACUMULADOS As Integer

        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            oANUALES = mANUALES

            ' Despite its name DIAS_PAGO counts pay sequences left including this one; e.g. 4 - 3
            ' + 1 = 2, never below 1.
            DIAS_PAGO = oPERIODO.SecuenciasMes - oPERIODO.SecuenciaActual + 1
            If DIAS_PAGO <= 0 Then DIAS_PAGO = 1

            ' Period length in days: 7 for SEMANAL, 15 for any other category.
            DIAS_PAGOP = IIf(oPERIODO.Categoria = "SEMANAL", 7, 15)
            ' Days still to pay after this period: 0 at month end, otherwise remaining sequences x
            ' length minus this period once subtracted below; e.g. 2 x 7 - 7 = 7.
            DIAS_RESTAN = IIf(oPERIODO.IsMesFin, 0, DIAS_PAGO * DIAS_PAGOP)

            If DIAS_RESTAN > 0 Then DIAS_RESTAN -= DIAS_PAGOP

            ' DIAS_PROYECTA here is the days from this period to month end, e.g. 2 x 7 = 14. It is
            ' 0 at month end, and only the mid-month branches divide by it.
            DIAS_PROYECTA = IIf(oPERIODO.IsMesFin, 0, DIAS_PAGO * DIAS_PAGOP)
            ' From here DIAS_PAGOP holds the full month's days, e.g. 4 x 7 = 28, and no longer the
            ' period length.
            DIAS_PAGOP = oPERIODO.SecuenciasMes * DIAS_PAGOP
            '-------------------------------------

            DIAS_VIGENTES = oCONCEPTOS.ITEM("DVIG").Total
            DIAS_VIGENTES += oCONCEPTOS.ITEM("SEPD").Total   ' Dias de Separacion Definitiva
            DIAS_VIGENTES += oCONCEPTOS.ITEM("DVAC").Total  ' Dias de Vacaciones

            ' Month-to-date days in force, rounded by CInt; unlike d_51_ISPT_ it leaves out
            ' pending, DIASC and absence days.
            DIAS_ACUMULADOS = CInt(DIAS_VIGENTES + mANUALES.ITEM("DVIG").AcumuladoMensual + mANUALES.ITEM("SEPD").AcumuladoMensual + mANUALES.ITEM("DVAC").AcumuladoMensual)

            If oCONCEPTOS.ITEM("PGR1").Capturado Then
                oCONCEPTOS.ITEM("PGR1").Total = oCONCEPTOS.ITEM("PGR1").Cap1
                PBGRAV1 = oCONCEPTOS.ITEM("PGR1").Total
            Else
                ' Base is this period's pay plus month-to-date pay plus the daily wage for days
                ' still to pay; e.g. 3,500 + 7,000 + 500 x 7 = 14,000.
                PBGRAV1 = oCONCEPTOS.ITEM("PGR1").Total + mANUALES.ITEM("PGR1").AcumuladoMensual + (oTRABAJADOR.SueldoDiario * DIAS_RESTAN)
            End If

            If oCONCEPTOS.ITEM("PGR1").Total > 0 Then
                tabla_impuestos_PBGRAV1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PBGRAV1)
                tabla_impuestos_PBGRAV2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PBGRAV1)
                tabla_impuestos_PBGRAV3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PBGRAV1)

                If oCONCEPTOS.ITEM("IMP1").Capturado Then
                    oCONCEPTOS.ITEM("IMP1").Total = oCONCEPTOS.ITEM("IMP1").Cap1
                Else
                    LIMITEINFERIOR = tabla_impuestos_PBGRAV1.LimiteInferior
                    CUOTAFIJA = tabla_impuestos_PBGRAV1.CuotaFija
                    EXCEDENTE = tabla_impuestos_PBGRAV1.Excedente / 100
                    IMPUESTO = ((PBGRAV1 - LIMITEINFERIOR) * EXCEDENTE) + CUOTAFIJA

                    ' Only SEMANAL and QUINCENAL set IMP1 here; for any other category a
                    ' non-captured IMP1 keeps its previous total. Each branch forces 0 when the
                    ' day sum is 0.
                    If oPERIODO.Categoria = "SEMANAL" Then
                        If oPERIODO.IsMesFin Then
                            If DIAS_ACUMULADOS + DIAS_VIGENTES = 0 Then
                                oCONCEPTOS.ITEM("IMP1").Total = 0
                            Else
                                ' At month end the tax owed is the monthly amount minus what was
                                ' already withheld.
                                oCONCEPTOS.ITEM("IMP1").Total = (IMPUESTO - oANUALES.ITEM("IMP1").AcumuladoMensual)
                            End If
                        Else
                            If DIAS_ACUMULADOS + DIAS_VIGENTES = 0 Then
                                oCONCEPTOS.ITEM("IMP1").Total = 0
                            Else
                                ' Weekly, mid-month: the tax still owed is prorated over the days
                                ' left; e.g. (1,400 - 700) / 14 x 7 = 350.
                                oCONCEPTOS.ITEM("IMP1").Total = (IMPUESTO - oANUALES.ITEM("IMP1").AcumuladoMensual) / DIAS_PROYECTA * DIAS_VIGENTES
                            End If
                        End If
                    End If

                    If oPERIODO.Categoria = "QUINCENAL" Then
                        If oPERIODO.IsMesFin Then
                            If DIAS_ACUMULADOS + DIAS_VIGENTES = 0 Then
                                oCONCEPTOS.ITEM("IMP1").Total = 0
                            Else
                                oCONCEPTOS.ITEM("IMP1").Total = (IMPUESTO - oANUALES.ITEM("IMP1").AcumuladoMensual)
                            End If
                        Else
                            If DIAS_ACUMULADOS + DIAS_VIGENTES = 0 Then
                                oCONCEPTOS.ITEM("IMP1").Total = 0
                            Else
                                ' Fortnightly, mid-month: the withheld amount is not subtracted
                                ' before prorating; e.g. 1,400 / 30 x 15 = 700.
                                oCONCEPTOS.ITEM("IMP1").Total = (IMPUESTO) / DIAS_PROYECTA * DIAS_VIGENTES
                            End If
                        End If
                    End If
                End If

                If oCONCEPTOS.ITEM("CRED").Capturado Then
                    oCONCEPTOS.ITEM("CRED").Total = oCONCEPTOS.ITEM("CRED").Cap1
                Else
                    CUOTAFIJACRED = tabla_impuestos_PBGRAV3.CuotaFija
                    ' Credit is prorated only when the table row has a positive quota; otherwise
                    ' the Else branch below applies.
                    If CUOTAFIJACRED > 0 Then
                        If oPERIODO.Categoria = "SEMANAL" Then
                            If oPERIODO.IsMesFin Then
                                If DIAS_ACUMULADOS + DIAS_VIGENTES = 0 Then
                                    oCONCEPTOS.ITEM("CRED").Total = 0
                                Else
                                    oCONCEPTOS.ITEM("CRED").Total = (CUOTAFIJACRED - oANUALES.ITEM("CRED").AcumuladoMensual)
                                End If
                            Else
                                If DIAS_ACUMULADOS + DIAS_VIGENTES = 0 Then
                                    oCONCEPTOS.ITEM("CRED").Total = 0
                                Else
                                    ' Same weekly proration as the tax; e.g. (400 - 100) / 14 x 7
                                    ' = 150.
                                    oCONCEPTOS.ITEM("CRED").Total = (CUOTAFIJACRED - oANUALES.ITEM("CRED").AcumuladoMensual) / DIAS_PROYECTA * DIAS_VIGENTES
                                End If
                            End If
                        End If

                        If oPERIODO.Categoria = "QUINCENAL" Then
                            If oPERIODO.IsMesFin Then
                                If DIAS_ACUMULADOS + DIAS_VIGENTES = 0 Then
                                    oCONCEPTOS.ITEM("CRED").Total = 0
                                Else
                                    oCONCEPTOS.ITEM("CRED").Total = (CUOTAFIJACRED - oANUALES.ITEM("CRED").AcumuladoMensual)
                                End If
                            Else
                                If DIAS_ACUMULADOS + DIAS_VIGENTES = 0 Then
                                    oCONCEPTOS.ITEM("CRED").Total = 0
                                Else
                                    ' Fortnightly, mid-month: the full quota is prorated without
                                    ' subtracting credit already given.
                                    oCONCEPTOS.ITEM("CRED").Total = (CUOTAFIJACRED) / DIAS_PROYECTA * DIAS_VIGENTES
                                End If
                            End If
                        End If
                    Else
                        ' With no quota, any credit already given this month is booked back as a
                        ' negative amount so the month nets to 0; e.g. 120 accumulated gives -120.
                        oCONCEPTOS.ITEM("CRED").Total = 0

                        If oANUALES.ITEM("CRED").AcumuladoMensual > 0 Then
                            oCONCEPTOS.ITEM("CRED").Total = oANUALES.ITEM("CRED").AcumuladoMensual * -1
                        End If
                    End If
                End If
            Else
                oCONCEPTOS.ITEM("IMP1").Total = 0
                oCONCEPTOS.ITEM("CRED").Total = 0
            End If

            Q2 = oCONCEPTOS.ITEM("IMP1").Total - oCONCEPTOS.ITEM("CRED").Total

            If Q2 > 0 Then
                oCONCEPTOS.ITEM("51").Total = Q2
                oCONCEPTOS.ITEM("51A").Total = 0
            ElseIf Q2 < 0 Then
                oCONCEPTOS.ITEM("51").Total = 0
                oCONCEPTOS.ITEM("51A").Total = Q2
            End If


            ' Mid-month a non-zero 51A is dropped: 51 and 51A become 0 and CRED is set equal to
            ' IMP1, so IMP1 - CRED is 0 for this period.
            If mPERIODO.IsMesFin = False And oCONCEPTOS.ITEM("51A").Total <> 0 Then
                oCONCEPTOS.ITEM("51").Total = 0
                oCONCEPTOS.ITEM("51A").Total = 0
                oCONCEPTOS.ITEM("CRED").Total = oCONCEPTOS.ITEM("IMP1").Total
            End If

            ' At month end a negative 51A is scaled by days in force over the month's days; e.g.
            ' -200 / 28 x (14 + 0 + 7) = -150.
            If mPERIODO.IsMesFin = True And oCONCEPTOS.ITEM("51A").Total < 0 Then
                oCONCEPTOS.ITEM("51A").Total = (oCONCEPTOS.ITEM("51A").Total / DIAS_PAGOP) * (mANUALES.ITEM("DVIG").AcumuladoMensual + mANUALES.ITEM("SEPD").AcumuladoMensual + DIAS_VIGENTES)
            End If

            ' Captured overrides come last and so replace the adjustments above; the 51A block
            ' runs second and wins if both are captured.
            If oCONCEPTOS.ITEM("51").Capturado Then
                If oCONCEPTOS.ITEM("51").Cap1 <> 0 Then
                    oCONCEPTOS.ITEM("51").Total = oCONCEPTOS.ITEM("51").Cap1
                ElseIf oCONCEPTOS.ITEM("51").Cap2 <> 0 Then
                    oCONCEPTOS.ITEM("51").Total = oCONCEPTOS.ITEM("51").Cap2
                ElseIf oCONCEPTOS.ITEM("51").Cap3 <> 0 Then
                    oCONCEPTOS.ITEM("51").Total = oCONCEPTOS.ITEM("51").Cap3
                End If

                oCONCEPTOS.ITEM("51A").Total = 0
            End If

            If oCONCEPTOS.ITEM("51A").Capturado Then
                If oCONCEPTOS.ITEM("51A").Cap1 <> 0 Then
                    oCONCEPTOS.ITEM("51A").Total = oCONCEPTOS.ITEM("51A").Cap1
                ElseIf oCONCEPTOS.ITEM("51A").Cap2 <> 0 Then
                    oCONCEPTOS.ITEM("51A").Total = oCONCEPTOS.ITEM("51A").Cap2
                ElseIf oCONCEPTOS.ITEM("51A").Cap3 <> 0 Then
                    oCONCEPTOS.ITEM("51A").Total = oCONCEPTOS.ITEM("51A").Cap3
                End If

                oCONCEPTOS.ITEM("51").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Projects this period's PGR1 to a monthly base by its paid days, computes tax, subsidy, net
    ''' subsidy and credit on that base, and scales each back to the period's days.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Q2, I2, PBGRAV1, DIAS_TP As Double
        Dim dt As DataTable
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DIAS_PROYECTA As Double
        Dim LIMITEINFERIOR, CUOTAFIJA As Double
        Dim tabla_impuestos_PBGRAV1, tabla_impuestos_PBGRAV3 As CLS_TABLAS_IMPUESTOS
        Dim tabla_impuestos_PBGRAV2 As CLS_TABLAS_IMPUESTOS
        Dim oPERIODO As CLS_PERIODO
        Dim FIJA, EXCEDENTE, FIJACRED As Double
        Dim MARGINFIERIOR, EXCEDENTE_ As Double
        Dim SUBSIDIO, SUBSIDIO_NETO As Double

        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS

            oPERIODO = mPERIODO

            DIAS_PROYECTA = gPARAMS02.DiasProyecta

            ' This fixed value replaces the one just read from gPARAMS02, so all scaling below
            ' uses 30.4166.
            DIAS_PROYECTA = 30.4166

            ' DIAS_TP is the divisor for the projection; if it is 0 the Double division yields
            ' Infinity or NaN instead of raising an error.
            DIAS_TP = oCONCEPTOS.ITEM("DNOM").Total + oCONCEPTOS.ITEM("DPEND").Total


            ' --------------------------------
            '     IMPUESTOS


            PBGRAV1 = oCONCEPTOS.ITEM("PGR1").Total / DIAS_TP * DIAS_PROYECTA

            ' A non-zero Cap replaces PGR1 and is projected the same way, without checking
            ' Capturado; e.g. 4,000 / 15 x 30.4166 = 8,111.09.
            If oCONCEPTOS.ITEM("PGR1").Cap1 <> 0 Then
                oCONCEPTOS.ITEM("PGR1").Total = oCONCEPTOS.ITEM("PGR1").Cap1
                PBGRAV1 = oCONCEPTOS.ITEM("PGR1").Total / DIAS_TP * DIAS_PROYECTA
            ElseIf oCONCEPTOS.ITEM("PGR1").Cap2 <> 0 Then
                oCONCEPTOS.ITEM("PGR1").Total = oCONCEPTOS.ITEM("PGR1").Cap2
                PBGRAV1 = oCONCEPTOS.ITEM("PGR1").Total / DIAS_TP * DIAS_PROYECTA
            ElseIf oCONCEPTOS.ITEM("PGR1").Cap3 <> 0 Then
                oCONCEPTOS.ITEM("PGR1").Total = oCONCEPTOS.ITEM("PGR1").Cap3
                PBGRAV1 = oCONCEPTOS.ITEM("PGR1").Total / DIAS_TP * DIAS_PROYECTA
            End If

            'RESULTADO DEL CALCULO DE IMPUESTOS 
            tabla_impuestos_PBGRAV1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PBGRAV1)
            ' Unlike the other routines, the 114 row is used here, for the subsidy.
            tabla_impuestos_PBGRAV2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PBGRAV1)
            tabla_impuestos_PBGRAV3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PBGRAV1)

            LIMITEINFERIOR = tabla_impuestos_PBGRAV1.LimiteInferior
            CUOTAFIJA = tabla_impuestos_PBGRAV1.CuotaFija
            EXCEDENTE = tabla_impuestos_PBGRAV1.Excedente / 100
            I2 = ((PBGRAV1 - LIMITEINFERIOR) * EXCEDENTE) + CUOTAFIJA
            ' Monthly tax scaled back to the period's days; e.g. 900 / 30.4166 x 15 = 443.83.
            oCONCEPTOS.ITEM("IMP1").Total = (I2 / DIAS_PROYECTA * DIAS_TP)

            ' A captured IMP1 takes the first non-zero Cap; if all are 0 the computed tax stays.
            If oCONCEPTOS.ITEM("IMP1").Capturado Then
                If oCONCEPTOS.ITEM("IMP1").Cap1 <> 0 Then
                    oCONCEPTOS.ITEM("IMP1").Total = oCONCEPTOS.ITEM("IMP1").Cap1
                ElseIf oCONCEPTOS.ITEM("IMP1").Cap2 <> 0 Then
                    oCONCEPTOS.ITEM("IMP1").Total = oCONCEPTOS.ITEM("IMP1").Cap2
                ElseIf oCONCEPTOS.ITEM("IMP1").Cap3 <> 0 Then
                    oCONCEPTOS.ITEM("IMP1").Total = oCONCEPTOS.ITEM("IMP1").Cap3
                End If
            End If


            ' SUBSIDIO 
            MARGINFIERIOR = tabla_impuestos_PBGRAV2.LimiteInferior
            FIJA = tabla_impuestos_PBGRAV2.CuotaFija
            EXCEDENTE_ = tabla_impuestos_PBGRAV2.Excedente / 100
            ' Gross subsidy is (base - lower limit) x tax rate x table rate + fixed quota; SUBS
            ' keeps the share given by gPARAMS02.FactorSubcidio.
            SUBSIDIO = ((PBGRAV1 - MARGINFIERIOR) * EXCEDENTE * EXCEDENTE_ + FIJA) * gPARAMS02.FactorSubcidio
            oCONCEPTOS.ITEM("SUBS").Total = SUBSIDIO / DIAS_PROYECTA * DIAS_TP

            ' SUBN is the same gross amount minus SUBSIDIO; e.g. gross 200 with factor 0.6 gives
            ' SUBS 120 and SUBN 80 before scaling to days.
            SUBSIDIO_NETO = ((PBGRAV1 - MARGINFIERIOR) * EXCEDENTE * EXCEDENTE_ + FIJA - SUBSIDIO)
            oCONCEPTOS.ITEM("SUBN").Total = SUBSIDIO_NETO / DIAS_PROYECTA * DIAS_TP

            'CREDITO AL EMPLEO 
            FIJACRED = tabla_impuestos_PBGRAV3.CuotaFija
            ' Credit is the 115 quota scaled to the period's days, and any non-zero Cap replaces
            ' it whether or not CRED is marked captured.
            oCONCEPTOS.ITEM("CRED").Total = (FIJACRED / DIAS_PROYECTA * DIAS_TP)
            If oCONCEPTOS.ITEM("CRED").Cap1 <> 0 Then
                oCONCEPTOS.ITEM("CRED").Total = oCONCEPTOS.ITEM("CRED").Cap1
            ElseIf oCONCEPTOS.ITEM("CRED").Cap2 <> 0 Then
                oCONCEPTOS.ITEM("CRED").Total = oCONCEPTOS.ITEM("CRED").Cap2
            ElseIf oCONCEPTOS.ITEM("CRED").Cap3 <> 0 Then
                oCONCEPTOS.ITEM("CRED").Total = oCONCEPTOS.ITEM("CRED").Cap3
            End If

            ' N O M I N A
            Q2 = oCONCEPTOS.ITEM("IMP1").Total - (oCONCEPTOS.ITEM("SUBS").Total + oCONCEPTOS.ITEM("CRED").Total)
            ' Net subtracts both SUBS and CRED; a net of exactly 0 goes to the Else branch, so 51
            ' and 51A are both set to 0 instead of being left as they were.
            If Q2 > 0 Then
                oCONCEPTOS.ITEM("51").Total = Q2
                oCONCEPTOS.ITEM("51A").Total = 0
            Else
                oCONCEPTOS.ITEM("51").Total = 0
                oCONCEPTOS.ITEM("51A").Total = Q2
            End If

            ' A captured 51 does not clear 51A here.
            If oCONCEPTOS.ITEM("51").Capturado Then
                If oCONCEPTOS.ITEM("51").Cap1 <> 0 Then
                    oCONCEPTOS.ITEM("51").Total = oCONCEPTOS.ITEM("51").Cap1
                ElseIf oCONCEPTOS.ITEM("51").Cap2 <> 0 Then
                    oCONCEPTOS.ITEM("51").Total = oCONCEPTOS.ITEM("51").Cap2
                ElseIf oCONCEPTOS.ITEM("51").Cap3 <> 0 Then
                    oCONCEPTOS.ITEM("51").Total = oCONCEPTOS.ITEM("51").Cap3
                End If
            End If


            ' 51A is replaced by any non-zero Cap without checking Capturado, and 51 is not
            ' cleared.
            If oCONCEPTOS.ITEM("51A").Cap1 <> 0 Then
                oCONCEPTOS.ITEM("51A").Total = oCONCEPTOS.ITEM("51A").Cap1
            ElseIf oCONCEPTOS.ITEM("51A").Cap2 <> 0 Then
                oCONCEPTOS.ITEM("51A").Total = oCONCEPTOS.ITEM("51A").Cap2
            ElseIf oCONCEPTOS.ITEM("51A").Cap3 <> 0 Then
                oCONCEPTOS.ITEM("51A").Total = oCONCEPTOS.ITEM("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

#End Region

#Region "AJUSTE ISR REGLAMENTO 79 y 86"

    ''' <summary>
    ''' For concepts 30, 21 and 29 marked with Reglamento 86, spreads the taxable amount over a
    ''' 30-day month, takes the extra tax it causes on a month's salary as a marginal rate, and
    ''' applies that rate to the whole amount; the sum goes to 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim _30, ULTIMOSUELDO As Double
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DIAS_PROYECTA As Integer
        Dim FACTOR, AJUSTE_ISPT86 As Double
        Dim ISR_CON_PAGOEXCEDENTE, FACTOR_PAGOEXCEDENTE, ISR_REGLAMENTO_86 As Double
        Dim ISR_NORMAL_ULTIMOSUELDO As Double
        Dim PAGOEXCEDENTEAPLICAR, ULTIMOSUELDORETROACTIVO As Double
        Dim CALCULO_ISR_AJUSTE_86 As New CLS_IMPUESTOS
        Dim CALCULO_ISR_AJUSTE_86_ULTIMOSUELDO As New CLS_IMPUESTOS
        Dim CALCULO_ISR_AJUSTE_86_PAGOEXCEDENTE As New CLS_IMPUESTOS

        Try
            oCONCEPTOS = mCONCEPTOS

            ISR_NORMAL_ULTIMOSUELDO = 0
            ISR_REGLAMENTO_86 = 0
            ISR_CON_PAGOEXCEDENTE = 0
            DIAS_PROYECTA = 30

            '==================
            ': ISR Y SUBSIDIO confome AL REGLAMENTO
            ULTIMOSUELDO = mTRABAJADOR.SueldoDiario * DIAS_PROYECTA
            ' Baseline tax on a 30-day salary; e.g. daily wage 400 gives 12,000. Each amount below
            ' is measured against this ISPT.
            CALCULO_ISR_AJUSTE_86.CalculoReglamento113_(ULTIMOSUELDO)


            ' For concept 30 the order is: a captured 51B Cap1, then a captured 51D with Cap3 = 1
            ' taking its Cap1, then the computed rate. A captured 51D with any other Cap3 leaves
            ' 0.
            If oCONCEPTOS.ITEM("30").Reglamento = 86 Then

                If oCONCEPTOS.ITEM("51B").Capturado Then
                    ISR_REGLAMENTO_86 = oCONCEPTOS.ITEM("51B").Cap1
                Else
                    If oCONCEPTOS.ITEM("51D").Capturado Then
                        If oCONCEPTOS.ITEM("51D").Cap3 = 1 Then
                            ISR_REGLAMENTO_86 = oCONCEPTOS.ITEM("51D").Cap1
                        End If
                    Else

                        ' Only the part of 30 above its exempt EX30 counts; e.g. 20,000 - 5,000 =
                        ' 15,000, spread as 15,000 / 365 x 30 = 1,232.88.
                        _30 = oCONCEPTOS.ITEM("30").Total - oCONCEPTOS.ITEM("EX30").Total
                        FACTOR_PAGOEXCEDENTE = _30 / 365 * DIAS_PROYECTA

                        ULTIMOSUELDORETROACTIVO = ULTIMOSUELDO + FACTOR_PAGOEXCEDENTE
                        CALCULO_ISR_AJUSTE_86_ULTIMOSUELDO.CalculoReglamento113_(ULTIMOSUELDORETROACTIVO)


                        AJUSTE_ISPT86 = CALCULO_ISR_AJUSTE_86_ULTIMOSUELDO.ISPT - CALCULO_ISR_AJUSTE_86.ISPT

                        If FACTOR_PAGOEXCEDENTE <> 0 Then
                            ' The rate is the tax increase over the spread amount, applied to the
                            ' whole amount; e.g. 250 / 1,232.88 = 0.2028 and 15,000 x 0.2028 =
                            ' 3,041.67. The zero check keeps an amount equal to its exempt part
                            ' from dividing by zero.
                            FACTOR = AJUSTE_ISPT86 / FACTOR_PAGOEXCEDENTE
                            ISR_REGLAMENTO_86 = _30 * FACTOR
                        Else
                            ISR_REGLAMENTO_86 = 0
                        End If
                    End If
                End If
            Else
                ISR_REGLAMENTO_86 = 0
            End If


            If oCONCEPTOS.ITEM("21").Reglamento = 86 Then
                ' Concept 21 follows the same steps with EX21 as its exempt part.
                PAGOEXCEDENTEAPLICAR = oCONCEPTOS.ITEM("21").Total - oCONCEPTOS.ITEM("EX21").Total
                FACTOR_PAGOEXCEDENTE = PAGOEXCEDENTEAPLICAR / 365 * DIAS_PROYECTA

                ULTIMOSUELDORETROACTIVO = ULTIMOSUELDO + FACTOR_PAGOEXCEDENTE
                ' The same CLS_IMPUESTOS object serves 21 and 29, so its ISPT is read right after
                ' each call, before the next call.
                CALCULO_ISR_AJUSTE_86_PAGOEXCEDENTE.CalculoReglamento113_(ULTIMOSUELDORETROACTIVO)


                AJUSTE_ISPT86 = CALCULO_ISR_AJUSTE_86_PAGOEXCEDENTE.ISPT - CALCULO_ISR_AJUSTE_86.ISPT

                If FACTOR_PAGOEXCEDENTE <> 0 Then
                    FACTOR = AJUSTE_ISPT86 / FACTOR_PAGOEXCEDENTE
                    ISR_CON_PAGOEXCEDENTE = PAGOEXCEDENTEAPLICAR * FACTOR

                Else
                    ISR_CON_PAGOEXCEDENTE = 0
                End If
            Else
                ISR_CON_PAGOEXCEDENTE = 0
            End If

            If oCONCEPTOS.ITEM("29").Reglamento = 86 Then
                ' Concept 29 uses its full total, with no exempt part subtracted.
                PAGOEXCEDENTEAPLICAR = oCONCEPTOS.ITEM("29").Total
                FACTOR_PAGOEXCEDENTE = PAGOEXCEDENTEAPLICAR / 365 * DIAS_PROYECTA

                ULTIMOSUELDORETROACTIVO = ULTIMOSUELDO + FACTOR_PAGOEXCEDENTE
                CALCULO_ISR_AJUSTE_86_PAGOEXCEDENTE.CalculoReglamento113_(ULTIMOSUELDORETROACTIVO)


                AJUSTE_ISPT86 = CALCULO_ISR_AJUSTE_86_PAGOEXCEDENTE.ISPT - CALCULO_ISR_AJUSTE_86.ISPT

                If FACTOR_PAGOEXCEDENTE <> 0 Then
                    FACTOR = AJUSTE_ISPT86 / FACTOR_PAGOEXCEDENTE
                    ISR_NORMAL_ULTIMOSUELDO = PAGOEXCEDENTEAPLICAR * FACTOR
                Else
                    ISR_NORMAL_ULTIMOSUELDO = 0
                End If
            Else
                ISR_NORMAL_ULTIMOSUELDO = 0
            End If

            ': TOTAL DEL PAGO EXCEDENTE

            ' ---------------------------

            If oCONCEPTOS.ITEM("51B").Capturado Then
                oCONCEPTOS.ITEM("51B").Total = oCONCEPTOS.ITEM("51B").Cap1
            Else
                ' 51B is the sum of the three parts, floored at 0; a captured 51B uses Cap1
                ' instead.
                oCONCEPTOS.ITEM("51B").Total = ISR_REGLAMENTO_86 + ISR_CON_PAGOEXCEDENTE + ISR_NORMAL_ULTIMOSUELDO
                If oCONCEPTOS.ITEM("51B").Total < 0 Then
                    oCONCEPTOS.ITEM("51B").Total = 0
                End If
            End If

            ' Special periods that are not IsEspecial2 clear the regular withholding concepts;
            ' this must run after the regular tax routines, or they would write those totals
            ' again.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                oCONCEPTOS.ITEM("51A").Total = 0
                oCONCEPTOS.ITEM("51").Total = 0
                oCONCEPTOS.ITEM("IMP1").Total = 0
                oCONCEPTOS.ITEM("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_LORROREN.d__REGLAMENTO_86_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Sets 51C to PGR3 times the effective tax rate of one month's salary, unless 51C is captured.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim DIAS_PROYECTA As Integer
        Dim ULTIMOSUELDO, PGR3, ISR_PGR3, PORCENTAJE_PGR3_ISPT As Double
        Dim oCONCEPTO As CLS_CONCEPTO

        Dim ISR_AJUSTE_CON_ULTIMO_SUELDO As New CLS_IMPUESTOS


        Try

            oCONCEPTO = mCONCEPTOS.ITEM("51C")

            ' A captured 51C takes the first non-zero Cap and is set to 0 when all three are 0,
            ' rather than keeping a computed value.
            If oCONCEPTO.Capturado Then
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else

                ' Month length comes from the period's start date, e.g. 28 for a February in a
                ' non-leap year.
                DIAS_PROYECTA = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ULTIMOSUELDO = mTRABAJADOR.SueldoDiario * DIAS_PROYECTA

                ISR_AJUSTE_CON_ULTIMO_SUELDO.CalculoReglamento113_(ULTIMOSUELDO)

                PORCENTAJE_PGR3_ISPT = 0
                ' Effective rate is tax over salary; e.g. 1,500 on 31 x 400 = 12,400 gives
                ' 0.120968.
                PORCENTAJE_PGR3_ISPT = ISR_AJUSTE_CON_ULTIMO_SUELDO.ISPT / ULTIMOSUELDO

                PGR3 = mCONCEPTOS.ITEM("PGR3").Total
                ' e.g. PGR3 10,000 x 0.120968 = 1,209.68.
                ISR_PGR3 = PGR3 * PORCENTAJE_PGR3_ISPT

                oCONCEPTO.Total = ISR_PGR3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try


    End Function

#End Region

#Region "Ajustes de Meses Anteriores"

    ''' <summary>
    ''' Acts only when 51D is captured; otherwise 51D is left unchanged.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTO As CLS_CONCEPTO

            oCONCEPTO = mCONCEPTOS.ITEM("51D")
            If oCONCEPTO.Capturado Then
                ' With Cap3 = 0 the captured Cap1 is the total. Any other Cap3 sets the total to
                ' 0.01, while d_51x_REGLAMENTO_86_ takes 51D Cap1 into 51B when Cap3 = 1.
                If oCONCEPTO.Cap3 = 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                Else
                    oCONCEPTO.Total = 0.01
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Any non-zero Cap on 51B replaces its total whether or not 51B is marked captured; with all
    ''' Caps at 0 the total written by d_51x_REGLAMENTO_86_ or earlier stays.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS.ITEM("51B").Cap1 <> 0 Then
                oCONCEPTOS.ITEM("51B").Total = oCONCEPTOS.ITEM("51B").Cap1
            ElseIf oCONCEPTOS.ITEM("51B").Cap2 <> 0 Then
                oCONCEPTOS.ITEM("51B").Total = oCONCEPTOS.ITEM("51B").Cap2
            ElseIf oCONCEPTOS.ITEM("51B").Cap3 <> 0 Then
                oCONCEPTOS.ITEM("51B").Total = oCONCEPTOS.ITEM("51B").Cap3
            End If

        Catch ex As Exception

            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

#End Region

End Class
