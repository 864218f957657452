' Computes one worker's pay concepts for a period and splits each amount into an exempt part and a
' taxed part. Each public procedure reads one concept's captured inputs (Capturado, Cap1, Cap2)
' from the shared concept collection, writes that concept's Total, Exento and Gravado, and adds to
' the running totals PGR1, EX10 or EXEN with +=, so running a procedure twice counts its amount
' twice. Some procedures read values that others write: p_10C_HORAS_EXTRAS_FIJAS_ caps its exempt
' part against the exempt parts of concepts 10, 17 and 18, and p_13 and p_16 count days from the
' DVIG…DIASX concepts, so those must hold their current values first. The private helpers apply
' the same exempt/taxed split but return it in an array instead of writing to the collection.
Imports System.Windows.Forms

Partial Public Class CLS_VALRERO
    Implements I_FORMULARIO

#Region " ------------------------ PGR 1 ---------------------------------------------"

    ''' <summary>
    ''' Prices overtime hours at twice the hourly rate (daily wage / 8) and returns {total, exempt,
    ''' taxed, exempt used, unused}. A daily wage at or below UMA_Diario makes everything exempt;
    ''' otherwise half is exempt, capped at five times UMA_Diario. Example with UMA_Diario 100 and
    ''' daily wage 800: 3 hours give 800/8*2*3 = 600, and half of that (300) is within the cap of
    ''' 500, so the result is 300 exempt and 300 taxed. With 10 hours the total is 2000, half is
    ''' 1000 &gt; 500, so 500 is exempt and 1500 taxed.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal Horas As Double, _
                                                ByVal MontoAnterior As Double, _
                                                ByVal nExentos As Integer, _
                                                ByVal AcumEx As Double) As Double()
        ' Five slots, indexes 0 to 4. They stay 0 when Horas is not positive, so callers get an
        ' all-zero split for no hours.
        Dim Datos(4) As Double
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        'VARIABLES
        Dim UMA As Double
        Dim UMAS As Double
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO


            If Horas > 0 Then

                UMA = gPARAMS02.UMA_Diario
                ' The cap is one day's worth (factor 5 × UMA_Diario) and does not scale with
                ' nExentos here.
                UMAS = UMA * 5
                Datos(0) = ((TRABAJADOR.SueldoDiario / 8) * 2) * Horas

                ' In the low-wage branch Datos(2) is never written, so taxed stays 0.
                If TRABAJADOR.SueldoDiario <= UMA Then
                    Datos(1) = Datos(0)
                    Datos(3) = Datos(0)
                Else
                    If ((Datos(0) / 2) <= UMAS) Then
                        Datos(1) = Datos(0) / 2
                        Datos(2) = Datos(0) / 2
                        Datos(3) = Datos(0) / 2
                    Else
                        Datos(1) = UMAS
                        Datos(2) = Datos(0) - UMAS
                        Datos(3) = UMAS
                    End If
                End If
            End If
            Return Datos
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_P_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same split as SUB_HORAS_EXTRAS_DOBLES_P_, but the hourly rate is daily wage / 7, and the
    ''' exempt amount is also limited by AcumEx, the exempt amount already granted earlier. Slot 3
    ''' returns the new running exempt total, which the caller can pass back as AcumEx next time.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal Horas As Double, _
                                                ByVal MontoAnterior As Double, _
                                                ByVal nExentos As Integer, _
                                                ByVal AcumEx As Double) As Double()
        Dim Datos(4) As Double
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        'VARIABLES
        Dim UMA As Double
        Dim UMAS As Double
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO


            If Horas > 0 Then

                UMA = gPARAMS02.UMA_Diario
                UMAS = UMA * 5
                Datos(0) = ((TRABAJADOR.SueldoDiario / 7) * 2) * Horas

                If TRABAJADOR.SueldoDiario <= UMA Then
                    Datos(1) = Datos(0)
                    Datos(3) = Datos(0)
                Else
                    If ((Datos(0) / 2) <= UMAS) Then
                        Datos(1) = Datos(0) / 2
                        Datos(2) = Datos(0) / 2
                        Datos(3) = Datos(0) / 2
                    Else
                        Datos(1) = UMAS
                        Datos(2) = Datos(0) - UMAS
                        Datos(3) = UMAS
                    End If
                End If
                ' Example with cap 500: AcumEx 400 plus a new exempt 300 is 700 > 500, so only 100
                ' stays exempt, taxed becomes total − 100, and the running total is clamped to
                ' 500. If AcumEx alone is already over 500, exempt is clamped to 0 and the whole
                ' amount is taxed.
                If (AcumEx + Datos(3)) > UMAS Then
                    Datos(1) = UMAS - AcumEx
                    If Datos(1) < 0 Then Datos(1) = 0
                    Datos(2) = Datos(0) - Datos(1)
                    Datos(3) = UMAS
                Else
                    ' Under the cap the running total just grows by this amount's exempt part;
                    ' slots 1 and 2 keep the split computed above.
                    Datos(3) = AcumEx + Datos(3)
                End If
            End If
            Return Datos
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices rest days at double the daily wage (wage × 2 × Dias) with the same split as the
    ''' overtime helpers. Here the exempt cap scales with nExentos, which is five times UMA_Diario
    ''' per counted unit. With nExentos 0 and a wage above UMA_Diario, the cap is 0, so the exempt
    ''' part is 0 and the whole amount is taxed.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal Dias As Double, _
                                                ByVal MontoAnterior As Double, _
                                                ByVal nExentos As Double, _
                                                ByVal AcumEx As Double) As Double()
        Dim Datos(4) As Double
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        'VARIABLES
        Dim UMA As Double
        Dim UMAS As Double
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            If Dias > 0 Then

                UMA = gPARAMS02.UMA_Diario
                UMAS = UMA * 5 * nExentos
                Datos(0) = TRABAJADOR.SueldoDiario * 2 * Dias
                If TRABAJADOR.SueldoDiario <= UMA Then
                    Datos(1) = Datos(0)
                    Datos(3) = Datos(0)
                Else
                    If ((Datos(0) / 2) <= UMAS) Then
                        Datos(1) = Datos(0) / 2
                        Datos(2) = Datos(0) / 2
                        Datos(3) = Datos(0) / 2
                    Else
                        Datos(1) = UMAS
                        Datos(2) = Datos(0) - UMAS
                        Datos(3) = UMAS
                    End If
                End If
            End If
            Return Datos
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pricing and split as SUB_DESCANSO_, but the cap multiplier is derived from Dias itself,
    ''' so whatever nExentos the caller passes is replaced.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal Dias As Double, _
                                                 ByVal MontoAnterior As Double, _
                                                 ByVal nExentos As Double, _
                                                 ByVal AcumEx As Double) As Double()
        Dim Datos(4) As Double
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        'VARIABLES
        Dim UMA As Double
        Dim UMAS As Double
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            If Dias > 0 Then

                UMA = gPARAMS02.UMA_Diario
                ' Rounds Dias up to a whole number through Decimal truncation: 2.5 gives 2 with a
                ' remainder, so 3; 2.0 gives 2 with no remainder, so 2. That count times 5 ×
                ' UMA_Diario is the exempt cap, e.g. 3 days with UMA_Diario 100 give a cap of
                ' 1500.
                nExentos = CDbl(IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias))))
                UMAS = UMA * 5 * nExentos
                Datos(0) = TRABAJADOR.SueldoDiario * 2 * Dias
                If TRABAJADOR.SueldoDiario <= UMA Then
                    Datos(1) = Datos(0)
                    Datos(3) = Datos(0)
                Else
                    If ((Datos(0) / 2) <= UMAS) Then
                        Datos(1) = Datos(0) / 2
                        Datos(2) = Datos(0) / 2
                        Datos(3) = Datos(0) / 2
                    Else
                        Datos(1) = UMAS
                        Datos(2) = Datos(0) - UMAS
                        Datos(3) = UMAS
                    End If
                End If
            End If
            Return Datos
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function



    ''' <summary>
    ''' Splits concept 10A into exempt and taxed. It is fully exempt only when the daily wage is at
    ''' or below UMA_Diario; otherwise it is fully taxed, with no half-exempt share. The exempt part
    ''' is added to the EX10 running total.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TiempoExtra As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim PERIODO As CLS_PERIODO = mPERIODO

        'VARIABLES
        Dim UMA As Double

        Try

            UMA = gPARAMS02.UMA_Diario

            ' Both parts are reset first, so a zero or unchanged Total never keeps a split from an
            ' earlier run.
            TiempoExtra("10A").Exento = 0
            TiempoExtra("10A").Gravado = 0

            ' When the concept was not captured, Total keeps whatever value it already held, and
            ' that value is what gets split.
            If TiempoExtra("10A").Capturado Then
                TiempoExtra("10A").Total = TiempoExtra("10A").Cap1
            End If

            If TiempoExtra("10A").Total <> 0 Then

                If TRABAJADOR.SueldoDiario <= UMA Then
                    TiempoExtra("10A").Exento = TiempoExtra("10A").Total
                    TiempoExtra("10A").Gravado = 0
                Else
                    TiempoExtra("10A").Exento = 0
                    ' Exento was just set to 0, so Gravado equals the full Total.
                    TiempoExtra("10A").Gravado = TiempoExtra("10A").Total - TiempoExtra("10A").Exento
                End If

                TiempoExtra("EX10").Total += TiempoExtra("10A").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Splits captured concept 10B with the half-exempt rule under a one-day cap of 5 × UMA_Diario,
    ''' then adds the exempt part to EX10. If 10B is not captured, only Exento and Gravado are
    ''' zeroed and Total is left untouched.
    ''' </summary>
    Public Function p_10B_HorasDoblesCapturadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TiempoExtra As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim PERIODO As CLS_PERIODO = mPERIODO

        'VARIABLES
        Dim UMA As Double
        Dim UMAS As Double

        Try


            UMA = gPARAMS02.UMA_Diario
            UMAS = UMA * 5 * 1 '( Factor para las limitantes nExentos )

            TiempoExtra("10B").Exento = 0
            TiempoExtra("10B").Gravado = 0

            If TiempoExtra("10B").Capturado Then
                TiempoExtra("10B").Total = TiempoExtra("10B").Cap1

                If TRABAJADOR.SueldoDiario <= UMA Then
                    TiempoExtra("10B").Exento = TiempoExtra("10B").Total
                    TiempoExtra("10B").Gravado = 0
                Else
                    ' Example with UMA_Diario 100, so the cap is 500, and a captured 1400: half is
                    ' 700 > 500, so exempt is 500 and taxed is 900. A captured 800 gives a half of
                    ' 400 ≤ 500, so 400 and 400.
                    If ((TiempoExtra("10B").Total / 2) <= UMAS) Then
                        TiempoExtra("10B").Exento = TiempoExtra("10B").Total / 2
                        TiempoExtra("10B").Gravado = TiempoExtra("10B").Total / 2
                    Else
                        TiempoExtra("10B").Exento = UMAS
                        TiempoExtra("10B").Gravado = TiempoExtra("10B").Total - UMAS
                    End If
                End If

                TiempoExtra("EX10").Total += TiempoExtra("10B").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_10B_HorasDoblesCapturadas : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices captured fixed overtime hours (Cap1) at twice the hourly rate of daily wage / 7 and
    ''' splits the result. Above UMA_Diario, the exempt part is also held under a shared cap
    ''' together with the exempt parts already recorded for concepts 10, 17 and 18. Those concepts
    ''' therefore need their Exento set before this runs. The exempt part is added to both EX10 and
    ''' EXEN. Nothing is written when 10C is not captured.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        'VARIABLES
        Dim UMA As Double
        Dim UMAS As Double
        Dim Exentos As Double
        'COLECCION DE CONCEPTOS
        Dim CL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO = mPERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc

        'INICIALIZAR CONCEPTOS
        Try

            CL_CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR


            If CL_CONCEPTOS("10C").Capturado Then
                ' Example: Cap1 7 hours and a daily wage 700 give 7 × 100 × 2 = 1400.
                CL_CONCEPTOS("10C").Total = CL_CONCEPTOS("10C").Cap1 * (TRABAJADOR.SueldoDiario / 7) * 2
                CL_CONCEPTOS("10C").Exento = 0
                CL_CONCEPTOS("10C").Gravado = 0

                'LIMITE EXENTO 
                UMA = gPARAMS02.UMA_Diario
                UMAS = UMA * 5
                ' A captured zero leaves Exento and Gravado at the zeros written above and adds
                ' nothing to the running totals.
                If CL_CONCEPTOS("10C").Total <> 0 Then

                    If TRABAJADOR.SueldoDiario <= UMA Then
                        CL_CONCEPTOS("10C").Exento = CL_CONCEPTOS("10C").Total
                        CL_CONCEPTOS("10C").Gravado = 0
                    Else
                        If ((CL_CONCEPTOS("10C").Total / 2) <= UMAS) Then
                            CL_CONCEPTOS("10C").Exento = CL_CONCEPTOS("10C").Total / 2
                            CL_CONCEPTOS("10C").Gravado = CL_CONCEPTOS("10C").Total / 2
                        Else
                            CL_CONCEPTOS("10C").Exento = UMAS
                            CL_CONCEPTOS("10C").Gravado = CL_CONCEPTOS("10C").Total - UMAS
                        End If

                        ' This sum includes 10C's own exempt part from just above, which is
                        ' subtracted back out on the next line when computing what room is left.
                        Exentos = CL_CONCEPTOS("10").Exento + CL_CONCEPTOS("17").Exento + CL_CONCEPTOS("18").Exento + CL_CONCEPTOS("10C").Exento

                        ' Example with cap 500: if 10, 17 and 18 already hold 350 exempt and 10C
                        ' was given 300, the sum is 650 > 500, so 10C keeps max(500 − 350, 0) =
                        ' 150. If the others already exceed 500, 10C gets 0.
                        If Exentos > UMAS Then CL_CONCEPTOS("10C").Exento = Math.Max(UMAS - (Exentos - CL_CONCEPTOS("10C").Exento), 0)
                        ' Recomputed after the shared cap so exempt plus taxed always equals Total
                        ' in this branch.
                        CL_CONCEPTOS("10C").Gravado = CL_CONCEPTOS("10C").Total - CL_CONCEPTOS("10C").Exento
                    End If

                    CL_CONCEPTOS("EX10").Total += CL_CONCEPTOS("10C").Exento
                    CL_CONCEPTOS("EXEN").Total += CL_CONCEPTOS("10C").Exento

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies captured triple hours straight into Total and Gravado, so the whole amount is taxed.
    ''' Exento is not written and keeps its prior value, and no running total is updated. UMA_Diario
    ''' and the cap are computed but do not affect the result.
    ''' </summary>
    Public Function p_11A_HorasTriplesCapturadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim TiempoExtra As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim PERIODO As CLS_PERIODO = mPERIODO

        'VARIABLES
        Dim UMA As Double
        Dim UMAS As Double

        Try


            UMA = gPARAMS02.UMA_Diario
            UMAS = UMA * 5 * 1 '( Factor para las limitantes nExentos )

            If TiempoExtra("11A").Capturado Then
                TiempoExtra("11A").Total = TiempoExtra("11A").Cap1
                TiempoExtra("11A").Gravado = TiempoExtra("11A").Cap1

            End If

        Catch ex As Exception
            MessageBox.Show("p_11A_HorasTriplesCapturadas : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Total is Cap1 days times the daily wage, plus a fixed amount in Cap2, all taxed and added to
    ''' PGR1. Example: Cap1 2, wage 300 and Cap2 50 give 650.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try

            TRABAJADOR = mTRABAJADOR
            CL_CONCEPTOS = mCONCEPTOS


            ' With Cap1 at 0, Total is not reset, so Cap2 is added on top of whatever Total
            ' already held.
            If CL_CONCEPTOS("12").Cap1 <> 0 Then
                CL_CONCEPTOS("12").Total = CL_CONCEPTOS("12").Cap1 * TRABAJADOR.SueldoDiario
            End If


            CL_CONCEPTOS("12").Total += CL_CONCEPTOS("12").Cap2
            CL_CONCEPTOS("PGR1").Total += CL_CONCEPTOS("12").Total
            CL_CONCEPTOS("12").Exento = 0
            CL_CONCEPTOS("12").Gravado = CL_CONCEPTOS("12").Total - CL_CONCEPTOS("12").Exento

        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Takes the captured amount as Total, treats all of it as taxed, and adds it to PGR1. When the
    ''' concept is not captured, the existing Total is still added to PGR1.
    ''' </summary>
    Public Function P_12A_BONOS_EJECT_2006(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS


        Try

            CL_CONCEPTOS = mCONCEPTOS

            If CL_CONCEPTOS("12A").Capturado Then
                CL_CONCEPTOS("12A").Total = CL_CONCEPTOS("12A").Cap1
            End If

            CL_CONCEPTOS("PGR1").Total += CL_CONCEPTOS("12A").Total
            CL_CONCEPTOS("12A").Exento = 0
            CL_CONCEPTOS("12A").Gravado = CL_CONCEPTOS("12A").Total - CL_CONCEPTOS("12A").Exento

        Catch ex As Exception
            MessageBox.Show("P_12A_BONOS_EJECT_2006 : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes concept 13 from working days unless an amount was captured. Working days are the
    ''' days counted in DVIG, DVAC, DPEND and DIASC minus every absence counter. The daily rate is a
    ''' fixed amount per period spread over PERIODO.Dias, chosen by job code. The whole result is
    ''' taxed and added to PGR1.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim FACTOR As Double
        Dim DIAS As Double
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        Try

            TRABAJADOR = mTRABAJADOR
            CL_CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO


            'DIAS TRABAJADOS
            DIAS = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASC").Total
            ' Example: DVIG 15 with DINCAP 2 and DIASF 1, and all other counters 0, gives 15 − 2 −
            ' 1 = 12 working days.
            DIAS -= mCONCEPTOS("DINCAP").Total
            DIAS -= mCONCEPTOS("DIASF").Total
            DIAS -= mCONCEPTOS("DIASJ").Total
            DIAS -= mCONCEPTOS("DIASM").Total
            DIAS -= mCONCEPTOS("DIAST").Total
            DIAS -= mCONCEPTOS("DIASP").Total
            DIAS -= mCONCEPTOS("DIASR").Total
            DIAS -= mCONCEPTOS("DIASS").Total
            DIAS -= mCONCEPTOS("DIASX").Total

            If CL_CONCEPTOS("13").Capturado Then
                CL_CONCEPTOS("13").Total = CL_CONCEPTOS("13").Cap1
            Else
                ' Job 00207 is checked first, so it gets this rate even when its TipoFactor is SA.
                ' Example: a 15-day period and 12 working days give 16 / 15 × 12 = 12.8.
                If TRABAJADOR.ClavePuesto.Trim = "00207" Then
                    FACTOR = 16 / PERIODO.Dias
                    FACTOR = FACTOR * DIAS
                Else
                    If TRABAJADOR.TipoFactor.Trim = "SA" Then
                        ' The job code must equal one of the listed codes exactly. Only workers
                        ' with TipoFactor SA are checked; any other job leaves FACTOR at 0, so the
                        ' total is 0.
                        If InStr(",00203,00204,00205,00402,00403,00404,00405,00406,00410,01306,01307,01308,03101,03102,03103,04510,04511,04512,06002,06003,06004,06301,06302,06303,06614,06905,06906,06907,07607,07608,07609,07706,07707,07708,14201,14202,14203,14204,14801,14802,14803,01865,01864,01863,01866,01867,01868,01869,018610,018611,06641,", "," & TRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                            ' Example: a 15-day period and 12 working days give 148.5 / 15 × 12 =
                            ' 118.8.
                            FACTOR = 148.5 / PERIODO.Dias
                            FACTOR = FACTOR * DIAS
                        End If
                    End If
                End If
                ' FACTOR stays 0 for any job that matches neither branch, so the concept total
                ' becomes 0.
                CL_CONCEPTOS("13").Total = FACTOR
            End If

            CL_CONCEPTOS("PGR1").Total += CL_CONCEPTOS("13").Total
            CL_CONCEPTOS("13").Exento = 0
            CL_CONCEPTOS("13").Gravado = CL_CONCEPTOS("13").Total - CL_CONCEPTOS("13").Exento

        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Cap1 is the taxed amount and Cap2 the exempt amount. Total is their sum, but PGR1 receives
    ''' only the taxed part and EXEN only the exempt part. Example: Cap1 1000 and Cap2 200 give
    ''' Total 1200, with 1000 taxed and 200 exempt.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Neto As Double
        Dim Exento As Double
        Try

            CL_CONCEPTOS = mCONCEPTOS

            ' Zero inputs leave the locals at their default 0, so a concept with nothing captured
            ' gets Total 0.
            If CL_CONCEPTOS("14").Cap1 <> 0 Then Neto = CL_CONCEPTOS("14").Cap1
            If CL_CONCEPTOS("14").Cap2 <> 0 Then Exento = CL_CONCEPTOS("14").Cap2

            CL_CONCEPTOS("14").Total = Neto + Exento
            CL_CONCEPTOS("PGR1").Total += Neto
            CL_CONCEPTOS("EXEN").Total += Exento
            CL_CONCEPTOS("14").Exento = Exento
            CL_CONCEPTOS("14").Gravado = Neto

        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Pays Cap1 shifts at twice the daily wage plus any fixed amount in Cap2, all taxed and added
    ''' to PGR1. Both branches give the same result: with Cap1 0 the product is already 0. Example:
    ''' Cap1 1 and wage 300 give 600, plus Cap2.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            CL_CONCEPTOS = mCONCEPTOS

            If CL_CONCEPTOS("15").Capturado Then
                If CL_CONCEPTOS("15").Cap1 <> 0 Then
                    CL_CONCEPTOS("15").Total = CL_CONCEPTOS("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    CL_CONCEPTOS("15").Total = 0
                End If
            Else
                CL_CONCEPTOS("15").Total = CL_CONCEPTOS("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If

            CL_CONCEPTOS("15").Total += CL_CONCEPTOS("15").Cap2
            CL_CONCEPTOS("PGR1").Total += CL_CONCEPTOS("15").Total
            CL_CONCEPTOS("15").Exento = 0
            CL_CONCEPTOS("15").Gravado = CL_CONCEPTOS("15").Total - CL_CONCEPTOS("15").Exento

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same pattern as the other captured bonuses: the captured amount becomes Total, all of it
    ''' taxed, added to PGR1. A Total that was not captured is still added.
    ''' </summary>
    Public Function P_15A_TRANSPORTE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim CL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            CL_CONCEPTOS = mCONCEPTOS
            If CL_CONCEPTOS("15A").Capturado Then
                CL_CONCEPTOS("15A").Total = CL_CONCEPTOS("15A").Cap1
            End If

            CL_CONCEPTOS("PGR1").Total += CL_CONCEPTOS("15A").Total
            CL_CONCEPTOS("15A").Exento = 0
            CL_CONCEPTOS("15A").Gravado = CL_CONCEPTOS("15A").Total - CL_CONCEPTOS("15A").Exento

        Catch ex As Exception
            MessageBox.Show("P_15A_TRANSPORTE : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Uses the captured amount when 16 is captured; otherwise derives it from working days and a
    ''' per-period amount chosen by job code. The result is taxed and added to PGR1.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim FACTOR As Double
        Dim DIAS As Double
        Dim PUESTO As String

        Try

            TRABAJADOR = mTRABAJADOR
            CL_CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO


            If CL_CONCEPTOS("16").Capturado Then
                ' When both are nonzero, Cap2 wins because it is assigned last. With both zero,
                ' FACTOR stays 0.
                If CL_CONCEPTOS("16").Cap1 <> 0 Then FACTOR = CL_CONCEPTOS("16").Cap1 * TRABAJADOR.SueldoDiario
                If CL_CONCEPTOS("16").Cap2 <> 0 Then FACTOR = CL_CONCEPTOS("16").Cap2
            Else

                ' Same working-day count as p_13_GRATIFICACIONES_: the days in the four counted
                ' concepts minus each absence counter.
                DIAS = CL_CONCEPTOS("DVIG").Total + CL_CONCEPTOS("DVAC").Total + CL_CONCEPTOS("DPEND").Total + CL_CONCEPTOS("DIASC").Total
                DIAS -= CL_CONCEPTOS("DINCAP").Total
                DIAS -= CL_CONCEPTOS("DIASF").Total
                DIAS -= CL_CONCEPTOS("DIASJ").Total
                DIAS -= CL_CONCEPTOS("DIASM").Total
                DIAS -= CL_CONCEPTOS("DIAST").Total
                DIAS -= CL_CONCEPTOS("DIASP").Total
                DIAS -= CL_CONCEPTOS("DIASR").Total
                DIAS -= CL_CONCEPTOS("DIASS").Total
                DIAS -= CL_CONCEPTOS("DIASX").Total

                ' The commas on both sides make a code match only a whole list entry, so each
                ' list starts and ends with a comma. InStr returns a position, and any nonzero
                ' position converts to True.
                PUESTO = "," & TRABAJADOR.ClavePuesto.Trim & ","
                ' The lists are tested one after another without Else, so a code that matched an
                ' earlier list would be overwritten by the rate of a later list that also matches.
                ' A code in no list leaves FACTOR at 0.
                If (InStr(",00602,04509,", PUESTO.Trim)) Then
                    ' Example: a 15-day period and 12 working days give 250 / 15 × 12 = 200.
                    FACTOR = 250 / PERIODO.Dias ' ( DIAS DEL PERIODO )
                    FACTOR = FACTOR * DIAS
                End If
                If (InStr(",01308,06907,07609,07708,00205,00404,03103,04512,06004,06303,14203,14208,14803,01866,018611,", PUESTO.Trim)) Then
                    FACTOR = 250 / PERIODO.Dias ' ( DIAS DEL PERIODO )
                    FACTOR = FACTOR * DIAS
                End If

                If (InStr(",00604,02211,10101,", PUESTO.Trim)) Then
                    FACTOR = 350 / PERIODO.Dias ' ( DIAS DEL PERIODO )
                    FACTOR = FACTOR * DIAS
                End If


                If (InStr(",01307,02212,06906,07608,07707,00204,00403,03102,04511,06003,06302,14202,14207,14802,01867,018610,10105,", PUESTO.Trim)) Then
                    FACTOR = 500 / PERIODO.Dias ' ( DIAS DEL PERIODO )
                    FACTOR = FACTOR * DIAS
                End If

                If (InStr(",01306,06905,07607,07706,00203,00402,00406,00411,03101,04510,06002,06301,14201,14801,14204,01868,01869,06641,", PUESTO.Trim)) Then
                    FACTOR = 750 / PERIODO.Dias ' ( DIAS DEL PERIODO )
                    FACTOR = FACTOR * DIAS
                End If

                ' Any day recorded in DIASF or DIASS cancels the computed amount entirely, rather
                ' than only reducing the day count, which already subtracted those days.
                If CL_CONCEPTOS("DIASF").Total + CL_CONCEPTOS("DIASS").Total <> 0 Then FACTOR = 0


            End If

            ' Total is overwritten here in both branches, so a previous value never carries over.
            CL_CONCEPTOS("16").Total = FACTOR
            CL_CONCEPTOS("PGR1").Total += CL_CONCEPTOS("16").Total

            CL_CONCEPTOS("16").Exento = 0
            CL_CONCEPTOS("16").Gravado = CL_CONCEPTOS("16").Total - CL_CONCEPTOS("16").Exento
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Copies Cap1 into Total whether or not the concept is marked captured, then treats all of it
    ''' as taxed and adds it to PGR1.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc

        Try

            TRABAJADOR = mTRABAJADOR
            CL_CONCEPTOS = mCONCEPTOS

            CL_CONCEPTOS("16A").Total = CL_CONCEPTOS("16A").Cap1
            CL_CONCEPTOS("PGR1").Total += CL_CONCEPTOS("16A").Total
            CL_CONCEPTOS("16A").Exento = 0
            CL_CONCEPTOS("16A").Gravado = CL_CONCEPTOS("16A").Total - CL_CONCEPTOS("16A").Exento

        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same as p_16A_EVENTOS_ for concept 16B: Total is Cap1 regardless of Capturado, all taxed,
    ''' and added to PGR1.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc

        Try

            TRABAJADOR = mTRABAJADOR
            CL_CONCEPTOS = mCONCEPTOS

            CL_CONCEPTOS("16B").Total = CL_CONCEPTOS("16B").Cap1
            CL_CONCEPTOS("PGR1").Total += CL_CONCEPTOS("16B").Total
            CL_CONCEPTOS("16B").Exento = 0
            CL_CONCEPTOS("16B").Gravado = CL_CONCEPTOS("16B").Total - CL_CONCEPTOS("16B").Exento

        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Captured amount becomes Total, all taxed, and added to PGR1. When the concept is not
    ''' captured, the existing Total is still added.
    ''' </summary>
    Public Function P_16C_CAMAS_EXTRAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim CL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            CL_CONCEPTOS = mCONCEPTOS

            If CL_CONCEPTOS("16C").Capturado Then
                CL_CONCEPTOS("16C").Total = CL_CONCEPTOS("16C").Cap1
            End If

            CL_CONCEPTOS("PGR1").Total += CL_CONCEPTOS("16C").Total
            CL_CONCEPTOS("16C").Exento = 0
            CL_CONCEPTOS("16C").Gravado = CL_CONCEPTOS("16C").Total - CL_CONCEPTOS("16C").Exento

        Catch ex As Exception
            MessageBox.Show("P_16C_CAMAS_EXTRAS : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same captured-bonus pattern for concept 16D: Total from Cap1 when captured, fully taxed, and
    ''' added to PGR1.
    ''' </summary>
    Public Function P_16D_TURNO_SENCILLO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim CL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            CL_CONCEPTOS = mCONCEPTOS

            If CL_CONCEPTOS("16D").Capturado Then
                CL_CONCEPTOS("16D").Total = CL_CONCEPTOS("16D").Cap1
            End If

            CL_CONCEPTOS("PGR1").Total += CL_CONCEPTOS("16D").Total
            CL_CONCEPTOS("16D").Exento = 0
            CL_CONCEPTOS("16D").Gravado = CL_CONCEPTOS("16D").Total - CL_CONCEPTOS("16D").Exento

        Catch ex As Exception
            ' As in every procedure here, any exception only shows a message box naming the
            ' procedure, and values written before the failure remain in the collection.
            MessageBox.Show("P_16D_TURNO_SENCILLO : " & ex.Message)
        End Try


    End Function


#End Region

End Class
