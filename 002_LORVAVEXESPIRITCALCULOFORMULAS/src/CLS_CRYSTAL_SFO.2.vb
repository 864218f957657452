' Holds payroll formulas for earnings concepts. Each method reads a worker, a period and a shared
' collection of concepts keyed by code, and fills in one concept's Total from its captured fields
' (Cap1, Cap2, Cap3) and the worker's daily salary. It then splits that Total into Exento and
' Gravado and, for most concepts, adds amounts to running totals such as PGR1, EXEN, EX10, EX17,
' EX18 and EX19. The collection is changed in place and some methods read what others wrote: 10C
' reads the Exento of 10, 17 and 18, 20 writes DVAC.Cap1, and 20A writes 21.Cap1 and 21.Capturado,
' so the order of calls decides what each one sees. Running totals grow with +=, so calling a
' method twice for the same worker counts it twice, and any exception is shown in a message box
' after whatever writes already happened.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.MINETRA
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_CALCULO

Partial Public Class CLS_CRYSTAL_SFO
    Implements I_FORMULARIO

#Region "Formulas"

#Region "Remuneraciones"


    ''' <summary>
    ''' Fixed overtime: Total is Cap1 times twice the daily salary divided by 7. For example, Cap1 =
    ''' 3 and a daily salary of 700 give 3 * 100 * 2 = 600. When 10C is not captured nothing is
    ''' written, and an earlier Exento or Gravado is left as it was.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim HrExe As Double
            Dim SalarioMin As Double
            Dim HrEx As Double
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            If CONCEPTOS.Item("10C").Capturado Then
                CONCEPTOS.Item("10C").Total = CONCEPTOS.Item("10C").Cap1 * (TRAB.SueldoDiario / 7) * 2
                CONCEPTOS.Item("10C").Exento = 0
                CONCEPTOS.Item("10C").Gravado = 0

                ' The exemption cap is five minimum daily wages; with a minimum of 200 it is 1000.
                SalarioMin = GetSalarioMinimo_(TRAB, PERIODO)
                HrEx = SalarioMin * 5
                If CONCEPTOS.Item("10C").Total <> 0 Then
                    ' A worker earning no more than the minimum gets the whole amount exempt.
                    ' Otherwise half is exempt, up to the cap: a Total of 600 gives 300 exempt and
                    ' 300 taxable, while a Total of 3000 gives 1000 exempt and 2000 taxable.
                    If TRAB.SueldoDiario <= SalarioMin Then
                        CONCEPTOS.Item("10C").Exento = CONCEPTOS.Item("10C").Total
                        CONCEPTOS.Item("10C").Gravado = 0
                    Else
                        If CONCEPTOS.Item("10C").Total / 2 <= HrEx Then
                            CONCEPTOS.Item("10C").Exento = CONCEPTOS.Item("10C").Total / 2
                            CONCEPTOS.Item("10C").Gravado = CONCEPTOS.Item("10C").Total / 2
                        Else
                            CONCEPTOS.Item("10C").Exento = HrEx
                            CONCEPTOS.Item("10C").Gravado = CONCEPTOS.Item("10C").Total - HrEx
                        End If
                        ' Sums the exemptions already stored on 10, 17 and 18 when this runs. If
                        ' that sum alone passes the cap, 10C loses its whole exemption, so 17 and
                        ' 18 must already be computed for this check to see their values.
                        HrExe = CONCEPTOS.Item("10").Exento + CONCEPTOS.Item("17").Exento + CONCEPTOS.Item("18").Exento
                        If HrExe > HrEx Then
                            CONCEPTOS.Item("10C").Exento = 0
                            CONCEPTOS.Item("10C").Gravado = CONCEPTOS.Item("10C").Total

                        End If
                    End If
                    ' Adds to EX10 and EXEN only when Total is nonzero, and uses the exemption
                    ' left after the check above.
                    CONCEPTOS.Item("EX10").Total += CONCEPTOS.Item("10C").Exento
                    CONCEPTOS.Item("EXEN").Total += CONCEPTOS.Item("10C").Exento
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Taken from Cap1 only when captured; otherwise the Total already stored is kept. That Total
    ''' goes into PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR

            If CONCEPTOS.Item("12").Capturado Then CONCEPTOS.Item("12").Total = CONCEPTOS.Item("12").Cap1

            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("12").Total
            CONCEPTOS.Item("12").Exento = 0
            CONCEPTOS.Item("12").Gravado = CONCEPTOS.Item("12").Total - CONCEPTOS.Item("12").Exento

        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets Total to 0 first, so any company key other than 001 to 005 ends with a zero Total and
    ''' with Exento and Gravado unchanged.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

        Dim DVAC As Double = 0
        Dim DausF As Double = 0
        Dim Pagado As Boolean = False
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ImporteMaximo As Double


        PERIODO = mPERIODO
        Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR

        Dim PAR_SMG As Double
        Dim PAR_Dias As Integer

        CONCEPTOS = mCONCEPTOS
        Dim Sueldos As Double
        PAR_SMG = gPARAMS02.SalarioMinimoDf
        PAR_Dias = PERIODO.Dias
        Dim ImporteNormal As Double
        ImporteNormal = 0
        CONCEPTOS.Item("13").Total = ImporteNormal

        If TRAB.ClaveCompania.Trim = "001" Or TRAB.ClaveCompania.Trim = "002" Or TRAB.ClaveCompania.Trim = "003" Or TRAB.ClaveCompania.Trim = "004" Or TRAB.ClaveCompania.Trim = "005" Then

            ' A captured nonzero Cap1 is used as the amount. A captured zero Cap1 gives 0 unless
            ' Cap3 is 1, and when 13 is not captured the amount is computed from days.
            If mCONCEPTOS.Item("13").Capturado Then
                If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                    mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                    ImporteNormal = mCONCEPTOS.Item("13").Total
                Else
                    If mCONCEPTOS.Item("13").Cap3 = 1 Then
                        Pagado = True


                    Else
                        ImporteNormal = 0
                        mCONCEPTOS.Item("13").Total = ImporteNormal
                    End If

                End If
            Else
                Pagado = True
            End If

            If Pagado Then

                ' Quotes in the worker key are doubled so the key stays a literal inside the
                ' filter text.
                Dim dtDatosExtrasTrab As DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TRAB.Clave.Trim.Replace("'", "''") & "'")
                Dim bCompEjecutiva As Boolean = False

                If dtDatosExtrasTrab.Length > 0 Then
                    ' A missing row or a null COMP_EJECUTIVA counts as False, which leaves the
                    ' amount at 0.
                    bCompEjecutiva = IIf(Not IsDBNull(dtDatosExtrasTrab(0).Item("COMP_EJECUTIVA")), dtDatosExtrasTrab(0).Item("COMP_EJECUTIVA"), False)
                End If

                If bCompEjecutiva Then 'Funcionario
                    ' The key and the list are both wrapped in commas, so only whole entries
                    ' match, and a blank key never does.
                    If TRAB.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & TRAB.ClaveDepartamento.Trim & ",") Then
                        ' Leaving through Exitt skips the Exento and Gravado assignments, so only
                        ' the zeroed Total is written.
                        GoTo Exitt
                    End If
                    If TRAB.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & TRAB.ClavePuesto.Trim & ",") Then
                        GoTo Exitt
                    End If

                    ' This first sum is overwritten below. The days actually used are DVIG plus
                    ' DVAC, DIASC and DPEND, minus DAUS, plus DIASO, with negatives floored at 0.
                    Sueldos = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("SEPD").Total
                    DVAC = CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DIASC").Total + CONCEPTOS.Item("DPEND").Total
                    DausF = CONCEPTOS.Item("DAUS").Total
                    Sueldos = CONCEPTOS.Item("DVIG").Total + DVAC - DausF
                    Sueldos = Sueldos + CONCEPTOS.Item("DIASO").Total
                    If Sueldos <= 0 Then Sueldos = 0
                    Dim Pct As Double = 0.13

                    ' The cap works out to SalarioMinimoDf * 1.3 per day. With a minimum of 200
                    ' and 15 days, the cap is 200 * 10 * 30 * 0.13 / 30 * 15 = 3900.
                    ImporteMaximo = PAR_SMG * 10 * 30 * Pct / 30 * Sueldos
                    ' 13% of the daily salary per day. A salary of 2500 over 15 days gives 4875,
                    ' which the cap cuts to 3900.
                    ImporteNormal = TRAB.SueldoDiario * Pct * Sueldos
                    If ImporteNormal > ImporteMaximo Then ImporteNormal = ImporteMaximo

                    ' Cap2 keeps the computed amount next to the Total.
                    CONCEPTOS.Item("13").Cap2 = ImporteNormal

                    CONCEPTOS.Item("13").Total = ImporteNormal
                End If
            End If


            ' The amount is fully taxable. When the worker is not flagged, ImporteNormal is still
            ' 0 here, so Gravado becomes 0.
            CONCEPTOS.Item("13").Exento = 0
            CONCEPTOS.Item("13").Gravado = ImporteNormal
        End If

        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)

        End Try
