''' <summary>
''' Settlement variant of CLS_PELDADOR: it overrides the concepts whose rules differ when an
''' employee leaves. Most concepts follow one pattern. When Capturado is set, the first nonzero of
''' Cap1, Cap2 and Cap3 becomes the result; otherwise the value is calculated. Errors are shown in a
''' MessageBox and swallowed, so the run goes on with whatever totals were already written.
''' Functions declared without a return type return Nothing.
''' </summary>
Public Class CLS_PELDADOR_fin
    Inherits CLS_PELDADOR

    'P_ = Percepciones
    'D_ = Deducciones
    'C_ = Calculos
#Region "Percepciones"

    '    01-SUELDO
    '02-SEPTIMO DIAO RETROACTIVO FINIQUITO 
    '03-COMISIONES
    '10-HORAS EXTRAS
    '11-HORAS EXTRAS TRIPLES 
    '13- GRATIFICACIONES DIVERSAS
    '14- SUELDO POR COMPENSAR
    '16-COMPENSACIONES
    '17-  TRABAJADOR QUE LABORA EN DIA FESTIVO. 
    '18  TRABAJADOR QUE LABORA EN DIA_ DE DESCANSO...
    '19-PRIMA DOMINICAL
    '21-PRIMA VACAIONAL
    '22-PREMIO DE PRODUCCION
    '29-OTRAS PERCEPCIONES
    '31-REPARTO DE UTILIDADES 
    '32    GRATIFICACION POR TERMINO DEL ¨TRABAJO (ART. 164 LFT)
    '33.   PRIMA DE ANTIGÜEDAD
    '40-PREMIO PUNTUALIDAD
    '41    PREMIO ASISTENCIA
    '42-FONDO DE AHORRO
    '43-PS_NETO  DETALLADO. =43 HACE REFERENCIA A LA 99 Y 49..
    '44

    Public Function p_01_Sueldo_Fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes concept 01 as days times daily salary. It must run after c_DVIG_DiasTrabajados
        ' because the calculated branch reads DVIG.Total. For example, SueldoDiario 300 and DVIG
        ' 12 give 3600.
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' A captured Cap1 is read as a day count, not an amount. It also overwrites
                    ' DVIG.Total, so every later concept that reads DVIG (premio 22, fondo 42,
                    ' ISR) sees the captured days. Cap2 is taken as a ready amount. Cap3 is not
                    ' looked at here, so a capture with only Cap3 gives 0.
                    If .Item("01").Capturado = True Then '2012-11-06
                        If .Item("01").Cap1 <> 0 Then
                            .Item("DVIG").Total = .Item("01").Cap1
                            ' For example, Cap1 5 with SueldoDiario 300 sets DVIG to 5 and the
                            ' salary to 1500.
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("DVIG").Total
                    End If

                    ' Salary is wholly taxable: Exento is forced to zero, so Gravado always equals
                    ' Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                    ' PGR1 is a running sum that other concepts also add to (the overtime in p_10
                    ' does too). This line adds rather than assigns, so the method must run once
                    ' per calculation or the salary is counted twice in the taxable base.
                    .Item("PGR1").Total += .Item("01").Total '-- sueldo
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_01_Sueldo_Fin : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Production premium for the settlement. The daily rate is 500 divided by a month length, and
    ''' it is multiplied by the days this period covers. It is paid only to positions whose key
    ''' starts with one of five prefixes; every other position gets 0.
    ''' </summary>
    Public Overrides Function p_22_PremioProduccion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Percent_Puesto As Double
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim ClaveConcepto As String = "22"
                    Dim DiasTrabajados_Periodo_Actual As Double

                    With .Item(ClaveConcepto)
                        ' A capture replaces the whole calculation: the first nonzero of Cap1,
                        ' Cap2 and Cap3 becomes the amount, and the month and position tests are
                        ' skipped.
                        If .Capturado = True Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        Else
                            ' In a starting month the divisor is the length of the month before
                            ' FechaInicial. January and February use 31, March uses 28 or 29, May
                            ' uses 30 (April), and so on. In every other month the divisor is the
                            ' length of FechaInicial's own month. Each month from 1 to 12 lands in
                            ' exactly one branch of either block, so Percent_Puesto is always set.
                            If mPERIODO.IsMesInicio = True Then
                                If Month(mPERIODO.FechaInicial) = 1 Or Month(mPERIODO.FechaInicial) = 2 Or Month(mPERIODO.FechaInicial) = 4 Or Month(mPERIODO.FechaInicial) = 6 Or Month(mPERIODO.FechaInicial) = 8 Or Month(mPERIODO.FechaInicial) = 9 Or Month(mPERIODO.FechaInicial) = 11 Then
                                    Percent_Puesto = (500 / 31)
                                ElseIf Month(mPERIODO.FechaInicial) = 5 Or Month(mPERIODO.FechaInicial) = 7 Or Month(mPERIODO.FechaInicial) = 10 Or Month(mPERIODO.FechaInicial) = 12 Then
                                    Percent_Puesto = (500 / 30)
                                ElseIf Month(mPERIODO.FechaInicial) = 3 Then
                                    ' The leap-year test uses the year of FechaInicial. In a
                                    ' starting month that is March's year, and it decides the
                                    ' length of the February just before it.
                                    If Date.IsLeapYear(Year(mPERIODO.FechaInicial)) Then
                                        Percent_Puesto = (500 / 29)
                                    Else
                                        Percent_Puesto = (500 / 28)
                                    End If
                                End If
                            Else
                                If Month(mPERIODO.FechaInicial) = 1 Or Month(mPERIODO.FechaInicial) = 3 Or Month(mPERIODO.FechaInicial) = 5 Or Month(mPERIODO.FechaInicial) = 7 Or Month(mPERIODO.FechaInicial) = 8 Or Month(mPERIODO.FechaInicial) = 10 Or Month(mPERIODO.FechaInicial) = 12 Then
                                    Percent_Puesto = (500 / 31)
                                ElseIf Month(mPERIODO.FechaInicial) = 4 Or Month(mPERIODO.FechaInicial) = 6 Or Month(mPERIODO.FechaInicial) = 9 Or Month(mPERIODO.FechaInicial) = 11 Then
                                    Percent_Puesto = (500 / 30)
                                ElseIf Month(mPERIODO.FechaInicial) = 2 Then
                                    If Date.IsLeapYear(Year(mPERIODO.FechaInicial)) Then
                                        Percent_Puesto = (500 / 29)
                                    Else
                                        Percent_Puesto = (500 / 28)
                                    End If
                                End If
                            End If

                            ' In a starting month, days carried from the previous period (the
                            ' *_anterior fields of the worker) are added to this period's day
                            ' concepts. DAUS holds a negative count (see c_DAUS_DiasAusentismo),
                            ' so absences lower the total. For example, DVIG 10, DVAC 2, DAUS -1
                            ' and no carried days give 11.
                            If mPERIODO.IsMesInicio = True Then
                                DiasTrabajados_Periodo_Actual = mTRABAJADOR.DVIG_anterior + mTRABAJADOR.DVAC_anterior + mTRABAJADOR.DPEND_anterior + mTRABAJADOR.DICG_anterior + mTRABAJADOR.DAUS_anterior
                                DiasTrabajados_Periodo_Actual += mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DICG").Total
                            Else
                                ' Outside a starting month only this period's day concepts count.
                                ' All of them must already be filled by the c_ methods, which
                                ' ProcesarCalculoFiniquito runs first.
                                DiasTrabajados_Periodo_Actual = CDbl(mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DICG").Total)
                            End If

                            ' For example, an April period that is not a starting month gives
                            ' 500/30 ≈ 16.667 per day. With 11 days that is about 183.33.
                            Dim mPrimaProdMensual As Double = Percent_Puesto * DiasTrabajados_Periodo_Actual

                            ' Only the first four characters of ClavePuesto are compared. Any
                            ' other prefix, including a key shorter than four characters, falls to
                            ' the Else branch and pays 0.
                            If Mid(mTRABAJADOR.ClavePuesto, 1, 4) = "0204" Or Mid(mTRABAJADOR.ClavePuesto, 1, 4) = "0319" Or Mid(mTRABAJADOR.ClavePuesto, 1, 4) = "1102" Or Mid(mTRABAJADOR.ClavePuesto, 1, 4) = "1103" Or Mid(mTRABAJADOR.ClavePuesto, 1, 4) = "1104" Then
                                ' This is the same item as the enclosing With block, so the Exento
                                ' and Gravado lines below see the value written here.
                                mCONCEPTOS.Item("22").Total = mPrimaProdMensual
                            Else
                                mCONCEPTOS.Item("22").Total = 0
                            End If
                        End If
                        ' The premium is wholly taxable: Exento is zero and Gravado equals Total.
                        ' This holds for the captured and the calculated amount alike.
                        .Exento = 0
                        .Gravado = .Total - .Exento
                    End With 'FIN DE CONCEPTO 22 PREMIO DE PRODUCCION
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PremioProduccion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings-fund contribution for the settlement. It is a percentage of salary-type concepts,
    ''' limited by a cap, plus a capped share of concept 05, and the whole result is recorded as
    ''' exempt. It reads 01, 14, 20, 05, 06, 06A, 06B, 02B, 02C, 02D and 04, so
    ''' ProcesarCalculoFiniquito calls it after all of those.
    ''' </summary>
    Public Function p_42_FONDO_AHORRO_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DiasTrabajadosAcumulados As Double
            Dim DiasTotalesPeriodo As Integer
            Dim DiasTrabajadosAcumuladosSM As Double 'para determinar el salario minimo
            Dim FondoAhorroNeto As Double
            Dim FondoAhorroAcumulado As Double
            Dim FondoAhorroEmpresa As Double
            Dim PorcentajeFARPT As Double
            Dim SalarioMinimo As Double
            Dim Tope_FONACOT As Double

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' With SalarioMinimo 100, the cap is 100 × 30.4 × 10 × 0.13 = 3952. It is
                        ' then halved to 1976 on the next line.
                        SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        '---------------------------------------------------------------
                        'TOPE FONACOT
                        '---------------------------------------------------------------
                        Tope_FONACOT = SalarioMinimo * 30.4 * 10 * 0.13
                        Tope_FONACOT = Tope_FONACOT / 2 ' 2 FONDOS AHORRO Y PTU
                        '---------------------------------------------------------------

                        DiasTotalesPeriodo = mPERIODO.Dias

                        DiasTrabajadosAcumulados = CDbl(mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DICG").Total)
                        ' The prorating days drop incapacity and absence days taken from the
                        ' worker record. For example, DVIG 14, DVAC 1, DICG 0, 2 incapacity days
                        ' and 1 absence give 12.
                        DiasTrabajadosAcumuladosSM = CDbl(mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DICG").Total)
                        DiasTrabajadosAcumuladosSM = DiasTrabajadosAcumuladosSM - mTRABAJADOR.DiasIncapacidad - mTRABAJADOR.DiasAusentismo

                        ' A captured amount goes straight into FondoAhorroNeto. The cap, the
                        ' percentage and the concept 05 share are all skipped, but it is still
                        ' written as fully exempt below.
                        If .Item("42").Capturado = True Then 'Determina si el concepto ya fue capturado en la captura de Nomina
                            If .Item("42").Cap1 <> 0 Then  'Determina la Captura en Cantidades
                                .Item("42").Total = .Item("42").Cap1
                            ElseIf .Item("42").Cap2 <> 0 Then 'Determina la Captura en Factores
                                .Item("42").Total = .Item("42").Cap2
                            ElseIf .Item("42").Cap3 <> 0 Then 'Determina si la captura en factores es 0
                                .Item("42").Total = .Item("42").Cap3
                            Else
                                .Item("42").Total = 0
                            End If
                            FondoAhorroNeto = CDbl(.Item("42").Total)
                        Else     'Concepto no ha sido capturado en Nomina - Calcularlo

                            ' The first character of the trimmed TipoTrabajador picks the rate.
                            ' "S" uses FondoAhorroSp and anything else, including an empty value,
                            ' uses FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                PorcentajeFARPT = gPARAMS02.FondoAhorroSp
                            Else
                                PorcentajeFARPT = gPARAMS02.FondoAhorroCp
                            End If
                            ' This first product uses only 01, 14 and 20 to test against the cap.
                            ' If it is over, the amount becomes the cap per day of the period
                            ' times the prorating days: cap 1976, Dias 15 and 12 days give
                            ' 1580.80. If it is under, the amount is recomputed on the wider base
                            ' of ten concepts, so those extra concepts never enter an over-cap
                            ' result.
                            FondoAhorroNeto = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("14").Total + mCONCEPTOS.Item("20").Total) * PorcentajeFARPT
                            If FondoAhorroNeto > Tope_FONACOT Then
                                FondoAhorroNeto = (Tope_FONACOT / mPERIODO.Dias) * DiasTrabajadosAcumuladosSM
                            Else
                                FondoAhorroNeto = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("06").Total + _
                                                    mCONCEPTOS.Item("06A").Total + mCONCEPTOS.Item("06B").Total + _
                                                    mCONCEPTOS.Item("02B").Total + mCONCEPTOS.Item("02C").Total + _
                                                    mCONCEPTOS.Item("02D").Total + mCONCEPTOS.Item("04").Total + _
                                                    mCONCEPTOS.Item("14").Total + mCONCEPTOS.Item("20").Total) * PorcentajeFARPT
                            End If

                            ' The concept 05 share is the same percentage of 05.Total. If that
                            ' exceeds the cap, the cap per period day is multiplied by concept 05
                            ' expressed in days (its Total divided by SueldoDiario). For example,
                            ' 05 = 3000 at rate 0.13 gives 390, which stays under a 1976 cap. A
                            ' zero 05 adds nothing.
                            If mCONCEPTOS.Item("05").Total >= 0 Then
                                FondoAhorroAcumulado = mCONCEPTOS.Item("05").Total * PorcentajeFARPT
                                If FondoAhorroAcumulado > Tope_FONACOT Then
                                    FondoAhorroAcumulado = (Tope_FONACOT / DiasTotalesPeriodo) * (mCONCEPTOS.Item("05").Total / mTRABAJADOR.SueldoDiario)
                                End If
                            End If
                            FondoAhorroNeto += FondoAhorroAcumulado
                            FondoAhorroNeto += FondoAhorroEmpresa
                        End If

                        ' One value is written to 42.Total, EX42 and 42.Exento, so Gravado always
                        ' ends at zero. EXEN is added to rather than set, so it keeps the exempt
                        ' amounts that earlier concepts (such as EX10 from p_10) already placed
                        ' there.
                        mCONCEPTOS.Item("42").Total = FondoAhorroNeto
                        mCONCEPTOS.Item("EX42").Total = FondoAhorroNeto
                        mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX42").Total
                        '---------------------------------------------------------------------------------------------
                        mCONCEPTOS.Item("42").Exento = FondoAhorroNeto
                        mCONCEPTOS.Item("42").Gravado = mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("42").Exento
                        '---------------------------------------------------------------------------------------------
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays out the worker's savings fund at settlement: the balance saved in saldo 54 plus the
    ''' contribution of this run's concept 42. It must follow p_42_FONDO_AHORRO_fin, which sets
    ''' 42.Total, and precede p_44A, which adds to the EX44 set here.
    ''' </summary>
    Public Overrides Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim ClaveConcepto As String = "44"
        Try

            'Valida si se causo el concepto 42 FA y toma el saldo acumulado...
            With mCONCEPTOS.Item(ClaveConcepto)
                ' A captured amount sets only Total. Exento and EX44 are left as they were, so a
                ' captured payout adds nothing to EX44 from this concept.
                If .Capturado = True Then 'Determina si el concepto ya fue capturado en la captura de Nomina
                    If .Cap1 <> 0 Then  'Determina la Captura en Cantidades
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then 'Determina la Captura en Factores
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then 'Determina si la captura en factores es 0
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    'YA SE CAUSO FA DE ENERO A NOVIEMBRE
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    ' EX44 is assigned here, not added to. Running p_44A before this method would
                    ' lose the company part, which is why ProcesarCalculoFiniquito calls this one
                    ' first.
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Company-side counterpart of p_44. It uses saldo 54A and adds this run's concept 42 exactly
    ''' as p_44 does, so the 42 amount appears in both payouts and twice in EX44.
    ''' </summary>
    Public Overrides Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim ClaveConcepto As String = "44A"
        Try

            'Valida si se causo el concepto 42 FA y toma el saldo acumulado...
            With mCONCEPTOS.Item(ClaveConcepto)
                If .Capturado = True Then 'Determina si el concepto ya fue capturado en la captura de Nomina
                    If .Cap1 <> 0 Then  'Determina la Captura en Cantidades
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then 'Determina la Captura en Factores
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then 'Determina si la captura en factores es 0
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    'YA SE CAUSO FA DE ENERO A NOVIEMBRE
                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    ' Adds to the same EX44 key as p_44, so EX44 holds both payouts' exempt
                    ' amounts.
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overtime for the settlement. Concept 10 is double-rate hours and 11 is triple-rate hours. It
    ''' either prices captured hours directly or groups the hour rows by week and splits each week
    ''' into double and triple hours. Only the exempt part of 10 reaches EXEN, and only taxable
    ''' parts reach PGR1.
    ''' </summary>
    Public Overrides Function p_10_HorasExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' When the hours collection is Nothing, nothing is done: 10, 11 and EX10 are not reset and
        ' nothing is added to EXEN.
        If mCONCEPTOSHrs Is Nothing Then
        Else
            Try
                Dim nSemana As Integer
                Dim SalarioMinimo As Double
                Dim ClaveConcepto10 As String = "10"
                Dim objTIEMPOEXTRA_ As CLS_TIEMPoEXTRA
                Dim objTIEMPOEXTRAS_ As CLS_TIEMPoEXTRA_COLLECTION
                Dim OBJ_TIEMPOEXTRA As CLS_TIEMPoEXTRA
                Dim Horas10Anteriores As Double
                Dim Horas10Actuales As Double
                Dim Horas11Anteriores As Double
                Dim Horas11Actuales As Double
                Dim nFi, nEx As Integer
                Dim nGravados As Double

                Dim Exento(), Ordinario(), Gravado() As Double


                With mCONCEPTOS

                    'Obtener totales por semana...- dependiendo si la semana es trunca o no y si tiene dobles, triples
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    'CREAR LA COLLECCION DE TIEMPO EXTRA
                    objTIEMPOEXTRAS_ = New CLS_TIEMPoEXTRA_COLLECTION

                    ' Either flag switches both concepts to capture mode. Concept 10's Cap1 is a
                    ' number of hours at double rate: SueldoDiario 400 and 3 hours give 400/8×2×3
                    ' = 300. In this branch EX10 stays 0, nothing is added to PGR1, and concept
                    ' 10's Exento and Gravado are not set.
                    If .Item("10").Capturado = True Or .Item("11").Capturado = True Then
                        If .Item("10").Cap1 <> 0 Then
                            .Item("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                        ElseIf .Item("10").Cap2 <> 0 Then
                            .Item("10").Total = .Item("10").Cap2
                        ElseIf .Item("10").Cap3 <> 0 Then
                            .Item("10").Total = .Item("10").Cap3
                        Else
                            .Item("10").Total = 0
                        End If

                        ' Concept 11 reads only Cap1, as hours at triple rate: 400/8×3×2 = 300 for
                        ' 2 hours. Any Cap2 or Cap3 value gives 0.
                        If .Item("11").Cap1 <> 0 Then
                            .Item("11").Total = mTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                        Else
                            .Item("11").Total = 0
                        End If

                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    Else

                        ' Rows are folded into one accumulator per week. A new one starts when
                        ' Semana differs from the previous row's week; otherwise the accumulator
                        ' is fetched by its week key. Rows of one week therefore need to be
                        ' adjacent. nSemana starts at 0.
                        For Each OBJ_TIEMPOEXTRA In mCONCEPTOSHrs
                            'SEMANA1
                            If OBJ_TIEMPOEXTRA.Semana <> nSemana Then
                                objTIEMPOEXTRA_ = New CLS_TIEMPoEXTRA
                                objTIEMPOEXTRA_.ClaveConcepto = OBJ_TIEMPOEXTRA.Semana.ToString
                            Else
                                objTIEMPOEXTRA_ = objTIEMPOEXTRAS_(OBJ_TIEMPOEXTRA.Semana.ToString)
                            End If
                            With objTIEMPOEXTRA_
                                .DescansoActuales += OBJ_TIEMPOEXTRA.DescansoActuales
                                .DescansoAnteriores += OBJ_TIEMPOEXTRA.DescansoAnteriores
                                .DescansoTotal += OBJ_TIEMPOEXTRA.DescansoTotal
                                .FestivoActual += OBJ_TIEMPOEXTRA.FestivoActual
                                .FestivoAnteriores += OBJ_TIEMPOEXTRA.FestivoAnteriores
                                .FestivoTotal += OBJ_TIEMPOEXTRA.FestivoTotal
                                .HorasExtraActuales += OBJ_TIEMPOEXTRA.HorasExtraActuales
                                .HorasExtraAnteriores += OBJ_TIEMPOEXTRA.HorasExtraAnteriores
                                .HorasExtraTotales += OBJ_TIEMPOEXTRA.HorasExtraTotales
                            End With
                            objTIEMPOEXTRA_.ClavePeriodo = OBJ_TIEMPOEXTRA.ClavePeriodo
                            objTIEMPOEXTRA_.Semana = OBJ_TIEMPOEXTRA.Semana
                            objTIEMPOEXTRAS_.Add(objTIEMPOEXTRA_)
                            nSemana = OBJ_TIEMPOEXTRA.Semana
                        Next

                        ' Each week's actual extra hours split at 9: the first 9 are double and
                        ' the rest triple. For example, 12 hours give 9 double and 3 triple, and 7
                        ' hours give 7 double and 0 triple. The values are added to the
                        ' accumulator's fields.
                        For Each OBJ_TIEMPOEXTRA In objTIEMPOEXTRAS_
                            nFi = 9
                            nGravados = 1
                            With OBJ_TIEMPOEXTRA
                                .HorasExtraDobles += IIf(OBJ_TIEMPOEXTRA.HorasExtraActuales >= 9, 9, OBJ_TIEMPOEXTRA.HorasExtraActuales)
                                .HorasExtraTriples += IIf(OBJ_TIEMPOEXTRA.HorasExtraActuales >= 9, OBJ_TIEMPOEXTRA.HorasExtraActuales - 9, 0)
                            End With

                            If objTIEMPOEXTRA_.IsSemanaTrunca = False Then
                                'DOBLES 
                                Ordinario = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, OBJ_TIEMPOEXTRA.HorasExtraDobles, _
                                                    Horas10Anteriores, CInt(nGravados))
                                With .Item(ClaveConcepto10)
                                    .Cap1 += OBJ_TIEMPOEXTRA.HorasExtraDobles
                                    .Total += Ordinario(0)
                                End With
                                .Item("EX10").Total += Ordinario(1)
                                .Item("PGR1").Total += Ordinario(2)
                                .Item(ClaveConcepto10).Exento += Ordinario(1)
                                ' Gravado is recomputed from the running Total and Exento after
                                ' every week, so it always equals the difference of the two sums.
                                .Item(ClaveConcepto10).Gravado = .Item(ClaveConcepto10).Total - .Item(ClaveConcepto10).Exento
                                'TRIPLES
                                Gravado = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, OBJ_TIEMPOEXTRA.HorasExtraTriples)
                                With .Item("11")
                                    .Cap1 += OBJ_TIEMPOEXTRA.HorasExtraTriples
                                    .Total += Gravado(0)
                                End With
                                .Item("PGR1").Total += Gravado(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                            End If
                        Next


                    End If
                    ' EX17 and EX18 are added to EXEN by p_17 and p_18, which run after this
                    ' method in ProcesarCalculoFiniquito.
                    With .Item("EXEN")
                        ' EX10 reaches EXEN in both branches. Under a capture it is still 0 from
                        ' the reset above.
                        .Total += mCONCEPTOS.Item("EX10").Total
                    End With

                End With

            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Prices double-rate hours and splits them. The result is element 0 total, 1 exempt, 2
    ''' taxable; element 3 stays 0. For example, SueldoDiario 400, minimum 100, 9 hours and nExentos
    ''' 1 give a total of 900 and a cap of 500. Half is 450, within the cap, so 450 is exempt and
    ''' 450 taxable.
    ''' </summary>
    Public Overrides Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()
        Dim SalarioMinimo, MontoExentoD As Double
        Dim ResumenD(3) As Double
        '-------------------25/05/09
        Try
            With mTRABAJADOR
                SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                MontoExentoD = SalarioMinimo * 5 * nExentos
                ResumenD(0) = .SueldoDiario / 8 * 2 * Horas
                ' At or below the minimum salary the whole amount is exempt and element 2 stays 0.
                If .SueldoDiario <= SalarioMinimo Then
                    ResumenD(1) = ResumenD(0)
                Else
                    If ResumenD(0) / 2 <= MontoExentoD Then
                        ResumenD(1) = ResumenD(0) / 2
                        ResumenD(2) = ResumenD(0) / 2
                    Else
                        ' Above the cap the exempt part is the cap itself. For example,
                        ' SueldoDiario 800 and 9 hours give 1800; half is 900, over 500, so 500 is
                        ' exempt and 1300 taxable.
                        ResumenD(1) = MontoExentoD
                        ResumenD(2) = ResumenD(0) - MontoExentoD
                    End If
                End If
            End With
            Return ResumenD
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices triple-rate hours at SueldoDiario/8×3 per hour, with no exempt part: element 0 and
    ''' element 2 both hold the total and element 1 stays 0. For example, 400 and 3 hours give 450.
    ''' </summary>
    Public Overrides Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim ResumenT(3) As Double

        Try
            With mTRABAJADOR '-------------------25/05/09
                ResumenT(0) = .SueldoDiario / 8 * 3 * Horas
                ResumenT(2) = ResumenT(0)

                'NO HAY EXCEDENTE EN HORAS EXTRAS TRIPLES
                ResumenT(2) = ResumenT(0)
            End With
            Return ResumenT

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays holiday work at twice the daily salary per day and splits it into exempt and taxable
    ''' parts against a cap of five minimum salaries per exempt unit, minus what earlier calls have
    ''' already exempted (MontoAnterior). The result array is total, exempt, taxable.
    ''' </summary>
    Public Overrides Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim SalarioMinimo As Double
        Dim MontoExento As Double
        Dim Resumen(3) As Double
        '-------------------------
        Dim row As System.Data.DataRow()

        Dim mComparaFecha As New Date
        Try
            With mTRABAJADOR '-------------------25/05/09
                SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                MontoExento = (SalarioMinimo * 5) * (nExentos)
                Dim SueldoDiario_ As Double = .SueldoDiario

                ' Only when the worker had a salary movement in this period is the holiday table
                ' searched. A holiday within the cut dates that falls on or before
                ' FechaModificacion is paid at SalarioAnterior instead of the current daily
                ' salary.
                If .MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                    Dim [SELECT] As String
                    If Not gdtFESTIVOS Is Nothing AndAlso gdtFESTIVOS.Rows.Count > 0 Then
                        ' A cut range inside one month becomes one mes/dia clause. A range that
                        ' spans a month boundary becomes two clauses, one for the start month from
                        ' its day onward and one for the end month up to its day.
                        If mPERIODO.FechaCorteInicial.Month = mPERIODO.FechaCorteFinal.Month Then
                            [SELECT] = "(mes = " & mPERIODO.FechaCorteInicial.Month & " AND dia >= " & mPERIODO.FechaCorteInicial.Day & " AND dia <= " & mPERIODO.FechaCorteFinal.Day & ")"
                        Else
                            [SELECT] = "(mes = " & mPERIODO.FechaCorteInicial.Month & " AND dia >= " & mPERIODO.FechaCorteInicial.Day & ") OR (mes = " & mPERIODO.FechaCorteFinal.Month & " AND dia <= " & mPERIODO.FechaCorteFinal.Day & ")"
                        End If

                        row = MOD_TABLAS.gdtFESTIVOS.Select([SELECT])
                        If row.Length > 0 Then
                            ' Only the first matching holiday is compared. Its date is built as
                            ' day/month/year with the year of FechaCorteInicial, and CDate parses
                            ' that text under the current culture.
                            mComparaFecha = CDate(row(0).Item("dia").ToString & "/" & row(0).Item("mes").ToString & "/" & mPERIODO.FechaCorteInicial.Year)

                            If CDate(mComparaFecha) <= mTRABAJADOR.FechaModificacion Then
                                SueldoDiario_ = mTRABAJADOR.SalarioAnterior
                            End If
                        End If
                    End If
                End If

                Resumen(0) = SueldoDiario_ * 2 * Dias
                ' The minimum-salary test uses the current SueldoDiario even when SueldoDiario_
                ' was switched to SalarioAnterior above.
                If .SueldoDiario <= SalarioMinimo Then
                    Resumen(1) = Resumen(0)
                Else
                    ' For example, minimum 100 and nExentos 1 give a cap of 500. With
                    ' MontoAnterior 200 and a total of 800, half plus the prior amount is 600,
                    ' over the cap. The exempt part is 500 − 200 = 300 and the taxable part is 800
                    ' − 500 + 200 = 500.
                    If Resumen(0) / 2 + MontoAnterior <= MontoExento Then
                        Resumen(1) = Resumen(0) / 2
                        Resumen(2) = Resumen(0) / 2
                    Else
                        Resumen(1) = MontoExento - MontoAnterior
                        Resumen(2) = Resumen(0) - MontoExento + MontoAnterior
                    End If
                End If
            End With
            Return Resumen
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rest-day work uses the same rule as SUB_FESTIVO_ without the holiday lookup: twice
    ''' SueldoDiario per day. Half is exempt up to the cap less MontoAnterior, and the result array
    ''' is total, exempt, taxable.
    ''' </summary>
    Public Overrides Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim SalarioMinimo As Double
        Dim MontoExento As Double
        Dim Resumen(3) As Double

        Try
            With mTRABAJADOR '-------------------25/05/09
                SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                MontoExento = (SalarioMinimo * 5) * (nExentos)
                Resumen(0) = (.SueldoDiario * 2) * Dias
                If .SueldoDiario <= SalarioMinimo Then
                    Resumen(1) = Resumen(0)
                Else
                    ' For example, SueldoDiario 300, 2 days, minimum 100, nExentos 1 and
                    ' MontoAnterior 0 give 1200. Half is 600, over the 500 cap, so 500 is exempt
                    ' and 700 taxable.
                    If Resumen(0) / 2 + MontoAnterior <= MontoExento Then
                        Resumen(1) = Resumen(0) / 2
                        Resumen(2) = Resumen(0) / 2
                    Else
                        Resumen(1) = MontoExento - MontoAnterior
                        Resumen(2) = Resumen(0) - MontoExento + MontoAnterior
                    End If
                End If
            End With
            Return Resumen
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_( : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Holiday work in the settlement is paid only from a capture. Without one the total is 0 and
    ''' the split below yields 0s. Cap1 is a number of days at twice SueldoDiario.
    ''' </summary>
    Public Overrides Function p_17_TiempoExtraFestivoTrabajado(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With .Item("17")
                    Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim TiempoExtra, MontoExento As Double

                    TiempoExtra = 1
                    MontoExento = (SalarioMinimo * 5) * (TiempoExtra)
                    If .Capturado = True Then 'Valida si el concepto ya fue capturado en la Nomina
                        If .Cap1 <> 0 Then 'Se analiza Cantidades
                            .Total = (.Cap1 * (mTRABAJADOR.SueldoDiario * 2))
                            '-------------------25/05/09
                        ElseIf .Cap2 <> 0 Then ' Se analiza factores
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then  'Se analiza si el factor es 0
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else    'Si no fue capturado se calcula
                        .Total = 0
                    End If

                    ' The exempt part is half the total, limited to five minimum salaries, or the
                    ' whole total at or below the minimum. For example, SueldoDiario 400, minimum
                    ' 100 and Cap1 2 give 1600; half is 800, over 500, so 500 is exempt and 1100
                    ' taxable.
                    If mTRABAJADOR.SueldoDiario <= SalarioMinimo Then '-------------------25/05/09
                        .Exento = .Total
                    Else
                        If .Total * 0.5 <= MontoExento Then
                            .Exento = .Total * 0.5
                            .Gravado = .Total - .Exento
                        Else
                            .Exento = MontoExento
                            .Gravado = .Total - .Exento
                        End If
                    End If
                End With
                ' EX17 mirrors the exempt part, and EXEN accumulates it after p_10 has already
                ' added EX10.
                mCONCEPTOS.Item("EX17").Total = mCONCEPTOS.Item("17").Exento
                mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX17").Total
            End With


        Catch ex As Exception
            MessageBox.Show("p_17_TiempoExtraFestivoTrabajado : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest-day work follows the same capture-only rule as concept 17. Cap1 is a number of days at
    ''' twice SueldoDiario, Cap2 or Cap3 is a ready amount, and without a capture the total is 0.
    ''' </summary>
    Public Function p_18_DescansoTrabajado(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With .Item("18")
                    Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim TiempoExtra, MontoExento As Double

                    TiempoExtra = 1
                    MontoExento = (SalarioMinimo * 5) * (TiempoExtra)
                    If .Capturado = True Then 'Valida si el concepto ya fue capturado en la Nomina
                        If .Cap1 <> 0 Then 'Se analiza Cantidades
                            .Total = (.Cap1 * (mTRABAJADOR.SueldoDiario * 2))    '-------------------25/05/09
                        ElseIf .Cap2 <> 0 Then ' Se analiza factores
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then  'Se analiza si el factor es 0
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else    'Si no fue capturado se calcula
                        .Total = 0
                    End If

                    ' For example, SueldoDiario 250, minimum 100 and Cap1 1 give 500. Half is 250,
                    ' within the 500 cap, so 250 is exempt and 250 taxable.
                    If mTRABAJADOR.SueldoDiario <= SalarioMinimo Then
                        .Exento = .Total
                    Else 'Else Added 2009.12.11
                        If .Total * 0.5 <= MontoExento Then
                            .Exento = .Total * 0.5
                            .Gravado = .Total - .Exento
                        Else
                            .Exento = MontoExento
                            .Gravado = .Total - .Exento
                        End If
                    End If
                End With
                ' EX18 feeds EXEN the same way EX17 does, and this call follows p_17 in
                ' ProcesarCalculoFiniquito.
                mCONCEPTOS.Item("EX18").Total = mCONCEPTOS.Item("18").Exento
                mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX18").Total
            End With


        Catch ex As Exception
            MessageBox.Show("p_18_DescansoTrabajado : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Deducciones"

    ''' <summary>
    ''' Projected monthly ISR with a monthly employment subsidy (option 3 of ISPTProyectaPeriodo).
    ''' It projects the month's taxable base, applies tax table 113 and subsidy table 115, and
    ''' subtracts what was already withheld this month. The remainder is spread over the periods
    ''' left in the month.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim ClaveConcepto As String = "51"
        Try
            Dim BasePeriodoActual As Double
            Dim ISP_MensualF As Double
            Dim CreditoMensual As Double
            Dim ISPT_PeriodoActual As Double
            Dim periodos As Integer

            With mTRABAJADOR
                With mPERIODO

                    ' Periods left include the current one. For example, SecuenciasMes 4 and
                    ' SecuenciaActual 3 give 2. The value is held at 1 or more, so the divisions
                    ' below never divide by zero.
                    periodos = .SecuenciasMes - .SecuenciaActual + 1
                    If periodos <= 0 Then
                        periodos = 1
                    End If

                    ' A captured PGR1 replaces the base outright, with no projection and no
                    ' accumulated amount added.
                    If mCONCEPTOS.Item("PGR1").Capturado = True Then
                        mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                        BasePeriodoActual = mCONCEPTOS.Item("PGR1").Total
                    Else
                        ' For example, PGR1 2000, 2 periods left and 3000 already accumulated this
                        ' month give a projected base of 7000.
                        BasePeriodoActual = (mCONCEPTOS.Item("PGR1").Total * periodos) + mANUALES.Item("PGR1").AcumuladoMensual
                    End If
                    Dim ISR_Table As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BasePeriodoActual)
                    Dim CrTable As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BasePeriodoActual)
                    Dim SubSEmpleo As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BasePeriodoActual)

                    If mCONCEPTOS.Item("IMP1").Capturado = True Then
                        mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                    Else
                        Dim LimiteInfeior As Double = ISR_Table.LimiteInferior
                        Dim ISR_mensual As Double = ISR_Table.CuotaFija
                        Dim ISR_art As Double = ISR_Table.Excedente / 100
                        ' For example, a bracket with LimiteInferior 6000, CuotaFija 500 and
                        ' Excedente 20 gives (7000 − 6000) × 0.20 + 500 = 700. After subtracting
                        ' 300 already withheld, IMP1 is 400.
                        ISP_MensualF = ((BasePeriodoActual - LimiteInfeior) * ISR_art) + ISR_mensual
                        mCONCEPTOS.Item("IMP1").Total = ISP_MensualF - mANUALES.Item("IMP1").AcumuladoMensual
                    End If

                    If mCONCEPTOS.Item("CRED").Capturado = True Then
                        mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                    Else
                        CreditoMensual = SubSEmpleo.CuotaFija
                        ' The subsidy is the full CuotaFija of table 115 for the projected base,
                        ' less the subsidy already given this month.
                        mCONCEPTOS.Item("CRED").Total = CreditoMensual - mANUALES.Item("CRED").AcumuladoMensual
                    End If
                    ' IMP1 and CRED are also stored divided by the periods left, so they show this
                    ' period's share. For example, IMP1 400, CRED 100 and 2 periods give ISPT 150,
                    ' IMP1 200 and CRED 50.
                    ISPT_PeriodoActual = (mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total) / periodos
                    mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Total / periodos
                    mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Total / periodos


                    ' Taken together with the next test, a zero or negative result leaves both 51
                    ' and 51A at zero. Only a positive result survives, as 51.
                    If ISPT_PeriodoActual > 0 Then
                        mCONCEPTOS.Item(ClaveConcepto).Total = ISPT_PeriodoActual
                        mCONCEPTOS.Item("51A").Total = 0
                    Else
                        mCONCEPTOS.Item(ClaveConcepto).Total = 0
                        mCONCEPTOS.Item("51A").Total = ISPT_PeriodoActual
                    End If
                    If mCONCEPTOS.Item("51A").Total <> 0 Then
                        mCONCEPTOS.Item(ClaveConcepto).Total = 0
                        mCONCEPTOS.Item("51A").Total = 0
                    End If

                    ' A captured 51 replaces the calculated amount and clears 51A. If all three
                    ' captures are 0, the calculated Total stays. A captured 51A is checked last,
                    ' so when both are captured 51A wins and 51 is cleared.
                    If mCONCEPTOS.Item(ClaveConcepto).Capturado = True Then
                        If mCONCEPTOS.Item(ClaveConcepto).Cap1 <> 0 Then  'Percentil
                            mCONCEPTOS.Item(ClaveConcepto).Total = mCONCEPTOS.Item(ClaveConcepto).Cap1
                        ElseIf mCONCEPTOS.Item(ClaveConcepto).Cap2 <> 0 Then  'Factor
                            mCONCEPTOS.Item(ClaveConcepto).Total = mCONCEPTOS.Item(ClaveConcepto).Cap2
                        ElseIf mCONCEPTOS.Item(ClaveConcepto).Cap3 <> 0 Then  'Factor = 0
                            mCONCEPTOS.Item(ClaveConcepto).Total = mCONCEPTOS.Item(ClaveConcepto).Cap3

                        End If
                        mCONCEPTOS.Item("51A").Total = 0
                    End If
                    If mCONCEPTOS.Item("51A").Capturado = True Then
                        If mCONCEPTOS.Item("51A").Cap1 <> 0 Then  'Percentil
                            mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                        ElseIf mCONCEPTOS.Item("51A").Cap2 <> 0 Then  'Factor
                            mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap2
                        ElseIf mCONCEPTOS.Item("51A").Cap3 <> 0 Then  'Factor = 0
                            mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap3

                        End If
                        mCONCEPTOS.Item(ClaveConcepto).Total = 0
                    End If

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Monthly-averaged ISR. In a starting month the period's taxable income is scaled to a month
    ''' from its daily average, taxed with table 113, and scaled back to the days. Otherwise
    ''' accumulated income and accumulated tax for the month are used. The result goes to 51, and
    ''' IMP1 and CRED are kept as parts.
    ''' </summary>
    Public Overloads Function d_51_Ispt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim ClaveConcepto As String = "51"
        Try
            Dim LimiteInfeiorISR, ISR_mensual, ISR_Pagar, BasePeriodoActual As Double
            Dim DVIG, DVIG_Cap As Double
            Dim CreditoMensual, ISR_art, ISPT_PeriodoActual As Double

            With mTRABAJADOR
                With mPERIODO

                    ' A captured 51 skips everything else: IMP1, CRED and 51A are not touched. If
                    ' all captures are 0 the previous Total stays.
                    If mCONCEPTOS.Item("51").Capturado = True Then
                        If mCONCEPTOS.Item("51").Cap1 <> 0 Then
                            mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                        ElseIf mCONCEPTOS.Item("51").Cap2 <> 0 Then
                            mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap2
                        ElseIf mCONCEPTOS.Item("51").Cap3 <> 0 Then
                            mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap3
                        End If
                    Else

                        ' This day count includes vacation, pending and paid-permission days and
                        ' excludes DAUS. It is the divisor and multiplier for the starting-month
                        ' scaling.
                        DVIG = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + _
                                mCONCEPTOS.Item("DICG").Total
                        ' DVIG,DPEND,DAUS ***** se determina que se habia caotinuado directamente (20110518)
                        DVIG_Cap = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DIAS").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual

                        ' For example, PGR1 3000 over 10 days gives 300 × 30.4166 ≈ 9124.98 as the
                        ' monthly base. With no days the base is 0, which avoids dividing by zero.
                        If mPERIODO.IsMesInicio = True Then
                            If DVIG > 0 Then
                                BasePeriodoActual = (mCONCEPTOS.Item("PGR1").Total / DVIG) * 30.4166
                            Else
                                BasePeriodoActual = 0
                            End If
                        Else ''2011-08-07
                            BasePeriodoActual = mCONCEPTOS.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                        End If
                        ' A captured PGR1 replaces the total and always uses the daily-average
                        ' scaling, even outside a starting month.
                        If mCONCEPTOS.Item("PGR1").Capturado = True Then '***ESTE GUARDA MOTINADEL CONCEPTO 01 PARA SACAR ISR PROYECCION
                            If mCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                            ElseIf mCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap2
                            ElseIf mCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap3
                            End If
                            If DVIG > 0 Then
                                BasePeriodoActual = (mCONCEPTOS.Item("PGR1").Total / DVIG) * (30.4166)
                            Else
                                BasePeriodoActual = 0
                            End If
                        End If  'Fin del Ajuste Capturado 20100708
                        '******ASIGNA A MENSUALIZAR LA BASE LA CUALES IN TABLA MENSUAL(113)
                        Dim ISR_Table As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BasePeriodoActual)
                        Dim CrTable As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BasePeriodoActual)
                        Dim SubSEmpleo As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BasePeriodoActual)
                        LimiteInfeiorISR = ISR_Table.LimiteInferior
                        ISR_mensual = ISR_Table.CuotaFija
                        ISR_art = ISR_Table.Excedente / 100
                        ISR_Pagar = ((BasePeriodoActual - LimiteInfeiorISR) * ISR_art) + ISR_mensual

                        ' In a starting month the monthly tax is scaled back to the period's days.
                        ' For example, 900 / 30.4166 × 10 ≈ 295.89. Otherwise the tax already
                        ' withheld this month is subtracted.
                        If mPERIODO.IsMesInicio = True Then 'SI ES MES DE INICIO DEL VECTOR VA PURO SI ES 30 ALIMENTADO MENSUAL
                            mCONCEPTOS.Item("IMP1").Total = ISR_Pagar / 30.4166 * DVIG
                        Else ''SI EN 31 ESTO IGUAL SI SE DIVIDEN POR CADA PERIODO ES POR EFECTO DEL REDONDEO
                            mCONCEPTOS.Item("IMP1").Total = ISR_Pagar - mANUALES.Item("IMP1").AcumuladoMensual
                        End If

                        CreditoMensual = SubSEmpleo.CuotaFija
                        ' The subsidy follows the same rule as the tax: prorated by days in a
                        ' starting month, otherwise reduced by the subsidy already given this
                        ' month.
                        If mPERIODO.IsMesInicio = True Then 'SI ES MES DE INICIO DEL VECTOR VA PURO SI ES 30 ALIMENTADO MENSUAL
                            mCONCEPTOS.Item("CRED").Total = CreditoMensual / 30.4166 * DVIG
                        Else ''SI EN 31 ESTO IGUAL SI SE DIVIDEN POR CADA PERIODO ES POR EFECTO DEL REDONDEO
                            mCONCEPTOS.Item("CRED").Total = CreditoMensual - mANUALES.Item("CRED").AcumuladoMensual
                        End If

                        ' Captured IMP1 and CRED override their calculated values before the net
                        ' is taken. A capture whose three values are all 0 keeps the calculated
                        ' value.
                        If mCONCEPTOS.Item("IMP1").Capturado = True Then 'Valida si el concepto ya fue capturado en la Nomina
                            If mCONCEPTOS.Item("IMP1").Cap1 <> 0 Then 'Se analiza Cantidades
                                mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                            ElseIf mCONCEPTOS.Item("IMP1").Cap2 <> 0 Then  'Se Analiza Factores
                                mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap2
                            ElseIf mCONCEPTOS.Item("IMP1").Cap3 <> 0 Then  'Se analiza si el factor es 0
                                mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap3
                            End If
                        End If  'Fin del Capturado

                        If mCONCEPTOS.Item("CRED").Capturado = True Then 'Valida si el concepto ya fue capturado en la Nomina
                            If mCONCEPTOS.Item("CRED").Cap1 <> 0 Then 'Se analiza Cantidades
                                mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                            ElseIf mCONCEPTOS.Item("CRED").Cap2 <> 0 Then  'Se Analiza Factores
                                mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap2
                            ElseIf mCONCEPTOS.Item("CRED").Cap3 <> 0 Then  'Se analiza si el factor es 0
                                mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap3
                            End If
                        End If  'Fin del Capturado

                        ' The net is tax minus subsidy. A zero or negative net sets both 51 and
                        ' 51A to 0, and only a capture can then put an amount in 51A. A captured
                        ' 51A does not clear 51.
                        ISPT_PeriodoActual = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total
                        '*****************************************************************************************************
                        If ISPT_PeriodoActual > 0 Then
                            mCONCEPTOS.Item(ClaveConcepto).Total = ISPT_PeriodoActual
                            mCONCEPTOS.Item("51A").Total = 0
                        Else
                            mCONCEPTOS.Item(ClaveConcepto).Total = 0
                            mCONCEPTOS.Item("51A").Total = 0
                        End If
                        If mCONCEPTOS.Item("51A").Capturado = True Then 'Valida si el concepto ya fue capturado en la Nomina
                            If mCONCEPTOS.Item("51A").Cap1 <> 0 Then    'Se analiza Cantidades
                                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                            ElseIf mCONCEPTOS.Item("51A").Cap2 <> 0 Then  'Se Analiza Factores
                                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap2
                            ElseIf mCONCEPTOS.Item("51A").Cap3 <> 0 Then  'Se analiza si el factor es 0
                                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap3
                            End If
                        End If  'Fin del Capturado
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_Ispt (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

   
    ''' <summary>
    ''' FONACOT deduction at settlement. Without a capture, the full remaining balance of the saved
    ''' loan is deducted at once. A capture whose three values are all 0 leaves Total as it was.
    ''' </summary>
    Public Overrides Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS   'CALCULA PRESTAMOS FONACOT
                If .Item("57").Capturado = True Then  'Valida si el concepto ya fue capturado en la Nomina
                    If .Item("57").Cap1 <> 0 Then      'Se analiza Cantidades
                        .Item("57").Total = .Item("57").Cap1
                    ElseIf .Item("57").Cap2 <> 0 Then 'Se analiza Factores
                        .Item("57").Total = .Item("57").Cap2
                    ElseIf .Item("57").Cap3 <> 0 Then  'Se analiza si el factor es 0
                        .Item("57").Total = .Item("57").Cap3
                    End If  'FIN DEL ANALISIS DE CANTIDADES Y FACTORES
                Else  'SI NO SE CAPTURO EN CAPTURA DE PERCEPCIONES Y DEDUCCIONES
                    ' Total is reset first, so a worker with no saldo 57 deducts 0. When several
                    ' saldos carry key 57, the last one in the collection wins.
                    .Item("57").Total = 0
                    If mSALDOS IsNot Nothing Then
                        'CLAVE DE CONCEPTO DE DESCUENTO
                        For Each OBJSALDO As CLS_SALDOS In mSALDOS
                            If OBJSALDO.ClaveConcepto = "57" Then
                                .Item("57").Total = OBJSALDO.Saldo
                                ' Concept 57's Saldo is set to 0 because the whole balance is
                                ' deducted in this settlement.
                                .Item("57").Saldo = 0
                            End If
                        Next
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings-fund loan deduction at settlement. A capture uses only Cap1, and without a capture
    ''' the saved balance is deducted in full.
    ''' </summary>
    Public Overrides Function d_60_PRESTAMO_FA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("60").Capturado = True Then  'Valida si el concepto ya fue capturado en la Nomina
                    If .Item("60").Cap1 <> 0 Then      'Se analiza Cantidades
                        .Item("60").Total = .Item("60").Cap1
                    Else
                        .Item("60").Total = 0
                    End If  'FIN DEL ANALISIS DE CANTIDADES Y FACTORES
                Else  'SI NO SE CAPTURO EN CAPTURA DE PERCEPCIONES Y DEDUCCIONES
                    ' Total is not reset before the loop, so without a saldo 60 it keeps whatever
                    ' value it already held. The last matching saldo wins, and Saldo is cleared
                    ' because the balance is fully deducted.
                    If mSALDOS IsNot Nothing Then
                        'CLAVE DE CONCEPTO DE DESCUENTO
                        For Each OBJSALDO As CLS_SALDOS In mSALDOS
                            If OBJSALDO.ClaveConcepto = "60" Then
                                .Item("60").Total = OBJSALDO.Saldo
                                .Item("60").Saldo = 0
                            End If
                        Next
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_PRESTAMO_FA_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Calculos"

    ''' <summary>
    ''' Paid days for the settlement. Without a capture this is the worker's worked, absence and
    ''' incapacity days, rounded with CInt, minus vacation days. c_DVAC_DiasVacaciones must run
    ''' first. For example, 15 + 1 + 0 − 3 gives 13; CInt rounds 12.5 to 12.
    ''' </summary>
    Public Overrides Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("DVIG")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = CInt(mTRABAJADOR.DiasTrabajados + mTRABAJADOR.DiasAusentismo + mTRABAJADOR.DiasIncapacidad) - mCONCEPTOS.Item("DVAC").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DiasTrabajados : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Absence days for the settlement, counted from the absence table and stored as a negative
    ''' number so that sums of day concepts subtract them.
    ''' </summary>
    Public Overrides Function c_DAUS_DiasAusentismo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim fechaIni As Date
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim nFaltas As Integer = 0
                    With .Item("DAUS")

                        If .Capturado = True Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        Else
                            ' The count starts at the last movement date when that falls inside
                            ' the period, otherwise at the start of the cut. It ends at FechaBaja.
                            If mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                                fechaIni = mTRABAJADOR.FechaUltimoMov
                            Else
                                fechaIni = mPERIODO.FechaCorteInicial
                            End If

                            ' Clave has its single quotes doubled so it cannot break the filter
                            ' expression. Dates are written as day/month/year text, and rows of
                            ' types F, S and R are counted.
                            Dim FilterKardex As String = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(fechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(mTRABAJADOR.FechaBaja, "dd/MM/yyyy") & "') and (tipo in ('F','S','R'))"
                            Dim RowsKardex() As System.Data.DataRow = MOD_TABLAS.gdtFALTAsREINGRESO.Select(FilterKardex)
                            nFaltas = RowsKardex.Length

                            ' A worker with neither worked nor absence days gets 0 instead of the
                            ' counted absences. For example, 3 matching rows otherwise give −3.
                            If mTRABAJADOR.DiasTrabajados = 0 And mTRABAJADOR.DiasAusentismo = 0 Then
                                mCONCEPTOS.Item("DAUS").Total = 0
                            Else
                                mCONCEPTOS.Item("DAUS").Total = nFaltas * -1
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unpaid-permission days use the same date window as absences but count rows of types P and O.
    ''' They are stored as a negative number, with no zero-days guard.
    ''' </summary>
    Public Overrides Function c_DIPE_DiasPermisoSinGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim FechaInicial As Date
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim nFaltas As Integer = 0
                    With .Item("DIPE")

                        If .Capturado = True Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        Else
                            If mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            Else
                                FechaInicial = mPERIODO.FechaCorteInicial
                            End If

                            Dim FilterKardex As String = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mTRABAJADOR.FechaBaja, "dd/MM/yyyy") & "') and (tipo in ('P','O'))"
                            Dim RowsKardex() As System.Data.DataRow = MOD_TABLAS.gdtFALTAsREINGRESO.Select(FilterKardex)
                            nFaltas = RowsKardex.Length

                            mCONCEPTOS.Item("DIPE").Total = nFaltas * -1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIPE_DiasPermisoSinGoce: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paid-permission days use the same date window but count only type C rows. They are stored as
    ''' a positive count and forced to 0 when the worker has no worked days.
    ''' </summary>
    Public Overrides Function c_DICG_DiasPermisoConGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim FechaInicial As Date
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim nFaltas As Integer = 0
                    With .Item("DICG")

                        If .Capturado = True Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        Else
                            If mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            Else
                                FechaInicial = mPERIODO.FechaCorteInicial
                            End If

                            Dim FilterKardex As String = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mTRABAJADOR.FechaBaja, "dd/MM/yyyy") & "') and (tipo ='C')"
                            Dim RowsKardex() As System.Data.DataRow = MOD_TABLAS.gdtFALTAsREINGRESO.Select(FilterKardex)
                            nFaltas = RowsKardex.Length
                            If mTRABAJADOR.DiasTrabajados = 0 Then
                                mCONCEPTOS.Item("DICG").Total = 0
                            Else
                                mCONCEPTOS.Item("DICG").Total = nFaltas
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DICG_DiasPermisoConGoce: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation days for the settlement. Without a capture they are taken from the worker only when
    ''' the settlement's ConsideraNomina is set, and negative values become 0. Otherwise Total is
    ''' left unchanged. c_DVIG_DiasTrabajados subtracts this value, so it must run first.
    ''' </summary>
    Public Function c_DVAC_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("DVAC")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mFINIQUITO.ConsideraNomina = True Then
                        .Total = IIf(mTRABAJADOR.DiasVacaciones > 0, mTRABAJADOR.DiasVacaciones, 0)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Incapacity days with classification E are counted from the settlement incapacity table by
    ''' worker key alone, with no date filter. The count is stored as a negative number, and Exento
    ''' and Gravado are always cleared.
    ''' </summary>
    Public Overrides Function c_DINC_DiasIncapacidadGeneral(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("DINCAP")
                Dim nINC As Integer
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    Dim INC() As System.Data.DataRow
                    INC = MOD_TABLAS.gdtINCAPACIDADEsFIN.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Replace("'", "''") & "' and clasificacion='E'")
                    If INC Is Nothing = False Then nINC = INC.Length
                    .Total = nINC * -1
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINC_DiasIncapacidadGeneral : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same counting as general incapacity but for classification M, stored in DIASM as a negative
    ''' number.
    ''' </summary>
    Public Overrides Function c_DIMA_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("DIASM")
                Dim nINC As Integer
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    Dim INC() As System.Data.DataRow
                    INC = MOD_TABLAS.gdtINCAPACIDADEsFIN.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Replace("'", "''") & "' and clasificacion='M'")
                    If INC Is Nothing = False Then nINC = INC.Length
                    .Total = nINC * -1
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIMA_DiasIncapacidadMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same counting as general incapacity but for classification T, stored in DIAST as a negative
    ''' number.
    ''' </summary>
    Public Overrides Function c_DIRT_DiasIncapacidadRiesgo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("DIAST")
                Dim nINC As Integer
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    Dim INC() As System.Data.DataRow
                    INC = MOD_TABLAS.gdtINCAPACIDADEsFIN.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Replace("'", "''") & "' and clasificacion='T'")
                    If INC Is Nothing = False Then nINC = INC.Length
                    .Total = nINC * -1
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIRT_DiasIncapacidadRiesgo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net amount paid by card or cheque. Unlike most concepts, a capture whose three values are
    ''' all 0 sets Total to 0.
    ''' </summary>
    Public Overrides Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("CHEQ").Capturado = True Then
                    If .Item("CHEQ").Cap1 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    ElseIf .Item("CHEQ").Cap2 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap2
                    ElseIf .Item("CHEQ").Cap3 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap3
                    ElseIf .Item("CHEQ").Cap1 = 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    End If
                Else
                    ' Without a capture, only a TipoPago of TARJETA or CHEQUE (trimmed, any case)
                    ' gets perceptions minus deductions. Any other payment type keeps its previous
                    ' Total, and PERC and DEDU must already hold their final values.
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                        With mCONCEPTOS
                            .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                        End With
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
#End Region


    ''' <summary>
    ''' Runs the whole settlement calculation for one worker in a fixed order. First come the day
    ''' concepts, then perceptions and the settlement payments with their exemptions, then the
    ''' perception and taxable totals. After that come the deductions and ISR, the provisions, and
    ''' the final totals and net pay. Each step reads totals written by earlier steps.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            '---------------------------------------------------------------------
            With Me
                ' Vacation days come first because c_DVIG subtracts them. DAUS, DICG and DPEND
                ' must be set before p_22 and the ISR methods add them up.
                .c_DVAC_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .c_DPEND_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIPE_DiasPermisoSinGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DICG_DiasPermisoConGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DiasAusentismo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DINC_DiasIncapacidadGeneral(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIMA_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIRT_DiasIncapacidadRiesgo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The settlement salary needs DVIG, and it may also rewrite DVIG from a captured
                ' day count before the later concepts read it.
                .p_01_Sueldo_Fin(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_04_FondoAhorroDic(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_06_Faltas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_06A_PermisoSinGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_06B_PermisoConGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_07_IncapacidadGeneral(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_07B_IncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_07C_IncapacidadRiesgo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Overtime puts its exempt part in EXEN before holiday and rest-day work (17 and
                ' 18) add theirs.
                .p_10_HorasExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_13_Gratificaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_14_RetroActivo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16_Compensaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_17_TiempoExtraFestivoTrabajado(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_18_DescansoTrabajado(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_Vacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                ' The production premium reads the day concepts already filled above and the
                ' carried-over days on the worker.
                .p_22_PremioProduccion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_29_OtrasPercep(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                '-----------------------------
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_Gratificacion20(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GratificacionRetiro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_33_PrimaAntiguedad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                ' Runs after concepts 32 to 33 so that it sees all settlement payments of this
                ' run.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '-----------------------------

                .p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The fund contribution needs the salary-type concepts above. Payouts 44 and 44A
                ' need its 42.Total, and 44 sets EX44 before 44A adds to it.
                .p_42_FONDO_AHORRO_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_PSGR_PrevisionSocialGravable(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '--------------------------------------------------------------------------------------------------------------------------------
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                '--------------------------------------------------------------------------------------------------------------------------------
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '--------------------------------------------------------------------------------------------------------------------------------
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '--------------------------------------------------------------------------------------------------------------------------------
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
                '--------------------------------------------------------------------------------------------------------------------------------

                Select Case gPARAMS02.ISPTProyectaPeriodo
                    Case 1 'Mensual
                        .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2 'Proyectada
                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3 'Proyectada Subs Empleo Mensual
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select
                ' Runs after the ISR option above.
                .d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51C_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Deductions follow ISR. Fund-related deductions receive the saldos and the
                ' monthly accumulated amounts.
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_53A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_54D_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                .d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                .d_55_SOLO_POR_AYUDAR(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_66A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_68_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_71_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_72_TRANSPORTE(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Provisions are computed after all deductions and before the final totals.
                .c_PIMSP_ProvisionImss(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_ProvisionInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_ProvisionAguinaldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_ProvisionVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_ProvisionSAR(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_ProvisionPrimaVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Final perception and deduction totals, taken after every concept has been
                ' written. The net pay steps that follow depend on them.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End With

        Catch ex As Exception
            MessageBox.Show("CLS_GARDAZO_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
