' Computes one worker's payroll concepts for a period: each public function reads and writes
' entries of the shared concept collection, keyed by codes such as 01 for salary and 02A to 02J
' for day-based absences and permits. Most functions follow one pattern. A user-captured entry
' uses Cap1 as days or quantity times the daily salary, or else takes Cap2 and then Cap3 as a
' ready amount; an uncaptured entry takes its day count from a helper concept such as DNOM, SEPD
' or DIASF and multiplies it by SueldoDiario. Absence concepts come out negative and paid ones
' positive, and every function zeroes Exento so that Gravado equals Total. Concepts 01, 03, 04 and
' 05 add into PGR1, which is only accumulated here and never reset, so each of those should run
' once per worker and period. Call order matters: 02 adds captured days to DNOM, which 01 reads,
' and the helper day concepts must be filled before the functions that read them.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms


Partial Public Class CLS_ELLAVO : Implements I_FORMULARIO
    Dim OPERACION As String

    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
    '----------------------------------------------------------------------------
    'SUELDO
    '------
    ' El concepto 01 se calcula a partir de los siguientes campos del 
    ' trabajador:
    '
    ' 1. sueldo_diario
    ' 2. dias_movimiento
    ' 3. sueldo_anterior
    '-----------------
    Try

        ' Only the innermost With applies to a leading dot, so every .Item call below reaches
        ' mCONCEPTOS; members of the worker and the period are named explicitly wherever they are
        ' used.
        With mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS

                    '==========================================================================================================================
                    '1. Captura del Usuario
                    '----------------------
                    'dnom_-->01

                    If .Item("01").Capturado Then
                        'Tipo de Dato = 0-1  ó  Un valor 

                        If .Item("01").Cap1 <> 0 Then
                            'Cantidad
                            .Item("DNOM").Total = .Item("01").Cap1

                            ' Captured days also overwrite DNOM's total, so later readers of DNOM
                            ' see the captured count. Example: Cap1 of 15 days at a SueldoDiario
                            ' of 300 gives a total of 4500 and sets DNOM to 15.
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1

                        ' Cap2 is reached only when Cap1 is zero, and its value becomes the total
                        ' as it stands, with no salary factor applied; when both are zero the
                        ' total is forced to 0.
                        ElseIf .Item("01").Cap2 <> 0 Then
                            'Porcentaje
                            .Item("01").Total = .Item("01").Cap2

                        Else
                            'En Blanco

                            .Item("01").Total = 0
                        End If

                    Else
                        'Calculo Automatico 01
                        '-----------------------------------------------------
                        '01_SUELDO = Dias Trabajados * Sueldo Diario
                        '------------------------------------------------------
                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' Only the exact string "NO" selects DNOM; any other PagoVigencia
                            ' value, including a lowercase "no", falls to DVIG. Whichever source
                            ' is chosen must already hold its day total before this function runs.
                            .Item("01").Cap1 = .Item("DNOM").Total
                        Else
                            ' Cap1 is overwritten here, so in automatic mode it records the day
                            ' count that was used rather than any user input.
                            .Item("01").Cap1 = .Item("DVIG").Total
                        End If
                        ' The worker object is passed to its own method together with the period
                        ' bounds; when that method reports a movement inside the period, the pay
                        ' is split between the current and the previous daily salary instead of
                        ' using Cap1.
                        If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                            Dim vvdias As Integer = 0
                            ' One day is moved from the current-salary share to the
                            ' previous-salary share only when all five conditions hold: a period
                            ' category starting with "Q", a 16-day period, a worker factor of "C",
                            ' PagoConfianza enabled, and IsMesFin true. VB's And evaluates every
                            ' operand, even after one is false.
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.Dias = 16 And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mPERIODO.IsMesFin Then
                                vvdias = 1
                            End If
                            ' Days from the movement onward are paid at the current salary, less
                            ' the optional adjustment day.
                            Dim vvsdnormal As Double = mTRABAJADOR.SueldoDiario * (mTRABAJADOR.DiasMovimiento - vvdias)
                            ' The remaining DVIG days go at SalarioAnterior, and this branch reads
                            ' DVIG whatever PagoVigencia says. Example: DVIG 15, DiasMovimiento 6,
                            ' no adjustment, salaries 400 new and 350 old give 6 × 400 + 9 × 350 =
                            ' 2400 + 3150 = 5550.
                            Dim vvsdviejo As Double = mTRABAJADOR.SalarioAnterior * (.Item("DVIG").Total - (mTRABAJADOR.DiasMovimiento - vvdias))
                            .Item("01").Total = vvsdnormal + vvsdviejo
                        Else
                            ' Without a movement in the period, the whole day count in Cap1 is
                            ' paid at the current daily salary.
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        End If
                    End If

                    ' With Exento fixed at zero, the full salary total is carried as taxable.
                    .Item("01").Exento = 0.0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ' PGR1 is accumulated, so calling this function twice for the same worker
                    ' would count the salary twice.
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("01").Total
                End With
            End With
        End With

    Catch ex As Exception
        ' Any failure, such as a missing concept key, is only shown in a message box. Values
        ' already written to the collection before the failure stay as they are.
        MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
    End Try

    End Function

    '----------------------------------------------------------------------------

    '----------------------------------------------------------------------------
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
    '------------------------------------------------------------------------------
    '------------------------------------------------------------------------------
    Try

        '1. Captura del Usuario
        '----------------------
        'CASO 1: 
        'SEPD-dias de septimo dia-->02

        With mCONCEPTOS("02")

            ' The captured branch tries Cap1 as days, then Cap2, then Cap3 as a direct amount, in
            ' that fixed precedence; only the first nonzero one is used.
            If .Capturado Then

                If .Cap1 <> 0 Then
                    '1 caso
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ' The captured days are added to DNOM rather than assigned to it, so if
                    ' p_01_Sueldo reads DNOM afterwards, its day count includes these seventh
                    ' days. SEPD, by contrast, is overwritten with the same count.
                    mCONCEPTOS("DNOM").Total += .Cap1
                    mCONCEPTOS("SEPD").Total = .Cap1

                ElseIf .Cap2 <> 0 Then
                    '2 caso
                    .Total = .Cap2

                ElseIf .Cap3 <> 0 Then
                    '3 caso
                    .Total = .Cap3

                Else
                    '4 caso
                    .Total = 0.0
                End If

            Else
                '5. Calculo Automatico
                '-------------------------------------
                'SUELDO_DIARIO_DEL_IMSS

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' In automatic mode the day count comes from SEPD's Cap1 when PagoVigencia is
                    ' exactly "NO", and otherwise from SEPD's Total, so these two fields of SEPD
                    ' may legitimately differ.
                    .Cap1 = mCONCEPTOS("SEPD").Cap1
                Else
                    .Cap1 = mCONCEPTOS("SEPD").Total
                End If

                ' Example: 2 seventh days at a SueldoDiario of 300 give a total of 600.
                .Total = .Cap1 * mTRABAJADOR.SueldoDiario
            End If
            ' This is the same entry as the With target. Unlike 01, the seventh-day amount is not
            ' added to PGR1 here.
            mCONCEPTOS("02").Exento = 0.0
            mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
    End Try

    End Function

    '----------------------------------------------------------------------------
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
    '---------------------------------------------------------------------------
    '---------------------------------------------------------------------------
    Try

        '1. Captura del Usuario
        '----------------------
        'caso 1  dias de falta no justificadas-->02A

        With mCONCEPTOS("02A")

            ' A deduction concept: captured days are stored into DIASF and charged negatively at
            ' the daily salary, while Cap2 or Cap3 are taken as amounts with whatever sign was
            ' captured.
            If .Capturado Then
                If .Cap1 <> 0 Then
                    '1 caso
                    mCONCEPTOS("DIASF").Total = .Cap1
                    ' Example: 2 unjustified days at a SueldoDiario of 300 give a total of -600,
                    ' and DIASF becomes 2.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                ' Captured amounts in Cap2 and Cap3 are not negated, unlike the day-based case
                ' above.
                ElseIf .Cap2 <> 0 Then
                    '2 caso
                    .Total = .Cap2

                ElseIf .Cap3 <> 0 Then
                    '3 caso
                    .Total = .Cap3

                Else
                    '4 caso
                    .Total = 0.0
                End If

            Else
                '5. Calculo Automatico FALTA_INJUSTIFICADA=(DIASF) -> SUELDO_DIARIO
                '-------------------------------------
                .Cap1 = mCONCEPTOS("DIASF").Total
                ' In automatic mode the DIASF day count is mirrored into Cap1 so the entry shows
                ' the days used; a DIASF of zero yields a zero total.
                .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            .Exento = 0.0
            ' As with the other absence concepts, the result is not added to PGR1 in this
            ' function.
            .Gravado = .Total - .Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
    End Try

    End Function

    '----------------------------------------------------------------------------
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
    '---------------------------------------------------------------------------
    '---------------------------------------------------------------------------
    Try

        '1. Captura del Usuario
        '----------------------
        'caso 2  Incapacidad por enfermedad general-->02B

        With mCONCEPTOS("02B")

            ' General-illness leave follows the same deduction pattern, using DINCAP as its day
            ' counter; captured Cap1 days overwrite DINCAP.
            If .Capturado Then
                If .Cap1 <> 0 Then
                    '1 caso
                    mCONCEPTOS("DINCAP").Total = .Cap1
                    ' Example: 3 leave days at a SueldoDiario of 250 give a total of -750.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf .Cap2 <> 0 Then
                    '2 caso
                    .Total = .Cap2

                ElseIf .Cap3 <> 0 Then
                    '3 caso
                    .Total = .Cap3

                Else
                    '4 caso
                    .Total = 0.0
                End If

            Else
                '5. Calculo Automatico >> INCAPACIDAD=(DINCAP) -> SUELDO_DIARIO
                'EL CONCEPTO 02B SIEMPRE SE CALCULA POR DIAS UNICAMENTE.
                '-------------------------------------
                .Cap1 = mCONCEPTOS("DINCAP").Total
                ' The automatic path always works in days, copying DINCAP into Cap1 and charging
                ' it negatively at the daily salary.
                .Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            .Exento = 0.0
            .Gravado = .Total - .Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_02B_IncapEG : " & ex.Message)
    End Try

    End Function

    '---------------------------------------------------------------------------
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
    '---------------------------------------------------------------------------
    '---------------------------------------------------------------------------------------
    Try

        '2. Incapacidad por maternidad
        '-----------------------------------

        '1. Captura del Usuario
        '----------------------
        'caso 3  Incapacidad por maternidad-->02C
        With mCONCEPTOS("02C")

            ' Maternity leave uses DIASM as its day counter, with the same precedence: Cap1 as
            ' days, then Cap2, then Cap3 as direct amounts.
            If .Capturado Then
                If .Cap1 <> 0 Then
                    '1 caso
                    mCONCEPTOS("DIASM").Total = .Cap1
                    ' Captured days overwrite DIASM, so any reader of DIASM after this call sees
                    ' the captured count.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf .Cap2 <> 0 Then
                    '2 caso
                    .Total = .Cap2

                ElseIf .Cap3 <> 0 Then
                    '3 caso
                    .Total = .Cap3

                Else
                    '4 caso
                    .Total = 0.0
                End If

            Else
                '5. Calculo Automatico INCAPACIDAD_MATERNIDAD=(DIASM) -> SUELDO_DIARIO
                'EL CONCEPTO 02C SIEMPRE SE CALCULA POR DIAS UNICAMENTE.
                '-------------------------------------------------------------------------------
                .Cap1 = mCONCEPTOS("DIASM").Total
                ' The automatic path copies DIASM into Cap1 and deducts DIASM days at the daily
                ' salary; a zero count leaves a zero total.
                .Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            .Exento = 0.0
            .Gravado = .Total - .Exento

        End With

    Catch ex As Exception
        MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
    End Try

    End Function

    '-----------------------------------------------------------------------------------------
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
    '-----------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------------
    Try

        '3. Incapacidad por riesgo de trabajo
        '------------------------------------
        'INCAPACIDAD_RIESGO_TRABAJO=(DIAST) -> SUELDO_DIARIO
        '-----------------------------------------------------------------
        With mCONCEPTOS("02D")

            ' Work-risk leave uses DIAST as its day counter; captured Cap1 days overwrite DIAST
            ' and are deducted at the daily salary.
            If .Capturado Then
                If .Cap1 <> 0 Then
                    '1 caso
                    mCONCEPTOS("DIAST").Total = .Cap1
                    ' Example: 4 days at a SueldoDiario of 200 give a total of -800.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf .Cap2 <> 0 Then
                    '2 caso
                    .Total = .Cap2

                ElseIf .Cap3 <> 0 Then
                    '3 caso
                    .Total = .Cap3

                Else
                    '4 caso
                    .Total = 0.0
                End If

            Else
                ' The automatic path takes its days from DIAST, which must already be filled, and
                ' mirrors the count into Cap1.
                .Cap1 = mCONCEPTOS("DIAST").Total
                .Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            .Exento = 0.0
            .Gravado = .Total - .Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_02D_IncapRT : " & ex.Message)
    End Try

    End Function

    '-------------------------------------------------------------------------------
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
    '-------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    Try

        '4. Permiso sindical
        '-------------------
        'a)	Dias de permiso solidario por sindicato   (CAP1)
        'b)	Porcentaje del Salario por permiso solidario por sindicato (CAP2)
        'c)	Asignacion por permiso solidario por sindicato (CAP3)

        '1. Captura del Usuario
        '----------------------
        'caso 4  Permiso sindical-->02E

        With mCONCEPTOS("02E")

            ' Solidarity permits use DIASO as the day counter; the same Cap1, Cap2, Cap3
            ' precedence applies, and only the day case is made negative.
            If .Capturado Then
                If .Cap1 <> 0 Then
                    '1 caso
                    mCONCEPTOS("DIASO").Total = .Cap1
                    ' Captured days overwrite DIASO and are charged negatively at the daily
                    ' salary.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf .Cap2 <> 0 Then
                    '2 caso
                    .Total = .Cap2

                ElseIf .Cap3 <> 0 Then
                    '3 caso
                    .Total = .Cap3

                Else
                    '4 caso
                    .Total = 0.0
                End If

            Else
                '5. Calculo Automatico >> SIND=(DIASO) -> SUELDO_DIARIO
                '-------------------------------------
                .Cap1 = mCONCEPTOS("DIASO").Total
                ' In automatic mode DIASO supplies both Cap1 and the deducted days.
                .Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            .Exento = 0.0
            .Gravado = .Total - .Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
    End Try

    End Function

    '-------------------------------------------------------------------------------------
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
    '-------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------
    Try

        '5. Permiso sin sueldo
        '---------------------
        'a)	Dias con Permiso Sin Sueldo   (CAP1)
        'b)	Porcentaje del Salario Permiso Sin Sueldo (CAP2)
        'c)	Asignacion Permiso Sin Sueldo (CAP3)

        '1. Captura del Usuario
        '----------------------
        'caso 5  Permiso sin sueldo-->02F
        With mCONCEPTOS("02F")

            ' Unpaid permits use DIASP as the day counter, with the same negative day-based charge
            ' as the other absence concepts.
            If .Capturado Then
                If .Cap1 <> 0 Then
                    '1 caso
                    mCONCEPTOS("DIASP").Total = .Cap1
                    ' Example: 1 day at a SueldoDiario of 320 gives a total of -320, and DIASP
                    ' becomes 1.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf .Cap2 <> 0 Then
                    '2 caso
                    .Total = .Cap2

                ElseIf .Cap3 <> 0 Then
                    '3 caso
                    .Total = .Cap3

                Else
                    '4 caso
                    .Total = 0.0
                End If

            Else
                '5. Calculo Automatico >> P_S_S=(DIASP) -> SUELDO_DIARIO
                '-------------------------------------
                .Cap1 = mCONCEPTOS("DIASP").Total
                ' The automatic path reads DIASP, copies it into Cap1 and deducts it at the daily
                ' salary.
                .Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            .Exento = 0.0
            .Gravado = .Total - .Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
    End Try

    End Function

    '------------------------------------------------------------------------------------ 
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
    '-------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------
    Try

        '6. Retardos
        '-----------------
        'a)	Dias con Retardos   (CAP1)
        'b)	Porcentaje del Salario de Retardos (CAP2)
        'c)	Asignacion de Retardos (CAP3)

        '1. Captura del Usuario
        '----------------------
        'caso 7  Retardos-->02G
        With mCONCEPTOS("02G")

            ' Lateness is counted in days through DIASR and deducted at the full daily salary per
            ' day, not by minutes or hours.
            If .Capturado Then
                If .Cap1 <> 0 Then
                    '1 caso
                    mCONCEPTOS("DIASR").Total = .Cap1
                    ' Captured Cap1 overwrites DIASR before the negative amount is computed from
                    ' it.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf .Cap2 <> 0 Then
                    '2 caso
                    .Total = .Cap2

                ElseIf .Cap3 <> 0 Then
                    '3 caso
                    .Total = .Cap3

                Else
                    '4 caso
                    .Total = 0.0
                End If

            Else
                '5. Calculo Automatico >> RETARDOS=(DIASR) -> SUELDO_DIARIO
                '-------------------------------------------------------------------------
                .Cap1 = mCONCEPTOS("DIASR").Total
                ' In automatic mode DIASR supplies both Cap1 and the deducted days.
                .Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            .Exento = 0.0
            .Gravado = .Total - .Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_02G_Retardos : " & ex.Message)
    End Try

    End Function

    '-----------------------------------------------------------------------------------------
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
    '-------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------
    Try

        '7. Suspendido
        '-----------------
        'a)	Dias Suspendidos  (CAP1)
        'b)	Porcentaje del Salario Suspendido (CAP2)
        'c)	Asignacion Suspendido (CAP3)

        '1. Captura del Usuario
        '----------------------
        'caso 8  Suspendido-->02H
        '======================================
        'SUSPENDIDOS =(DIASS) -> SUELDO_DIARIO
        '-------------------------------------------------------

        With mCONCEPTOS("02H")

            ' Suspensions use DIASS as the day counter, following the same captured precedence and
            ' negative day-based charge.
            If .Capturado Then
                If .Cap1 <> 0 Then
                    '1 caso
                    mCONCEPTOS("DIASS").Total = .Cap1
                    ' Example: 2 suspended days at a SueldoDiario of 300 give a total of -600, and
                    ' DIASS becomes 2.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf .Cap2 <> 0 Then
                    '2 caso
                    .Total = .Cap2

                ElseIf .Cap3 <> 0 Then
                    '3 caso
                    .Total = .Cap3

                Else
                    '4 caso
                    .Total = 0.0
                End If

            Else
                .Cap1 = mCONCEPTOS("DIASS").Total
                ' The automatic path reads DIASS, mirrors it into Cap1 and deducts it.
                .Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            .Exento = 0.0
            .Gravado = .Total - .Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_02H_Suspendido : " & ex.Message)
    End Try

    End Function

    '-----------------------------------------------------------------------------------
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
    '-----------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------
    Try

        '8. Permiso con sueldo
        '-----------------
        ' .-   Dias con Permiso con sueldo-->02I
        'a)	Dias con permiso con sueldo  (CAP1)
        'b)	Porcentaje del Salario por permiso con sueldo (CAP2)
        'c)	Asignacion de permiso con sueldo (CAP3)
        '================================================================================================

        '1. Captura del Usuario
        '----------------------
        'caso 9  Permiso con sueldo-->02I
        '----------------------------------------------------------------

        With mCONCEPTOS("02I")

            ' Paid permits mirror the absence pattern with DIASC as the day counter, but the
            ' day-based amount stays positive because these days are paid.
            If .Capturado Then
                If .Cap1 <> 0 Then
                    '1 caso
                    mCONCEPTOS("DIASC").Total = .Cap1
                    ' Captured days are paid at the daily salary and copied to DIASC.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                ' Cap2 and Cap3 are still taken as direct amounts when Cap1 is zero.
                ElseIf .Cap2 <> 0 Then
                    '2 caso
                    .Total = .Cap2

                ElseIf .Cap3 <> 0 Then
                    '3 caso
                    .Total = .Cap3

                Else
                    '4 caso
                    .Total = 0.0
                End If

            Else
                '5. Calculo Automatico (DIASC) -> SUELDO_DIARIO
                '-----------------------------------------------------------------
                .Cap1 = mCONCEPTOS("DIASC").Total
                ' DIASC days are paid at the daily salary, as in the captured branch above.
                .Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
            End If

            ' Exento is zeroed, so the whole paid-permit amount is taxable, and it is not added to
            ' PGR1 here.
            .Exento = 0.0
            .Gravado = .Total - .Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
    End Try

    End Function

    '-----------------------------------------------------------------------------------
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
    '-----------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------------------
    Try

        '9. Permiso de Paternidad
        '-----------------
        '-DPXP: Dias con Permiso de Paternidad, se pagan al 100%.
        '--------------------------------------------------------------
        '1. Captura del Usuario
        '----------------------

        With mCONCEPTOS("02P")

            ' Paternity leave differs from the other day concepts: a captured Cap1 is taken as the
            ' amount itself rather than as days, and Cap2 and Cap3 are never consulted.
            If .Capturado Then
                If .Cap1 <> 0 Then
                    ' Example: a captured Cap1 of 1500 gives a total of 1500, not 1500 days of
                    ' salary.
                    .Total = .Cap1
                Else
                    .Total = 0.0
                End If

            Else
                '5. Calculo Automatico >> PAT=DPXP -> SUELDO_DIARIO
                '-----------------------------------------------------------------
                .Cap1 = mCONCEPTOS("DPXP").Total
                ' Automatic mode pays DPXP days at the full daily salary with a positive sign; for
                ' example, 5 days at 300 gives 1500.
                .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
            End If

            .Exento = 0.0
            .Gravado = .Total - .Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
    End Try

    End Function

    '--------------------------------------------------------------------------------------------
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
    '--------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------
    Try

        '10. Dias descansados como vacaciones
        '----------------------------------
        '   .- Dias  descansados como vacaciones "DIASX" -->02J
        '--------------------------------------------------------------------------------------
        With mCONCEPTOS("02J")

            ' Days rested as vacation use DIASX as the counter and are deducted at the daily
            ' salary like the other absences.
            If .Capturado Then
                If .Cap1 <> 0 Then
                    '1 caso
                    mCONCEPTOS("DIASX").Total = .Cap1
                    ' Captured days overwrite DIASX; for example, 2 days at 300 give a total of
                    ' -600.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf .Cap2 <> 0 Then
                    '2 caso
                    .Total = .Cap2

                ElseIf .Cap3 <> 0 Then
                    '3 caso
                    .Total = .Cap3

                Else
                    '4 caso
                    .Total = 0.0
                End If

            Else
                'SUELDO_DIARIO

                .Cap1 = mCONCEPTOS("DIASX").Total
                ' The automatic path copies DIASX into Cap1 and deducts those days.
                .Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            .Exento = 0.0
            .Gravado = .Total - .Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
    End Try

    End Function

    '-------------------------------------------------------------------------------------
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
    '-------------------------------------------------------------------------------------

    '---------------------------------------------------------------
    'COMISIONES_() SAVE: 2005-04-13
    '------------------------------
    'la formula encontrada para el concepto 03
    '-----------------------------------------------------------
    ' COMISIONES = CAMPO[CANTIDAD]
    ' ELSE COMISIONES = CAMPO[% DEL SALARIO]
    ' ELSE COMISIONES = CAMPO[ASIGNACION]
    '----------------------------------------------------------------
    Try
        ' Commissions ignore the Capturado flag and take the first nonzero of Cap1, Cap2 or Cap3
        ' as the amount itself. When all three are zero, Total is not reset and keeps whatever it
        ' held before this call.
        With mCONCEPTOS

            If .Item("03").Cap1 <> 0 Then
                '1 caso
                .Item("03").Total = .Item("03").Cap1

            ElseIf .Item("03").Cap2 <> 0 Then
                '2 caso
                .Item("03").Total = .Item("03").Cap2

            ElseIf .Item("03").Cap3 <> 0 Then
                '3 caso
                .Item("03").Total = .Item("03").Cap3

            End If

            ' Whatever Total holds at this point, including a carried-over value, is added to
            ' PGR1.
            .Item("PGR1").Total += .Item("03").Total
            .Item("03").Exento = 0.0
            .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
    End Try

    End Function
    '-----------------------------------------------------------------------------------------
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
    '-----------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------
    'CUARTOS_EXTRAS_() SAVE: 2005-04-14
    '----------------------------------
    'la formula encontrada para calcular el concepto 04 es la siguiente:
    '   salario = costo_total de la tabla tth_cuartos_extras
    '   capturada = cap1 --> TOTAL_CUARTOS
    '--------------------------------------------------------------------------------
    Dim dt As New DataTable
    ' The concept total is reset to zero first, so a failed lookup or a missing result row leaves
    ' extra rooms at zero rather than at a stale value.
    Try
        With mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    Dim vvsalario As Double
                    Dim vvcapturada As Integer
                    '27-06-2005 se inicializan estas dos variables en 0
                    '----------------------------------------------------
                    vvsalario = 0.0
                    vvcapturada = 0

                    .Item("04").Total = 0.0

                    'CONCEPTO CAPTURADO
                    '------------------
                    'SALARIO = CAMPO[CUARTOS EXTRAS] * ${CUARTOS_EXTRAS} + CAP2
                    '----------------------------------------------------------------------
                    If .Item("04").Capturado Then
                        ' The captured room count is priced at the global CuartosExtras rate, and
                        ' Cap2 is added as an extra amount. Example: 3 rooms at 250 plus a Cap2 of
                        ' 100 gives 850.
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                        .Item("04").Total += .Item("04").Cap2
                    Else
                        'CONCEPTO DINAMICO
                        '-----------------
                        '21-06-2005 modifique la funcion CalculoCuartosExtras() para agregarle dos 
                        'parametros -> CuartosExtras y gParams02.ClaveFormulario.ToUpper().Trim()
                        '-------------------------------------------------------------------------------
                        dt = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim(), _
                         mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, _
                         gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper().Trim())

                        ' When the lookup returns Nothing, Total stays at the zero set above and
                        ' Cap1 is left untouched.
                        If Not dt Is Nothing Then
                            Dim dr As DataRow
                            ' Only the first row of the result table is read. Without rows, both
                            ' working values remain zero and are then written to Cap1 and Total.
                            If dt.Rows.Count > 0 Then
                                dr = dt.Rows(0)
                                ' DBNull columns fall back to zero. The cost is taken as the
                                ' concept total directly, not multiplied again by the rate.
                                vvsalario = IIf(Not IsDBNull(dr("COSTO_TOTAL")), dr("COSTO_TOTAL"), 0)
                                ' The room count is converted to Integer, so a fractional value
                                ' from the table is rounded before it is stored in Cap1.
                                vvcapturada = IIf(Not IsDBNull(dr("TOTAL_CUARTOS")), dr("TOTAL_CUARTOS"), 0)
                            End If
                            .Item("04").Cap1 = vvcapturada
                            .Item("04").Total = vvsalario
                        End If
                    End If
                    ' The extra-rooms amount, zero included, is accumulated into PGR1.
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("04").Total
                    .Item("04").Exento = 0.0
                    .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
                End With
            End With
        End With
    Catch ex As Exception
        MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
    End Try

    End Function

    '-----------------------------------------------------------------------------------------
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
    '-----------------------------------------------------------------------------------------

    '-----------------------------------------------------------------
    'DIAS_PENDIENTES_() SAVE: 2005-05-06
    '----------------------------------
    'La formula encontrada para el concepto 05 es la siguiente:
    '   - SI tiene capturados dias pendientes (CAP1)
    '     - (concepto) = (cap1) * (sueldo_diario)
    '   - ELSE SI no tuvo percepciones en el periodo anterior y su ultimo
    '     movimiento (A/R) cae dentro del periodo anterior
    '     - (concepto) = dias desde el ultimo movimiento * (sueldo_diario)
    '-----------------------------------------------------------------
    Try
        ' These locals are filled only in the branch driven by the worker's last movement.
        Dim fecha_ultimo_movimiento As DateTime
        Dim fecha_inicial_perido_ant As DateTime
        Dim fecha_final_perido_ant As DateTime

        With mCONCEPTOS
            ' DPEND is reset at each call, so a count from an earlier call never leaks into this
            ' one.
            .Item("DPEND").Total = 0.0

            ' A captured DPEND entry takes priority. If its Cap1 is zero, neither DPEND nor 05 is
            ' recalculated, and 05 keeps whatever Total it already had.
            If .Item("DPEND").Capturado Then
                '1. =============================================================================
                'SUELDO = DIAS_PENDIENTES * SUELDO_DIARIO
                '=================================================================================
                If .Item("DPEND").Cap1 <> 0 Then
                    Dim vvcap1 As Double
                    vvcap1 = .Item("DPEND").Cap1
                    ' The captured days become DPEND's total and 05's Cap1, and are then paid at
                    ' the daily salary; for example, 4 days at 300 give 1200.
                    .Item("DPEND").Total = vvcap1

                    .Item("05").Cap1 = .Item("DPEND").Total
                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                End If

            ElseIf mTRABAJADOR.PercPeriodoAnt = 0.0 And _
             (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                '2. Ultimo movimiento dentro del periodo anterior ===============================
                'SUELDO = (SUELDO DIARIO * DIAS_PENDIENTES)
                '===================================================================================
                fecha_ultimo_movimiento = mTRABAJADOR.FechaUltimoMov
                fecha_inicial_perido_ant = mTRABAJADOR.FechaInicialPeriodoAnt
                fecha_final_perido_ant = mTRABAJADOR.FechaFinalPeriodoAnt

                ' The automatic case applies only when the worker earned nothing in the previous
                ' period, the last movement is "A" or "R", and its date falls within the previous
                ' period, bounds included.
                If fecha_ultimo_movimiento >= fecha_inicial_perido_ant And _
                 fecha_ultimo_movimiento <= fecha_final_perido_ant Then
                    ' The pending days are the days from the last movement up to the current
                    ' period's start. Example: a movement six days before that start at a
                    ' SueldoDiario of 300 gives DPEND 6 and a concept total of 1800.
                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, _
                                    mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                    .Item("05").Cap1 = .Item("DPEND").Total
                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                End If
            End If

            ' The pending-days amount is added to PGR1 even when neither branch set it, in which
            ' case 05's existing Total is what gets accumulated.
            .Item("PGR1").Total += .Item("05").Total
            .Item("05").Exento = 0.0
            .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
    End Try

    End Function


End Class