' The label sits after End Try so that the exclusion jumps skip everything left in the method.
Exitt:
    End Function
    ''' <summary>
    ''' Same pattern as concept 12: Cap1 when captured, otherwise the stored Total, added to PGR1
    ''' and fully taxable.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR

            If CONCEPTOS.Item("13A").Capturado Then CONCEPTOS.Item("13A").Total = CONCEPTOS.Item("13A").Cap1

            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("13A").Total
            CONCEPTOS.Item("13A").Exento = 0
            CONCEPTOS.Item("13A").Gravado = CONCEPTOS.Item("13A").Total - CONCEPTOS.Item("13A").Exento

        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR

            ' Uses a nonzero Cap1 whether or not the concept is flagged captured. A zero Cap1
            ' keeps the stored Total.
            If CONCEPTOS.Item("14").Cap1 <> 0 Then
                CONCEPTOS.Item("14").Total = CONCEPTOS.Item("14").Cap1
            End If

            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("14").Total
            CONCEPTOS.Item("14").Exento = 0
            CONCEPTOS.Item("14").Gravado = CONCEPTOS.Item("14").Total - CONCEPTOS.Item("14").Exento

        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function

    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Both branches give Cap1 * 2 * daily salary, because a zero Cap1 gives 0 either way.
            ' For example, 2 shifts at 500 give 2000, and a Cap2 of 100 is then added on top, for
            ' 2100.
            If CONCEPTOS.Item("15").Capturado Then
                If CONCEPTOS.Item("15").Cap1 <> 0 Then
                    CONCEPTOS.Item("15").Total = CONCEPTOS.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    CONCEPTOS.Item("15").Total = 0
                End If
            Else
                CONCEPTOS.Item("15").Total = CONCEPTOS.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If
            CONCEPTOS.Item("15").Total += CONCEPTOS.Item("15").Cap2

            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("15").Total
            CONCEPTOS.Item("15").Exento = 0
            CONCEPTOS.Item("15").Gravado = CONCEPTOS.Item("15").Total - CONCEPTOS.Item("15").Exento


        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)

        End Try
    End Function

    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Captured days are paid at the daily salary, or Cap2 is used as a plain amount when
            ' there are no days. The whole Total is exempt and nothing is added to PGR1 or EXEN.
            If CONCEPTOS.Item("16").Capturado Then
                If CONCEPTOS.Item("16").Cap1 <> 0 Then
                    CONCEPTOS.Item("16").Total = CONCEPTOS.Item("16").Cap1 * TRAB.SueldoDiario
                Else
                    CONCEPTOS.Item("16").Total = CONCEPTOS.Item("16").Cap2
                End If
            End If
            CONCEPTOS.Item("16").Exento = CONCEPTOS.Item("16").Total
            CONCEPTOS.Item("16").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function

    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Cap1 replaces the Total only when captured, and Cap2 is always added. Unlike 16B and
            ' 17B, this Total is not added to PGR1.
            If CONCEPTOS.Item("16A").Capturado Then
                CONCEPTOS.Item("16A").Total = CONCEPTOS.Item("16A").Cap1

            End If
            CONCEPTOS.Item("16A").Total += CONCEPTOS.Item("16A").Cap2
            CONCEPTOS.Item("16A").Exento = 0
            CONCEPTOS.Item("16A").Gravado = CONCEPTOS.Item("16A").Total - CONCEPTOS.Item("16A").Exento
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function


    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Cap1 when captured, plus Cap2, added to PGR1 and fully taxable.
            If CONCEPTOS.Item("16B").Capturado Then
                CONCEPTOS.Item("16B").Total = CONCEPTOS.Item("16B").Cap1
            End If
            CONCEPTOS.Item("16B").Total += CONCEPTOS.Item("16B").Cap2
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("16B").Total
            CONCEPTOS.Item("16B").Exento = 0
            CONCEPTOS.Item("16B").Gravado = CONCEPTOS.Item("16B").Total - CONCEPTOS.Item("16B").Exento
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function


    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Same steps as 16B: Cap1 when captured, plus Cap2, added to PGR1 and fully taxable.
            If CONCEPTOS.Item("17B").Capturado Then
                CONCEPTOS.Item("17B").Total = CONCEPTOS.Item("17B").Cap1
            End If
            CONCEPTOS.Item("17B").Total += CONCEPTOS.Item("17B").Cap2
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("17B").Total
            CONCEPTOS.Item("17B").Exento = 0
            CONCEPTOS.Item("17B").Gravado = CONCEPTOS.Item("17B").Total - CONCEPTOS.Item("17B").Exento
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim SALARIO_DIARIO_Min As Double
            SALARIO_DIARIO_Min = GetSalarioMinimo_(TRAB, PERIODO)
            ' Recomputed on every call whatever Capturado says: days worked on the holiday at
            ' double the daily salary, plus Cap2.
            CONCEPTOS.Item("17").Total = (CONCEPTOS.Item("17").Cap1 * TRAB.SueldoDiario) * 2 + CONCEPTOS.Item("17").Cap2
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("17").Total
            CONCEPTOS.Item("17").Exento = 0
            ' Half the Total is exempt, capped at 5 minimum wages for fewer than 2 days and 10 for
            ' 2 or more. For example, with a minimum of 200, 1 day at 300 gives 600 and 300
            ' exempt, while 3 days at 800 gives 4800 and a cap of 2000.
            If CONCEPTOS.Item("17").Cap1 < 2 Then
                If CONCEPTOS.Item("17").Total / 2 > SALARIO_DIARIO_Min * 5 Then
                    CONCEPTOS.Item("17").Exento = SALARIO_DIARIO_Min * 5
                Else
                    CONCEPTOS.Item("17").Exento = CONCEPTOS.Item("17").Total / 2
                End If
            Else
                If CONCEPTOS.Item("17").Total / 2 > SALARIO_DIARIO_Min * 10 Then
                    CONCEPTOS.Item("17").Exento = SALARIO_DIARIO_Min * 10
                Else
                    CONCEPTOS.Item("17").Exento = CONCEPTOS.Item("17").Total / 2
                End If
            End If
            ' EX17 is replaced, not added to, and this method does not add to EXEN.
            CONCEPTOS.Item("EX17").Total = CONCEPTOS.Item("17").Exento
            CONCEPTOS.Item("17").Gravado = CONCEPTOS.Item("17").Total - CONCEPTOS.Item("17").Exento
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim SALARIO_DIARIO_Min As Double
            SALARIO_DIARIO_Min = GetSalarioMinimo_(TRAB, PERIODO)
            ' Same rule as concept 17 for rest days worked: double pay plus Cap2, half exempt up
            ' to 5 or 10 minimum wages, with EX18 replaced rather than added to.
            CONCEPTOS.Item("18").Total = (CONCEPTOS.Item("18").Cap1 * TRAB.SueldoDiario) * 2 + CONCEPTOS.Item("18").Cap2
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("18").Total
            CONCEPTOS.Item("18").Exento = 0
            If CONCEPTOS.Item("18").Cap1 < 2 Then
                If CONCEPTOS.Item("18").Total / 2 > SALARIO_DIARIO_Min * 5 Then
                    CONCEPTOS.Item("18").Exento = SALARIO_DIARIO_Min * 5
                Else
                    CONCEPTOS.Item("18").Exento = CONCEPTOS.Item("18").Total / 2
                End If
            Else
                If CONCEPTOS.Item("18").Total / 2 > SALARIO_DIARIO_Min * 10 Then
                    CONCEPTOS.Item("18").Exento = SALARIO_DIARIO_Min * 10
                Else
                    CONCEPTOS.Item("18").Exento = CONCEPTOS.Item("18").Total / 2
                End If
            End If
            CONCEPTOS.Item("EX18").Total = CONCEPTOS.Item("18").Exento
            CONCEPTOS.Item("18").Gravado = CONCEPTOS.Item("18").Total - CONCEPTOS.Item("18").Exento
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim SALARIO_DIARIO_Min As Double

            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            Dim DIAC As Double
            ' Nothing is computed when attended days (DVIG minus DAUS) come to zero, but EX19 is
            ' still added to EXEN below.
            DIAC = CONCEPTOS.Item("DVIG").Total - CONCEPTOS.Item("DAUS").Total

            If DIAC <> 0 Then
                If CONCEPTOS.Item("19").Cap1 <> 0 Or CONCEPTOS.Item("19").Cap2 <> 0 Or CONCEPTOS.Item("19").Cap3 <> 0 Or CONCEPTOS.Item("19").Capturado Then
                    ' Modes are checked in order. A nonzero Cap3 is used as the rate on Cap2
                    ' Sundays. Otherwise a nonzero Cap2 uses the PrimaDominical parameter, and
                    ' otherwise a nonzero Cap1 does, after the eligibility checks.
                    If CONCEPTOS.Item("19").Cap3 <> 0 Then
                        CONCEPTOS.Item("19").Total = CONCEPTOS.Item("19").Cap2 * TRAB.SueldoDiario * CONCEPTOS.Item("19").Cap3

                        SALARIO_DIARIO_Min = GetSalarioMinimo_(TRAB, PERIODO)
                        ' One minimum wage per Sunday is exempt. Only the taxable excess is added
                        ' to PGR1, unlike other concepts that add their whole Total. For example,
                        ' with a minimum of 250, 2 Sundays and a Total of 1000, EX19 is 500 and
                        ' PGR1 grows by 500.
                        If CONCEPTOS.Item("19").Total > SALARIO_DIARIO_Min * CONCEPTOS.Item("19").Cap2 Then
                            CONCEPTOS.Item("EX19").Total = (SALARIO_DIARIO_Min * CONCEPTOS.Item("19").Cap2)
                            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("19").Total - (SALARIO_DIARIO_Min * CONCEPTOS.Item("19").Cap2)
                            CONCEPTOS.Item("19").Exento = (SALARIO_DIARIO_Min * CONCEPTOS.Item("19").Cap2)
                            CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento
                        Else
                            CONCEPTOS.Item("EX19").Total = CONCEPTOS.Item("19").Total
                            CONCEPTOS.Item("19").Exento = CONCEPTOS.Item("19").Total
                            CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento
                        End If


                    Else
                        If CONCEPTOS.Item("19").Cap2 <> 0 Then
                            CONCEPTOS.Item("19").Total = CONCEPTOS.Item("19").Cap2 * TRAB.SueldoDiario * gPARAMS02.PrimaDominical

                            SALARIO_DIARIO_Min = GetSalarioMinimo_(TRAB, PERIODO)
                            If CONCEPTOS.Item("19").Total > SALARIO_DIARIO_Min * CONCEPTOS.Item("19").Cap2 Then
                                CONCEPTOS.Item("EX19").Total = (SALARIO_DIARIO_Min * CONCEPTOS.Item("19").Cap2)
                                CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("19").Total - (SALARIO_DIARIO_Min * CONCEPTOS.Item("19").Cap2)
                                CONCEPTOS.Item("19").Exento = (SALARIO_DIARIO_Min * CONCEPTOS.Item("19").Cap2)
                                CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento
                            Else
                                CONCEPTOS.Item("EX19").Total = CONCEPTOS.Item("19").Total
                                CONCEPTOS.Item("19").Exento = CONCEPTOS.Item("19").Total
                                CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento
                            End If
                        Else

                            If CONCEPTOS.Item("19").Cap1 <> 0 Then
                                ' The parameter text is searched as it is, so an entry is found
                                ' only where the parameter itself has a comma on each side. These
                                ' early exits also skip the EXEN update at the end.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & TRAB.TipoTrabajador.Trim & ",") Then
                                    Exit Function
                                End If
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & TRAB.ClaveDepartamento.Trim & ",") Then
                                    Exit Function
                                End If
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & TRAB.ClavePuesto.Trim & ",") Then
                                    Exit Function
                                End If
                                ' A worker with Sunday as either rest day gets no premium through
                                ' the Cap1 path.
                                If TRAB.Descanso1.Trim = "DOMINGO" Or TRAB.Descanso2.Trim = "DOMINGO" Then
                                    Exit Function
                                End If

                                CONCEPTOS.Item("19").Total = CONCEPTOS.Item("19").Cap1 * TRAB.SueldoDiario * gPARAMS02.PrimaDominical

                                SALARIO_DIARIO_Min = GetSalarioMinimo_(TRAB, PERIODO)
                                If CONCEPTOS.Item("19").Total > SALARIO_DIARIO_Min * CONCEPTOS.Item("19").Cap1 Then
                                    CONCEPTOS.Item("EX19").Total = (SALARIO_DIARIO_Min * CONCEPTOS.Item("19").Cap1)
                                    CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("19").Total - (SALARIO_DIARIO_Min * CONCEPTOS.Item("19").Cap1)
                                    CONCEPTOS.Item("19").Exento = (SALARIO_DIARIO_Min * CONCEPTOS.Item("19").Cap1)
                                    CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento
                                Else
                                    CONCEPTOS.Item("EX19").Total = CONCEPTOS.Item("19").Total
                                    CONCEPTOS.Item("19").Exento = CONCEPTOS.Item("19").Total
                                    CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento
                                End If
                            End If
                        End If

                    End If
                End If
            End If
            ' Adds whatever EX19 holds, even when this call did not set it.
            CONCEPTOS.Item("EXEN").Total += CONCEPTOS.Item("EX19").Total
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function


    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Captured days are paid at the daily salary and copied to DVAC.Cap1, or Cap2 is used
            ' as a plain amount.
            If CONCEPTOS.Item("20").Capturado Then
                If CONCEPTOS.Item("20").Cap1 <> 0 Then
                    CONCEPTOS.Item("20").Total = CONCEPTOS.Item("20").Cap1 * TRAB.SueldoDiario
                    CONCEPTOS.Item("DVAC").Cap1 = CONCEPTOS.Item("20").Cap1
                Else
                    CONCEPTOS.Item("20").Total = CONCEPTOS.Item("20").Cap2
                End If
            Else
                ' Without a capture, the DVAC day count drives the pay and is recorded in 20.Cap1.
                ' When DVAC is not positive, the stored Total is kept.
                If CONCEPTOS.Item("DVAC").Total > 0 Then
                    CONCEPTOS.Item("20").Total = TRAB.SueldoDiario * CONCEPTOS.Item("DVAC").Total
                    CONCEPTOS.Item("20").Cap1 = CONCEPTOS.Item("DVAC").Total
                End If

            End If
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("20").Total
            CONCEPTOS.Item("20").Exento = 0
            CONCEPTOS.Item("20").Gravado = CONCEPTOS.Item("20").Total - CONCEPTOS.Item("20").Exento
        Catch ex As Exception


            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRAB As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim Anios As Integer
            Dim Dias_Vacaciones As Integer
            Dim Porcentaje_Prima As Double
            Dim Factor As Double

            Dim Filas() As DataRow
            Dim dias_mensuales As Integer

            CONCEPTOS = mCONCEPTOS
            TRAB = mTRABAJADOR
            PERIODO = mPERIODO

            dias_mensuales = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            Dim dia31vacaciones As Integer = 0
            ' One extra day is paid only when all of these hold: the month of the period start has
            ' 31 days, the category starts with Q, the period closes the month, the worker type
            ' starts with C, and PagoConfianza is on.
            If dias_mensuales = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                dia31vacaciones = 1
            End If



            ' Completed years at the period end. Someone who joined in December and is paid
            ' in January of the next year gets 0 + 1 = 1.
            ' The + 1 makes the first year of service 1.
            Anios = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Looks up vacation days and premium percentage by worker type and years of service.
            ' When there is no row, Factor stays 0 and the Total becomes 0.
            Filas = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & Anios & "'")
            Dias_Vacaciones = 0
            Porcentaje_Prima = 0
            Factor = 0

            If Filas.Length > 0 Then
                Dias_Vacaciones = Filas(0).Item("dias_vacaciones")
                Porcentaje_Prima = Filas(0).Item("porcentaje_prima")
                ' Vacation days per calendar day. For example, 12 days gives 12 / 365 ≈ 0.03288.
                Factor = Dias_Vacaciones / 365
            End If

            ' Marks 21 as captured with this factor, so whatever computes 21 later reads it from
            ' Cap1.
            CONCEPTOS.Item("21").Cap1 = Factor
            CONCEPTOS.Item("21").Capturado = True


            CONCEPTOS.Item("20A").Cap1 = Factor
            ' For example, 0.03288 * (15 payroll days + 0 pending + 1 extra day) * 500 ≈ 263.01,
            ' all of it taxable.
            CONCEPTOS.Item("20A").Total = Factor * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total + dia31vacaciones) * TRAB.SueldoDiario
            CONCEPTOS.Item("20A").Exento = 0
            CONCEPTOS.Item("20A").Gravado = CONCEPTOS.Item("20A").Total
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

End Class
