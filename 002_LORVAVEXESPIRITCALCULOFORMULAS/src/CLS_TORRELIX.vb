' Computes payroll concept amounts for one worker and one period. Each function looks up one
' concept entry by its code in the shared concepts collection. It chooses between values typed in
' by hand (Cap1, Cap2, Cap3, used when Capturado is set) and a default computed from the worker's
' salary and from counter concepts such as DVIG, SEPD or the DIAS* entries. It then writes Total,
' sets Exento to 0, and makes Gravado equal Total. Several functions read or write the same
' counters and the PGR1 accumulator, so the order in which a caller runs them changes the results.
' Every error is caught and shown in a message box instead of being raised to the caller.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports MINETRA
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class CLS_TORRELIX


    Implements I_FORMULARIO

    Private OPERACION As String

    ' *******************************************************************************************************************
    ' * NOMBRE    : p_01_Sueldo
    ' * OBJETIVO  :
    ' *
    ' * PARAMETROS  : mTRABAJADOR.- as ObjetoTrabajador
    ' *               mPERIODO  .- as PeriodoCalendario
    ' *               mCONCEPTOS .- as ColleccionConceptos
    ' *               mANUALES  .- as ColleccionConceptos
    ' *               mSALDOS   .- as ColleccionSaldosAcumulados
    ' *               mTIEMPOEXTRA .- as ColeccionTiempoExtra
    ' *
    ' *
    ' * RETURNS     : Nada
    ' *
    ' * REQUIERE    : Nada
    ' *
    ' *******************************************************************************************************************
    Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Salary earned at the current daily rate from the movement date onward.
        Dim MonPer1 As Double
        ' Salary earned at the previous daily rate for the days before the movement.
        Dim MonPer2 As Double
        ' One-day adjustment that moves a day from the current-rate part to the previous-rate
        ' part; it is 0 unless every condition on the quincena test below holds.
        Dim nDIASMOV As Integer
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO


        ' Any failure, such as a concept code missing from the collection, is caught below and
        ' only shown to the user. The function then returns normally, and the concept may already
        ' be partly updated.
        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            '--------------------------------------------------------------------------------
            'Verificar si tiene Captura
            '--------------------------------------------------------------------------------
            If CONCEPTOS("01").Capturado Then
                ' A captured Cap1 is read as a number of days. DNOM is overwritten with it, and
                ' the amount is days times SueldoDiario. For example, 15 days at 300 gives 4500.
                If CONCEPTOS("01").Cap1 <> 0 Then
                    ' This is an assignment, not an addition, so any earlier value in DNOM is
                    ' replaced. p_02_SeptimoDia adds to DNOM, so if it ran before this function
                    ' its addition would be lost.
                    CONCEPTOS("DNOM").Total = CONCEPTOS("01").Cap1
                    CONCEPTOS("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS("01").Cap1
                Else
                    ' When no days were captured, Cap2 is taken as a ready-made amount and is not
                    ' multiplied by the salary.
                    If CONCEPTOS("01").Cap2 <> 0 Then
                        CONCEPTOS("01").Total = CONCEPTOS("01").Cap2
                    Else
                        ' If both captured fields are zero, the captured salary is zero. Cap3 is
                        ' not consulted for this concept.
                        CONCEPTOS("01").Total = 0
                    End If
                End If
            Else
                '--------------------------------------------------------------------------------
                '--Concepto NORMAL
                '--------------------------------------------------------------------------------
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Both branches load Cap1 with the DVIG total, so the PagoVigencia setting
                    ' does not change the result here. Cap1 is overwritten, so it later shows the
                    ' days that were used.
                    CONCEPTOS("01").Cap1 = CONCEPTOS("DVIG").Total
                Else
                    CONCEPTOS("01").Cap1 = CONCEPTOS("DVIG").Total
                End If

                '--------------------------------------------------------------------------------
                '--Movimiento dentro del periodo ?
                '--------------------------------------------------------------------------------
                If TRABAJADOR.MovimientoEnPeriodoActual(TRABAJADOR, PERIODO.FechaInicial, PERIODO.FechaFinal) Then
                    ' The adjustment day is reset for each call before the conditions are checked.
                    nDIASMOV = 0

                    ' A day is shifted only when all of these hold: the period category starts
                    ' with "Q", the period has exactly 16 days, the worker's CategoriaFactor is
                    ' "C", PagoConfianza is on, and the period closes the month. VB's And does not
                    ' short-circuit, so every operand is evaluated.
                    If Mid(PERIODO.Categoria, 1, 1) = "Q" And _
                        PERIODO.Dias = 16 And _
                        TRABAJADOR.CategoriaFactor = "C" And _
                        gPARAMS02.PagoConfianza And _
                        PERIODO.IsMesFin Then
                        nDIASMOV = 1
                    End If

                    ' Worked example without the adjustment: DVIG 15, DiasMovimiento 5,
                    ' SueldoDiario 400 and SalarioAnterior 350. MonPer1 is 400*5 = 2000 and
                    ' MonPer2 is 350*10 = 3500, for 5500. With nDIASMOV = 1, the split becomes
                    ' 400*4 = 1600 plus 350*11 = 3850, for 5450.
                    MonPer1 = TRABAJADOR.SueldoDiario * (TRABAJADOR.DiasMovimiento - nDIASMOV)
                    ' The previous-rate days are whatever remains of DVIG after the movement days,
                    ' so the two parts together always cover DVIG days.
                    MonPer2 = TRABAJADOR.SalarioAnterior * (CONCEPTOS("DVIG").Total - (TRABAJADOR.DiasMovimiento - nDIASMOV))

                    ' The prorated total replaces the plain daily-rate calculation only when a
                    ' movement falls inside the period.
                    CONCEPTOS("01").Total = MonPer1 + MonPer2
                Else
                    'Monto Normal
                    CONCEPTOS("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS("01").Cap1
                End If
            End If

            ' None of the salary is exempt, so the full amount is taxable.
            CONCEPTOS("01").Exento = 0
            CONCEPTOS("01").Gravado = CONCEPTOS("01").Total - CONCEPTOS("01").Exento
            ' PGR1 is only added to here. Its starting value comes from outside this function, and
            ' calling the function twice in one run counts the salary twice.
            CONCEPTOS("PGR1").Total += CONCEPTOS("01").Total

        Catch ex As Exception
            ' The message names the function so the user can tell which concept failed.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ' *******************************************************************************************************************
    ' * NOMBRE      : p_01A_Honorarios
    ' * OBJETIVO    : Honorarios
    ' *
    ' *
    ' * PARAMETROS  : mTRABAJADOR.- as ObjetoTrabajador
    ' *               mPERIODO  .- as PeriodoCalendario
    ' *               mCONCEPTOS .- as ColleccionConceptos
    ' *               mANUALES  .- as ColleccionConceptos
    ' *               mSALDOS   .- as ColleccionSaldosAcumulados
    ' *               mTIEMPOEXTRA .- as ColeccionTiempoExtra
    ' *
    ' *
    ' * RETURNS     : Nada
    ' *
    ' * REQUIERE    : Nada
    ' *
    ' *******************************************************************************************************************
    Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc


        ' On error, the user sees the message and PGR1 may or may not already include this
        ' concept, depending on where the failure happened.
        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR

            '---------------------------------------------------------------------------------
            ' Concepto 01A Honorarios
            '---------------------------------------------------------------------------------
            If CONCEPTOS("01A").Capturado Then
                ' A captured Cap1 is a full amount, not a number of days. Cap2 and Cap3 are
                ' ignored for this concept.
                CONCEPTOS("01A").Total = CONCEPTOS("01A").Cap1
            Else
                ' With no capture, the whole monthly salary is paid whatever the length of the
                ' period.
                CONCEPTOS("01A").Total = TRABAJADOR.SueldoMensual
            End If

            ' Fees are added to PGR1 before Exento and Gravado are set. That order does not affect
            ' PGR1, because PGR1 only reads Total.
            CONCEPTOS("PGR1").Total += CONCEPTOS("01A").Total

            ' All fees are taxable.
            CONCEPTOS("01A").Exento = 0
            CONCEPTOS("01A").Gravado = CONCEPTOS("01A").Total - CONCEPTOS("01A").Exento

        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function

    ' *******************************************************************************************************************
    ' * NOMBRE      : p_01B_HonorariosAsimilables
    ' * OBJETIVO    : Honorarios Asimilados
    ' *
    ' *
    ' * PARAMETROS  : mTRABAJADOR.- as ObjetoTrabajador
    ' *               mPERIODO  .- as PeriodoCalendario
    ' *               mCONCEPTOS .- as ColleccionConceptos
    ' *               mANUALES  .- as ColleccionConceptos
    ' *               mSALDOS   .- as ColleccionSaldosAcumulados
    ' *               mTIEMPOEXTRA .- as ColeccionTiempoExtra
    ' *
    ' *
    ' * RETURNS     : Nada
    ' *
    ' * REQUIERE    : Nada
    ' *
    ' *******************************************************************************************************************
    Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO


        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            ' A captured Cap1 is used as the full amount. Cap2 and Cap3 are ignored.
            If CONCEPTOS("01B").Capturado Then
                CONCEPTOS("01B").Total = CONCEPTOS("01B").Cap1
            Else
                ' Monthly salary takes priority. Only a zero monthly salary falls back to daily
                ' salary times DVIG days; for example, 500 a day over 15 days gives 7500.
                If TRABAJADOR.SueldoMensual <> 0 Then
                    CONCEPTOS("01B").Total = TRABAJADOR.SueldoMensual
                Else
                    CONCEPTOS("01B").Total = TRABAJADOR.SueldoDiario * CONCEPTOS("DVIG").Total
                End If
            End If

            ' Unlike concepts 01, 01A, 03 and 04, this amount is not added to PGR1.
            CONCEPTOS("01B").Exento = 0
            CONCEPTOS("01B").Gravado = CONCEPTOS("01B").Total - CONCEPTOS("01B").Exento

        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function


    ' *******************************************************************************************************************
    ' * NOMBRE      : p_02_SeptimoDia()
    ' * OBJETIVO    :
    ' *
    ' *
    ' * PARAMETROS  : mTRABAJADOR.- as ObjetoTrabajador
    ' *               mPERIODO  .- as PeriodoCalendario
    ' *               mCONCEPTOS .- as ColleccionConceptos
    ' *               mANUALES  .- as ColleccionConceptos
    ' *               mSALDOS   .- as ColleccionSaldosAcumulados
    ' *               mTIEMPOEXTRA .- as ColeccionTiempoExtra
    ' *
    ' *
    ' * RETURNS     : Nada
    ' *
    ' * REQUIERE    : Nada
    ' *
    ' *******************************************************************************************************************
    Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim C As CLS_CONCEPTO

        Try

            ' C holds the "02" entry, and the code below works through it rather than repeating
            ' the collection lookup.
            C = mCONCEPTOS("02")

            If C.Capturado Then
                ' A captured Cap1 is a number of rest days. The amount is days times SueldoDiario,
                ' for example 2 days at 300 gives 600.
                If C.Cap1 <> 0 Then
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario
                    ' DNOM is added to, whereas p_01_Sueldo assigns it. These rest days only
                    ' survive when this function runs after the salary function.
                    mCONCEPTOS("DNOM").Total += C.Cap1
                    ' SEPD is overwritten with the captured days, so functions that read SEPD
                    ' later see the captured value.
                    mCONCEPTOS("SEPD").Total = C.Cap1
                Else
                    ' Without captured days, Cap2 and then Cap3 are taken as ready-made amounts,
                    ' in that order of priority.
                    If C.Cap2 <> 0 Then
                        C.Total = C.Cap2
                    Else
                        If C.Cap3 <> 0 Then
                            C.Total = C.Cap3
                        Else
                            C.Total = 0
                        End If
                    End If
                End If
            Else
                ' With PagoVigencia equal to "NO", the days come from SEPD's Cap1. With any other
                ' value they come from SEPD's Total.
                If gPARAMS02.PagoVigencia = "NO" Then
                    C.Cap1 = mCONCEPTOS("SEPD").Cap1
                Else
                    C.Cap1 = mCONCEPTOS("SEPD").Total
                End If

                ' Both branches store the days in Cap1 first, so the amount is always Cap1 times
                ' SueldoDiario.
                C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' Rest-day pay is fully taxable, and it is not added to PGR1.
            mCONCEPTOS("02").Exento = 0
            mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ' *******************************************************************************************************************
    ' * NOMBRE      : p_02A_FaltaInjust()
    ' * OBJETIVO    : Faltas Injustificadas
    ' *
    ' * RETURNS     : Nada
    ' *******************************************************************************************************************
    Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim C As CLS_CONCEPTO

        Try

            ' This concept is a deduction. Days-based amounts are multiplied by -1, so Total comes
            ' out negative.
            C = mCONCEPTOS("02A")

            If C.Capturado Then
                ' Captured days overwrite DIASF and give a negative amount. For example, 3 days at
                ' 250 a day gives -750.
                If C.Cap1 <> 0 Then
                    mCONCEPTOS("DIASF").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    ' Captured Cap2 and Cap3 amounts are used with the sign they were entered
                    ' with, so a deduction typed as positive stays positive.
                    If C.Cap2 <> 0 Then
                        C.Total = C.Cap2
                    Else
                        If C.Cap3 <> 0 Then
                            C.Total = C.Cap3
                        Else
                            C.Total = 0
                        End If
                    End If
                End If
            Else
                ' With no capture, the day count comes from DIASF. DIASF has to be filled before
                ' this runs, or the deduction is zero.
                C.Cap1 = mCONCEPTOS("DIASF").Total
                ' Both branches compute the same value, so the 15-day threshold does not change
                ' the result.
                If mCONCEPTOS("DIASF").Total >= 15 Then
                    C.Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                Else
                    C.Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
            End If

            ' Gravado carries the same negative sign as Total.
            C.Exento = 0
            C.Gravado = C.Total - C.Exento
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ' *******************************************************************************************************************
    ' * NOMBRE      : p_02B_IncapEG()
    ' * OBJETIVO    : Incapacidad por Enfermedad General
    ' *
    ' * RETURNS     : Nada
    ' *******************************************************************************************************************
    Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim C As CLS_CONCEPTO

        Try

            ' Same pattern as the other deductions, with DINCAP as the day counter: captured days
            ' overwrite it, otherwise it is read. Days-based amounts are negated.
            C = mCONCEPTOS("02B")

            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    ' For example, 4 captured days at 250 a day set DINCAP to 4 and Total to
                    ' -1000.
                    mCONCEPTOS("DINCAP").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If C.Cap2 <> 0 Then
                        C.Total = C.Cap2
                    Else
                        If C.Cap3 <> 0 Then
                            ' Cap3 is only reached when both Cap1 and Cap2 are zero. Its amount
                            ' keeps its entered sign.
                            C.Total = C.Cap3
                        Else
                            C.Total = 0
                        End If
                    End If
                End If
            Else
                ' Cap1 is overwritten with the counter, so it records the days that were used.
                C.Cap1 = mCONCEPTOS("DINCAP").Total
                C.Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            ' The deduction is treated as fully taxable with a negative sign, and PGR1 is left
            ' unchanged.
            C.Exento = 0
            C.Gravado = C.Total - C.Exento
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    ' *******************************************************************************************************************
    ' * NOMBRE      : p_02C_IncapMaternidad()
    ' * OBJETIVO    : Incapacidad por Maternidad
    ' *
    ' * RETURNS     : Nada
    ' *******************************************************************************************************************
    Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim C As CLS_CONCEPTO

        Try

            ' Deduction concept whose day counter is DIASM. A captured Cap1 writes the counter;
            ' otherwise the counter is read.
            C = mCONCEPTOS("02C")

            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    ' For example, 7 captured days at 200 a day set DIASM to 7 and Total to -1400.
                    mCONCEPTOS("DIASM").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If C.Cap2 <> 0 Then
                        C.Total = C.Cap2
                    Else
                        If C.Cap3 <> 0 Then
                            C.Total = C.Cap3
                        Else
                            C.Total = 0
                        End If
                    End If
                End If
            Else
                ' An empty or zero DIASM gives a Total of zero.
                C.Cap1 = mCONCEPTOS("DIASM").Total
                C.Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            ' Exento is always zero here, so Gravado equals the negative Total.
            C.Exento = 0
            C.Gravado = C.Total - C.Exento
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ' *******************************************************************************************************************
    ' * NOMBRE      : p_02D_IncapRT()
    ' * OBJETIVO    : Incapacidad por Riesgo de Trabajo
    ' *
    ' * RETURNS     : Nada
    ' *******************************************************************************************************************
    Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim C As CLS_CONCEPTO

        Try

            ' Deduction concept whose day counter is DIAST, handled the same way as the other
            ' day-based deductions.
            C = mCONCEPTOS("02D")

            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    ' For example, 2 captured days at 300 a day set DIAST to 2 and Total to -600.
                    mCONCEPTOS("DIAST").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If C.Cap2 <> 0 Then
                        C.Total = C.Cap2
                    Else
                        If C.Cap3 <> 0 Then
                            C.Total = C.Cap3
                        Else
                            C.Total = 0
                        End If
                    End If
                End If
            Else
                ' Without a capture, the days come from DIAST, which must already hold its value
                ' when this runs.
                C.Cap1 = mCONCEPTOS("DIAST").Total
                C.Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            C.Exento = 0
            C.Gravado = C.Total - C.Exento
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ' *******************************************************************************************************************
    ' * NOMBRE      : p_02E_PermisoSolidario()
    ' * OBJETIVO    : Permiso Solidario
    ' *
    ' * RETURNS     : Nada
    ' *******************************************************************************************************************
    Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim C As CLS_CONCEPTO

        Try

            ' Deduction concept whose day counter is DIASO. Captured days overwrite it, otherwise
            ' it is read.
            C = mCONCEPTOS("02E")

            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    ' For example, 1 captured day at 350 sets DIASO to 1 and Total to -350.
                    mCONCEPTOS("DIASO").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If C.Cap2 <> 0 Then
                        C.Total = C.Cap2
                    Else
                        If C.Cap3 <> 0 Then
                            C.Total = C.Cap3
                        Else
                            C.Total = 0
                        End If
                    End If
                End If
            Else
                ' Cap1 mirrors DIASO, so after the call Cap1 shows the days that were deducted.
                C.Cap1 = mCONCEPTOS("DIASO").Total
                C.Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            C.Exento = 0
            C.Gravado = C.Total - C.Exento
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ' *******************************************************************************************************************
    ' * NOMBRE      : p_02F_PermisoSSueldo()
    ' * OBJETIVO    : Permiso sin Sueldo
    ' *
    ' * RETURNS     : Nada
    ' *******************************************************************************************************************
    Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim C As CLS_CONCEPTO

        Try

            ' Deduction concept whose day counter is DIASP, following the same capture-or-counter
            ' rule.
            C = mCONCEPTOS("02F")

            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    ' For example, 5 captured days at 180 a day set DIASP to 5 and Total to -900.
                    mCONCEPTOS("DIASP").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If C.Cap2 <> 0 Then
                        C.Total = C.Cap2
                    Else
                        If C.Cap3 <> 0 Then
                            C.Total = C.Cap3
                        Else
                            C.Total = 0
                        End If
                    End If
                End If
            Else
                ' A missing DIASP entry raises an error that is shown by the handler below, and
                ' Total is not set.
                C.Cap1 = mCONCEPTOS("DIASP").Total
                C.Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            C.Exento = 0
            C.Gravado = C.Total - C.Exento
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    ' *******************************************************************************************************************
    ' * NOMBRE      : p_02G_Retardos()
    ' * OBJETIVO    : Retardos
    ' *
    ' * RETURNS     : Nada
    ' *******************************************************************************************************************
    Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim C As CLS_CONCEPTO

        Try

            ' Deduction concept whose counter is DIASR. Its value is multiplied by the full daily
            ' salary, just like the day counters.
            C = mCONCEPTOS("02G")

            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    ' For example, a captured Cap1 of 2 at 300 a day sets DIASR to 2 and Total to
                    ' -600.
                    mCONCEPTOS("DIASR").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If C.Cap2 <> 0 Then
                        C.Total = C.Cap2
                    Else
                        If C.Cap3 <> 0 Then
                            C.Total = C.Cap3
                        Else
                            C.Total = 0
                        End If
                    End If
                End If
            Else
                ' Without a capture, DIASR is read and used as a whole number of days.
                C.Cap1 = mCONCEPTOS("DIASR").Total
                C.Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            C.Exento = 0
            C.Gravado = C.Total - C.Exento
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    ' *******************************************************************************************************************
    ' * NOMBRE      : p_02H_Suspendido()
    ' * OBJETIVO    : Suspension
    ' *
    ' * RETURNS     : Nada
    ' *******************************************************************************************************************
    Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim C As CLS_CONCEPTO

        Try

            ' Deduction concept whose day counter is DIASS, handled like the other day-based
            ' deductions.
            C = mCONCEPTOS("02H")

            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    ' For example, 3 captured days at 220 a day set DIASS to 3 and Total to -660.
                    mCONCEPTOS("DIASS").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If C.Cap2 <> 0 Then
                        C.Total = C.Cap2
                    Else
                        If C.Cap3 <> 0 Then
                            C.Total = C.Cap3
                        Else
                            C.Total = 0
                        End If
                    End If
                End If
            Else
                ' Days come from DIASS, which must be filled before this runs.
                C.Cap1 = mCONCEPTOS("DIASS").Total
                C.Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            C.Exento = 0
            C.Gravado = C.Total - C.Exento
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ' *******************************************************************************************************************
    ' * NOMBRE      : p_02I_PermisoCSueldo()
    ' * OBJETIVO    : Permiso con Sueldo
    ' *
    ' * RETURNS     : Nada
    ' *******************************************************************************************************************
    Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim C As CLS_CONCEPTO

        Try

            ' Unlike the neighbouring day concepts, this one adds pay. The amount is not
            ' multiplied by -1.
            C = mCONCEPTOS("02I")

            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    ' For example, 2 captured days at 300 a day set DIASC to 2 and Total to a
                    ' positive 600.
                    mCONCEPTOS("DIASC").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    If C.Cap2 <> 0 Then
                        C.Total = C.Cap2
                    Else
                        If C.Cap3 <> 0 Then
                            C.Total = C.Cap3
                        Else
                            C.Total = 0
                        End If
                    End If
                End If
            Else
                ' With no capture, DIASC days times SueldoDiario give a positive amount.
                C.Cap1 = mCONCEPTOS("DIASC").Total
                C.Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
            End If

            ' The paid leave is taxable, and it is not added to PGR1.
            C.Exento = 0
            C.Gravado = C.Total - C.Exento
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ' *******************************************************************************************************************
    ' * NOMBRE      : p_02P_PermisoPaternidad()
    ' * OBJETIVO    : Permiso por Paternidad
    ' *
    ' * RETURNS     : Nada
    ' *******************************************************************************************************************
    Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim C As CLS_CONCEPTO

        Try

            ' Positive concept with two rules that differ from the others here: a captured Cap1 is
            ' an amount, not days, and Cap2 and Cap3 are never read.
            C = mCONCEPTOS("02P")

            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    ' The captured amount is used as it is, with no salary multiplication.
                    C.Total = C.Cap1
                Else
                    C.Total = 0
                End If
            Else
                ' With no capture, the days come from DPXP and are paid at SueldoDiario. For
                ' example, 5 days at 300 gives 1500.
                C.Cap1 = mCONCEPTOS("DPXP").Total
                C.Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
            End If

            C.Exento = 0
            C.Gravado = C.Total - C.Exento
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ' *******************************************************************************************************************
    ' * NOMBRE      : p_02J_DescansoXVac()
    ' * OBJETIVO    : Descanso por Vacaciones
    ' *
    ' * RETURNS     : Nada
    ' *******************************************************************************************************************
    Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim C As CLS_CONCEPTO

        Try

            ' Deduction concept whose day counter is DIASX. Captured days overwrite it, otherwise
            ' it is read.
            C = mCONCEPTOS("02J")

            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    ' For example, 6 captured days at 250 a day set DIASX to 6 and Total to -1500.
                    mCONCEPTOS("DIASX").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If C.Cap2 <> 0 Then
                        C.Total = C.Cap2
                    Else
                        If C.Cap3 <> 0 Then
                            C.Total = C.Cap3
                        Else
                            C.Total = 0
                        End If
                    End If
                End If
            Else
                ' Cap1 takes the DIASX value, and the amount is negative whenever DIASX is
                ' positive.
                C.Cap1 = mCONCEPTOS("DIASX").Total
                C.Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            C.Exento = 0
            C.Gravado = C.Total - C.Exento
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    ' *******************************************************************************************************************
    ' * NOMBRE      : p_03_Comisiones
    ' * OBJETIVO    :
    ' *
    ' *
    ' * PARAMETROS  : mTRABAJADOR.- as ObjetoTrabajador
    ' *               mPERIODO  .- as PeriodoCalendario
    ' *               mCONCEPTOS .- as ColleccionConceptos
    ' *               mANUALES  .- as ColleccionConceptos
    ' *               mSALDOS   .- as ColleccionSaldosAcumulados
    ' *               mTIEMPOEXTRA .- as ColeccionTiempoExtra
    ' *
    ' *
    ' * RETURNS     : Nada
    ' *
    ' * REQUIERE    : Nada
    ' *
    ' *******************************************************************************************************************
    Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            ' This concept does not check Capturado. Cap1, Cap2 and Cap3 are tried in that order
            ' as ready-made amounts.
            CONCEPTOS = mCONCEPTOS


            ' The first nonzero field wins. For example, Cap1 0, Cap2 1200 and Cap3 500 give a
            ' Total of 1200.
            If CONCEPTOS("03").Cap1 <> 0 Then
                CONCEPTOS("03").Total = CONCEPTOS("03").Cap1
            Else
                If CONCEPTOS("03").Cap2 <> 0 Then
                    CONCEPTOS("03").Total = CONCEPTOS("03").Cap2
                Else
                    ' If all three fields are zero, Total is not reset and keeps whatever value it
                    ' had before this call. That value is still added to PGR1 below.
                    If CONCEPTOS("03").Cap3 <> 0 Then
                        CONCEPTOS("03").Total = CONCEPTOS("03").Cap3
                    End If
                End If
            End If

            ' Commissions are added to the PGR1 accumulator before the tax split is set.
            CONCEPTOS("PGR1").Total += CONCEPTOS("03").Total
            ' All commissions are taxable.
            CONCEPTOS("03").Exento = 0
            CONCEPTOS("03").Gravado = CONCEPTOS("03").Total - CONCEPTOS("03").Exento


        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ' *******************************************************************************************************************
    ' * NOMBRE      : p_04_CuartosExtras()
    ' * OBJETIVO    :
    ' *
    ' *
    ' * PARAMETROS  : mTRABAJADOR.- as ObjetoTrabajador
    ' *               mPERIODO  .- as PeriodoCalendario
    ' *               mCONCEPTOS .- as ColleccionConceptos
    ' *               mANUALES  .- as ColleccionConceptos
    ' *               mSALDOS   .- as ColleccionSaldosAcumulados
    ' *               mTIEMPOEXTRA .- as ColeccionTiempoExtra
    ' *
    ' *
    ' * RETURNS     : Nada
    ' *
    ' * REQUIERE    : Nada
    ' *
    ' *******************************************************************************************************************
    Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' The new table is replaced by whatever CalculoCuartosExtras returns, so its only role is
        ' as the starting value of the variable.
        Dim dtTable As New DataTable
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO

        ' Both values start at zero, so an empty result table writes zero quantity and zero
        ' amount.
        Dim Importe As Double = 0
        Dim Cantidad As Integer = 0
        Dim drCuartos As DataRow
        Dim TRABAJADOR As CLS_TRABAJADORc

        Try

            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            ' Total is cleared first. If the query returns Nothing, the concept ends at zero
            ' rather than keeping an old value.
            CONCEPTOS("04").Total = 0

            If CONCEPTOS("04").Capturado = True Then
                ' A captured count in Cap1 is multiplied by the gPARAMS02.CuartosExtras rate, and
                ' the Cap2 amount is then added. For example, 4 at a rate of 150 plus 100 gives
                ' 700.
                CONCEPTOS("04").Total = CONCEPTOS("04").Cap1 * gPARAMS02.CuartosExtras
                CONCEPTOS("04").Total += CONCEPTOS("04").Cap2
            Else
                ' With no capture, the quantity and cost come from
                ' CLS_CALCULO.CalculoCuartosExtras. It is called with the trimmed company and
                ' worker keys, the period dates, the rate, and the upper-cased, trimmed form key.
                dtTable = CLS_CALCULO.CalculoCuartosExtras(TRABAJADOR.ClaveCompania.Trim, _
                                               TRABAJADOR.Clave.Trim, _
                                               PERIODO.FechaInicial, _
                                               PERIODO.FechaFinal, _
                                               gPARAMS02.CuartosExtras, _
                                               gPARAMS02.ClaveFormulario.ToUpper.Trim)

                ' A Nothing result leaves Cap1 untouched and Total at the zero set above.
                If Not dtTable Is Nothing Then
                    ' Only the first row is read; any further rows are ignored.
                    If dtTable.Rows.Count > 0 Then
                        drCuartos = dtTable.Rows(0)
                        ' IIf evaluates both branches and returns an Object. Under Option Strict
                        ' Off it is converted implicitly to Double and Integer, and a DBNull
                        ' column becomes 0.
                        Importe = IIf(Not IsDBNull(drCuartos("COSTO_TOTAL")), drCuartos("COSTO_TOTAL"), 0)
                        Cantidad = IIf(Not IsDBNull(drCuartos("TOTAL_CUARTOS")), drCuartos("TOTAL_CUARTOS"), 0)
                    End If

                    ' Cap1 is overwritten with the quantity found, so it shows the count that
                    ' backs the computed amount.
                    CONCEPTOS("04").Cap1 = Cantidad
                    CONCEPTOS("04").Total = Importe
                End If
            End If

            ' The amount for this concept, computed or captured, is added to PGR1.
            CONCEPTOS("PGR1").Total += CONCEPTOS("04").Total
            CONCEPTOS("04").Exento = 0
            ' All of the amount is taxable.
            CONCEPTOS("04").Gravado = CONCEPTOS("04").Total - CONCEPTOS("04").Exento
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

End Class
