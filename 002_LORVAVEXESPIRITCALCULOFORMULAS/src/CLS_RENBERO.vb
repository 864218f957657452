' Computes one worker's payroll concepts for one period: base salary, fees, commissions, extra
' quarters, and day-based absence and leave adjustments. Each public function handles one concept
' key in the shared mCONCEPTOS collection and writes Cap1, Total, Exento and Gravado back into it
' in place. A concept flagged Capturado uses its keyed Cap1, Cap2 or Cap3 values; otherwise its
' values come from helper day-count concepts such as DVIG, SEPD or DIASF, which must already hold
' their totals. The salary, fee, commission and extra-quarter functions add their totals into the
' PGR1 accumulator, so the caller must reset PGR1 and call each function once per run. Errors are
' caught and shown in a message box, so a failure can leave a concept partly updated.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_RENBERO
      Implements I_FORMULARIO

    Dim OPERACION As String

    ''' <summary>
    ''' Base salary (concept 01). A captured Cap1 is a day count priced at SueldoDiario and Cap2 is
    ''' a keyed amount. When nothing is captured, the days come from DVIG and are priced at
    ''' SueldoDiario, with a split between the new and previous salary when the worker had a
    ''' movement in the period.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Dim SUELDO_SUMA As Double
        Dim SUELDO_ANTERIOR As Double

        Try

            ' Inside the inner With, ".ITEM" refers to mCONCEPTOS, so worker fields are reached
            ' through mTRABAJADOR by name.
            With mTRABAJADOR
            With mCONCEPTOS

                'capturado ?
            If .ITEM("01").Capturado Then

                    ' Cap1 takes priority over Cap2. For example, Cap1 = 15 and SueldoDiario = 300
                    ' give Total = 4500, and DNOM is set to 15 days.
                    If .ITEM("01").Cap1 <> 0 Then
                        ' DNOM is assigned here and p_02_SeptimoDia adds to it, so this function
                        ' has to run before that one or its days are overwritten.
                        mCONCEPTOS.ITEM("DNOM").Total = .ITEM("01").Cap1
                        .ITEM("01").Total = mTRABAJADOR.SueldoDiario * .ITEM("01").Cap1

                    ' Cap2 is used as a ready amount and is not multiplied by the daily wage.
                    ElseIf .ITEM("01").Cap2 <> 0 Then
                        .ITEM("01").Total = .ITEM("01").Cap2

                    Else
                        .ITEM("01").Total = 0

                End If

            Else

                    ' The day count is copied from the DVIG total into Cap1, so DVIG must already
                    ' be calculated for this worker and period.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .ITEM("01").Cap1 = mCONCEPTOS.ITEM("DVIG").Total
                    Else
                        .ITEM("01").Cap1 = mCONCEPTOS.ITEM("DVIG").Total
                    End If

                    ' An alta, baja or change inside the period splits the days: DiasMovimiento
                    ' days at the current daily wage and the rest of the DVIG days at
                    ' SalarioAnterior.
                    If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then 'indica movimiento de alta,baja,cambio

                        'suma proporcional de dias
                    Dim ArmaQuincena As Integer = 0
                        ' One day is taken off only when all of these hold: the period category
                        ' starts with "Q", the period has 16 days, CategoriaFactor is "C",
                        ' PagoConfianza is set, and the period ends the month. The "And" operator
                        ' evaluates every operand.
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.Dias = 16 And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mPERIODO.IsMesFin Then ArmaQuincena = 1
                        ' Example: SueldoDiario 300, DiasMovimiento 10 and ArmaQuincena 0 give
                        ' 3000. With SalarioAnterior 280 and DVIG 15, the previous part is 280 × 5
                        ' = 1400, so Total is 4400.
                        SUELDO_SUMA = ((mTRABAJADOR.SueldoDiario * (mTRABAJADOR.DiasMovimiento - ArmaQuincena)))
                    'sueldo anterior
                        SUELDO_ANTERIOR = (mTRABAJADOR.SalarioAnterior * (mCONCEPTOS.ITEM("DVIG").Total - (mTRABAJADOR.DiasMovimiento - ArmaQuincena)))
                    'suma total
                        .ITEM("01").Total = SUELDO_SUMA + SUELDO_ANTERIOR


                Else
                        ' Without a movement, the DVIG days in Cap1 are priced at the current
                        ' daily wage.
                        .ITEM("01").Total = mTRABAJADOR.SueldoDiario * .ITEM("01").Cap1

                    End If

            End If

                'FACE NOMINA ELECTRONICA
            .ITEM("01").Exento = 0
            ' Exento is always zero here, so the whole total is reported as Gravado for the
            ' electronic payroll.
            .ITEM("01").Gravado = .ITEM("01").Total - .ITEM("01").Exento

            'PRECALCULO
            .ITEM("PGR1").Total += .ITEM("01").Total

        End With
        End With

        Catch ex As Exception
            ' When an exception is raised before the PGR1 line, this concept's total is not added
            ' to the accumulator.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fees (concept 01A). A captured Cap1 is taken as the amount. Otherwise the full SueldoMensual
    ''' is used, whatever the period length, and the result is added to PGR1.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS


                If .ITEM("01A").Capturado Then
                        .ITEM("01A").Total = .ITEM("01A").Cap1
                    Else

                        .ITEM("01A").Total = mTRABAJADOR.SueldoMensual

                    End If

                'PRECALCULO
                .ITEM("PGR1").Total += .ITEM("01A").Total

                'FACE NOMINA ELECTRONICA
                .ITEM("01A").Exento = 0
                .ITEM("01A").Gravado = .ITEM("01A").Total - .ITEM("01A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Assimilated fees (concept 01B). Total is set only when captured. Otherwise it keeps whatever
    ''' value it already had, and that value is still added to PGR1 and reported as Gravado.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS

                If .ITEM("01B").Capturado Then
                    .ITEM("01B").Total = .ITEM("01B").Cap1
                End If

                ' Runs whether or not the concept was captured, so a stale Total from earlier
                ' would also be accumulated.
                .ITEM("PGR1").Total += .ITEM("01B").Total


                'FACE NOMINA ELECTRONICA
                .ITEM("01B").Exento = 0
                .ITEM("01B").Gravado = .ITEM("01B").Total - .ITEM("01B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Seventh-day pay (concept 02). It is priced in days at SueldoDiario and does not feed PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim CONCEPTO As CLS_CONCEPTO

        Try

            CONCEPTO = mCONCEPTOS.ITEM("02")

            'capturado ?
        If CONCEPTO.Capturado Then
                ' A captured day count is added to DNOM with += (p_01_Sueldo assigns it) and
                ' copied into SEPD.Total, so later readers of SEPD see the keyed days.
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                    mCONCEPTOS.ITEM("DNOM").Total += CONCEPTO.Cap1
                    mCONCEPTOS.ITEM("SEPD").Total = CONCEPTO.Cap1  'variable para ticket

                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2

                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3

                Else
                    CONCEPTO.Total = 0

                End If

            Else

                ' When PagoVigencia is "NO", the days come from SEPD.Cap1. For any other setting
                ' they come from SEPD.Total.
                If gPARAMS02.PagoVigencia = "NO" Then
                    CONCEPTO.Cap1 = mCONCEPTOS.ITEM("SEPD").Cap1
                Else
                    CONCEPTO.Cap1 = mCONCEPTOS.ITEM("SEPD").Total
                End If

                ' Example: 1 seventh day at SueldoDiario 300 gives Total = 300.
                CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario


            End If

            'FACE NOMINA ELECTRONICA
            mCONCEPTOS.ITEM("02").Exento = 0
            mCONCEPTOS.ITEM("02").Gravado = mCONCEPTOS.ITEM("02").Total - mCONCEPTOS.ITEM("02").Exento


        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unjustified absences (concept 02A). The result is a negative adjustment, days × SueldoDiario
    ''' × -1, with the day count kept in DIASF.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim CONCEPTO As CLS_CONCEPTO

        Try

            CONCEPTO = mCONCEPTOS.ITEM("02A")

            If CONCEPTO.Capturado Then

                If CONCEPTO.Cap1 <> 0 Then
                    ' Stores the keyed days in DIASF so other concepts that read DIASF see the
                    ' same count.
                    mCONCEPTOS.ITEM("DIASF").Total = CONCEPTO.Cap1
                    ' Cap1 = 2 and SueldoDiario = 300 give Total = -600.
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf CONCEPTO.Cap2 <> 0 Then
                    ' A captured Cap2 or Cap3 is stored as keyed, sign included, with no negation
                    ' applied.
                    CONCEPTO.Total = CONCEPTO.Cap2

                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3

                Else
                    CONCEPTO.Total = 0

                End If

            Else

                ' Uncaptured days come from DIASF, which has to be filled before this runs. They
                ' are mirrored into Cap1 for display and reporting.
                CONCEPTO.Cap1 = mCONCEPTOS.ITEM("DIASF").Total

                If mCONCEPTOS.ITEM("DIASF").Total >= 15 Then
                    CONCEPTO.Total = mCONCEPTOS.ITEM("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                Else
                    CONCEPTO.Total = mCONCEPTOS.ITEM("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If

            End If

            'FACE NOMINA ELECTRONICA
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' General illness incapacity (concept 02B). It follows the same pattern as 02A, using DINCAP
    ''' as the shared day count: captured days are written to DINCAP, uncaptured days are read from
    ''' it, and they are priced negatively at SueldoDiario.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim CONCEPTO As CLS_CONCEPTO

        Try

            CONCEPTO = mCONCEPTOS.ITEM("02B")

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.ITEM("DINCAP").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2

                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3

                Else
                    CONCEPTO.Total = 0

                End If

            Else

                CONCEPTO.Cap1 = mCONCEPTOS.ITEM("DINCAP").Total
                ' Example: DINCAP = 3 and SueldoDiario = 250 give Total = -750.
                CONCEPTO.Total = mCONCEPTOS.ITEM("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            'FACE NOMINA ELECTRONICA
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Maternity incapacity (concept 02C). It is a negative day-based adjustment that shares its
    ''' day count through DIASM, the same way 02A uses DIASF.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim CONCEPTO As CLS_CONCEPTO

        Try

            CONCEPTO = mCONCEPTOS.ITEM("02C")

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.ITEM("DIASM").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2

                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3

                Else
                    CONCEPTO.Total = 0

                End If

            Else

                CONCEPTO.Cap1 = mCONCEPTOS.ITEM("DIASM").Total
                ' Cap1 is set to the DIASM days so the day count travels with the concept even
                ' when it was not keyed.
                CONCEPTO.Total = mCONCEPTOS.ITEM("DIASM").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            'FACE NOMINA ELECTRONICA
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Work-risk incapacity (concept 02D). It is a negative day-based adjustment that shares its
    ''' day count through DIAST.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim CONCEPTO As CLS_CONCEPTO

        Try

            CONCEPTO = mCONCEPTOS.ITEM("02D")

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.ITEM("DIAST").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf CONCEPTO.Cap2 <> 0 Then
                    ' Captured amounts in Cap2 or Cap3 take over only when Cap1 is zero.
                    CONCEPTO.Total = CONCEPTO.Cap2


                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3

                Else
                    CONCEPTO.Total = 0

                End If

            Else

                CONCEPTO.Cap1 = mCONCEPTOS.ITEM("DIAST").Total
                CONCEPTO.Total = mCONCEPTOS.ITEM("DIAST").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            'FACE NOMINA ELECTRONICA
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Solidarity leave (concept 02E). It is a negative day-based adjustment that shares its day
    ''' count through DIASO.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim CONCEPTO As CLS_CONCEPTO

        Try

            CONCEPTO = mCONCEPTOS.ITEM("02E")

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.ITEM("DIASO").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2

                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3

                Else
                    CONCEPTO.Total = 0

                End If

            Else

                CONCEPTO.Cap1 = mCONCEPTOS.ITEM("DIASO").Total
                ' Example: DIASO = 1 and SueldoDiario = 400 give Total = -400.
                CONCEPTO.Total = mCONCEPTOS.ITEM("DIASO").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            'FACE NOMINA ELECTRONICA
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unpaid leave (concept 02F). It is a negative day-based adjustment that shares its day count
    ''' through DIASP.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim CONCEPTO As CLS_CONCEPTO

        Try

            CONCEPTO = mCONCEPTOS.ITEM("02F")

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.ITEM("DIASP").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2

                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3

                Else
                    CONCEPTO.Total = 0

                End If

            Else

                CONCEPTO.Cap1 = mCONCEPTOS.ITEM("DIASP").Total
                CONCEPTO.Total = mCONCEPTOS.ITEM("DIASP").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            'FACE NOMINA ELECTRONICA
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Late arrivals (concept 02G). The count in Cap1 or DIASR is priced as whole days at
    ''' SueldoDiario and negated, with DIASR as the shared count.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim CONCEPTO As CLS_CONCEPTO

        Try

            CONCEPTO = mCONCEPTOS.ITEM("02G")

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.ITEM("DIASR").Total = CONCEPTO.Cap1
                    ' Example: Cap1 = 0.5 and SueldoDiario = 300 give Total = -150, because
                    ' fractions of a day carry through the Double arithmetic.
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2

                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3

                Else
                    CONCEPTO.Total = 0

                End If

            Else
                CONCEPTO.Cap1 = mCONCEPTOS.ITEM("DIASR").Total
                CONCEPTO.Total = mCONCEPTOS.ITEM("DIASR").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            'FACE NOMINA ELECTRONICA
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Suspension (concept 02H). It is a negative day-based adjustment that shares its day count
    ''' through DIASS.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim CONCEPTO As CLS_CONCEPTO

        Try

            CONCEPTO = mCONCEPTOS.ITEM("02H")

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.ITEM("DIASS").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2

                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3

                Else
                    CONCEPTO.Total = 0

                End If

            Else
                CONCEPTO.Cap1 = mCONCEPTOS.ITEM("DIASS").Total
                ' The negation makes the suspended days reduce pay when totals are summed.
                CONCEPTO.Total = mCONCEPTOS.ITEM("DIASS").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            'FACE NOMINA ELECTRONICA
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Paid leave (concept 02I). Unlike the other 02 absences, its total is positive, and it shares
    ''' its day count through DIASC.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim CONCEPTO As CLS_CONCEPTO

        Try

            CONCEPTO = mCONCEPTOS.ITEM("02I")

            If CONCEPTO.Capturado Then
                ' A captured Cap1 is a day count stored in DIASC and priced at SueldoDiario, like
                ' the uncaptured days. Cap2 and Cap3 are used as keyed.
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.ITEM("DIASC").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario

                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2

                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3

                Else
                    CONCEPTO.Total = 0

                End If

            Else
                ' Uncaptured days are read from DIASC, so DIASC must be set before this runs.
                CONCEPTO.Cap1 = mCONCEPTOS.ITEM("DIASC").Total
                CONCEPTO.Total = mCONCEPTOS.ITEM("DIASC").Total * mTRABAJADOR.SueldoDiario

            End If

            'FACE NOMINA ELECTRONICA
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Paternity leave (concept 02P). When captured, only Cap1 is consulted and Cap2 and Cap3 are
    ''' ignored. When not captured, the days always come from DPXP and are priced at SueldoDiario as
    ''' a positive amount.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim CONCEPTO As CLS_CONCEPTO

        Try

            CONCEPTO = mCONCEPTOS.ITEM("02P")

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1 'SE INTERPRETA COMO DIAS
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.ITEM("DPXP").Total 'siempre
                ' Example: DPXP = 5 and SueldoDiario = 300 give Total = 1500.
                CONCEPTO.Total = mCONCEPTOS.ITEM("DPXP").Total * mTRABAJADOR.SueldoDiario
            End If

            'FACE NOMINA ELECTRONICA
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rest days taken as vacation (concept 02J). It is a negative day-based adjustment that shares
    ''' its day count through DIASX.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim CONCEPTO As CLS_CONCEPTO

        Try

            CONCEPTO = mCONCEPTOS.ITEM("02J")

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.ITEM("DIASX").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2

                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3

                Else
                    CONCEPTO.Total = 0

                End If

            Else
                CONCEPTO.Cap1 = mCONCEPTOS.ITEM("DIASX").Total
                ' The days are negated here, so this concept offsets pay that is counted
                ' elsewhere.
                CONCEPTO.Total = mCONCEPTOS.ITEM("DIASX").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            'FACE NOMINA ELECTRONICA
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Commissions (concept 03). Capturado is not checked: the first nonzero of Cap1, Cap2 and Cap3
    ''' becomes Total. If all three are zero, Total keeps its previous value and that value is still
    ''' added to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try


            With mCONCEPTOS

                ' Priority runs Cap1, then Cap2, then Cap3. With Cap1 = 0 and Cap2 = 1200, Total =
                ' 1200 and Cap3 is not read.
                If .ITEM("03").Cap1 <> 0 Then
                    .ITEM("03").Total = .ITEM("03").Cap1

                ElseIf .ITEM("03").Cap2 <> 0 Then
                    .ITEM("03").Total = .ITEM("03").Cap2

                ElseIf .ITEM("03").Cap3 <> 0 Then
                    .ITEM("03").Total = .ITEM("03").Cap3

                End If


                'PRECALCULO
                .ITEM("PGR1").Total += .ITEM("03").Total


                'FACE NOMINA ELECTRONICA
                .ITEM("03").Exento = 0
                .ITEM("03").Gravado = .ITEM("03").Total - .ITEM("03").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Extra quarters (concept 04). Total is priced from keyed values or from the CLS_CALCULO
    ''' query, then added to PGR1.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        ' The New table is replaced by the query result. It only matters if the query path is not
        ' taken.
        Dim TMPtable As New DataTable
        Dim TMPpago As Double = 0
        Dim TMPcuartos As Integer = 0

        Try

            With mCONCEPTOS

                ' Total is reset to zero first, so the function can be called again without
                ' stacking earlier results into this concept. PGR1 is still incremented on every
                ' call.
                .ITEM("04").Total = 0
            If .ITEM("04").Capturado Then

                    ' The captured count in Cap1 is priced at the configured CuartosExtras rate,
                    ' and Cap2 is added as an extra amount. Example: 4 quarters at a rate of 50
                    ' plus Cap2 = 20 give 220.
                    .ITEM("04").Total = .ITEM("04").Cap1 * gPARAMS02.CuartosExtras
                    .ITEM("04").Total += .ITEM("04").Cap2

                Else

                    ' The query takes the trimmed company and worker keys, the period dates, the
                    ' rate and the upper-cased form key. The rate and cost rules live in that
                    ' routine.
                    TMPtable = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)

                    ' If no table comes back, Cap1 keeps its old value and Total stays at the zero
                    ' set above.
                    If TMPtable IsNot Nothing Then

                        ' Only the first row is used. An empty table leaves both temporaries at
                        ' zero, so Cap1 and Total become zero.
                        If TMPtable.Rows.Count > 0 Then
                            Dim R As DataRow = TMPtable.Rows(0)
                            ' IIf evaluates both branches, which is harmless here because reading
                            ' a DBNull column does not throw. A null COSTO_TOTAL or TOTAL_CUARTOS
                            ' becomes 0.
                            TMPpago = IIf(Not IsDBNull(R("COSTO_TOTAL")), R("COSTO_TOTAL"), 0)
                            ' The quarter count is stored in an Integer, so the column value is
                            ' converted when it is assigned.
                            TMPcuartos = IIf(Not IsDBNull(R("TOTAL_CUARTOS")), R("TOTAL_CUARTOS"), 0)
                        End If

                        ' The queried count is written into Cap1 so that later steps see it as if
                        ' it had been captured.
                        .ITEM("04").Cap1 = TMPcuartos
                        .ITEM("04").Total = TMPpago

                    End If

                End If

                'PRECALCULO
                .ITEM("PGR1").Total += .ITEM("04").Total

                'FACE NOMINA ELECTRONICA
                .ITEM("04").Exento = 0
                .ITEM("04").Gravado = .ITEM("04").Total - .ITEM("04").Exento

            End With

        Catch ex As Exception
            ' After an error, Total may stay at zero and PGR1 may not be incremented.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

End Class
