Imports Microsoft.VisualBasic
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MinetraMath.BasicMath



Partial Public Class CLS_CRYSTAL_VTA
    Implements I_FORMULARIO

#Region "PRESTACIONES"


    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            CONCEPTOS = mCONCEPTOS

            CONCEPTOS.Item("DPEND").Total = 0
            If CONCEPTOS.Item("DPEND").Capturado = True Then
                If CONCEPTOS.Item("DPEND").Cap1 <> 0 Then
                    CONCEPTOS.Item("DPEND").Total = CONCEPTOS.Item("DPEND").Cap1
                    CONCEPTOS.Item("05").Cap1 = CONCEPTOS.Item("DPEND").Total
                    CONCEPTOS.Item("05").Total = CONCEPTOS.Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                End If

            Else

                If mTRABAJADOR.PercPeriodoAnt = 0 And _
                (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                    If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And _
                        mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                        CONCEPTOS.Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        If CONCEPTOS.Item("DPEND").Total < 0 Then CONCEPTOS.Item("DPEND").Total = 0
                        CONCEPTOS.Item("05").Cap1 = CONCEPTOS.Item("DPEND").Total
                        CONCEPTOS.Item("05").Total = CONCEPTOS.Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If

            End If
            With CONCEPTOS.Item("PGR1")
                .Total += CONCEPTOS.Item("05").Total
            End With
            CONCEPTOS.Item("05").Exento = 0
            CONCEPTOS.Item("05").Gravado = CONCEPTOS.Item("05").Total - CONCEPTOS.Item("05").Exento
        Catch ex As Exception
            Call MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.Item("06").Capturado = True Then
                CONCEPTOS.Item("06").Total = CONCEPTOS.Item("06").Cap1
            End If
            CONCEPTOS.Item("06").Exento = CONCEPTOS.Item("06").Total
            CONCEPTOS.Item("06").Gravado = 0

        Catch ex As Exception
            Call MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function
    
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.Item("07").Capturado = True Then
                CONCEPTOS.Item("07").Total = CONCEPTOS.Item("07").Cap1
            End If
            With CONCEPTOS.Item("PGR1")
                .Total += CONCEPTOS.Item("07").Total
            End With
            CONCEPTOS.Item("07").Exento = 0
            CONCEPTOS.Item("07").Gravado = CONCEPTOS.Item("07").Total - CONCEPTOS.Item("07").Exento
        Catch ex As Exception
            Call MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try


    End Function

    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.Item("08").Capturado = True Then
                CONCEPTOS.Item("08").Total = CONCEPTOS.Item("08").Cap1
            End If

            With CONCEPTOS.Item("PGR1")
                .Total += CONCEPTOS.Item("08").Total
            End With
            CONCEPTOS.Item("08").Exento = 0
            CONCEPTOS.Item("08").Gravado = CONCEPTOS.Item("08").Total - CONCEPTOS.Item("08").Exento
        Catch ex As Exception
            Call MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try


    End Function
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc

        Dim SMNZ As Double, SUEXT As Double
        Dim FACTOR As Double

        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR

            CONCEPTOS.Item("08A").Total = 0
            TRABAJADOR.LoadKardexBasico()

            If CONCEPTOS.Item("08A").Capturado = True Then
                CONCEPTOS.Item("08A").Total = CONCEPTOS.Item("08A").Cap1
            Else
                If TRABAJADOR.Activo Then
                    SMNZ = gPARAMS02.SalarioMinimoZona
                    SUEXT = SMNZ * 16
                    If CONCEPTOS.Item("31").Total <> 0 Then
                        CONCEPTOS.Item("08A").Total = SUEXT - CONCEPTOS.Item("31").Total
                    End If
                End If
            End If
            With CONCEPTOS.Item("PGR2")
                .Total += CONCEPTOS.Item("08A").Total
            End With
            CONCEPTOS.Item("08A").Exento = 0
            CONCEPTOS.Item("08A").Gravado = CONCEPTOS.Item("08A").Total - CONCEPTOS.Item("08A").Exento
        Catch ex As Exception
            Call MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try


    End Function
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Dim ANTER As Double, ACTUALES As Double
        Dim EIf As Integer, nSem As Integer, nS08 As Integer, TOTEX As Double
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim AcumHoras As Double
        Dim SubHorasES As Double()
        Dim SubDescanso As Double()
        Dim SubHorasFs As Double()
        Dim SubHorasTs As Double()
        Dim HORASG20 As Int32

        Dim COL As CLS_TIEMPoEXTRA_COLLECTION
        Dim HRS As CLS_TIEMPoEXTRA

        Dim CON As CLS_TIEMPoEXTRA

        Dim mSUELDOMINIMO As Double
        Dim mHorasMes As Integer

        Dim mNoExentos As Double, nExentos As Integer, XPlus As Double
        Dim semana As Integer


        Dim ih As Double
        Dim jh As Integer
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        Try

            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS.Item("10").Total = 0
            CONCEPTOS.Item("EX10").Total = 0
            CONCEPTOS.Item("11").Total = 0


            AcumHoras = 0

            COL = New CLS_TIEMPoEXTRA_COLLECTION
            semana = 0
            Dim s As CLS_TIEMPoEXTRA
            For Each s In mCONCEPTOSHrs
                semana += 1
                If s.Semana <> nSem Then
                    HRS = New CLS_TIEMPoEXTRA
                    HRS.ClaveConcepto = s.Semana.ToString
                Else
                    HRS = COL.Item(s.Semana.ToString)
                End If

                With HRS
                    .DescansoActuales += s.DescansoActuales
                    .DescansoAnteriores += s.DescansoAnteriores
                    .DescansoTotal += s.DescansoTotal
                    .FestivoActual += s.FestivoActual
                    .FestivoAnteriores += s.FestivoAnteriores
                    .FestivoTotal += s.FestivoTotal
                    .HorasExtraActuales += s.HorasExtraActuales
                    .HorasExtraAnteriores += s.HorasExtraAnteriores
                    .HorasExtraTotales += s.HorasExtraTotales
                    .HorasExtra_fijas += s.HorasExtra_fijas
                    HRS.ClavePeriodo = s.ClavePeriodo
                    HRS.Semana = s.Semana
                    COL.Add(HRS)
                    nSem = s.Semana
                End With
            Next
            nSem = 0
            mNoExentos = GetSalarioMinimo_(TRABAJADOR, PERIODO)


            Dim mEx8HorasDias As Double

            For Each s In COL


                nExentos = IIf(Mid(PERIODO.Categoria, 1, 1) = "Q", 10, 5)
                mEx8HorasDias = mNoExentos * nExentos

                If s.Semana <> nSem Then
                    AcumHoras = 0
                End If
                ACTUALES = semana
                nS08 = IIf(Mid(PERIODO.Categoria, 1, 1) = "Q", 18, 9)
                With s
                    .HorasExtraDobles += IIf(s.HorasExtraActuales >= nS08, nS08, s.HorasExtraActuales)
                    .HorasExtraTriples += IIf(s.HorasExtraActuales >= nS08, s.HorasExtraActuales - nS08, 0)
                End With

                If Not HRS.IsSemanaTrunca Then

                    SubHorasES = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, s.HorasExtraDobles, 0, ACTUALES, AcumHoras)
                    CONCEPTOS.Item("10").Cap1 += s.HorasExtraDobles
                    CONCEPTOS.Item("10").Total += SubHorasES(0)
                    AcumHoras += SubHorasES(3)
                    ih = SubHorasES(1)
                    If ih >= mEx8HorasDias Then
                        CONCEPTOS.Item("EX10").Total += mEx8HorasDias
                        CONCEPTOS.Item("10").Exento += mEx8HorasDias
                        CONCEPTOS.Item("10").Gravado = CONCEPTOS.Item("10").Total - CONCEPTOS.Item("10").Exento
                        mEx8HorasDias = 0
                    Else
                        CONCEPTOS.Item("EX10").Total += SubHorasES(1)
                        CONCEPTOS.Item("PGR1").Total += SubHorasES(2)
                        CONCEPTOS.Item("10").Exento += SubHorasES(1)
                        CONCEPTOS.Item("10").Gravado = CONCEPTOS.Item("10").Total - CONCEPTOS.Item("10").Exento
                        mEx8HorasDias -= SubHorasES(1) : mEx8HorasDias = IIf(mEx8HorasDias <= 0, 0, mEx8HorasDias)
                    End If


                    SubHorasTs = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, s.HorasExtraTriples)


                    CONCEPTOS.Item("11").Cap1 += s.HorasExtraTriples
                    CONCEPTOS.Item("11").Total += SubHorasTs(0)
                    CONCEPTOS.Item("PGR1").Total += SubHorasTs(2)
                    CONCEPTOS.Item("11").Exento = 0
                    CONCEPTOS.Item("11").Gravado = CONCEPTOS.Item("11").Total - CONCEPTOS.Item("11").Exento

                    SubDescanso = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, s.FestivoActual, 0, ACTUALES, AcumHoras)
                    CONCEPTOS.Item("17").Cap1 += s.FestivoActual
                    CONCEPTOS.Item("17").Total += SubDescanso(0)
                    AcumHoras += SubDescanso(3)
                    ih = SubDescanso(1)
                    If ih >= mEx8HorasDias Then
                        If mEx8HorasDias > 0 Then
                            CONCEPTOS.Item("EX17").Total += mEx8HorasDias
                            CONCEPTOS.Item("17").Exento += mEx8HorasDias
                            CONCEPTOS.Item("17").Gravado = CONCEPTOS.Item("17").Total - CONCEPTOS.Item("17").Exento
                            mEx8HorasDias = 0
                        Else
                            If CONCEPTOS.Item("17").Total <> 0 Then
                                CONCEPTOS.Item("EX17").Total += 0.01
                                CONCEPTOS.Item("17").Exento += 0.01
                                CONCEPTOS.Item("17").Gravado = CONCEPTOS.Item("17").Total - CONCEPTOS.Item("17").Exento
                                mEx8HorasDias = 0
                            End If
                        End If
                    Else
                        If ih <> 0 Then
                            CONCEPTOS.Item("EX17").Total += ih
                            CONCEPTOS.Item("17").Exento += ih
                            CONCEPTOS.Item("17").Gravado = CONCEPTOS.Item("17").Total - CONCEPTOS.Item("17").Exento
                            mEx8HorasDias -= ih : mEx8HorasDias = IIf(mEx8HorasDias <= 0, 0, mEx8HorasDias)
                        Else
                            If CONCEPTOS.Item("17").Total <> 0 And ih > 0 Then
                                CONCEPTOS.Item("EX17").Total += 0.01
                                CONCEPTOS.Item("17").Exento += 0.01
                                CONCEPTOS.Item("17").Gravado = CONCEPTOS.Item("17").Total - CONCEPTOS.Item("17").Exento
                                mEx8HorasDias = 0
                            End If
                        End If

                    End If


                    SubDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, s.DescansoActuales, 0, ACTUALES, AcumHoras)
                    CONCEPTOS.Item("18").Cap1 += s.DescansoActuales
                    CONCEPTOS.Item("18").Total += SubDescanso(0)
                    AcumHoras += SubDescanso(3)
                    ih = SubDescanso(1)
                    If ih >= mEx8HorasDias Then
                        CONCEPTOS.Item("EX18").Total += mEx8HorasDias
                        CONCEPTOS.Item("18").Exento += mEx8HorasDias
                        CONCEPTOS.Item("18").Gravado = CONCEPTOS.Item("18").Total - CONCEPTOS.Item("18").Exento
                        mEx8HorasDias = 0
                    Else
                        CONCEPTOS.Item("EX18").Total += SubDescanso(1)
                        CONCEPTOS.Item("PGR1").Total += SubDescanso(2)
                        CONCEPTOS.Item("18").Exento += SubDescanso(1)
                        CONCEPTOS.Item("18").Gravado = CONCEPTOS.Item("18").Total - CONCEPTOS.Item("18").Exento
                        mEx8HorasDias -= SubDescanso(1) : mEx8HorasDias = IIf(mEx8HorasDias <= 0, 0, mEx8HorasDias)
                    End If


                    SubHorasFs = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, s.HorasExtra_fijas, 0, ACTUALES, AcumHoras)
                    CONCEPTOS.Item("10C").Cap1 += s.HorasExtra_fijas
                    CONCEPTOS.Item("10C").Total += SubHorasFs(0)
                    CONCEPTOS.Item("EX10").Total += SubHorasFs(1)
                    CONCEPTOS.Item("PGR1").Total += SubHorasFs(2)
                    CONCEPTOS.Item("10C").Exento += SubHorasFs(1)
                    CONCEPTOS.Item("10C").Gravado = CONCEPTOS.Item("10C").Total - CONCEPTOS.Item("10C").Exento
                    AcumHoras += SubHorasFs(3)


                    nSem = s.Semana

                End If


            Next

            CONCEPTOS.Item("EXEN").Total += CONCEPTOS.Item("EX10").Total
            CONCEPTOS.Item("EXEN").Total += CONCEPTOS.Item("EX17").Total
            CONCEPTOS.Item("EXEN").Total += CONCEPTOS.Item("EX18").Total


        Catch ex As Exception
            Call MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim Sub_TRIPLES(3) As Double
        Try

            TRABAJADOR = mTRABAJADOR

            If Horas > 0 Then

                Sub_TRIPLES(0) = TRABAJADOR.SueldoDiario / 8 * 3 * Horas 'HORAS_TEXTO III

                Sub_TRIPLES(2) = Sub_TRIPLES(0)

                Sub_TRIPLES(2) = Sub_TRIPLES(0) 'HORAS_TEXTO III

            End If


            Return Sub_TRIPLES

        Catch ex As Exception
            Call MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                ByVal Horas As Double, ByVal MontoAnterior As Double,
                                                ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim Sub_Dobles(4) As Double
        Dim PERIODO As CLS_PERIODO
        Dim SUELDOMINIMO As Double, mDIAS As Double, mnExentos As Double
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            If Horas > 0 Then


                SUELDOMINIMO = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                mDIAS = IIf(Mid(PERIODO.Categoria, 1, 1) = "Q", 10, 5)
                mnExentos = SUELDOMINIMO * mDIAS

                Sub_Dobles(0) = TRABAJADOR.SueldoDiario / 8 * 2 * Horas 'HORAS_TEXTO II

                If TRABAJADOR.SueldoDiario <= SUELDOMINIMO Then
                    Sub_Dobles(1) = Sub_Dobles(0)
                    Sub_Dobles(3) = Sub_Dobles(0)
                Else
                    If Sub_Dobles(0) / 2 <= mnExentos Then

                        Sub_Dobles(1) = Sub_Dobles(0) / 2 ' NEXENTO_TEXTO III
                        Sub_Dobles(2) = Sub_Dobles(0) / 2 ' HORAS_TEXTO III
                        Sub_Dobles(3) = Sub_Dobles(0) / 2 ' ACUMULADOR
                    Else

                        Sub_Dobles(1) = mnExentos ' NEXENTO_TEXTO III
                        Sub_Dobles(2) = Sub_Dobles(0) - mnExentos ' HORAS_TEXTO III
                        Sub_Dobles(3) = mnExentos
                    End If

                End If

                If AcumEx + Sub_Dobles(3) > mnExentos Then
                    Sub_Dobles(1) = mnExentos - AcumEx
                    If Sub_Dobles(1) < 0 Then Sub_Dobles(1) = 0
                    Sub_Dobles(3) = mnExentos
                Else
                    Sub_Dobles(3) = AcumEx + Sub_Dobles(3)
                End If

            End If

            Return Sub_Dobles
        Catch ex As Exception
            Call MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                               ByVal Horas As Double, ByVal MontoAnterior As Double,
                                               ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim Sub_FIJAS(4) As Double
        Dim PERIODO As CLS_PERIODO
        Dim SUELDOMINIMO As Double, mnExentos As Double
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            If Horas > 0 Then

                SUELDOMINIMO = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                mnExentos = SUELDOMINIMO * 5

                Sub_FIJAS(0) = TRABAJADOR.SueldoDiario / 7 * 2 * Horas 'HORAS_TEXTO II

                If TRABAJADOR.SueldoDiario <= SUELDOMINIMO Then
                    Sub_FIJAS(1) = Sub_FIJAS(0)
                    Sub_FIJAS(3) = Sub_FIJAS(0)
                Else
                    If Sub_FIJAS(0) / 2 <= mnExentos Then

                        Sub_FIJAS(1) = Sub_FIJAS(0) / 2 ' NEXENTO_TEXTO III
                        Sub_FIJAS(2) = Sub_FIJAS(0) / 2 ' HORAS_TEXTO III
                        Sub_FIJAS(3) = Sub_FIJAS(0) / 2 ' ACUMULADOR
                    Else

                        Sub_FIJAS(1) = mnExentos ' NEXENTO_TEXTO III
                        Sub_FIJAS(2) = Sub_FIJAS(0) - mnExentos ' HORAS_TEXTO III
                        Sub_FIJAS(3) = mnExentos
                    End If

                End If

                If AcumEx + Sub_FIJAS(3) > mnExentos Then
                    Sub_FIJAS(1) = mnExentos - AcumEx
                    If Sub_FIJAS(1) < 0 Then Sub_FIJAS(1) = 0
                    Sub_FIJAS(3) = mnExentos
                Else
                    Sub_FIJAS(3) = AcumEx + Sub_FIJAS(3)
                End If

            End If
            Return Sub_FIJAS
        Catch ex As Exception
            Call MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                   ByVal Dias As Double, ByVal MontoAnterior As Double,
                                   ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim Sub_DESCANSO(4) As Double
        Dim PERIODO As CLS_PERIODO
        Dim SUELDOMINIMO As Double, mnExentos As Double
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            If Dias > 0 Then

                SUELDOMINIMO = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                mnExentos = SUELDOMINIMO * 5 * nExentos

                Sub_DESCANSO(0) = TRABAJADOR.SueldoDiario * 2 * Dias 'DIAS_TEXTO II

                If TRABAJADOR.SueldoDiario <= SUELDOMINIMO Then
                    Sub_DESCANSO(1) = Sub_DESCANSO(0)
                    Sub_DESCANSO(3) = Sub_DESCANSO(0)
                Else
                    If Sub_DESCANSO(0) / 2 <= mnExentos Then

                        Sub_DESCANSO(1) = Sub_DESCANSO(0) / 2 ' NEXENTO_TEXTO III
                        Sub_DESCANSO(2) = Sub_DESCANSO(0) / 2 ' HORAS_TEXTO III
                        Sub_DESCANSO(3) = Sub_DESCANSO(0) / 2 ' ACUMULADOR
                    Else

                        Sub_DESCANSO(1) = mnExentos ' NEXENTO_TEXTO III
                        Sub_DESCANSO(2) = Sub_DESCANSO(0) - mnExentos ' HORAS_TEXTO III
                        Sub_DESCANSO(3) = mnExentos
                    End If

                End If

                If AcumEx + Sub_DESCANSO(3) > mnExentos Then
                    Sub_DESCANSO(1) = mnExentos - AcumEx
                    If Sub_DESCANSO(1) < 0 Then Sub_DESCANSO(1) = 0
                    Sub_DESCANSO(3) = mnExentos
                Else
                    Sub_DESCANSO(3) = AcumEx + Sub_DESCANSO(3)
                End If


            End If
            Return Sub_DESCANSO
        Catch ex As Exception
            Call MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim Sub_Festivo(4) As Double
        Dim PERIODO As CLS_PERIODO
        Dim SUELDOMINIMO As Double, mnExentos As Double
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            If Dias > 0 Then

                SUELDOMINIMO = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                mnExentos = SUELDOMINIMO * 5 * nExentos

                Sub_Festivo(0) = TRABAJADOR.SueldoDiario * 2 * Dias 'DIAS_TEXTO II

                If TRABAJADOR.SueldoDiario <= SUELDOMINIMO Then
                    Sub_Festivo(1) = Sub_Festivo(0)
                    Sub_Festivo(3) = Sub_Festivo(0)
                Else
                    If Sub_Festivo(0) / 2 <= mnExentos Then

                        Sub_Festivo(1) = Sub_Festivo(0) / 2 ' NEXENTO_TEXTO III
                        Sub_Festivo(2) = Sub_Festivo(0) / 2 ' HORAS_TEXTO III
                        Sub_Festivo(3) = Sub_Festivo(0) / 2 ' ACUMULADOR
                    Else

                        Sub_Festivo(1) = mnExentos ' NEXENTO_TEXTO III
                        Sub_Festivo(2) = Sub_Festivo(0) - mnExentos ' HORAS_TEXTO III
                        Sub_Festivo(3) = mnExentos
                    End If

                End If

                If AcumEx + Sub_Festivo(3) > mnExentos Then
                    Sub_Festivo(1) = mnExentos - AcumEx
                    If Sub_Festivo(1) < 0 Then Sub_Festivo(1) = 0
                    Sub_Festivo(3) = mnExentos
                Else
                    Sub_Festivo(3) = AcumEx + Sub_Festivo(3)
                End If

            End If
            Return Sub_Festivo
        Catch ex As Exception
            Call MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
   

    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try


            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS.Item("10A").Capturado = True Then
                CONCEPTOS.Item("10A").Total = CONCEPTOS.Item("10A").Cap1
            End If

            With CONCEPTOS.Item("PGR1")
                .Total += CONCEPTOS.Item("10A").Total
            End With
            CONCEPTOS.Item("10A").Exento = 0
            CONCEPTOS.Item("10A").Gravado = CONCEPTOS.Item("10A").Total - CONCEPTOS.Item("10A").Exento
        Catch ex As Exception
            Call MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try

    End Function


#End Region

   
End Class
